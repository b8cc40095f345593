' Runs a background reader thread that connects to a serial or USB RFID reader, configures it,
' polls tags, and writes and verifies tag EPCs. Callers on other threads queue CtrlEvent commands
' through the Start and Stop methods. ThreadMain drains that queue on the reader thread, then
' waits on the stop trigger, the queue, the write event and the poll event. The two manual-reset
' events stay set while a cycle runs, so each pass repeats a TID poll or a write step. This
' continues until a stop, a verification, an error or the one-shot process timer resets them.
' Results and state changes are reported through the events.
Option Strict Off

Imports NorthernApex.Logger

Namespace Initialization_Station
''' <summary>
''' Connect and Disconnect map to the inherited Start and Stop. ThreadMain is the thread body, and
''' it treats Trigger as the signal to finish.
''' </summary>
Public Class M5eControl
    Inherits NorthernApex.Threading.ThreadManager

#Region "      Events"
    ''' <summary>
    ''' In the shown code, every event is raised from ThreadMain or from methods it calls. Handlers
    ''' therefore run on the reader thread and hold up polling and writing until they return.
    ''' </summary>
    Public Delegate Sub ConnectionStatusChangedDelegate(IsConnected As Boolean)
    ''' <summary>
    ''' TagList may be empty. Each TagActivity in it holds a clone of the decoded EPC.
    ''' </summary>
    Public Delegate Sub RFIDTagsReadDelegate(sender As M5eControl, TagList As List(Of TagActivity))
    Public Delegate Sub StatusChangeDelegate(sender As M5eControl, Status As CtrlState)
    ''' <summary>
    ''' The shown code passes Me as sender. TagRec is either a record with a write status or one
    ''' built only from an error message.
    ''' </summary>
    Public Delegate Sub TagWriteResponseDelegate(sender As Object, TagRec As TagRecord)
    ''' <summary>
    ''' Status True comes with the written words and a Nothing message. False comes with Nothing
    ''' words and the failure text.
    ''' </summary>
    Public Delegate Sub WriteDataResponseDelegate(sender As M5eControl, Status As Boolean, DataWritten() As UShort, FailedMsg As String)
    Public Delegate Sub RFIDProcessTimeoutDelegate(sender As M5eControl)
    ''' <summary>
    ''' Raised after a successful ReaderSetup, with the module info and the serial number that Id
    ''' also returns.
    ''' </summary>
    Public Delegate Sub ReaderInformationChangeDelegate(sender As M5eControl, ReaderInfo As NorthernApex.RFID.ThingMagic.ReaderInformation, ReaderSerialNumber As String)
    Public Delegate Sub ReaderChipIdChangeDelegate(sender As M5eControl, ChipID As UInteger)

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event RFIDTagsRead As RFIDTagsReadDelegate
    Public Event StatusChange As StatusChangeDelegate
    Public Event TagWriteResponse As TagWriteResponseDelegate
    Public Event WriteDataResponse As WriteDataResponseDelegate
    Public Event RFIDProcessTimeout As RFIDProcessTimeoutDelegate
    Public Event ReaderInformationChange As ReaderInformationChangeDelegate
    Public Event ReaderChipIdChange As ReaderChipIdChangeDelegate
#End Region

#Region "      Constants"
    Protected Const MIN_WAKEUP_INTERVAL_MS As Integer = 10000
    Protected Const MAX_WAKEUP_INTERVAL_MS As Integer = 60000
    ''' <summary>
    ''' This is the WaitAny timeout in ThreadMain. After 60 s with no signal, the reader temperature
    ''' is read as a keep-alive, and a failed read closes the connection.
    ''' </summary>
    Protected Const DEFAULT_WAKEUP_INTERVAL_MS As Integer = 60000

    ''' <summary>
    ''' Back-off after a failed connect attempt. Together with the 500 ms trigger wait at the top of
    ''' ThreadMain, retries come about every 750 ms plus the time spent trying each baud rate.
    ''' </summary>
    Protected Const ThreadSleep As Integer = 250
    ''' <summary>
    ''' Timeout for tag reads, passed to the UInt16 timeout parameters of the read methods.
    ''' </summary>
    Private Const READ_TIMEOUT_MS As Integer = 500
#End Region

#Region "      Fields"
    Protected mWakeupInterval As Integer
    ''' <summary>
    ''' Receives the temperature from the keep-alive check in ThreadMain.
    ''' </summary>
    Protected mTempDegreesC As Byte
    ''' <summary>
    ''' Holds commands from caller threads and from the timer callback. Only the reader thread
    ''' dequeues them.
    ''' </summary>
    Protected mCommandQueue As NorthernApex.Utility.BlockingQueue(Of CtrlEvent)
    ''' <summary>
    ''' Target encoding of the current write cycle, set by WriteTagStart. HandleTagWriteNewTag casts
    ''' it to OMEGA128.
    ''' </summary>
    Protected mNewTagToWrite As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding
    ''' <summary>
    ''' Nothing until the first single tag is seen in a write cycle. After that, its TID pins later
    ''' passes to that same physical tag.
    ''' </summary>
    Protected mCurrentTagRec As TagRecord
    Protected mIsIdle As Boolean
    ''' <summary>
    ''' One-shot timer armed by the read and write starts. When it fires, it only enqueues
    ''' ProcessTimeout instead of changing state from the timer thread.
    ''' </summary>
    Protected mProcessTimeOutTimer As System.Threading.Timer
    Protected mProcessTimeOut_ms As Integer
    ''' <summary>
    ''' Manual-reset, so once set it keeps WaitAny returning and ProcessTagWriteCycle running on
    ''' every pass until something resets it.
    ''' </summary>
    Protected mWriteTagEvent As System.Threading.ManualResetEvent
    ''' <summary>
    ''' Manual-reset like mWriteTagEvent. While it is set, each pass runs a TID poll.
    ''' </summary>
    Protected mPollReaderEvent As System.Threading.ManualResetEvent
    ''' <summary>
    ''' Auto-reset: set once per handled stop, releasing one waiter in StopReadTagWithWait.
    ''' mWriteTagStopped does the same for StopWriteTagWithWait.
    ''' </summary>
    Protected mReadTagStopped As System.Threading.AutoResetEvent
    Protected mWriteTagStopped As System.Threading.AutoResetEvent
    ''' <summary>
    ''' Set by setters that change reader settings. ThreadMain tests it on each pass and reruns
    ''' ReaderConfigure.
    ''' </summary>
    Protected mConfigurationChangeEvent As System.Threading.ManualResetEvent
    ''' <summary>
    ''' The order in which connect attempts try baud rates. The first entry is what the Baud
    ''' property returns.
    ''' </summary>
    Protected BaudRateList As List(Of Integer)
#End Region

