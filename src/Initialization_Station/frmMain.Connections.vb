' Sets up and tears down the station's RFID reader, barcode scanners and host server connection,
' and prepares the entry form when it loads. OnLoad refreshes the status labels, sets a
' required-field rule on the work order box, runs printer setup, then creates the scanner engine
' and the RFID reader. The reader uses _connectionSetting as its COM port, and ConnectHost reads
' the reader's Id, so the reader must exist before the host is connected. Each init method
' attaches event handlers that its matching release method removes. The host methods let
' exceptions pass to the caller; the other methods catch and log them.
Imports NorthernApex.Logger
Imports Westwind.Utilities
Imports NorthernApex.CabineTRACK.Omega
Imports NorthernApex.Zebra.BarcodeEngine
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.CabineTRACK.Omega.DataModels
Imports System.Threading

Imports NorthernApex.Windows.Forms.FormValidator
Imports NorthernApex.WinUI

Namespace Initialization_Station
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Form Events"

    Protected Overrides Sub OnLoad(e As EventArgs)

        MyBase.OnLoad(e)
        WinUI.AddTitleBarToForm(Me)

        ' All load steps share one Try, so an exception in any step skips every step after it,
        ' including scanner and reader setup.
        Try

            'update version info
            lblVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)

            ' These status refreshes run before this method creates the scanner engine or the
            ' reader.
            UpdateReaderStatus()
            UpdateBarcodeStatus()
            UpdateHostStatus()

            lblStatus.Text = ""
            lblInstructions.Text = "Scan an RFID label to begin."

            'create form validator
            _formValidator = New NorthernApex.Windows.Forms.FormValidator()
            AddHandler _formValidator.ControlValidated, AddressOf OnControlValidated

            'attach events for form validator
            _formValidator.AttachEvents(pnlEntry, 0, 0, 0, True, True)

            'setup form validator
            _formValidator.AddControlRule(txtWorkOrder, "", "A work order is required.", True)
            btnStart.Enabled = False

            'invoke printer setup form for initial config read
            PrinterSetup(_connectionSetting)
            ' If _connectionSetting is non-blank after printer setup, it is saved as the default
            ' printer name and written to the configuration.
            If Not String.IsNullOrWhiteSpace(_connectionSetting) Then
                App.Configuration.DefaultPrinterName = _connectionSetting
                App.Configuration.Write()
            End If

            'Update label dimensions
            nudLabelDimensions.Value = CInt(App.Configuration.LabelSize * 1000)

            ' The scanners are opened before the reader, and both come after the configuration
            ' write above.
            InitBarcodeScanner()
            InitRfidReader()

        Catch ex As Exception
            Logger.LogEvent(LogLevel.Exception, "{0}.{1} - Exception occurred: {2}", Me.Name, "OnLoad", ex.Message)
        End Try

    End Sub

