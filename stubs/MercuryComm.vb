' Stand-in for the RFID reader module and its driver (a device). A port name that is an existing
' file is a reader whose field holds that file's tags, one a line "TIDHEX EPCHEX" (lines starting
' with # are comments); the reader's serial number is the file's name without extension. Reads
' return the tags of the field, a write changes the selected tag's EPC and saves the file, and
' settings calls keep their values. No FTDI USB device is ever found.
Namespace NorthernApex.RFID.ThingMagic.C1G2
Public Enum MemoryBank
    EPC = 1
    TID = 2
End Enum

Public Enum Session
    S0
End Enum

Public Enum Target
    A
End Enum

Public Enum Q_Algorithm
    DynamicQ
End Enum

''' <summary> A tag as the reader reports it: TID, EPC and the data read from a bank. </summary>
Public Class RFIDTag
    Public Sub New(tid As UShort(), epc As UShort(), tagData As UShort(), antenna As Integer, rssi As SByte)
        Me.TID = tid
        Me.EPC = epc
        Me.TagData = tagData
        Me.Antenna = antenna
        Me.RSSI = rssi
    End Sub

    Public ReadOnly Property TID As UShort()
    Public ReadOnly Property EPC As UShort()
    Public ReadOnly Property TagData As UShort()
    Public ReadOnly Property Antenna As Integer
    Public ReadOnly Property RSSI As SByte

    Public ReadOnly Property EPCMemory As NorthernApex.RFID.EPCglobal.TDS.EPCMemory
        Get
            Return New NorthernApex.RFID.EPCglobal.TDS.EPCMemory(EPC)
        End Get
    End Property

    Public ReadOnly Property EPCBytes As Byte()
        Get
            Dim writer As New NorthernApex.Utility.ByteWriter()
            writer.Write(EPC)
            Return writer.ToBytes()
        End Get
    End Property

    Public ReadOnly Property TagID As String
        Get
            Return NorthernApex.Utility.ArrayEx.AsString(TID, "", "")
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return "TID=" & TagID & ",EPC=" & NorthernApex.Utility.ArrayEx.AsString(EPC, "", "")
    End Function
End Class
End Namespace

Namespace NorthernApex.RFID.ThingMagic
Public Enum Antennas
    Antenna1 = 1
End Enum

Public Enum AntennaSelection
    TAG_SEL_NONE
    TAG_SEL_STATIC_1
    TAG_SEL_STATIC_2
End Enum

Public Enum RegionCodes
    NA
End Enum

Public Enum ReaderConfigCode
    UniqueByAntenna
    UniqueByData
    RecordHighestRSSI
    TransmitPowerSave
End Enum

Public Enum ProtocolValue
    DR_COM_CMD
    Session
    SingulationAlgorithm
    InventoryTarget
    StartingQValue
End Enum

Public Enum MetaDataFlags
    All
End Enum

Public Enum SelectContents
    NONE
End Enum

Public Class ReaderInformation
    Public HardwareVersion As Integer = 1
End Class

''' <summary> A Gen2 Select: the command acts only on the tag whose EPC bytes are Data. </summary>
Public Class SelectFilter
    Public Data As Byte()

    Public Shared Function Gen2Select(contents As SelectContents, invert As Boolean, truncate As Boolean, bitPointer As Integer, bitLength As Integer, data As Byte()) As SelectFilter
        Return New SelectFilter With {.Data = data}
    End Function
End Class

Public Class MercuryComm
    ''' <summary> The reader's fault code when a read finds no tag. </summary>
    Private Const NoTagsFound As Integer = 29
    Private Const NotConnected As Integer = 1
    Private Const NoTagSelected As Integer = 2

    Private mFieldFile As String
    Private mBuffer As New List(Of C1G2.RFIDTag)
    Private ReadOnly mSettings As New Dictionary(Of String, Object)

    Public Shared Function Create() As MercuryComm
        Return New MercuryComm()
    End Function

    Public ReadOnly Property FaultCode As Integer
    Public ReadOnly Property MinimumPower_dBm As Double = 5.0
    Public ReadOnly Property MaximumPower_dBm As Double = 30.0
    Public ReadOnly Property ModuleInfo As New ReaderInformation()

    Public ReadOnly Property IsConnected As Boolean
        Get
            Return mFieldFile IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property ConnectedToReader As Boolean
        Get
            Return IsConnected AndAlso IO.File.Exists(mFieldFile)
        End Get
    End Property

    Public ReadOnly Property SerialNumber As String
        Get
            Return If(IsConnected, IO.Path.GetFileNameWithoutExtension(mFieldFile), Nothing)
        End Get
    End Property

    Public Sub Connect(port As String, Optional baudRate As Integer = 115200)
        mFieldFile = If(Not String.IsNullOrEmpty(port) AndAlso IO.File.Exists(port), IO.Path.GetFullPath(port), Nothing)
    End Sub

    Public Sub Connect(connection As NorthernApex.FTDI.FTDIUSBConnection)
        mFieldFile = Nothing
    End Sub

    Public Sub Disconnect()
        mFieldFile = Nothing
        mBuffer.Clear()
    End Sub

#Region "Settings"
    Private Function Keep(key As String, value As Object) As Boolean
        If IsConnected Then mSettings(key) = value
        Return IsConnected
    End Function

    Public Function SetBaudRate(baudRate As UInteger) As Boolean
        Return Keep("baud", baudRate)
    End Function

    Public Function RegionGet(ByRef region As RegionCodes) As Boolean
        If mSettings.ContainsKey("region") Then region = CType(mSettings("region"), RegionCodes)
        Return IsConnected
    End Function

    Public Function RegionSet(region As RegionCodes) As Boolean
        Return Keep("region", region)
    End Function

    Public Function TagProtocolSet(protocol As Integer) As Boolean
        Return Keep("protocol", protocol)
    End Function

    Public Function ReaderConfigSet(code As ReaderConfigCode, value As Integer) As Boolean
        Return Keep(code.ToString(), value)
    End Function

    Public Function TxPowerSave(centi_dBm As UShort) As Boolean
        Return Keep("power", centi_dBm)
    End Function

    ''' <summary> True when the reader holds this power. </summary>
    Public Function TxPowerReadBack(centi_dBm As UShort) As Boolean
        Return IsConnected AndAlso mSettings.ContainsKey("power") AndAlso CUShort(mSettings("power")) = centi_dBm
    End Function

    Public Function AntennaPortSet(txPort As Antennas, rxPort As Antennas) As Boolean
        Return Keep("antenna", txPort)
    End Function

    Public Function ProtocolSet(parameter As ProtocolValue, command As Byte, [option] As Byte, value As Byte) As Boolean
        Return Keep(parameter.ToString(), value)
    End Function

    Public Function TemperatureC(ByRef degrees As Byte) As Boolean
        degrees = 30
        Return ConnectedToReader
    End Function
#End Region

#Region "Tags"
    ''' <summary> The field's lines; each tag line is "TIDHEX EPCHEX". </summary>
    Private Function FieldLines() As String()
        Return IO.File.ReadAllLines(mFieldFile)
    End Function

    Private Shared Function IsTagLine(line As String) As Boolean
        Return line.Trim().Length > 0 AndAlso Not line.TrimStart().StartsWith("#")
    End Function

    Private Shared Function HexWords(hex As String) As UShort()
        Return Enumerable.Range(0, hex.Length \ 4).Select(Function(i) Convert.ToUInt16(hex.Substring(i * 4, 4), 16)).ToArray()
    End Function

    Private Shared Function LineParts(line As String) As String()
        Return line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Function FieldTags(bank As C1G2.MemoryBank, antenna As AntennaSelection) As List(Of C1G2.RFIDTag)
        Dim tags As New List(Of C1G2.RFIDTag)
        Dim port As Integer = If(antenna = AntennaSelection.TAG_SEL_STATIC_2, 2, 1)
        For Each line As String In FieldLines().Where(AddressOf IsTagLine)
            Dim tid As UShort() = HexWords(LineParts(line)(0))
            Dim epc As UShort() = HexWords(LineParts(line)(1))
            Dim data As UShort() = If(bank = C1G2.MemoryBank.TID, tid, If(bank = C1G2.MemoryBank.EPC, epc, New UShort() {}))
            tags.Add(New C1G2.RFIDTag(tid, epc, data, port, -50))
        Next
        Return tags
    End Function

    Public Function ClearTagBuffer() As Boolean
        mBuffer.Clear()
        Return IsConnected
    End Function

    ''' <summary> Inventories the field, reading the given bank of at most maxTags tags. </summary>
    Public Function Read(antenna As AntennaSelection, bank As C1G2.MemoryBank, wordAddress As Integer, maxTags As Byte, ByRef tagCount As Byte, timeout_ms As UShort) As Boolean
        Return Inventory(antenna, bank, maxTags, tagCount)
    End Function

    ''' <summary> Inventories the field for EPCs only: the tags carry no bank data. </summary>
    Public Function ReadEpcIds(ByRef tagCount As Byte, timeout_ms As UShort) As Boolean
        Return Inventory(AntennaSelection.TAG_SEL_NONE, 0, Byte.MaxValue, tagCount)
    End Function

    Private Function Inventory(antenna As AntennaSelection, bank As C1G2.MemoryBank, maxTags As Byte, ByRef tagCount As Byte) As Boolean
        tagCount = 0
        _FaultCode = 0
        If Not ConnectedToReader Then
            _FaultCode = NotConnected
            Return False
        End If
        mBuffer = FieldTags(bank, antenna).Take(maxTags).ToList()
        tagCount = CByte(mBuffer.Count)
        If tagCount = 0 Then _FaultCode = NoTagsFound
        Return tagCount > 0
    End Function

    ''' <summary> Hands out the tags of the last read and empties the buffer. </summary>
    Public Function GetMetaData(flags As MetaDataFlags, ByRef tags As List(Of C1G2.RFIDTag)) As Boolean
        tags = mBuffer
        mBuffer = New List(Of C1G2.RFIDTag)
        Return IsConnected
    End Function

    Public Function GetTagReadCount(ByRef count As Integer) As Boolean
        count = mBuffer.Count
        Return IsConnected
    End Function

    ''' <summary>
    ''' Writes data into the selected tag's bank from wordAddress on; in the EPC bank the EPC
    ''' starts at word 2. The field file is saved with the new EPC.
    ''' </summary>
    Public Function Write(accessPassword As UInteger, bank As C1G2.MemoryBank, wordAddress As Integer, filter As SelectFilter, data As UShort(), timeout_ms As UShort) As Boolean
        _FaultCode = 0
        If Not ConnectedToReader Then
            _FaultCode = NotConnected
            Return False
        End If
        Dim lines As String() = FieldLines()
        Dim selected As String = BitConverter.ToString(filter.Data).Replace("-", "")
        For i As Integer = 0 To lines.Length - 1
            If Not IsTagLine(lines(i)) Then Continue For
            Dim parts As String() = LineParts(lines(i))
            If bank = C1G2.MemoryBank.EPC AndAlso wordAddress = 2 AndAlso String.Equals(parts(1), selected, StringComparison.OrdinalIgnoreCase) Then
                lines(i) = parts(0) & " " & NorthernApex.Utility.ArrayEx.AsString(data, "", "")
                IO.File.WriteAllLines(mFieldFile, lines)
                Return True
            End If
        Next
        _FaultCode = NoTagSelected
        Return False
    End Function
#End Region
End Class
End Namespace

Namespace NorthernApex.FTDI
Public Class FTDI
    Public Enum Data_Bits
        EightDataBits = 8
    End Enum

    Public Enum Parity
        No_Parity
    End Enum

    Public Enum Stop_Bits
        One = 1
    End Enum

    Public Class DeviceInfo
        Public SerialNumber As String
    End Class

    ''' <summary> No FTDI device is ever found: info stays Nothing. </summary>
    Public Shared Function Find_Device(vendorId As Integer, ByRef info As DeviceInfo) As Boolean
        info = Nothing
        Return False
    End Function
End Class

Public Class FTDIUSBConnection
    Public Sub New(serialNumber As String, baudRate As Integer, dataBits As FTDI.Data_Bits, parity As FTDI.Parity, stopBits As FTDI.Stop_Bits)
    End Sub
End Class
End Namespace