#Region "      Types"

    ''' <summary>
    ''' Values reported through StatusChange. mCurrentState holds the last one passed to SetState.
    ''' </summary>
    Public Enum CtrlState
        Idle
        Initializing
        ReadingTag
        WritingTag
        Gen2Inventory
        Gen2AutoInventory
        GetReaderStatus
        Gen2WriteEPC
        Stopped
        Faulted
        ctrlInvalid
    End Enum

    ''' <summary>
    ''' Commands carried by CtrlEvent through mCommandQueue and handled in ProcessCommand.
    ''' </summary>
    Public Enum CtrlEventId
        ReadTagStart
        ReadTagStop
        ReadTag
        ReadTagWithTID
        TagRead
        WriteTagStart
        WriteTagStop
        TagWritten
        TagWriteFailed
        ProcessTimeout
        GetReaderStatus
    End Enum

    ''' <summary>
    ''' Queue item pairing a command id with an optional payload, such as the encoding for
    ''' WriteTagStart or the message text for TagWriteFailed.
    ''' </summary>
    Public Class CtrlEvent
        Public EventId As CtrlEventId
        Public Data As Object

        Public Sub New(EventId As CtrlEventId)
            Me.New(EventId, Nothing)
        End Sub
        Public Sub New(EventId As CtrlEventId, Data As Object)
            Me.EventId = EventId
            Me.Data = Data
        End Sub

        ''' <summary>
        ''' Gives text such as "ReadTagStart", or "WriteTagStart-" followed by the payload's own
        ''' text, for logging.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim r As String = EventId.ToString()
            If Me.Data IsNot Nothing Then
                r = r & "-" & Me.Data.ToString()
            End If
            Return r
        End Function
    End Class

    ''' <summary>
    ''' One write-and-verify job for ProcessWriteTagData. It holds the target tag and the data to
    ''' write, and ProcessWriteTagData fills the result fields WriteSuccess, Verified and ErrorMsg.
    ''' </summary>
    Public Class WriteTagRequest
        Public AntennaId As UInt16
        Public ReWrite As Boolean
        Public TagData As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding
        Public TagToEncode As NorthernApex.RFID.ThingMagic.C1G2.RFIDTag
        Public TagRec As TagRecord
        Public WriteSuccess As Boolean = False
        Public Verified As Boolean = False
        Public ErrorMsg As String = ""
        Public Timeout_ms As UInt16

        ''' <summary>
        ''' Builds TagRec from the tag and the data at once; the other two constructors don't set it
        ''' this way.
        ''' </summary>
        Public Sub New(AntennaId As UInt16, TagData As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding, TagToEncode As NorthernApex.RFID.ThingMagic.C1G2.RFIDTag, ReWrite As Boolean, Timeout_ms As UInt16)
            Me.AntennaId = AntennaId
            Me.TagData = TagData
            Me.TagToEncode = TagToEncode
            Me.TagRec = New TagRecord(TagToEncode, TagData)
            Me.ReWrite = ReWrite
            Me.Timeout_ms = Timeout_ms
        End Sub

        ''' <summary>
        ''' Leaves TagToEncode and TagRec Nothing. TagToEncode must be set before
        ''' ProcessWriteTagData runs, since that method reads its EPCBytes and TID.
        ''' </summary>
        Public Sub New(AntennaId As UInt16, TagData As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding, ReWrite As Boolean, Timeout_ms As UInt16)
            Me.AntennaId = AntennaId
            Me.TagData = TagData
            Me.ReWrite = ReWrite
            Me.Timeout_ms = Timeout_ms
            Me.TagToEncode = Nothing
        End Sub

        ''' <summary>
        ''' Copies the target and settings but not TagToEncode or the result fields. Those keep
        ''' their defaults: Nothing, False, False and an empty message.
        ''' </summary>
        Public Sub New(NewValue As WriteTagRequest)
            Me.AntennaId = NewValue.AntennaId
            Me.TagData = NewValue.TagData
            Me.TagRec = NewValue.TagRec
            Me.ReWrite = NewValue.ReWrite
            Me.Timeout_ms = NewValue.Timeout_ms
        End Sub
    End Class

    ''' <summary>
    ''' One tag sighting as handed to RFIDTagsRead: the decoded EPC, the antenna, the RSSI and
    ''' optionally the raw TID words.
    ''' </summary>
    Public Class TagActivity
        Public Sub New(Tag As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding, Ant As Integer, RSSI As SByte)
            ' Stores a Clone of the encoding instead of the caller's instance. A Nothing Tag
            ' throws here.
            EPCTag = CType(Tag.Clone(), NorthernApex.RFID.EPCglobal.TDS.EPCEncoding)
            Antenna = Ant
            Me.RSSI = RSSI
        End Sub

        Public Sub New(Tag As NorthernApex.RFID.EPCglobal.TDS.EPCMemory, Ant As Integer, RSSI As SByte)
            ' Takes the memory's AsEPC view and passes it to the constructor above.
            Me.New(Tag.AsEPC, Ant, RSSI)
        End Sub
        ''' <summary>
        ''' Copies the TID words into a new list. A Nothing argument leaves SerializedTID Nothing.
        ''' </summary>
        Public Sub New(Tag As NorthernApex.RFID.EPCglobal.TDS.EPCMemory, Ant As Integer, RSSI As SByte, SerializedTID As List(Of UInt16))
            Me.New(Tag, Ant, RSSI)
            If (SerializedTID IsNot Nothing) Then
                Me.SerializedTID = New List(Of UInt16)
                Me.SerializedTID.AddRange(SerializedTID)
            End If
        End Sub
        Public Sub New(Tag As NorthernApex.RFID.EPCglobal.TDS.EPCMemory, Ant As Integer, RSSI As SByte, SerializedTID() As UInt16)
            Me.New(Tag, Ant, RSSI)
            If (SerializedTID IsNot Nothing) Then
                Me.SerializedTID = New List(Of UInt16)
                Me.SerializedTID.AddRange(SerializedTID)
            End If
        End Sub

        Public EPCTag As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding
        Public Antenna As Integer
        Public RSSI As SByte
        Public SerializedTID As List(Of UInt16)


        ''' <summary>
        ''' Returns Nothing when EPCTag isn't an OMEGA128.
        ''' </summary>
        Public Function Omega128Tag() As NorthernApex.CabineTRACK.Omega.OMEGA128
            Return TryCast(EPCTag, NorthernApex.CabineTRACK.Omega.OMEGA128)
        End Function

        Public Function SerializedTIDAsBytes() As Byte()
            Dim r As NorthernApex.Utility.ByteWriter = New NorthernApex.Utility.ByteWriter()
            r.Write(Me.SerializedTID)
            Return r.ToBytes()
        End Function

        ''' <summary>
        ''' Nothing for a missing or empty TID; otherwise the words joined with spaces.
        ''' </summary>
        Public ReadOnly Property SerializedTIDString() As String
            Get
                If Me.SerializedTID Is Nothing OrElse Me.SerializedTID.Count = 0 Then
                    Return Nothing
                End If
                Return NorthernApex.Utility.ArrayEx.AsString(Me.SerializedTID.ToArray(), " ", "")
            End Get
        End Property

        ''' <summary>
        ''' Any exception while formatting gives "Null Tag", the same text as a missing EPCTag, so
        ''' formatting errors don't reach the caller.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim r As String = ""
            Try
                If EPCTag IsNot Nothing Then
                    r = String.Format("TagId={0},Ant={1},RSSI={2}", EPCTag.ToString(), Antenna.ToString(), Me.RSSI.ToString())
                    If Me.SerializedTID IsNot Nothing Then
                        r = String.Concat(r, ", TID=", NorthernApex.Utility.ArrayEx.AsString(Me.SerializedTID.ToArray(), " ", ""), ";")
                    End If
                Else
                    r = "Null Tag"
                End If
            Catch ex As Exception
                r = "Null Tag"
            End Try
            Return r
        End Function

    End Class

#End Region

#Region "      Constructor"
    ''' <summary>
    ''' Builds the queue and all wait handles before the thread starts. The timer is created
    ''' disarmed with -1, -1, and the read and write starts arm it later.
    ''' </summary>
    Public Sub New()
        Me.mCommandQueue = New NorthernApex.Utility.BlockingQueue(Of CtrlEvent)()
        Me.mWriteTagEvent = New System.Threading.ManualResetEvent(False)
        Me.mPollReaderEvent = New System.Threading.ManualResetEvent(False)
        Me.mReadTagStopped = New System.Threading.AutoResetEvent(False)
        Me.mWriteTagStopped = New System.Threading.AutoResetEvent(False)
        Me.mConfigurationChangeEvent = New System.Threading.ManualResetEvent(False)
        Me.mProcessTimeOutTimer = New System.Threading.Timer(AddressOf SetProcessTimeOut, Nothing, -1, -1)
        ' 115200 comes first, so it is the default Baud. The other rates are tried in this order
        ' on each connect.
        Me.BaudRateList = New List(Of Integer) From {115200, 9600, 19200, 38400, 57600, 230400, 460800, 921600}
        Me.mWakeupInterval = DEFAULT_WAKEUP_INTERVAL_MS
        Me.mMercuryComm = New NorthernApex.RFID.ThingMagic.MercuryComm()
    End Sub
#End Region

#Region "      Public Properties"
    Public Overrides ReadOnly Property Name As String
        Get
            Return "M5e Reader Thread"
        End Get
    End Property

    Protected mComPort As String
    ''' <summary>
    ''' ComPort and SerialNumber exclude each other: setting one clears the other. ReaderInitialize
    ''' uses SerialNumber over USB when it is set, otherwise ComPort.
    ''' </summary>
    Public Property ComPort As String
        Get
            Return mComPort
        End Get
        Set(value As String)
            mComPort = value
            mSerialNumber = Nothing
        End Set
    End Property

    ''' <summary>
    ''' The baud rate tried first when connecting; the other rates of BaudRateList follow.
    ''' </summary>
    Public Property Baud As Integer
        Get
            Return Me.BaudRateList(0)
        End Get
        Set(value As Integer)
            ' Moves the value to the front. Example: setting 57600 on the initial list gives
            ' 57600, 115200, 9600, 19200, 38400, 230400, 460800, 921600. A rate not already in the
            ' list is only inserted, so the list grows by one.
            Me.BaudRateList.Remove(value)
            Me.BaudRateList.Insert(0, value)
        End Set
    End Property

    ''' <summary>
    ''' A read or write cycle is running: the opposite of IsIdle.
    ''' </summary>
    Public Property IsActive As Boolean
        Get
            Return Not Me.mIsIdle
        End Get
        Set(value As Boolean)
            Me.mIsIdle = Not value
        End Set
    End Property

    Protected mReaderSerialNumber As String
    ''' <summary>
    ''' Serial number read from the device after a successful ReaderSetup. It is Nothing before the
    ''' first connection.
    ''' </summary>
    Public ReadOnly Property Id As String
        Get
            Return mReaderSerialNumber
        End Get
    End Property

    Protected mSerialNumber As String
    Public Property SerialNumber As String
        Get
            Return mSerialNumber
        End Get
        Set(value As String)
            mSerialNumber = value
            mComPort = Nothing
        End Set
    End Property

    Protected mMercuryComm As NorthernApex.RFID.ThingMagic.MercuryComm
    ''' <summary>
    ''' ThreadMain reads this on every pass. False makes that pass run ReaderInitialize instead of
    ''' anything else.
    ''' </summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            If (mMercuryComm IsNot Nothing) Then
                Return mMercuryComm.IsConnected
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Last state passed to SetState, used to suppress repeated StatusChange events.
    ''' </summary>
    Protected mCurrentState As CtrlState
    Public ReadOnly Property IsIdle As Boolean
        Get
            Return mIsIdle
        End Get
    End Property

    Protected mUseMultiAntenna As Boolean
    Public Property UseMultiAntenna() As Boolean
        Get
            Return mUseMultiAntenna
        End Get
        Set(value As Boolean)
            ' Only a real change signals reconfiguration. ReadTagsWithTID also reads this flag on
            ' every poll.
            If (mUseMultiAntenna <> value) Then
                mUseMultiAntenna = value
                Me.mConfigurationChangeEvent.Set()
            End If
        End Set
    End Property

    Protected mTxPower_dBm As Double
    Public Property TxPower As Double
        Get
            Return Me.mTxPower_dBm
        End Get
        Set(value As Double)
            ' The clamp reads mMercuryComm, which the constructor creates, so this works before
            ' connecting. Only a real change signals reconfiguration.
            Me.TxPower_Limit(value)
            If (Me.mTxPower_dBm <> value) Then
                Me.mTxPower_dBm = value
                Me.mConfigurationChangeEvent.Set()
            End If

        End Set
    End Property
    ''' <summary>
    ''' Clamps in place through ByRef. Example: if the reader reports 5 to 30 dBm, 32 becomes 30 and
    ''' 2 becomes 5.
    ''' </summary>
    Private Sub TxPower_Limit(ByRef TxPower As Double)
        If (TxPower < Me.MinTxPower_dBm) Then
            TxPower = Me.MinTxPower_dBm

        ElseIf (TxPower > Me.MaxTxPower_dBm) Then
            TxPower = Me.MaxTxPower_dBm
        End If

    End Sub

    Protected mAntenna As NorthernApex.RFID.ThingMagic.Antennas
    Public Property Antenna As NorthernApex.RFID.ThingMagic.Antennas
        Get
            Return Me.mAntenna
        End Get
        Set(value As NorthernApex.RFID.ThingMagic.Antennas)
            Me.mAntenna = value
        End Set
    End Property

    ''' <summary>
    ''' Read from the comm object on each access. TxPower_Limit clamps against this and
    ''' MaxTxPower_dBm.
    ''' </summary>
    Public ReadOnly Property MinTxPower_dBm As Double
        Get
            Return mMercuryComm.MinimumPower_dBm
        End Get
    End Property

    Public ReadOnly Property MaxTxPower_dBm As Double
        Get
            Return mMercuryComm.MaximumPower_dBm
        End Get
    End Property

    Protected mGen2Session As NorthernApex.RFID.ThingMagic.C1G2.Session
    Public Property Gen2Session As NorthernApex.RFID.ThingMagic.C1G2.Session
        Get
            Return Me.mGen2Session
        End Get
        Set(value As NorthernApex.RFID.ThingMagic.C1G2.Session)
            Me.mGen2Session = value
        End Set
    End Property

    Protected mGen2Target As NorthernApex.RFID.ThingMagic.C1G2.Target
    Public Property Gen2Target As NorthernApex.RFID.ThingMagic.C1G2.Target
        Get
            Return Me.mGen2Target
        End Get
        Set(value As NorthernApex.RFID.ThingMagic.C1G2.Target)
            Me.mGen2Target = value
        End Set
    End Property

    Protected mGen2StartingQ As Byte = 4
    Public Property Gen2StartingQ As Byte
        Get
            Return Me.mGen2StartingQ
        End Get
        Set(value As Byte)
            ' Values from 0 to 15 are stored, and anything else is ignored without error. For
            ' example, setting 20 keeps the current value, which is 4 by default.
            If ((value >= 0) AndAlso (value <= 15)) Then
                Me.mGen2StartingQ = value
            End If
        End Set
    End Property

    Public ReadOnly Property ActivationKey As String
        Get
            Return Me.SerialNumber & "test" & Me.Id
        End Get
    End Property

