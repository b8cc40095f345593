' Stand-in for the barcode scanner SDK (a device): one scanner, id 1, in keyboard host mode until it
' is set to SNAPI. Each line of standard input is a barcode, raised while the scanner is enabled.
Namespace NorthernApex.Zebra.BarcodeEngine
Public Enum USBHostMode
    USBKeyboardHostMode
    SNAPI
End Enum

Public Class scanner
    Public Name As String = "1"
    Public ScannerID As Integer = 1
    Public ScannerName As String = "Standard input"
    Public ModelNumber As String = "STDIN"
    Public SerialNumber As String = "0001"
    Public HostMode As String = "USB-HIDKB"
End Class

Public Class BarcodeEngine
    Public Delegate Sub BarcodeReadDelegate(sender As scanner, scanned_data As String)
    Public Delegate Sub ScannerConnectionChangeDelegate(sender As scanner, bConnected As Boolean)

    Public Event BarcodeRead As BarcodeReadDelegate
    Public Event ScannerConnectionChange As ScannerConnectionChangeDelegate

    Private mOpen As Boolean

    Public ReadOnly Property Scanners As New List(Of scanner)
    Public Property ScannerEnabled As Boolean

    Public ReadOnly Property ScannerCount As Integer
        Get
            Return Scanners.Count
        End Get
    End Property

    Public Sub Initialize()
        Scanners.Clear()
        Scanners.Add(New scanner())
    End Sub

    Public Sub OpenDevice(name As String, mode As USBHostMode, persist As Boolean, reset As Boolean)
        Open(CInt(name))
    End Sub

    ''' <summary> Starts reading standard input and reports the scanner connected. </summary>
    Public Sub Open(scannerId As Integer)
        mOpen = True
        Dim input As IO.TextReader = Console.In
        Dim reader As New System.Threading.Thread(Sub() ReadLines(input)) With {.IsBackground = True, .Name = "Barcode scanner"}
        reader.Start()
        RaiseEvent ScannerConnectionChange(Scanners(scannerId - 1), True)
    End Sub

    Private Sub ReadLines(input As IO.TextReader)
        Dim line As String = input.ReadLine()
        While line IsNot Nothing AndAlso mOpen
            If ScannerEnabled AndAlso line.Trim().Length > 0 Then RaiseEvent BarcodeRead(Scanners(0), line.Trim())
            line = input.ReadLine()
        End While
    End Sub

    Public Sub SetHostMode(scannerId As Integer, mode As USBHostMode, persist As Boolean, reset As Boolean)
        Scanners(scannerId - 1).HostMode = If(mode = USBHostMode.SNAPI, "USB-SNAPI", "USB-HIDKB")
    End Sub

    Public Sub EnableScanner(scannerId As Integer)
        ScannerEnabled = True
    End Sub

    Public Sub Close()
        mOpen = False
        ScannerEnabled = False
        Scanners.Clear()
    End Sub
End Class
End Namespace