#End Region

    Private Sub InitRfidReader()

        Try
            ' A reader left from an earlier call is disconnected and dropped, and the code pauses
            ' half a second before it creates the replacement.
            If _rfidReader IsNot Nothing Then

                With _rfidReader
                    If .IsConnected Then
                        .Disconnect()
                    End If
                End With

                Thread.Sleep(500)
                _rfidReader = Nothing
            End If

            _rfidReader = New M5eControl()

            With _rfidReader
                'Add control event handlers
                AddHandler .ConnectionStatusChanged, AddressOf OnRfidConnectionChanged
                AddHandler .RFIDProcessTimeout, AddressOf OnRfidProcessTimeout
                AddHandler .TagWriteResponse, AddressOf OnTagWriteResponse

                'Connect if a connection setting is known
                If Not String.IsNullOrWhiteSpace(_connectionSetting) Then
                    .ComPort = _connectionSetting
                    .Baud = App.Configuration.RFIDReaderBaud
                    .TxPower = App.Configuration.TxPower_dBm
                    .Antenna = Antennas.Antenna1

                    .Connect()
                End If
            End With
        Catch ex As Exception
            Logger.LogEvent(LogLevel.Exception, "{0}.{1} - Exception occurred: {2}", Me.Name, "InitRfidReader", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Handlers are removed before the disconnect, so connection events raised while disconnecting
    ''' do not reach the form. If Disconnect throws, the field keeps the old reader because the
    ''' assignment is skipped.
    ''' </summary>
    Private Sub DisposeRfidReader()
        Try
            If _rfidReader IsNot Nothing Then

                With _rfidReader

                    'remove event handlers
                    RemoveHandler .ConnectionStatusChanged, AddressOf OnRfidConnectionChanged
                    RemoveHandler .RFIDProcessTimeout, AddressOf OnRfidProcessTimeout
                    RemoveHandler .TagWriteResponse, AddressOf OnTagWriteResponse

                    'disconnect
                    .Disconnect(1000)
                End With

            End If

            'dispose of control
            _rfidReader = Nothing
        Catch ex As Exception
            Logger.LogEvent(LogLevel.Exception, "{0}.{1} - Exception occurred: {2}", Me.Name, "DisposeRfidReader", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The first call builds, initializes and connects the host control. Later calls only
    ''' re-authenticate against the configured primary and secondary hosts. _rfidReader must already
    ''' be set, because its Id is read here.
    ''' </summary>
    Private Sub ConnectHost()

        If _hostControl Is Nothing Then

            _hostControl = New HostControl(App.Configuration.HostServerIPAdrs, App.Configuration.SecondaryWebHost, _rfidReader.Id)

            With _hostControl
                'add events
                AddHandler .ConnectionStatusChanged, AddressOf OnHostConnectionChanged
                AddHandler .AuthenticationChanged, AddressOf OnAuthenticationReplied

                'initialize and connect
                .Initialize(App.Configuration.UseCloud, App.Configuration.UseEncryption, App.Configuration.UseWebServiceEDI)
                .Connect()
            End With

            Return
        End If

        _hostControl.Authenticate(App.Configuration.HostServerIPAdrs, App.Configuration.SecondaryWebHost)

    End Sub

    Private Sub DisconnectHost()

        If _hostControl IsNot Nothing Then

            With _hostControl
                ' Here the disconnect comes before the handlers are removed, so events it raises
                ' still reach the form. The field is cleared in every case, so the next
                ' ConnectHost builds a new control.
                .Disconnect(1000)

                RemoveHandler .ConnectionStatusChanged, AddressOf OnHostConnectionChanged
                RemoveHandler .AuthenticationChanged, AddressOf OnAuthenticationReplied
            End With

        End If
        _hostControl = Nothing

    End Sub


#Region "BarcodeEngineControl Implementation"

    Private Sub InitBarcodeScanner()

        Try
            _barcodeEngine = New BarcodeEngine()

            With _barcodeEngine
                .Initialize()

                AddHandler .ScannerConnectionChange, AddressOf OnScannerConnectionChanged
                AddHandler .BarcodeRead, AddressOf OnBarcodeRead

                If .Scanners.Count > 0 Then

                    ' _scannerId is overwritten on each pass, so it ends up holding the last
                    ' scanner's name.
                    For Each device As scanner In .Scanners

                        ' The device's name is its scanner id.
                        _scannerId = CStr(device.Name)

                        ' The name comparison ignores case. Other models are opened in USB
                        ' keyboard host mode, while the Stinger II is opened by its numeric id. If
                        ' that name is not numeric, CInt throws and the remaining scanners are not
                        ' opened.
                        If String.Compare(device.ScannerName, _
                                          NorthernApex.CabineTRACK.Omega.SupportedHardware.SymbolStingerII, _
                                          True) <> 0 Then
                            .OpenDevice(device.Name, USBHostMode.USBKeyboardHostMode, True, True)

                        Else
                            .Open(CInt(_scannerId))
                        End If
                    Next

                    ' The status is refreshed here only when at least one scanner was found.
                    UpdateBarcodeStatus()

                End If 'End Scanners.Count > 0

            End With 'End WITH: _barcodeEngine
        Catch ex As Exception
            Logger.LogEvent(LogLevel.Exception, "{0}.{1} - Exception occurred: {2}", Me.Name, "InitBarcodeScanner", ex.Message)
        End Try

    End Sub

    Private Sub ReleaseBarcodeScanner()

        ' There is no null check, so if the engine was never created, the resulting exception is
        ' caught and logged.
        Try
            'Close engine
            With _barcodeEngine
                RemoveHandler .ScannerConnectionChange, AddressOf OnScannerConnectionChanged
                RemoveHandler .BarcodeRead, AddressOf OnBarcodeRead

                .Close()
            End With
        Catch ex As Exception
            Logger.LogEvent(LogLevel.Exception, "{0}.{1} - Exception occurred: {2}", Me.Name, "ReleaseBarcodeScanner", ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
