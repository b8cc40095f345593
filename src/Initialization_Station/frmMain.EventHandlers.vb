' Event handlers for a form that ties an OMEGA host connection, an RFID reader and a barcode
' scanner to its labels, tabs and buttons. Each handler first checks InvokeRequired and, when
' called off the UI thread, re-posts itself with BeginInvoke. A connected RFID reader starts the
' host connection. A host authentication reply can fill in the station number and call
' OnStationSelected, which looks up the station, enables the scanner and opens the barcode tab. On
' disposal the reader, host and scanner are released.
Imports NorthernApex
Imports NorthernApex.Logger
Imports NorthernApex.CabineTRACK.Omega
Imports NorthernApex.Zebra.BarcodeEngine
Imports NorthernApex.RFID.ThingMagic

Namespace Initialization_Station
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "CabineTRACK.Omega.HostControl"
    Private Sub OnHostConnectionChanged(sender As Object, bConnected As Boolean)
        ' BeginInvoke queues this same handler on the UI thread and returns at once, so Exit Sub
        ' keeps the rest of the body from touching controls on the calling thread.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New HostControl.ConnectionStatusChangedDelegate(AddressOf OnHostConnectionChanged), sender, bConnected)
            Exit Sub
        End If

        ' When the host drops, the station name is cleared and the user is sent back to the log-on
        ' tab.
        If Not bConnected Then
            lblStation.Text = ""
            lblLogOnStatusMessage.Text = "Not connected to OMEGA."
            TabControl.SelectedTab = tabStationLogOn
        Else
            lblLogOnStatusMessage.Text = ""
        End If

        UpdateHostStatus()
    End Sub
    Private Sub OnAuthenticationReplied(sender As Object, auth As AuthenticationReply)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New HostControl.AuthenticationChangedDelegate(AddressOf OnAuthenticationReplied), sender, auth)
            Exit Sub
        End If

        ' An error reply resets _antennaPort to 0 and shows the host's message, but the
        ' reassignment check below still runs.
        If auth.HasError Then
            _antennaPort = 0
            lblLogOnStatusMessage.Text = auth.ErrMsg
        Else
            txtStationId.Text = CStr(auth.AssignedStationNumber)
        End If

        ' With reassignment allowed and a station number of 1 or more (for example 3),
        ' txtStationId becomes "3" and the station is selected directly. Otherwise, for example
        ' with 0 or with reassignment off, the label falls through to "Wrong Station".
        If Not (auth.AssignedStationNumber < 1) And _allowReassignment Then
            txtStationId.Text = CStr(auth.AssignedStationNumber)
            OnStationSelected(Nothing, Nothing)
            Exit Sub
        End If

        lblStation.Text = "Wrong Station"
    End Sub
#End Region

#Region "RFID Reader"
    Private Sub OnRfidConnectionChanged(connected As Boolean)
        Try
            If InvokeRequired Then
                ' Execute the same method, but this time on the GUI thread
                Me.BeginInvoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf OnRfidConnectionChanged), connected)
            Else
                UpdateReaderStatus()

                ' The host is connected only after the reader reports it is connected, so host
                ' log-on waits on the reader.
                If connected Then
                    ConnectHost()
                End If
            End If

        Catch ex As Exception
            ' Any failure while updating reader state is logged and the application exits through
            ' AppSettings.WaitAndExit.
            Logger.Log(LogLevel.Error, "{0}.{1} -'{2}'", Me.Name, "OnRfidConnectionChanged", ex.Message)
            AppSettings.WaitAndExit()
        End Try
    End Sub
    Private Sub OnTagWriteResponse(sender As Object, rec As TagRecord)
        If InvokeRequired Then
            Me.BeginInvoke(New M5eControl.TagWriteResponseDelegate(AddressOf OnTagWriteResponse), sender, rec)
            Exit Sub
        End If

        ' Only a registered tag moves on to HandleTagRecord. A read error shows the reader's
        ' LastError and enables the retry button.
        Select Case TagRecord.GetTagStatus(rec)
            Case TagRecord.TagStatus.Empty
                SetLabelStyle(lblTagDisplayStatusMsg, FormatMessages.ProgramBegin, Color.Black, Color.Yellow)

            Case TagRecord.TagStatus.CatlabUsed
                SetLabelStyle(lblTagDisplayStatusMsg, FormatMessages.CatlabUsed, Color.Black, Color.Yellow)

            Case TagRecord.TagStatus.CatlabBlank
                SetLabelStyle(lblTagDisplayStatusMsg, FormatMessages.CatlabBlank, Color.Black, Color.Yellow)

            Case TagRecord.TagStatus.CatlabRegistered
                SetLabelStyle(lblTagDisplayStatusMsg, FormatMessages.CatlabRegistered, Color.Black, Color.LimeGreen)
                HandleTagRecord(rec)

            Case TagRecord.TagStatus.ReadError
                SetLabelStyle(lblTagDisplayStatusMsg, rec.LastError, Color.White, Color.Red)
                btnRetryWrite.Enabled = True

            Case TagRecord.TagStatus.ForeignTag

        End Select
    End Sub
    Private Sub OnRfidProcessTimeout(sender As M5eControl)
        If InvokeRequired Then
            Me.BeginInvoke(New M5eControl.RFIDProcessTimeoutDelegate(AddressOf OnRfidProcessTimeout), sender)
            Exit Sub
        End If

        ' A timeout marks the reader inactive and enables the retry button, so the user can retry
        ' the write.
        _rfidReader.IsActive = False
        SetLabelStyle(lblTagDisplayStatusMsg, FormatMessages.TimeOut, Color.White, Color.Red)
        btnRetryWrite.Enabled = True

    End Sub