#End Region

#Region "      Public Methods"
    ''' <summary>
    ''' Starts the reader thread, which connects to the reader and reconnects while it is lost.
    ''' </summary>
    Public Sub Connect()
        Me.Start()
    End Sub

    ''' <summary>
    ''' Stops the reader thread, which closes the connection on its way out.
    ''' </summary>
    Public Sub Disconnect(Optional Timeout_ms As Integer = 1500)
        Me.Stop(Timeout_ms)
    End Sub

    ''' <summary>
    ''' The timeout goes into a shared field before the command is queued. If StartReadTag(5000) and
    ''' then StartReadTag(2000) are both still queued, both arm the timer with 2000.
    ''' </summary>
    Public Sub StartReadWithTID(Timeout_ms As Integer)
        Me.mProcessTimeOut_ms = Timeout_ms
        Me.mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagWithTID))
    End Sub

    Public Sub StartReadTag(TimeOut_ms As Integer)
        Me.mProcessTimeOut_ms = TimeOut_ms
        Me.mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagStart))
    End Sub

    Public Function StopReadTagWithWait(Optional Timeout_ms As Integer = 1500) As Boolean
        Dim r As Boolean = False
        Me.StopReadTag()
        ' Waits for ProcessCommand to set mReadTagStopped after it handles ReadTagStop. False
        ' means the reader thread didn't get that far within Timeout_ms.
        If (Me.mReadTagStopped.WaitOne(Timeout_ms, False)) Then
            r = True
        Else
            LogSys.Log(LogLevel.Error, "RFIDControl.StopReadTagWithWait -- Timeout waiting for ReadTagStop event")
        End If
        Return r
    End Function

    Public Sub StopReadTag()
        Me.mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagStop), True)

    End Sub

    Public Sub StartWriteTag(TimeOut_ms As Integer, NewTag As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding)
        Me.mProcessTimeOut_ms = TimeOut_ms
        ' The encoding travels in the CtrlEvent's Data and becomes mNewTagToWrite on the reader
        ' thread.
        Me.mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.WriteTagStart, NewTag))
    End Sub

    ''' <summary>
    ''' Follows the same rules as StopReadTagWithWait.
    ''' </summary>
    Public Function StopWriteTagWithWait(Optional Timeout_ms As Integer = 1500) As Boolean
        Dim r As Boolean = False
        Me.StopWriteTag()
        If (Me.mWriteTagStopped.WaitOne(Timeout_ms, False)) Then
            r = True
        Else
            LogSys.Log(LogLevel.Error, "RFIDControl.StopWriteTagWithWait -- Timeout waiting for WriteTagStop event")
        End If
        Return r
    End Function

    Public Sub StopWriteTag()
        Me.mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.WriteTagStop))
    End Sub

    Protected Overrides Sub ThreadMain()
        ' Index order matters because WaitAny returns the lowest signalled index. The stop trigger
        ' beats commands, commands beat writing, and writing beats polling when several are set.
        Dim WaitHandles As System.Threading.WaitHandle() = {Me.Trigger, Me.mCommandQueue.WaitHandle, Me.mWriteTagEvent, Me.mPollReaderEvent}
        Dim MainFinish As Boolean = False
        Dim Status As Integer = 3

        Do
            Try
                ' Waits up to 500 ms for the stop trigger on every pass. Since the cycle events
                ' stay set, this wait also paces read polls and write retries to roughly 500 ms
                ' plus the read time.
                If Me.Trigger.WaitOne(500, False) Then
                    MainFinish = True
                    ' Clears both cycle events so no further read or write runs on the way out.
                    Me.mWriteTagEvent.Reset()
                    Me.mPollReaderEvent.Reset()
                    Continue Do

                ElseIf Not Me.IsConnected Then
                    ' While disconnected, nothing else runs: no commands are drained and no read
                    ' or write is tried until a connect succeeds.
                    Me.ReaderInitialize()
                    Continue Do
                End If

                ' Drains every queued command before waiting. A TagWritten and the WriteTagStop it
                ' enqueues are therefore handled in the same pass.
                While Not Me.mCommandQueue.IsEmpty
                    Me.ProcessCommand(Me.mCommandQueue.Dequeue())
                End While

                ' A zero wait only tests the flag; ReaderConfigure resets it.
                If Me.mConfigurationChangeEvent.WaitOne(0, True) Then
                    Me.ReaderConfigure()
                End If
                ' Returns at once while a cycle event is set, so the wakeup interval only applies
                ' when nothing is active.
                Status = System.Threading.WaitHandle.WaitAny(WaitHandles, Me.mWakeupInterval, True)
                Select Case Status
                    Case 0  'Thread.Trigger.WaitOne()
                        Continue Do
                    Case 1  'Me.mCommandQueue.WaitOne()
                        ' A command wakes the wait, but it is drained on the next pass, after the
                        ' 500 ms trigger wait.
                        Continue Do
                    Case 2  'Me.mWriteTagEvent.WaitOne()
                        Me.ProcessTagWriteCycle()
                    Case 3  'Me.mPollReaderEvent.WaitOne()
                        Me.ReadTagsWithTID(6, READ_TIMEOUT_MS)
                    Case System.Threading.WaitHandle.WaitTimeout
                        ' A timeout means no activity for mWakeupInterval. A failed temperature
                        ' read is treated as a lost reader, and the connection is closed so a
                        ' later pass can reconnect.
                        If (Not Me.mMercuryComm.TemperatureC(Me.mTempDegreesC)) Then
                            RaiseEvent StatusChange(Me, CtrlState.Faulted)
                            Me.CloseConnection()
                        End If
                End Select

            Catch ex As Exception
                ' Any exception in a pass is reported as Faulted and logged, and the loop keeps
                ' running. Only the trigger ends the loop.
                RaiseEvent StatusChange(Me, CtrlState.Faulted)
                LogSys.Log(LogLevel.Debug, "RfidControl.ThreadMain -- unexpected exception, ex={0}", ex.Message)

            End Try
        Loop While (MainFinish = False)

        ' Final cleanup
        Me.CloseConnection()
        ' Stopped is raised last, after the ConnectionStatusChanged(False) from CloseConnection.
        RaiseEvent StatusChange(Me, CtrlState.Stopped)

    End Sub

#End Region

#Region "      Internal Event Handlers"
    ''' <summary>
    ''' Maps each command to changes of the cycle events, the process timer, mIsIdle and the
    ''' reported state. Commands without a case here do nothing.
    ''' </summary>
    Private Sub ProcessCommand(Evt As CtrlEvent)
        Select Case Evt.EventId
            ' The configuration result is ignored; polling starts even if it failed. Polling reads
            ' the TID bank, so both read starts poll alike.
            Case CtrlEventId.ReadTagStart, CtrlEventId.ReadTagWithTID
                Me.ReaderConfigure()
                Me.mPollReaderEvent.Set()

                Me.mIsIdle = False
                Me.SetState(CtrlState.ReadingTag)
                ' A period of 0 makes the timer fire once, mProcessTimeOut_ms after the start, and
                ' enqueue ProcessTimeout unless a stop disarms it first. Example:
                ' StartReadTag(3000) with no stop ends polling after three seconds.
                Me.mProcessTimeOutTimer.Change(Me.mProcessTimeOut_ms, 0)

            Case CtrlEventId.ReadTag
                Me.ReadTags()
            Case CtrlEventId.ReadTagStop
                ' Change(-1, -1) disarms the timer so it won't fire after the stop.
                Me.mProcessTimeOutTimer.Change(-1, -1)
                Me.mPollReaderEvent.Reset()
                Me.SetState(CtrlState.Idle)
                Me.mIsIdle = True
                ' Releases one StopReadTagWithWait waiter.
                Me.mReadTagStopped.Set()

            Case CtrlEventId.WriteTagStart
                ' Throws InvalidCastException if Data isn't an EPCEncoding; ThreadMain's handler
                ' then reports Faulted.
                Me.mNewTagToWrite = CType(Evt.Data, NorthernApex.RFID.EPCglobal.TDS.EPCEncoding)
                ' Clearing the record makes the first single tag seen start a new write in
                ' ProcessTagWriteCycle.
                Me.mCurrentTagRec = Nothing
                Me.mIsIdle = False
                Me.SetState(CtrlState.WritingTag)
                Me.ReaderConfigure()
                Me.mWriteTagEvent.Set()

                Me.mProcessTimeOutTimer.Change(Me.mProcessTimeOut_ms, 0)
            Case CtrlEventId.TagWritten
                ' Queues the stop behind this command. It runs later in the same drain loop, after
                ' the response below is raised.
                Me.StopWriteTag()
                RaiseEvent WriteDataResponse(Me, True, TryCast(Evt.Data, UShort()), Nothing)
            Case CtrlEventId.TagWriteFailed
                Me.StopWriteTag()
                Dim ErrMsg As String = TryCast(Evt.Data, String)
                RaiseEvent WriteDataResponse(Me, False, Nothing, ErrMsg)

            Case CtrlEventId.WriteTagStop
                Me.mProcessTimeOutTimer.Change(-1, -1)
                Me.mWriteTagEvent.Reset()
                ' A zero wait only tests mPollReaderEvent: active read polling ends a write stop in
                ' Faulted, and with polling off the stop goes Idle at once.
                If (Me.mPollReaderEvent.WaitOne(0, False) = False) Then
                    Me.mIsIdle = True
                    Me.SetState(CtrlState.Idle)
                Else
                    Me.SetState(CtrlState.Faulted)
                End If

                Me.mWriteTagStopped.Set()

            ' Ends whichever cycle is running. Neither stop event is set, so a pending
            ' StopReadTagWithWait or StopWriteTagWithWait is not released by a timeout.
            Case CtrlEventId.ProcessTimeout
                Me.mIsIdle = True
                Me.mPollReaderEvent.Reset()
                Me.mWriteTagEvent.Reset()
                Me.SetState(CtrlState.Idle)
                RaiseEvent RFIDProcessTimeout(Me)

        End Select

    End Sub

#End Region

#Region "      Protected Methods"

    ''' <summary>
    ''' Raises StatusChange only on a real change, so Idle followed by Idle gives one event. Direct
    ''' RaiseEvent StatusChange calls elsewhere leave mCurrentState as it was, so they don't count
    ''' in this comparison.
    ''' </summary>
    Protected Sub SetState(NewState As CtrlState)
        If (mCurrentState <> NewState) Then
            RaiseEvent StatusChange(Me, NewState)
        End If
        mCurrentState = NewState

    End Sub

    ''' <summary>
    ''' Runs on each disconnected pass of ThreadMain. On failure it raises Faulted and returns, and
    ''' the loop tries again.
    ''' </summary>
    Private Sub ReaderInitialize()
        ' 1) Connect to reader
        '   a) Open serial port
        '   b) Set initial baud rate
        '   c) Get reader baud rate
        '   d) If initial baud rate diff then goto (b)
        ' 2) Initialize reader RF configuration options
        Dim ComStr As String = Nothing
        ' Receives the rate that worked, starting at 115200.
        Dim BaudRate As Integer = 115200
        RaiseEvent StatusChange(Me, CtrlState.Initializing)

        If (Not String.IsNullOrEmpty(Me.mSerialNumber)) Then
            ComStr = Me.ConnectToUSBReader(mSerialNumber, BaudRate)

        ElseIf (Not String.IsNullOrEmpty(Me.mComPort)) Then
            ComStr = Me.ConnectToReader(mComPort, BaudRate)

        Else
            ComStr = "No Reader ComPort setting given"
        End If

        If (Not String.IsNullOrEmpty(ComStr)) Then
            RaiseEvent StatusChange(Me, CtrlState.Faulted)
            System.Threading.Thread.Sleep(ThreadSleep)
            Return
        End If

        ' If the reader answered at another rate, it is told to switch to 115200.
        If (BaudRate <> 115200) Then
            Call Me.mMercuryComm.SetBaudRate(115200)
        End If

        ' If successful then configure the reader
        If (Me.ReaderSetup()) Then
            ' On success: store the serial number, raise ConnectionStatusChanged(True), raise the
            ' reader info, then report ReadingTag, though no poll event is set here.
            Me.mReaderSerialNumber = Me.mMercuryComm.SerialNumber
            RaiseEvent ConnectionStatusChanged(True)
            RaiseEvent ReaderInformationChange(Me, Me.mMercuryComm.ModuleInfo, Me.mReaderSerialNumber)
            RaiseEvent StatusChange(Me, CtrlState.ReadingTag)
            Me.mIsIdle = False
            Return
        End If
        ' A failed setup closes the link and raises ConnectionStatusChanged(False), and the next
        ' pass starts over from connecting.
        Me.CloseConnection()
    End Sub


    ''' <summary>
    ''' Drops any existing link, then tries each rate of BaudRateList in order and keeps the first
    ''' that connects. Returns Nothing on success or an error text, which ReaderInitialize treats as
    ''' failure. An empty Port gives the error at once.
    ''' </summary>
    Private Function ConnectToReader(Port As String, ByRef BaudRate As UInt32) As String
        If (Me.mMercuryComm Is Nothing) Then
            Me.mMercuryComm = New NorthernApex.RFID.ThingMagic.MercuryComm()
        Else
            Me.mMercuryComm.Disconnect()
        End If

        Dim r As String = Nothing
        If Not String.IsNullOrEmpty(Port) Then
            For Each BR As Integer In Me.BaudRateList
                Me.mMercuryComm.Connect(Port, BR)
                If (Me.mMercuryComm.IsConnected) Then
                    BaudRate = CUInt(BR)
                    Exit For
                End If
            Next
        End If
        If (Not Me.mMercuryComm.IsConnected) Then
            r = "Open port did not establish connection with reader"
        Else
            r = Nothing
        End If
        Return r
    End Function

    ''' <summary>
    ''' Same pattern as ConnectToReader, but at each rate it opens the FTDI device by serial number
    ''' with 8 data bits, no parity and one stop bit.
    ''' </summary>
    Private Function ConnectToUSBReader(SerialNumber As String, ByRef BaudRate As Integer) As String
        If Me.mMercuryComm Is Nothing Then
            Me.mMercuryComm = New NorthernApex.RFID.ThingMagic.MercuryComm()
        Else
            Me.mMercuryComm.Disconnect()
        End If

        Dim r As String = Nothing
        If Not String.IsNullOrEmpty(SerialNumber) Then
            For Each Baud As Integer In Me.BaudRateList
                Dim USBConnection As NorthernApex.FTDI.FTDIUSBConnection = New NorthernApex.FTDI.FTDIUSBConnection(SerialNumber, Baud, NorthernApex.FTDI.FTDI.Data_Bits.EightDataBits, NorthernApex.FTDI.FTDI.Parity.No_Parity, NorthernApex.FTDI.FTDI.Stop_Bits.One)
                Me.mMercuryComm.Connect(USBConnection)
                If (Me.mMercuryComm.IsConnected) Then
                    BaudRate = Baud
                    Exit For
                End If
            Next
        End If
        If (Not Me.mMercuryComm.IsConnected) Then
            r = "Open port did not establish connection with reader"
        Else
            r = Nothing
        End If
        Return r
    End Function


    ''' <summary>
    ''' Raises ConnectionStatusChanged(False) on every call, even when nothing was connected, and
    ''' always returns 0.
    ''' </summary>
    Private Function CloseConnection() As Integer
        If (Me.mMercuryComm IsNot Nothing) Then
            If Me.mMercuryComm.IsConnected Then
                Me.mMercuryComm.Disconnect()
            End If
        End If
        RaiseEvent ConnectionStatusChanged(False)
        Return 0

    End Function

    ''' <summary>
    ''' Reads the current region, selects tag protocol 5, writes the region back, then sets the
    ''' three reader options and the optional power-save option. ReaderConfigure runs last. The
    ''' first failure skips the remaining steps and returns False.
    ''' </summary>
    Private Function ReaderSetup() As Boolean
        Dim r As Boolean = True
        ' NA remains only if RegionGet leaves the value unchanged.
        Dim Region As NorthernApex.RFID.ThingMagic.RegionCodes = NorthernApex.RFID.ThingMagic.RegionCodes.NA
        Me.mMercuryComm.RegionGet(Region)
        r = Me.mMercuryComm.TagProtocolSet(5)
        If (r) Then
            r = Me.mMercuryComm.RegionSet(Region)
        End If
        If (r) Then
            r = Me.mMercuryComm.ReaderConfigSet(NorthernApex.RFID.ThingMagic.ReaderConfigCode.UniqueByAntenna, 1)
        End If
        If (r) Then
            r = Me.mMercuryComm.ReaderConfigSet(NorthernApex.RFID.ThingMagic.ReaderConfigCode.UniqueByData, 1)
        End If
        If (r) Then
            r = Me.mMercuryComm.ReaderConfigSet(NorthernApex.RFID.ThingMagic.ReaderConfigCode.RecordHighestRSSI, 1)
        End If
        If (r And Me.mMercuryComm.ModuleInfo.HardwareVersion = 1) Then
            ' Applied only for hardware version 1, and its result doesn't affect r.
            Me.mMercuryComm.ReaderConfigSet(NorthernApex.RFID.ThingMagic.ReaderConfigCode.TransmitPowerSave, 1)
        End If
        If (r) Then
            r = Me.ReaderConfigure()
        End If
        Return r
    End Function

    ''' <summary>
    ''' Resetting the event first means a property changed while this runs sets it again, and
    ''' ThreadMain reconfigures on its next pass. This also runs on every ReadTagStart and
    ''' WriteTagStart. Antenna, Gen2Session, Gen2Target and Gen2StartingQ, whose setters don't
    ''' signal, take effect then.
    ''' </summary>
    Private Function ReaderConfigure() As Boolean
        Dim r As Boolean = True
        Me.mConfigurationChangeEvent.Reset()
        Me.TxPower_Limit(Me.mTxPower_dBm)

        ' Power is sent in hundredths of a dBm, rounded by CType: 27.5 dBm becomes 2750 and 23.456
        ' becomes 2346. The clamp above has already limited the field itself.
        r = Me.mMercuryComm.TxPowerSave(CType(Me.mTxPower_dBm * 100, UInt16))
        If (r) Then
            r = Me.mMercuryComm.TxPowerReadBack(CType(Me.mTxPower_dBm * 100, UInt16))
        End If
        If (r) Then
            r = Me.mMercuryComm.AntennaPortSet(Me.mAntenna, Me.mAntenna)
        End If
        If (r) Then
            ' Each ProtocolSet applies one Gen2 setting. The chain stops at the first failure,
            ' leaving later settings as the reader had them.
            r = Me.mMercuryComm.ProtocolSet(NorthernApex.RFID.ThingMagic.ProtocolValue.Session, CType(NorthernApex.RFID.ThingMagic.ProtocolValue.DR_COM_CMD, Byte), Nothing, CType(Me.mGen2Session, Byte))
        End If
        If (r) Then
            ' Singulation is always DynamicQ, with Gen2StartingQ as its starting value.
            r = Me.mMercuryComm.ProtocolSet(NorthernApex.RFID.ThingMagic.ProtocolValue.SingulationAlgorithm, CType(NorthernApex.RFID.ThingMagic.ProtocolValue.DR_COM_CMD, Byte), CType(NorthernApex.RFID.ThingMagic.C1G2.Q_Algorithm.DynamicQ, Byte), Nothing)
        End If
        If (r) Then
            r = Me.mMercuryComm.ProtocolSet(NorthernApex.RFID.ThingMagic.ProtocolValue.InventoryTarget, CType(NorthernApex.RFID.ThingMagic.ProtocolValue.DR_COM_CMD, Byte), 0, CType(Me.mGen2Target, Byte))
        End If
        If (r) Then
            r = Me.mMercuryComm.ProtocolSet(NorthernApex.RFID.ThingMagic.ProtocolValue.StartingQValue, CType(NorthernApex.RFID.ThingMagic.ProtocolValue.DR_COM_CMD, Byte), Nothing, Me.mGen2StartingQ)
        End If
        Return r

    End Function

    ''' <summary>
    ''' Used by the write cycle. Clears the reader buffer and reads the TID bank with TAG_SEL_NONE.
    ''' It then fetches metadata in batches until the reader reports no tags left, keeping only
    ''' entries whose TagData is an array. Returns the result of the last call.
    ''' </summary>
    Private Function ReadTIDs(NumTags As Byte, Timeout_ms As UInt16, ByRef TagList As List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag)) As Boolean
        TagList = New List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag)
        Dim SerialTagList As List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag) = New List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag)
        Dim TagCount As Byte = 0
        Dim r As Boolean = False
        Dim TagReadCount As Integer = 0

        Try
            r = Me.mMercuryComm.ClearTagBuffer()
            r = Me.mMercuryComm.Read(NorthernApex.RFID.ThingMagic.AntennaSelection.TAG_SEL_NONE, NorthernApex.RFID.ThingMagic.C1G2.MemoryBank.TID, 0, NumTags, TagCount, Timeout_ms)
            If r Then
                If TagCount > 0 Then
                    Do
                        r = Me.mMercuryComm.GetMetaData(NorthernApex.RFID.ThingMagic.MetaDataFlags.All, SerialTagList)

                        For Each RTag As NorthernApex.RFID.ThingMagic.C1G2.RFIDTag In SerialTagList
                            If IsArray(RTag.TagData) Then
                                TagList.Add(RTag)
                            End If
                        Next

                        r = Me.mMercuryComm.GetTagReadCount(TagReadCount)

                    Loop While (TagReadCount > 0)
                End If
            End If

            ' A failure with fault code 0 or 29 leaves the state alone; any other code sets
            ' Faulted.
            If (Not r) Then
                If (Me.mMercuryComm.FaultCode <> 0) Then
                    If (Me.mMercuryComm.FaultCode <> 29) Then
                        Me.SetState(CtrlState.Faulted)
                    End If
                End If
            End If
        Catch ex As Exception
            LogSys.Log(LogLevel.Error, "RfidControl.ReadTagsWithTID -- unexpected exception, ex={0}", ex.Message)
            Me.SetState(CtrlState.Faulted)
        End Try
        Return r
    End Function

    ''' <summary>
    ''' Poll step run on each pass while mPollReaderEvent is set. Reads the TID bank, drains the
    ''' metadata and keeps tags that cast to OMEGA128. It ends by raising RFIDTagsRead, also with an
    ''' empty list or after a caught read error.
    ''' </summary>
    Protected Sub ReadTagsWithTID(NumTags As Byte, Optional Timeout_ms As UInt16 = READ_TIMEOUT_MS)
        Dim TagCount As Byte
        Dim Tags As List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag) = New List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag)
        Dim SerialTagList As List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag) = New List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag)
        Dim TagList As List(Of TagActivity) = New List(Of TagActivity)
        Dim TagsInFieldCount As Integer = 0
        Dim r As Boolean = False
        Dim TagReadCount As Integer = 0
        ' Static, so the antenna choice survives between calls on this instance. With
        ' UseMultiAntenna on, calls alternate STATIC_1, STATIC_2, STATIC_1. Turning it off resets
        ' the choice to TAG_SEL_NONE, so the next alternation starts again at STATIC_1.
        Static CurrAnt As NorthernApex.RFID.ThingMagic.AntennaSelection = NorthernApex.RFID.ThingMagic.AntennaSelection.TAG_SEL_NONE

        If Not Me.UseMultiAntenna Then
            CurrAnt = NorthernApex.RFID.ThingMagic.AntennaSelection.TAG_SEL_NONE
        Else
            Select Case CurrAnt
                Case NorthernApex.RFID.ThingMagic.AntennaSelection.TAG_SEL_NONE, NorthernApex.RFID.ThingMagic.AntennaSelection.TAG_SEL_STATIC_2
                    CurrAnt = NorthernApex.RFID.ThingMagic.AntennaSelection.TAG_SEL_STATIC_1
                Case NorthernApex.RFID.ThingMagic.AntennaSelection.TAG_SEL_STATIC_1
                    CurrAnt = NorthernApex.RFID.ThingMagic.AntennaSelection.TAG_SEL_STATIC_2
            End Select
        End If

        Try
            r = Me.mMercuryComm.ClearTagBuffer()
            r = Me.mMercuryComm.Read(CurrAnt, NorthernApex.RFID.ThingMagic.C1G2.MemoryBank.TID, 0, NumTags, TagCount, Timeout_ms)
            ' TagCount is only checked for being above zero. The read result r is overwritten by
            ' the metadata calls that follow.
            TagsInFieldCount = TagsInFieldCount + TagCount
            If TagsInFieldCount > 0 Then
                Do
                    r = Me.mMercuryComm.GetMetaData(NorthernApex.RFID.ThingMagic.MetaDataFlags.All, SerialTagList)
                    r = Me.mMercuryComm.GetTagReadCount(TagReadCount)
                    Tags.AddRange(SerialTagList)

                Loop While (TagReadCount > 0)
            End If

            ' Faulted is raised directly, not through SetState, so mCurrentState keeps its value.
            If (Not r) AndAlso (Me.mMercuryComm.FaultCode <> 0) Then
                RaiseEvent StatusChange(Me, CtrlState.Faulted)
            End If
        Catch ex As Exception
            LogSys.Log(LogLevel.Error, "RfidControl.ReadTagsWithTID -- unexpected exception, ex={0}", ex.Message)
            RaiseEvent StatusChange(Me, CtrlState.Faulted)

        End Try


        For Each TagInfo As NorthernApex.RFID.ThingMagic.C1G2.RFIDTag In Tags
            If IsArray(TagInfo.TagData) Then
                Dim OmegaTag As NorthernApex.CabineTRACK.Omega.OMEGA128 = NorthernApex.CabineTRACK.Omega.OMEGA128.CastTo(TagInfo.EPCMemory)
                If (OmegaTag IsNot Nothing) Then
                    ' The TID bank data fills SerializedTID through the array overload.
                    TagList.Add(New TagActivity(OmegaTag, TagInfo.Antenna, TagInfo.RSSI, TagInfo.TagData))
                End If
            End If
        Next
        RaiseEvent RFIDTagsRead(Me, TagList)
    End Sub

    ''' <summary>
    ''' Reached only through the ReadTag command. Reads EPC IDs instead of TIDs, fetches metadata
    ''' once if any tag answered, and raises RFIDTagsRead with the tags that cast to OMEGA128.
    ''' </summary>
    Private Sub ReadTags(Optional Timeout_ms As UInt16 = READ_TIMEOUT_MS)
        Dim Tags As New List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag)
        Dim SerialTagList As List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag) = New List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag)
        Dim TagList As List(Of TagActivity) = New List(Of TagActivity)
        Dim TagCount As Byte
        Dim r As Boolean = False

        Try
            r = Me.mMercuryComm.ClearTagBuffer()

            r = Me.mMercuryComm.ReadEpcIds(TagCount, Timeout_ms)

            If r Then
                If TagCount > 0 Then
                    r = Me.mMercuryComm.GetMetaData(NorthernApex.RFID.ThingMagic.MetaDataFlags.All, Tags)
                End If
            End If

            If (Not r) Then
                If (Me.mMercuryComm.FaultCode <> 0) Then
                    RaiseEvent StatusChange(Me, CtrlState.Faulted)
                End If
            End If
            SerialTagList.AddRange(Tags)
        Catch ex As Exception
            LogSys.Log(LogLevel.Error, "RfidControl.ReadTags -- unexpected exception, ex={0}", ex.Message)
            RaiseEvent StatusChange(Me, CtrlState.Faulted)
        End Try


        For Each TagInfo As NorthernApex.RFID.ThingMagic.C1G2.RFIDTag In Tags
            If IsArray(TagInfo.TagData) Then
                Dim OmegaTag As NorthernApex.CabineTRACK.Omega.OMEGA128 = NorthernApex.CabineTRACK.Omega.OMEGA128.CastTo(TagInfo.EPCMemory)
                If (OmegaTag IsNot Nothing) Then
                    TagList.Add(New TagActivity(OmegaTag, TagInfo.Antenna, TagInfo.RSSI, TagInfo.TagData))
                End If
            End If
        Next
        RaiseEvent RFIDTagsRead(Me, TagList)
    End Sub

