Public Class SettingsTests
    <Fact>
    Public Sub DefaultsFitTheStationForm()
        Dim config As New AppConfig()
        Assert.Equal(14220, config.HostServerPort)
        Assert.Equal(115200, config.RFIDReaderBaud)
        Assert.InRange(CInt(config.LabelSize * 1000), 0, 10000)
    End Sub
End Class
