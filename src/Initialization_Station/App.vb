' Holds the station's settings (host server, RFID reader power, timing and baud, screen-clear
' delay, label size, printer name and feature flags) and loads them from a config file in the data
' folder. AppConfig gives every property a default in its constructor. OnCreateDefaultProvider
' then supplies the file-based provider that reads over those defaults. App keeps one shared
' AppConfig and initializes it once, so callers read settings through App.Configuration.
Namespace Initialization_Station
Public Class AppConfig
    Inherits Westwind.Utilities.Configuration.AppConfiguration

    Private Const DefaultSectionName As String = "DoorInitializer"
    Private Const DefaultObjectExampleValue As Boolean = False

    Private Const DefaultHostServerIP As String = "172.16.31.64"
    Private Const DefaultHostServerPort As Integer = 14220
    Private Const DefaultInstalledResourceCode As String = "please"

    Private Const DefaultRFIDTargetSerialNumber As String = ""

    Private Const DefaultRFIDTxPower_dBm As Double = 18.0
    Private Const DefaultRFIDUseMultiAntennaMode As Boolean = False

    Private Const DefaultRFIDWriteTimeout_Sec As Double = 5.0

    Private Const DefaultWriteSuccessScreenClear_Seconds As Double = 3.5

    Private Const DefaultRFIDReaderBaud As Integer = 115200
    Private Const DefaultLabelSize As Double = 4.0

    ''' <summary>
    ''' Defaults are applied first, so any property missing from the config file keeps its constant
    ''' value after loading.
    ''' </summary>
    Public Sub New()
        SetDefaults()
    End Sub

    Public Property VerboseLoggingEnabled As Boolean

    Public Property RFIDSerialNumber As String

    Public Property HostServerIPAdrs As String

    Public Property HostServerPort As Integer

    Public Property TxPower_dBm As Double

    Public Property UseMultiAntenna As Boolean

    Public Property InstalledResourceCode As String

    Public Property RFIDWriteTimeout_Seconds As Double

    Public Property WriteSuccessScreenClear_Seconds As Double

    Public Property SecondaryWebHost As String

    Public Property UseCloud As Boolean

    Public Property UseEncryption As Boolean

    Public Property UseWebServiceEDI As Boolean

    Public Property RFIDReaderBaud As Integer

    ''' <summary> The reader's connection setting (its port). </summary>
    Public Property DefaultPrinterName As String

    Public Property LabelSize As Double

    ''' <summary>
    ''' Assigns each of the class's properties. This can also be called later to reset the settings
    ''' before saving or reloading.
    ''' </summary>
    Public Sub SetDefaults()
        VerboseLoggingEnabled = False
        [RFIDSerialNumber] = DefaultRFIDTargetSerialNumber
        [HostServerIPAdrs] = DefaultHostServerIP
        [HostServerPort] = DefaultHostServerPort
        [InstalledResourceCode] = "" 'this has no default
        [TxPower_dBm] = DefaultRFIDTxPower_dBm
        [UseMultiAntenna] = DefaultRFIDUseMultiAntennaMode
        [RFIDWriteTimeout_Seconds] = DefaultRFIDWriteTimeout_Sec
        WriteSuccessScreenClear_Seconds = DefaultWriteSuccessScreenClear_Seconds
        [SecondaryWebHost] = ""
        [UseCloud] = False
        [UseEncryption] = False
        [UseWebServiceEDI] = False
        [RFIDReaderBaud] = DefaultRFIDReaderBaud
        [DefaultPrinterName] = ""
        [LabelSize] = DefaultLabelSize
    End Sub

    ''' <summary>
    ''' Token override - returns the Default Configuration provider 
    ''' </summary>
    ''' <param name="sectionName"></param>
    ''' <param name="configData"></param>
    ''' <returns></returns>
    Protected Overrides Function OnCreateDefaultProvider(ByVal sectionName As String, ByVal configData As Object) As Westwind.Utilities.Configuration.IConfigurationProvider
        ' The type argument ties the provider to this class, so it maps the file's values onto
        ' AppConfig's public properties.
        Dim provider = New Westwind.Utilities.Configuration.ConfigurationFileConfigurationProvider(Of AppConfig)()
        ' Creates the data folder before the config file path points into it, so a first save on a
        ' new machine has a place to write.
        If Not IO.Directory.Exists(Global.App.Holders.DailyRecordExporter.GetDataFolderPath()) Then
            IO.Directory.CreateDirectory(Global.App.Holders.DailyRecordExporter.GetDataFolderPath())
        End If

        provider.ConfigurationSection = sectionName
        ' Puts the config file in the same data folder that DailyRecordExporter reports.
        provider.ConfigurationFile = IO.Path.Combine(Global.App.Holders.DailyRecordExporter.GetDataFolderPath(), "Initialization_Station.config")
        provider.PropertiesToEncrypt =
            ""
        provider.EncryptionKey =
            ""

        Return provider
    End Function
End Class


Public Class App
    ''' <summary>
    ''' Field initializers run before the shared constructor, so the defaults are already set when
    ''' Initialize runs.
    ''' </summary>
    Public Shared Configuration As AppConfig = New AppConfig

    ''' <summary>
    ''' Runs once, on first use of App; passing Nothing for the provider makes the base class fall
    ''' back to OnCreateDefaultProvider.
    ''' </summary>
    Shared Sub New()
        Configuration.Initialize(Nothing, Nothing, Nothing)
    End Sub

End Class
End Namespace