#Region "   Tag Write Methods"

    ''' <summary>
    ''' One step of the write state machine, run on each pass while mWriteTagEvent is set. Exactly
    ''' one tag must be in the field: none leaves everything for the next pass, and more than one
    ''' ends the cycle. The first tag seen goes to HandleTagWriteNewTag. Later passes must see the
    ''' same TID, then retry a failed write or verify a successful one. Returns False only on a
    ''' multi-tag end, a different-tag end or an exception.
    ''' </summary>
    Private Function ProcessTagWriteCycle() As Boolean
        Dim r As Boolean
        Dim TagList As List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag) = Nothing
        Try
            ' A failed read and an empty field both skip to the end, so the cycle keeps waiting
            ' for a tag until the process timer fires.
            If Me.ReadTIDs(6, READ_TIMEOUT_MS, TagList) AndAlso TagList.Count > 0 Then
                If TagList.Count > 1 Then
                    RaiseEvent TagWriteResponse(Me, New TagRecord("More than one tag in RFID field, count=" & TagList.Count.ToString()))
                    Me.mWriteTagEvent.Reset()
                    Me.mProcessTimeOutTimer.Change(-1, -1)
                    Me.SetState(CtrlState.Idle)
                    Return False
                End If

                Dim Tag As NorthernApex.RFID.ThingMagic.C1G2.RFIDTag = TagList(0)
                If Me.mCurrentTagRec Is Nothing Then
                    Me.HandleTagWriteNewTag(Tag)
                Else
                    ' The TID pins the cycle to one physical tag; the EPC can't serve that purpose
                    ' because the write changes it.
                    If NorthernApex.Utility.ArrayEx.Compare(Me.mCurrentTagRec.RFIDTag.TID, Tag.TID, False) <> 0 Then
                        RaiseEvent TagWriteResponse(Me, New TagRecord("Different tag in RFID field"))
                        Me.mWriteTagEvent.Reset()
                        Me.mProcessTimeOutTimer.Change(-1, -1)
                        Me.SetState(CtrlState.Idle)
                        Return False
                    End If

                    ' Example: a write that fails sets WriteError, and the next pass writes again.
                    ' If that succeeds, the pass after it verifies.
                    Select Case Me.mCurrentTagRec.Status
                        Case TagRecord.TagStatus.None, TagRecord.TagStatus.WriteError
                            If Me.WriteTag(Me.mCurrentTagRec.RFIDTag.EPCBytes, Me.mCurrentTagRec.NewTag.Words) Then
                                Me.mCurrentTagRec.Status = TagRecord.TagStatus.WriteSuccess
                                Me.OnTagWritten(Me.mCurrentTagRec)
                            Else
                                Me.mCurrentTagRec.Status = TagRecord.TagStatus.WriteError
                            End If

                        Case TagRecord.TagStatus.WriteSuccess
                            Dim OmegaTag As NorthernApex.CabineTRACK.Omega.OMEGA128 = NorthernApex.CabineTRACK.Omega.OMEGA128.CastTo(Tag.EPCMemory)
                            ' If the read EPC doesn't show the new encoding yet, the record is
                            ' marked VerifyFailed and written again.
                            If OmegaTag Is Nothing OrElse Not OmegaTag.Matches(Me.mCurrentTagRec.NewTag) Then
                                Me.mCurrentTagRec.Status = TagRecord.TagStatus.VerifyFailed
                                If Me.WriteTag(Me.mCurrentTagRec.RFIDTag.EPCBytes, Me.mCurrentTagRec.NewTag.Words) Then
                                    Me.mCurrentTagRec.Status = TagRecord.TagStatus.WriteSuccess
                                    Me.OnTagWritten(Me.mCurrentTagRec)
                                Else
                                    Me.mCurrentTagRec.Status = TagRecord.TagStatus.WriteError
                                End If
                            Else
                                Me.mWriteTagEvent.Reset()
                                Me.mCurrentTagRec.Status = TagRecord.TagStatus.Verified
                                Me.OnTagVerified(Me.mCurrentTagRec)
                            End If
                    End Select
                End If
            End If
            r = True
        Catch ex As Exception
            LogSys.Log(LogLevel.Error, "RfidControl.ProcessTagWriteCycle -- unexpected exception, ex={0}", ex)
            r = False
        End Try
        Return r
    End Function

    ''' <summary>
    ''' Starts a record for the tag and checks whether its EPC already decodes to the target. If it
    ''' does, the tag is Verified without writing. Otherwise it is written and reported as written
    ''' or failed, and a failed write leaves WriteError for ProcessTagWriteCycle to retry.
    ''' </summary>
    Protected Sub HandleTagWriteNewTag(TA As NorthernApex.RFID.ThingMagic.C1G2.RFIDTag)
        ' CType throws if mNewTagToWrite isn't an OMEGA128. ProcessTagWriteCycle catches and logs
        ' that, then returns False.
        Me.mCurrentTagRec = New TagRecord(TA, CType(Me.mNewTagToWrite, NorthernApex.CabineTRACK.Omega.OMEGA128))
        Dim EPC As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding = Nothing
        NorthernApex.CabineTRACK.Omega.OMEGA128.Decode(TA.EPC, EPC)
        Dim OmegaTag As NorthernApex.CabineTRACK.Omega.OMEGA128 = TryCast(EPC, NorthernApex.CabineTRACK.Omega.OMEGA128)
        If OmegaTag Is Nothing OrElse Not OmegaTag.Matches(Me.mCurrentTagRec.NewTag) Then
            If Me.WriteTag(Me.mCurrentTagRec.RFIDTag.EPCBytes, Me.mCurrentTagRec.NewTag.Words) Then
                Me.mCurrentTagRec.Status = TagRecord.TagStatus.WriteSuccess
                Me.OnTagWritten(Me.mCurrentTagRec)
                Return
            End If
            Me.mCurrentTagRec.Status = TagRecord.TagStatus.WriteError
            Me.OnTagWriteFailed(Me.mCurrentTagRec)
            Return
        End If
        Me.mCurrentTagRec.Status = TagRecord.TagStatus.Verified
        Me.OnTagVerified(Me.mCurrentTagRec)
    End Sub

    ''' <summary>
    ''' Selects the tag by its current EPC bytes so only that tag is written. Data then goes into
    ''' the EPC bank from word 2, where the Gen2 EPC begins after the CRC and PC words, with a 1000
    ''' ms timeout. Exceptions give False.
    ''' </summary>
    Private Function WriteTag(SelectData As Byte(), Data As UShort()) As Boolean
        Dim r As Boolean = False
        Try
            Me.mMercuryComm.ClearTagBuffer()
            Dim Filter As NorthernApex.RFID.ThingMagic.SelectFilter = NorthernApex.RFID.ThingMagic.SelectFilter.Gen2Select(NorthernApex.RFID.ThingMagic.SelectContents.NONE, False, False, 0, 0, SelectData)
            r = Me.mMercuryComm.Write(0, NorthernApex.RFID.ThingMagic.C1G2.MemoryBank.EPC, 2, Filter, Data, 1000)
        Catch ex As Exception
            r = False
        End Try
        Return r
    End Function

    ''' <summary>
    ''' Only reports the failure. The cycle stays active, so the next pass retries.
    ''' </summary>
    Private Sub OnTagWriteFailed(TagRec As TagRecord)
        RaiseEvent TagWriteResponse(Me, TagRec)
        LogSys.Log(LogLevel.Info, "Tag write failed: {0}", TagRec.ToString())
    End Sub

    ''' <summary>
    ''' Also leaves the cycle running; verification happens on a later pass.
    ''' </summary>
    Private Sub OnTagWritten(TagRec As TagRecord)
        RaiseEvent TagWriteResponse(Me, TagRec)
        LogSys.Log(LogLevel.Info, "Tag written: {0}", TagRec.ToString())
    End Sub

    ''' <summary>
    ''' Only verification ends a successful write cycle: it stops the pass loop, disarms the timer
    ''' and returns to Idle.
    ''' </summary>
    Private Sub OnTagVerified(TagRec As TagRecord)
        RaiseEvent TagWriteResponse(Me, TagRec)
        Me.mWriteTagEvent.Reset()
        Me.mProcessTimeOutTimer.Change(-1, -1)
        Me.SetState(CtrlState.Idle)
        LogSys.Log(LogLevel.Info, "Tag write verified: {0}", TagRec.ToString())
    End Sub

    ''' <summary>
    ''' Writes TagData to the tag selected by TagToEncode's EPC, then verifies the result in the
    ''' same call. It reads TIDs back and requires exactly one tag, with the same TID, whose EPC
    ''' decodes equal to TagData. The result fields are cleared first, and ErrorMsg names the step
    ''' that failed. WriteSuccess can stay True with Verified False when the read-back fails.
    ''' </summary>
    Private Function ProcessWriteTagData(ByRef TagRequest As WriteTagRequest) As Boolean
        Dim r As Boolean = True
        Try
            TagRequest.WriteSuccess = False
            TagRequest.Verified = False
            TagRequest.ErrorMsg = ""
            Dim SelectFilter As NorthernApex.RFID.ThingMagic.SelectFilter = NorthernApex.RFID.ThingMagic.SelectFilter.Gen2Select(NorthernApex.RFID.ThingMagic.SelectContents.NONE, False, False, 0, 0, TagRequest.TagToEncode.EPCBytes)
            r = Me.mMercuryComm.Write(0, NorthernApex.RFID.ThingMagic.C1G2.MemoryBank.EPC, 2, SelectFilter, TagRequest.TagData.Words, 1000)

            If (r) Then
                TagRequest.WriteSuccess = True
                Me.mMercuryComm.ClearTagBuffer()
                Dim TagCount As Byte = 0
                ' Reads TIDs so the tag's identity can be checked, with a 100 ms timeout, shorter
                ' than READ_TIMEOUT_MS.
                r = Me.mMercuryComm.Read(NorthernApex.RFID.ThingMagic.AntennaSelection.TAG_SEL_NONE, NorthernApex.RFID.ThingMagic.C1G2.MemoryBank.TID, 0, 6, TagCount, 100)
                If (Not r) Then
                    TagRequest.ErrorMsg = "Unable to read tag after write"
                    Return False
                End If
                If (TagCount = 0) Then
                    TagRequest.ErrorMsg = "No tag found after write"
                    Return False
                End If
                If (TagCount > 1) Then
                    TagRequest.ErrorMsg = "More than one tag found after write"
                    Return False
                End If

                Dim SerializedRList As List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag) = Nothing
                r = Me.mMercuryComm.GetMetaData(NorthernApex.RFID.ThingMagic.MetaDataFlags.All, SerializedRList)
                If (Not r) Then
                    TagRequest.ErrorMsg = "Unable to get tag data from reader"
                    Return False
                End If

                If ((SerializedRList Is Nothing) OrElse (SerializedRList.Count = 0)) Then
                    TagRequest.ErrorMsg = "No Tags Found!"
                    Return False
                End If
                If (SerializedRList.Count > 1) Then
                    TagRequest.ErrorMsg = "At least two tags in RFID Field!"
                    Return False
                End If

                Dim FoundRec As NorthernApex.RFID.ThingMagic.C1G2.RFIDTag = SerializedRList(0)
                ' A matching TID shows that the tag read back is the one selected for the write.
                If (NorthernApex.Utility.ArrayEx.Compare(FoundRec.TID, TagRequest.TagToEncode.TID, False) = 0) Then
                    Dim EPC As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding = Nothing
                    Call NorthernApex.CabineTRACK.Omega.OMEGA128.Decode(FoundRec.EPC, EPC)
                    If (TagRequest.TagData.CompareTo(EPC) = 0) Then
                        TagRequest.Verified = True
                        r = True
                    Else
                        ' A mismatch also clears WriteSuccess, unlike the earlier read-back
                        ' failures.
                        TagRequest.ErrorMsg = "Tag data doesn't matchrequested value"
                        TagRequest.WriteSuccess = False
                        r = False
                    End If
                Else
                    TagRequest.ErrorMsg = "Correct tag not in Antenna"
                    r = False
                End If

            End If
        Catch ex As Exception
            TagRequest.ErrorMsg = "Unexpected Exception occurred"
            r = False
        End Try
        Return r
    End Function

    ''' <summary>
    ''' Raises Faulted when the comm object reports no reader. Otherwise it republishes the module
    ''' info and serial number.
    ''' </summary>
    Private Sub PollReaderStatus()
        If (Not Me.mMercuryComm.ConnectedToReader) Then
            RaiseEvent StatusChange(Me, CtrlState.Faulted)
            Return
        End If
        RaiseEvent ReaderInformationChange(Me, Me.mMercuryComm.ModuleInfo, Me.mReaderSerialNumber)

    End Sub

#End Region

#Region "      Shared Methods"

    ''' <summary>
    ''' Timer callback on a thread-pool thread. It only enqueues, so the timeout is handled on the
    ''' reader thread in order with other commands.
    ''' </summary>
    Private Sub SetProcessTimeOut(o As Object)
        Me.mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.ProcessTimeout))
    End Sub

    ''' <summary>
    ''' Searches FTDI devices with the id passed to Find_Device. If one is found, SerialNumber
    ''' receives its serial, ready for the SerialNumber property. If none is found, SerialNumber is
    ''' left as it was.
    ''' </summary>
    Public Shared Function DetectUSBReader(ByRef SerialNumber As String) As Boolean
        Dim Info As NorthernApex.FTDI.FTDI.DeviceInfo = Nothing
        NorthernApex.FTDI.FTDI.Find_Device(&H403, Info)
        If (Info IsNot Nothing) Then
            SerialNumber = Info.SerialNumber
        End If
        Return (Info IsNot Nothing)

    End Function

    ''' <summary>
    ''' Probes the port with its own MercuryComm, so the instance's connection is untouched. Any
    ''' exception counts as no reader.
    ''' </summary>
    Public Shared Function DetectReader(ComPort As String) As Boolean
        Dim r As Boolean = False
        Dim Comm As NorthernApex.RFID.ThingMagic.MercuryComm = NorthernApex.RFID.ThingMagic.MercuryComm.Create()

        Try
            Call Comm.Connect(ComPort)
            r = Comm.IsConnected
            Comm.Disconnect()
            Comm = Nothing

        Catch ex As Exception
            r = False
        End Try
        Return r

    End Function

#End Region

#End Region

End Class
End Namespace
