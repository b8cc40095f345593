' Handles the status side of the main form: tag reads become observations posted to the host, and
' reader, host and barcode labels are painted green on black-text when responding, red with white
' text when not. Each status update first checks whether its component is Nothing and, if so,
' shows it as not responding. A password dialog check and the load-time reset of the display
' complete the form's status handling.
Imports NorthernApex
Imports NorthernApex.CabineTRACK
Imports NorthernApex.RFID.ThingMagic
Namespace Initialization_Station
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Each tag record becomes one Read observation stamped with the current time and the form's
    ''' antenna port, with both numeric fields zero, and is posted to the host at once.
    ''' </summary>
    Private Sub HandleTagRecord(ByVal tagRecord As TagRecord)

        Dim obs = New Omega.TagObservation(DateTime.Now,
                                           tagRecord.TagTID,
                                           _antennaPort,
                                           tagRecord.LastSeen,
                                           0,
                                           0,
                                           Omega.TagObservation.ObservationType.Read)

        'execute the send routine
        If _hostControl.PostTags(obs) Then
            ' A successful post shows the success panel and starts tmrFlashCount. A failure hides
            ' the panel so an earlier success isn't left showing, and puts the host's last error
            ' message in the status label, red on white.
            pnlPostSuccess.Visible = True
            tmrFlashCount.Start()
        Else
            pnlPostSuccess.Visible = False
            SetLabelStyle(lblStatus, _hostControl.LastErrorMessage, Color.Red, Color.White)
        End If
    End Sub

    Private Sub UpdateReaderStatus()
        Dim isResponding = False
        Dim deviceName = GetLanguageString(3576)
        ' With no reader, the label shows a fixed fallback string instead of a COM port.
        If (Not _rfidReader Is Nothing) Then
            isResponding = IsReaderResponding()
            deviceName = _rfidReader.ComPort
        End If
        lblReaderStatus.Text = StringManager.Instance.getLanguageString(3583, deviceName)
        lblReaderStatus.BackColor = If(isResponding, Color.SpringGreen, Color.Red)
        lblReaderStatus.ForeColor = If(isResponding, Color.Black, Color.White)
    End Sub

    Private Sub UpdateHostStatus()
        Dim isResponding = False
        If (Not _hostControl Is Nothing) Then
            isResponding = _hostControl.IsResponding
            ' The error text is only rewritten when the last post Failed or was Rejected;
            ' otherwise the previous message stays. With no host control the panel is left as it
            ' was.
            If Not isResponding Then
                pnlHostError.Visible = True
                If _hostControl.LastPostResult = Omega.PostResult.Failed Or _hostControl.LastPostResult = Omega.PostResult.Rejected Then
                    lblHostError.Text = GetLanguageString(3753) & String.Format(GetLanguageString(3806), _hostControl.LastErrorMessage)
                End If
            Else
                pnlHostError.Visible = False
            End If
        End If
        Dim status = String.Format(GetLanguageString(3859), If(isResponding, GetLanguageString(3895), GetLanguageString(3878)))
        lblCoreStatus.Text = status
        lblCoreStatus.BackColor = If(isResponding, Color.SpringGreen, Color.Red)
        lblCoreStatus.ForeColor = If(isResponding, Color.Black, Color.White)
    End Sub

    Private Sub UpdateBarcodeStatus()
        Dim isResponding = False
        If (Not _barcodeEngine Is Nothing) Then
            ' Zero scanners counts as not responding.
            isResponding = _barcodeEngine.ScannerCount > 0
        End If

        Dim status = StringManager.Instance.getLanguageString(3589, If(isResponding, GetLanguageString(3895), GetLanguageString(3878)))
        lblBarcodeStatus.Text = status
        lblBarcodeStatus.BackColor = If(isResponding, Color.SpringGreen, Color.Red)
        lblBarcodeStatus.ForeColor = If(isResponding, Color.Black, Color.White)
    End Sub

    Private Function ValidatePassword(ByVal configPassword As String) As Boolean
        Using frm As New frmEnterPassword
            If frm.ShowDialog() = DialogResult.OK Then
                ' The comparison is case-sensitive. Cancelling the dialog returns False without
                ' the error box, and Using disposes the dialog on every path.
                If String.Compare(frm.PasswordText, configPassword, False) = 0 Then
                    Return True
                End If
                MessageBox.Show(GetLanguageString(3935), GetLanguageString(3970), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Using
        Return False
    End Function

    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs)
        pnlPostSuccess.Visible = False
        SetLabelStyle(lblStatus, "", Color.SpringGreen, Color.DarkGreen)
        SetText(tbEPCID, "")
        ' The scanner is enabled only while no scanner id is held. A stored id keeps it disabled
        ' until that value is cleared.
        _barcodeEngine.ScannerEnabled = String.IsNullOrEmpty(_scannerId)
        lblLastBarcode.Text = ""
        TabControl.SelectedTab = tabBarcode
    End Sub

End Class
End Namespace
