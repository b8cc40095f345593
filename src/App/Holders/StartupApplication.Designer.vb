Namespace App.Holders

    Friend NotInheritable Class StartupApplication
        Inherits Global.Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        Private Shared _instance As StartupApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = True
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
        <STAThread()>
        Public Shared Sub Main(ByVal args As String())
            System.Windows.Forms.Application.EnableVisualStyles()
            _instance = New StartupApplication()
            _instance.Run(args)
        End Sub

        Public Shared ReadOnly Property Instance As StartupApplication
            Get
                Return _instance
            End Get
        End Property

        Public Shared Sub ShowMainWindow()
            Try
                If _instance.MainForm Is Nothing OrElse Not _instance.MainForm.Visible Then
                    MessageBox.Show("")
                End If
                If _instance.MainForm IsNot Nothing Then
                    If _instance.MainForm.InvokeRequired Then
                        _instance.MainForm.Invoke(New MethodInvoker(AddressOf ShowMainWindow))
                    Else
                        _instance.MainForm.Activate()
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("" & ex.Message)
                System.Windows.Forms.Application.Exit()
            End Try
        End Sub

        Public Shared Function IsSingleInstanceMode() As Boolean
            Return System.ComponentModel.LicenseManager.UsageMode = System.ComponentModel.LicenseUsageMode.Designtime
        End Function

        Public Shared Sub ApplyFormDefaults(ByVal form As Form)
            form.AutoScaleMode = AutoScaleMode.Font
            form.FormBorderStyle = FormBorderStyle.None
            form.ControlBox = False
            form.MaximizeBox = False
            form.ShowInTaskbar = False
            form.StartPosition = FormStartPosition.CenterScreen
            form.WindowState = FormWindowState.Maximized
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Initialization_Station.Form_BigButtons_NoImage
        End Sub

        Protected Overrides Sub OnCreateSplashScreen()
        End Sub

        Protected Overrides Function OnInitialize(ByVal commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
            System.Threading.Thread.CurrentThread.Name = ""
            Process.GetCurrentProcess().ProcessorAffinity = New IntPtr(1)
            Return MyBase.OnInitialize(commandLineArgs)
        End Function

        Protected Overrides Function OnStartup(ByVal eventArgs As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean
            Return MyBase.OnStartup(eventArgs)
        End Function

        Protected Overrides Sub OnStartupNextInstance(ByVal eventArgs As Global.Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs)
            MyBase.OnStartupNextInstance(eventArgs)
            ShowMainWindow()
        End Sub

        Protected Overrides Function OnUnhandledException(ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) As Boolean
            MessageBox.Show("" & e.Exception.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return MyBase.OnUnhandledException(e)
        End Function
    End Class
End Namespace
