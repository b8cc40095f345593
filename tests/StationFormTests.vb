Imports NorthernApex.CabineTRACK.Omega

''' <summary> The station form as the program joins it, on the reader, scanner and host stand-ins. </summary>
Public Class StationFormTests
    Implements IDisposable

    ''' <summary>
    ''' Becomes Console.In for the whole test, so scanned barcodes can be fed one line at a time.
    ''' </summary>
    Private ReadOnly mScanner As New ScannerInput()
    Private mField As String
    Private mForm As frmMain

    ''' <summary>
    ''' ReadLine blocks in Take until Send adds a line, so a reader of console input waits instead
    ''' of reaching end of input.
    ''' </summary>
    Private Class ScannerInput
        Inherits TextReader
        Private ReadOnly mLines As New Collections.Concurrent.BlockingCollection(Of String)

        Public Sub Send(line As String)
            mLines.Add(line)
        End Sub

        Public Overrides Function ReadLine() As String
            Return mLines.Take()
        End Function
    End Class

    ''' <summary>
    ''' Configuration is shared between tests, so each one resets the host address, the options code
    ''' and short timings; 1.5-second writes and a half-second clear keep the timeout tests fast.
    ''' </summary>
    Public Sub New()
        With Initialization_Station.App.Configuration
            .HostServerIPAdrs = "127.0.0.1"
            .InstalledResourceCode = "secret"
            .RFIDWriteTimeout_Seconds = 1.5
            .WriteSuccessScreenClear_Seconds = 0.5
        End With
        Console.SetIn(mScanner)
    End Sub

    ''' <summary> Opens the form on a field of these tags and waits for the host to propose station 1. </summary>
    Private Sub Open(ParamArray tags As String())
        ' DefaultPrinterName holds the field file path and is set before frmMain is built, because
        ' the form connects the reader as it opens.
        mField = FieldFile(tags)
        Initialization_Station.App.Configuration.DefaultPrinterName = mField
        mForm = New frmMain()
        mForm.Show()
        ' The host proposing station 1 marks the end of startup; the steps after it depend on
        ' that.
        Assert.True(WaitFor(Function() mForm.txtStationId.Text = "1"), "no station proposed")
    End Sub

    Private Sub LogOn()
        mForm.btnLogOn.PerformClick()
        ' Log on counts as done only when the form has moved to the barcode tab.
        Assert.Equal(mForm.tabBarcode, mForm.TabControl.SelectedTab)
    End Sub

    Private Sub LookUp(barcode As String)
        mForm.txtBarcode.Text = barcode
        mForm.btnLookUp.PerformClick()
    End Sub

    Private Function Status() As String
        Return mForm.lblTagDisplayStatusMsg.Text
    End Function

    ''' <summary>
    ''' Reads a private instance field by name, so the exit test can check what the form released.
    ''' </summary>
    Private Function Field(name As String) As Object
        Return GetType(frmMain).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(mForm)
    End Function

    ''' <summary> Hands the next modal dialog to answer, from a timer that runs inside its loop. </summary>
    Private Sub WhenDialog(answer As Action(Of Form))
        ' ShowDialog runs its own message loop, which still raises WinForms timer ticks, so the
        ' timer reaches the modal dialog while the click that opened it has not returned; it is
        ' disposed on first find, so answer runs once.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' The last modal form in OpenForms is taken as the newest
                                   ' dialog; ticks before any dialog opens do nothing.
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal)
                                   If dialog Is Nothing Then Return
                                   timer.Dispose()
                                   answer(dialog)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Fills the dialog's first TextBox and clicks its AcceptButton; a dialog lacking either makes
    ''' this throw.
    ''' </summary>
    Private Shared Sub Type(dialog As Form, text As String)
        dialog.Controls.OfType(Of TextBox)().First().Text = text
        dialog.AcceptButton.PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Skipped when Exit has already disposed the form.
        If mForm IsNot Nothing AndAlso Not mForm.IsDisposed Then mForm.Close()
    End Sub

    <Fact>
    Public Sub MainWindowButtonOpensTheStationForm()
        Initialization_Station.App.Configuration.DefaultPrinterName = ""
        Dim station As Form = Nothing
        Using main As New Form_BigButtons_NoImage()
            main.Show()
            ' Registered before the click, because the station form opens modally and the click
            ' returns only after the dialog closes.
            WhenDialog(Sub(dialog)
                           station = dialog
                           dialog.Close()
                       End Sub)
            main.btnStation.PerformClick()
        End Using
        Assert.IsType(Of frmMain)(station)
        Assert.Equal(FormBorderStyle.None, station.FormBorderStyle)
        ' Closing the modal station form must also dispose it.
        Assert.True(station.IsDisposed)
    End Sub

    <Fact>
    Public Sub LogOnShowsTheStationAndTheBarcodeTab()
        Open(BlankTag)
        ' The reader label must name the serial taken from the field file.
        Assert.Contains("M5E0001", mForm.lblReaderStatus.Text)
        LogOn()
        Assert.Equal("Door Line 1", mForm.lblStation.Text)
    End Sub

    <Fact>
    Public Sub UnknownStationShowsTheHostError()
        Open(BlankTag)
        ' An unknown station must leave the log-on tab showing the host's error text.
        mForm.txtStationId.Text = "9"
        mForm.btnLogOn.PerformClick()
        Assert.Equal("Station 9 is not known to the host.", mForm.lblLogOnStatusMessage.Text)
        Assert.Equal(mForm.tabStationLogOn, mForm.TabControl.SelectedTab)
    End Sub

    <Fact>
    Public Sub ScannedBarcodeShowsTheDoorRecord()
        Open()
        LogOn()
        ' The line passes through console input; WaitFor pumps messages so the form can switch
        ' tabs.
        mScanner.Send("100001")
        Assert.True(WaitFor(Function() mForm.TabControl.SelectedTab Is mForm.tabDisplayRecord))
        ' Each grid row becomes name=value, and the bar code must be the first row.
        Dim rows = mForm.dgvCartContents.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value) & "=" & CStr(r.Cells(1).Value))
        Assert.Equal("Bar_Code=100001", rows.First())
        Assert.Contains("Wood=Maple", rows)
        Assert.Equal(New OMEGA128("186A1").ToString(), mForm.tbEPCID.Text)
    End Sub

    <Fact>
    Public Sub LogOutLeavesTheStationAndIgnoresTheScanner()
        Open()
        LogOn()
        ' After log out a scanned line must be ignored: the last barcode label stays empty through
        ' a second of pumping.
        mForm.btnLogOut.PerformClick()
        Assert.Equal(mForm.tabStationLogOn, mForm.TabControl.SelectedTab)
        Assert.Equal("", mForm.lblStation.Text)
        mScanner.Send("100001")
        Assert.False(WaitFor(Function() mForm.lblLastBarcode.Text <> "", 1000))
    End Sub

    <Fact>
    Public Sub UnknownBarcodeShowsTheHostError()
        Open()
        LogOn()
        LookUp("999")
        Assert.Equal("Bar code 999 is not known to the host.", mForm.lblBarcodeStatusMessage.Text)
        Assert.Equal(mForm.tabBarcode, mForm.TabControl.SelectedTab)
    End Sub

    <Fact>
    Public Sub DoorTagIsWrittenVerifiedPostedAndTheScreenCleared()
        ' Host posts are counted in a file beside HostControl.DataFile before the test, so exactly
        ' one new line shows exactly one post.
        Dim posts As String = IO.Path.ChangeExtension(HostControl.DataFile, ".posts.txt")
        Dim postCount As Integer = If(IO.File.Exists(posts), IO.File.ReadAllLines(posts).Length, 0)
        Open(BlankTag)
        LogOn()
        LookUp("100002")
        ' The current status is the failure message, so a timed-out wait shows what the form
        ' displayed.
        Assert.True(WaitFor(Function() Status() = FormatMessages.CatlabRegistered), Status())
        Assert.Equal(Color.LimeGreen, mForm.lblTagDisplayStatusMsg.BackColor)
        ' The new tag text in the field file shows the write reached the tag.
        Assert.Contains(New OMEGA128("186A2").ToString(), IO.File.ReadAllText(mField))
        Assert.Equal(postCount + 1, IO.File.ReadAllLines(posts).Length)
        ' The success panel shows first; after WriteSuccessScreenClear_Seconds the form must
        ' return to the barcode tab, hide the panel and clear the last barcode.
        Assert.True(mForm.pnlPostSuccess.Visible)
        Assert.True(WaitFor(Function() mForm.TabControl.SelectedTab Is mForm.tabBarcode))
        Assert.False(mForm.pnlPostSuccess.Visible)
        Assert.Equal("", mForm.lblLastBarcode.Text)
    End Sub

    <Fact>
    Public Sub EmptyFieldTimesOutAndRetryWritesAgain()
        Open()
        LogOn()
        LookUp("100001")
        ' With no tags the write times out after the configured 1.5 seconds, and Retry must then
        ' be enabled.
        Assert.True(WaitFor(Function() Status() = FormatMessages.TimeOut), Status())
        Assert.True(mForm.btnRetryWrite.Enabled)
        ' Putting a blank tag in the field before Retry lets the second attempt succeed.
        IO.File.WriteAllLines(mField, {BlankTag})
        mForm.btnRetryWrite.PerformClick()
        Assert.True(WaitFor(Function() Status() = FormatMessages.CatlabRegistered), Status())
    End Sub

    <Fact>
    Public Sub StopEndsTheWriteBeforeItsTimeout()
        Open()
        LogOn()
        LookUp("100001")
        mForm.btnStopScan.PerformClick()
        ' Three seconds is twice the write timeout, so no timeout message shows that Stop ended
        ' the write.
        Assert.False(WaitFor(Function() Status() = FormatMessages.TimeOut, 3000))
    End Sub

    <Fact>
    Public Sub TwoTagsShowTheReaderError()
        Open(BlankTag, SecondTag)
        LogOn()
        LookUp("100001")
        ' Two tags must give a red message that starts with the reader's error, and Retry stays
        ' enabled.
        Assert.True(WaitFor(Function() Status().StartsWith("More than one tag")), Status())
        Assert.Equal(Color.Red, mForm.lblTagDisplayStatusMsg.BackColor)
        Assert.True(mForm.btnRetryWrite.Enabled)
    End Sub

    <Fact>
    Public Sub OptionsWithWrongPasswordChangeNothing()
        Open(BlankTag)
        Dim errorBox As String = Nothing
        ' Dialogs nest: the outer handler answers the password dialog wrongly, and the inner one
        ' catches the error box that follows, takes its Text and closes it.
        WhenDialog(Sub(password)
                       WhenDialog(Sub(box)
                                      errorBox = box.Text
                                      box.Close()
                                  End Sub)
                       Type(password, "wrong")
                   End Sub)
        mForm.mnuOptions.PerformClick()
        Assert.Equal(GetLanguageString(3970), errorBox)
        ' The reader path is unchanged, so no settings were saved.
        Assert.Equal(mField, Initialization_Station.App.Configuration.DefaultPrinterName)
    End Sub

    <Fact>
    Public Sub OptionsSaveTheReaderSettingAndReconnect()
        Open(BlankTag)
        Dim newField As String = FieldFile(BlankTag)
        ' The right code opens the settings dialog, whose first text box takes the new field path.
        WhenDialog(Sub(password)
                       WhenDialog(Sub(setting) Type(setting, newField))
                       Type(password, "secret")
                   End Sub)
        mForm.mnuOptions.PerformClick()
        ' The path must be in the configuration and the settings file, and the reader must
        ' reconnect to it with a SpringGreen label.
        Assert.Equal(newField, Initialization_Station.App.Configuration.DefaultPrinterName)
        Assert.Contains(newField, IO.File.ReadAllText(Path.Combine(Global.App.Holders.DailyRecordExporter.GetDataFolderPath(), "Initialization_Station.config")))
        Assert.True(WaitFor(Function() mForm.lblReaderStatus.Text.Contains(newField) AndAlso mForm.lblReaderStatus.BackColor = Color.SpringGreen))
    End Sub

    <Fact>
    Public Sub ExitReleasesReaderHostAndScanner()
        Open(BlankTag)
        ' Taken before exit, because exit is expected to clear the field.
        Dim reader As M5eControl = CType(Field("_rfidReader"), M5eControl)
        mForm.mnuExit.PerformClick()
        Assert.True(mForm.IsDisposed)
        Assert.False(reader.IsConnected)
        Assert.Null(Field("_rfidReader"))
        Assert.Null(Field("_hostControl"))
        ' Exit must leave no scanners attached to the barcode engine.
        Assert.Equal(0, CType(Field("_barcodeEngine"), NorthernApex.Zebra.BarcodeEngine.BarcodeEngine).ScannerCount)
    End Sub
End Class
