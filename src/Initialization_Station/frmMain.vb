Imports Westwind.Utilities.Configuration
Imports NorthernApex
Imports NorthernApex.Zebra.BarcodeEngine
Imports NorthernApex.CabineTRACK.Omega

Imports Initialization_Station.Globals
Imports Initialization_Station.Globals.AppConfiguration

Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports System.Threading
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace Initialization_Station
''' <summary> Main entry point for the Initialization Station application </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " controls "

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents is what lets methods attach to these controls through Handles clauses. Dropping
    ''' it from a field breaks every handler that names that field.
    ''' </summary>
    Friend WithEvents picOmega As System.Windows.Forms.PictureBox
    Friend WithEvents lblStation As System.Windows.Forms.Label
    Friend WithEvents TabControl As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tabStationLogOn As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tabDisplayRecord As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents dgvCartContents As System.Windows.Forms.DataGridView
    Friend WithEvents btnStopScan As System.Windows.Forms.Button
    Friend WithEvents tabError As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblBarcodeStatus As System.Windows.Forms.Label
    Friend WithEvents lblReaderStatus As System.Windows.Forms.Label
    Friend WithEvents lblCoreStatus As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents btnMenu As System.Windows.Forms.Button
    Friend WithEvents cmsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnLogOn As System.Windows.Forms.Button
    Friend WithEvents txtStationId As System.Windows.Forms.TextBox
    Friend WithEvents lblEnterStationID As System.Windows.Forms.Label
    Friend WithEvents colDisplayName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDisplayValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblLogOnStatusMessage As System.Windows.Forms.Label
    Friend WithEvents tabBarcode As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents txtBarcode As System.Windows.Forms.TextBox
    Friend WithEvents lblBarcodeStatusMessage As System.Windows.Forms.Label
    Friend WithEvents btnLookUp As System.Windows.Forms.Button
    Friend WithEvents lblTagDisplayStatusMsg As System.Windows.Forms.Label
    Friend WithEvents btnLogOut As System.Windows.Forms.Button
    Friend WithEvents tmrFlashCount As System.Windows.Forms.Timer
    Friend WithEvents btnRetryWrite As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label

#End Region

#Region " usercontrols and components "

    Private _barcodeEngine As BarcodeEngine

#End Region

#Region " member vars "

    ' ******* GENERIC
    Private _formValidator As NorthernApex.Windows.Forms.FormValidator

    ' ******* OMEGA EPC SCREEN
    Private _hostControl As HostControl
    ''' <summary>
    ''' Field initializers run before the constructor body, so this reader exists before
    ''' InitializeComponent and InitializeForm run.
    ''' </summary>
    Private _rfidReader As M5eControl = New M5eControl()
    Private _connectionSetting As String = String.Empty
    ''' <summary>
    ''' The reader state starts at ctrlInvalid, so no reader state is assumed before one is
    ''' assigned.
    ''' </summary>
    Private _readerState As M5eControl.CtrlState = M5eControl.CtrlState.ctrlInvalid
    Private _scannerId As String = Nothing
    Private _barcodeAutoScan As Boolean = False
    Private _antennaPort As Integer = 0
    Private _allowReassignment As Boolean = False

#End Region

    ''' <summary> Creates and initializes a new instance of the frmMain class. </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.InitializeForm()
    End Sub

#Region " implementation "

