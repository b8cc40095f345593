' Tracks the tags seen during a mass write in a list sorted by tag TID, with one record per TID.
' Each reading goes through UpsertTagRecord, which adds a new record or, for a TID already in the
' list, replaces its status and refreshes its last-seen time. A record holds the tag that was
' read, the OMEGA128 value to write, timestamps and the last error. IsExpired tells whether a
' record has gone unseen longer than the window, and GetTagStatus maps the write status to the
' status shown for it.
Imports NorthernApex
Imports NorthernApex.CabineTRACK.Omega
Imports NorthernApex.RFID.ThingMagic.C1G2

Namespace Initialization_Station
Public Class MassWriteTagManager
    Inherits SortedList(Of String, TagRecord)

    Public Sub UpsertTagRecord(ByVal TagRec As TagRecord)
        Try
            ' Only the status and the last-seen time of an existing record change; any other data
            ' in the incoming record is dropped. Records without a tag all share the TID "".
            If Me.ContainsKey(TagRec.TagTID) Then
                Me(TagRec.TagTID).Update(TagRec.Status)
            Else
                Me.Add(TagRec.TagTID, TagRec)
            End If
        Catch ex As Exception
            Logger.WriteToLogs(Logger.LogLevel.Err, "Update Tag Record Exception", ex.Message)
        End Try
    End Sub
End Class
Public Class TagRecord
    ''' <summary>
    ''' A record last seen 3000 ms ago is expired, since 3000 &gt; 2500.
    ''' </summary>
    Private Const ExpirationWindowInMs As Integer = 2500

    Private _rfidTag As RFIDTag
    Private _newTag As OMEGA128
    Private _firstSeen As DateTime
    Private _lastSeen As DateTime
    Private _lastError As String
    Private _status As TagStatus

    Public Enum TagStatus
        None = 0
        Read
        WriteError
        WriteSuccess
        Verified
        Expired
        MultiTagError
        VerifyFailed
        Empty
        CatlabUsed
        CatlabBlank
        CatlabRegistered
        ReadError
        ForeignTag
    End Enum

    ''' <summary>
    ''' The status the station shows for a record: one with an error text is a read error, the
    ''' others follow the write sequence; any other status counts as a foreign tag.
    ''' </summary>
    Public Shared Function GetTagStatus(rec As TagRecord) As TagStatus
        If Not String.IsNullOrEmpty(rec.LastError) Then Return TagStatus.ReadError
        Select Case rec.Status
            Case TagStatus.None : Return TagStatus.Empty
            Case TagStatus.WriteSuccess : Return TagStatus.CatlabUsed
            Case TagStatus.WriteError : Return TagStatus.CatlabBlank
            Case TagStatus.Verified : Return TagStatus.CatlabRegistered
            Case TagStatus.MultiTagError : Return TagStatus.ReadError
        End Select
        ' Statuses not matched above, such as Read, Expired and VerifyFailed, end up here.
        Return TagStatus.ForeignTag
    End Function

    ''' <summary>
    ''' The timestamps keep their default DateTime value, so IsExpired is true at once and TagTID is
    ''' "".
    ''' </summary>
    Public Sub New(ErrMsg As String)
        _status = TagRecord.TagStatus.WriteError
        _lastError = ErrMsg
    End Sub

    Public Sub New(RFIDTag As RFIDTag)
        _status = TagRecord.TagStatus.Read
        _rfidTag = RFIDTag
        _newTag = Nothing
        _firstSeen = DateTime.Now
        _lastSeen = DateTime.Now
    End Sub

    Public Sub New(RFIDTag As RFIDTag, NewTag As OMEGA128)
        _rfidTag = RFIDTag
        ' Stores a new OMEGA128 built from NewTag instead of the caller's reference.
        _newTag = New OMEGA128(NewTag)
        _firstSeen = DateTime.Now
        _lastSeen = DateTime.Now
        _status = TagRecord.TagStatus.None
    End Sub

    Public Overrides Function ToString() As String
        ' The text reads "TID - Status", plus " - NewTag" when a write value is present.
        ToString = _rfidTag.ToString & " - " & _status.ToString
        If NewTag IsNot Nothing Then
            ToString = ToString & " - " & NewTag.ToString
        End If
    End Function

    Public Sub Update(NewStatus As TagStatus)
        ' Resets the expiry window, since IsExpired measures from _lastSeen.
        _lastSeen = DateTime.Now
        _status = NewStatus
    End Sub

    Public ReadOnly Property IsExpired As Boolean
        Get
            Return ((DateTime.Now - _lastSeen).TotalMilliseconds > TagRecord.ExpirationWindowInMs)
        End Get
    End Property

    Public Property Status As TagStatus
        Get
            Return _status
        End Get
        Set(NewStatus As TagStatus)
            _status = NewStatus
        End Set
    End Property

    Public ReadOnly Property FirstSeen As DateTime
        Get
            Return _firstSeen
        End Get
    End Property

    Public Property LastSeen As DateTime
        Set(ByVal value As DateTime)
            _lastSeen = value
        End Set
        Get
            Return _lastSeen
        End Get
    End Property

    Public Property LastError As String
        Get
            Return _lastError
        End Get
        Set(NewError As String)
            _lastError = NewError
        End Set
    End Property

    Public ReadOnly Property RFIDTag As RFIDTag
        Get
            Return _rfidTag
        End Get
    End Property

    Public ReadOnly Property TagTID As String
        Get
            If _rfidTag Is Nothing Then Return ""
            Return _rfidTag.TagID
        End Get
    End Property

    Public ReadOnly Property NewTag As OMEGA128
        Get
            Return _newTag
        End Get
    End Property
End Class
End Namespace
