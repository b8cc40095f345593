''' <summary>
''' Checks the AppConfig defaults the station form needs, then a round trip: Initialize with three
''' Nothing arguments, set the reader path in DefaultPrinterName and a write timeout, and Write. The
''' path must then appear in Initialization_Station.config in the exporter's data folder, and a new
''' AppConfig must read back both values.
''' </summary>
Public Class SettingsTests
    <Fact>
    Public Sub DefaultsFitTheStationForm()
        Dim config As New AppConfig()
        Assert.Equal(14220, config.HostServerPort)
        Assert.Equal(115200, config.RFIDReaderBaud)
        Assert.Equal("", config.DefaultPrinterName)
        Assert.InRange(CInt(config.LabelSize * 1000), 0, 10000)
    End Sub

    <Fact>
    Public Sub WrittenValueIsReadBackFromTheSettingsFileInTheDataFolder()
        Dim config As New AppConfig()
        config.Initialize(Nothing, Nothing, Nothing)
        config.DefaultPrinterName = "/tmp/reader.field"
        config.RFIDWriteTimeout_Seconds = 7.5
        config.Write()

        Dim file As String = Path.Combine(Global.App.Holders.DailyRecordExporter.GetDataFolderPath(), "Initialization_Station.config")
        Assert.Contains("/tmp/reader.field", IO.File.ReadAllText(file))
        Dim reread As New AppConfig()
        reread.Initialize(Nothing, Nothing, Nothing)
        Assert.Equal("/tmp/reader.field", reread.DefaultPrinterName)
        Assert.Equal(7.5, reread.RFIDWriteTimeout_Seconds)
    End Sub
End Class