#Region " Form control "

    ''' <summary> Disposes the form and all components and controls. </summary>
    ''' <param name="disposing"> true to release both managed and unmanaged
    ''' resources; false to release only unmanaged resources. </param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' MyBase.Dispose sits in Finally so the base form still releases its handle and child
        ' controls even if disposing _components throws.
        Try
            ' disposing is False when called from the finalizer, where other managed objects may
            ' already be finalized, so _components is only touched on an explicit Dispose. It is
            ' also Nothing when the designer created no components.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

#Region " Form wiring "

    ''' <summary>
    ''' Joins the controls to their handlers. OnFormLoad is not joined to Load: it needs the
    ''' scanner, which OnLoad creates after Load has run.
    ''' </summary>
    Private Sub InitializeForm()
        AddHandler btnLogOn.Click, AddressOf OnStationSelected
        AddHandler btnLookUp.Click, Sub(sender As Object, e As EventArgs) HandleTagRead(txtBarcode.Text)
        AddHandler btnRetryWrite.Click, Sub(sender As Object, e As EventArgs) HandleTagRead(lblLastBarcode.Text)
        AddHandler btnStopScan.Click, Sub(sender As Object, e As EventArgs) _rfidReader.StopWriteTag()
        AddHandler btnLogOut.Click, AddressOf OnLogOut
        AddHandler btnMenu.Click, Sub(sender As Object, e As EventArgs) cmsMenu.Show(btnMenu, New Point(0, btnMenu.Height))
        AddHandler mnuOptions.Click, AddressOf OnOptions
        AddHandler mnuExit.Click, Sub(sender As Object, e As EventArgs) Me.Close()
        AddHandler tmrFlashCount.Tick, AddressOf OnScreenClearTimer
        AddHandler Me.Disposed, AddressOf OnFormDisposing
        tmrFlashCount.Interval = CInt(App.Configuration.WriteSuccessScreenClear_Seconds * 1000)
    End Sub

    ''' <summary> Back to the log-on tab with the station cleared and the scanner off. </summary>
    Private Sub OnLogOut(sender As Object, e As EventArgs)
        lblStation.Text = ""
        _antennaPort = 0
        _barcodeEngine.ScannerEnabled = False
        TabControl.SelectedTab = tabStationLogOn
    End Sub

    ''' <summary>
    ''' Behind the password: asks for the reader's connection setting, saves it and restarts the
    ''' reader with it. A blank answer changes nothing.
    ''' </summary>
    Private Sub OnOptions(sender As Object, e As EventArgs)
        If Not ValidatePassword(App.Configuration.InstalledResourceCode) Then Return
        Dim setting As String = InputBox("Reader connection (port):", mnuOptions.Text, _connectionSetting)
        If String.IsNullOrWhiteSpace(setting) Then Return
        _connectionSetting = setting
        App.Configuration.DefaultPrinterName = setting
        App.Configuration.Write()
        InitRfidReader()
    End Sub

    ''' <summary> After a successful post has been shown, readies the screen for the next door. </summary>
    Private Sub OnScreenClearTimer(sender As Object, e As EventArgs)
        tmrFlashCount.Stop()
        OnFormLoad(sender, e)
    End Sub

    ''' <summary>
    ''' Shows the door's record for a barcode and starts writing the record's tag. A barcode the
    ''' host does not know shows the host's error instead.
    ''' </summary>
    Private Sub HandleTagRead(ByVal barcode As String)
        Dim record As DailyRecord = Nothing
        lblLastBarcode.Text = barcode
        If Not _hostControl.GetDailyRecord(barcode, record) Then
            lblBarcodeStatusMessage.Text = _hostControl.ErrMsg
            Return
        End If

        lblBarcodeStatusMessage.Text = ""
        dgvCartContents.DataSource = Global.App.Holders.DailyRecordExporter.BuildFieldEntries(record)
        TabControl.SelectedTab = tabDisplayRecord

        Dim newTag As New OMEGA128(record.tag_id)
        tbEPCID.Text = newTag.ToString()
        btnRetryWrite.Enabled = False
        _rfidReader.StartWriteTag(CInt(App.Configuration.RFIDWriteTimeout_Seconds * 1000), newTag)
    End Sub

#End Region

#Region " helpers "

    Private Sub SetLabelStyle(label As Label, text As String, foreColor As Color, backColor As Color)
        label.Text = text
        label.ForeColor = foreColor
        label.BackColor = backColor
    End Sub

    Private Sub SetText(control As Control, text As String)
        control.Text = text
    End Sub

    Private Function IsReaderResponding() As Boolean
        Return _rfidReader.IsConnected
    End Function

    ''' <summary> Reads the reader's connection setting, kept as DefaultPrinterName. </summary>
    Private Sub PrinterSetup(ByRef setting As String)
        setting = App.Configuration.DefaultPrinterName
    End Sub

    ''' <summary> Start is enabled only while every rule of the form validator holds. </summary>
    Private Sub OnControlValidated(control As Control, isValid As Boolean)
        btnStart.Enabled = isValid
    End Sub

#End Region

#End Region
End Class
End Namespace