#End Region

    Private Sub OnBarcodeRead(ByVal sender As scanner, ByVal scanned_data As String)
        If InvokeRequired Then
            Me.BeginInvoke(New BarcodeEngine.BarcodeReadDelegate(AddressOf OnBarcodeRead), sender, scanned_data)
            Exit Sub
        End If

        HandleTagRead(scanned_data)
    End Sub

    Private Sub OnScannerConnectionChanged(sender As scanner, bConnected As Boolean)
        If InvokeRequired Then
            Me.BeginInvoke(New BarcodeEngine.ScannerConnectionChangeDelegate(AddressOf OnScannerConnectionChanged), sender, bConnected)
            Exit Sub
        End If

        ' The scanner ID is cached as a string and converted back with CInt for SetHostMode and
        ' EnableScanner.
        _scannerId = CStr(sender.ScannerID)

        ' The scanner is switched to USB SNAPI host mode whenever it reports any other mode.
        If sender.HostMode <> "USB-SNAPI" Then
            _barcodeEngine.SetHostMode(CInt(_scannerId), USBHostMode.SNAPI, True, True)
        End If

        UpdateBarcodeStatus()

        Logger.Log(LogLevel.Debug, "{0}.{1}-{2}, connected: {3}", sender.ScannerID, sender.ModelNumber, _
            sender.SerialNumber, _
            IIf(bConnected, "Yes", "No"))
    End Sub

    Private Sub OnStationSelected(sender As Object, e As EventArgs)
        ' CInt throws if the text is not numeric. _antennaPort takes the station number before the
        ' lookup, so it changes even if the lookup fails.
        Dim stationNumber As Integer = CInt(txtStationId.Text)
        Dim station As Station = Nothing
        _antennaPort = stationNumber

        ' On failure the station's own ErrMsg is shown if a station object came back, otherwise
        ' the host's ErrMsg.
        If _hostControl.GetStation(stationNumber, station) Then
            lblStation.Text = station.Name
            Global.App.Holders.DailyRecordExporter.ExportStationFields(station)
            lblLogOnStatusMessage.Text = ""
            txtBarcode.Text = ""
            _barcodeEngine.EnableScanner(CInt(_scannerId))
            tbSerialNumber.Text = ""
            TabControl.SelectedTab = tabBarcode
            Exit Sub
        End If

        lblStation.Text = ""
        If station IsNot Nothing Then
            lblLogOnStatusMessage.Text = station.ErrMsg
            Exit Sub
        End If

        lblLogOnStatusMessage.Text = _hostControl.ErrMsg
    End Sub

    Private Sub OnStationListRefresh(sender As Object, e As EventArgs)
        ' A station list refresh only brings this form to the front.
        Me.Activate()
    End Sub

    Private Sub OnFormDisposing(sender As Object, e As EventArgs)
        ' The RFID reader is disposed only if it exists and is still connected.
        If _rfidReader IsNot Nothing Then
            If _rfidReader.IsConnected Then
                DisposeRfidReader()
            End If
        End If

        ' Releasing the host and the scanner unhooks their events, so they stop calling into the
        ' disposed form.
        DisconnectHost()
        ReleaseBarcodeScanner()
    End Sub
End Class
End Namespace
