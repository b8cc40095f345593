Imports NorthernApex.CabineTRACK.Omega
Imports NorthernApex.RFID.ThingMagic.C1G2

''' <summary> The reader thread against field files, and the mass-write records. </summary>
Public Class M5eControlTests
    Implements IDisposable

    ''' <summary>
    ''' Field files hold the TID as one hex run, while each read note is expected to carry it as the
    ''' spaced words of OmegaTidWords.
    ''' </summary>
    Private Const OmegaTid As String = "E2801105200074B3A1B20003"
    Private Const OmegaTidWords As String = "E280 1105 2000 74B3 A1B2 0003"
    Private ReadOnly NewTag As New OMEGA128("186A1")
    ''' <summary>
    ''' Reader events arrive on the reader's thread, so Log and Records are only touched under
    ''' SyncLock Log; Records gets the TagRecord of each write response in arrival order.
    ''' </summary>
    Private ReadOnly Log As New List(Of String)
    Private ReadOnly Records As New List(Of TagRecord)
    Private Reader As M5eControl

    Private Sub Note(entry As String, Optional rec As TagRecord = Nothing)
        SyncLock Log
            Log.Add(entry)
            If rec IsNot Nothing Then Records.Add(rec)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns a copy taken under the lock, so callers can enumerate it while the reader thread
    ''' keeps appending.
    ''' </summary>
    Private Function Logged(prefix As String) As List(Of String)
        SyncLock Log
            Return Log.Where(Function(l) l.StartsWith(prefix)).ToList()
        End SyncLock
    End Function

    ''' <summary>
    ''' Needs an exact entry, not just a prefix: Logged("State:Idle") would also return longer texts
    ''' that start the same way.
    ''' </summary>
    Private Function Seen(entry As String) As Boolean
        Return Logged(entry).Contains(entry)
    End Function

    ''' <summary> A connected reader on the field whose events are noted in Log. </summary>
    Private Function Open(field As String) As M5eControl
        ' ComPort is given the field file path, and every test below reads and writes tags through
        ' that file.
        Reader = New M5eControl() With {.ComPort = field}
        AddHandler Reader.ConnectionStatusChanged, Sub(c) Note("Connected:" & c.ToString())
        AddHandler Reader.ReaderInformationChange, Sub(s, info, serial) Note("Info:" & serial)
        AddHandler Reader.StatusChange, Sub(s, state) Note("State:" & state.ToString())
        ' One note per read event lists every tag as its Omega128 text and spaced TID, so a whole
        ' note can be compared at once.
        AddHandler Reader.RFIDTagsRead, Sub(s, tags) Note("Read:" & String.Join(",", tags.Select(Function(t) t.Omega128Tag().ToString() & "/" & t.SerializedTIDString)))
        ' Adding the record with its note makes Records(0) the first write response.
        AddHandler Reader.TagWriteResponse, Sub(s, rec) Note("Write:" & rec.Status.ToString(), rec)
        AddHandler Reader.RFIDProcessTimeout, Sub(s) Note("Timeout")
        Reader.Connect()
        ' Handlers are attached before Connect so the connection note cannot be missed.
        Assert.True(WaitFor(Function() Seen("Connected:True"), 8000))
        Return Reader
    End Function

    ''' <summary>
    ''' The TID words end with last and the EPC is the Omega128 of last in hex; for example, last 1
    ''' gives TID E280 1105 0001, and two calls with the same last give records with the same TID.
    ''' </summary>
    Private Shared Function Tag(last As UShort) As RFIDTag
        Dim tid As UShort() = {&HE280, &H1105, last}
        Return New RFIDTag(tid, New OMEGA128(last.ToString("X")).Words, tid, 1, -50)
    End Function

    Private Sub AssertOnlyTheOmegaTagIsRead()
        Assert.True(WaitFor(Function() Logged("Read:").Any(), 5000))
        ' Only the first read note is compared, so blank tags present in the field must not appear
        ' in it.
        Assert.Equal("Read:" & NewTag.ToString() & "/" & OmegaTidWords, Logged("Read:").First())
    End Sub

    Private Sub AssertNoMoreReads()
        ' Takes the count, waits 1.2 seconds and expects no new notes, showing that reading has
        ' ended rather than paused.
        Dim reads As Integer = Logged("Read:").Count
        Threading.Thread.Sleep(1200)
        Assert.Equal(reads, Logged("Read:").Count)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs even after a failed assertion, so the reader does not outlive its test.
        If Reader IsNot Nothing Then Reader.Disconnect(4000)
    End Sub

    <Fact>
    Public Sub ConnectReportsTheReaderAndDisconnectStopsIt()
        Open(FieldFile(BlankTag))
        ' The serial is expected to come from the field file's name.
        Assert.True(WaitFor(Function() Seen("Info:M5E0001"), 5000))
        Assert.Equal("M5E0001", Reader.Id)
        ' When Disconnect returns, the Stopped state and a final False connection note must
        ' already be logged.
        Reader.Disconnect(4000)
        Assert.True(Seen("State:Stopped"))
        Assert.Equal("Connected:False", Logged("Connected:").Last())
        Assert.False(Reader.IsConnected)
    End Sub

    <Fact>
    Public Sub DetectFindsAFieldFileOnly()
        Assert.True(M5eControl.DetectReader(FieldFile()))
        ' A random name in the temp folder, which does not exist.
        Assert.False(M5eControl.DetectReader(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())))
        ' A failed USB detection must hand back the caller's value unchanged.
        Dim serial As String = "KEEP"
        Assert.False(M5eControl.DetectUSBReader(serial))
        Assert.Equal("KEEP", serial)
    End Sub

    <Fact>
    Public Sub ReadTagReportsOmegaTagsUntilStopped()
        ' The field holds one blank tag and one encoded Omega tag; only the encoded one should be
        ' reported.
        Open(FieldFile(BlankTag, OmegaTid & " " & NewTag.ToString())).StartReadTag(8000)
        AssertOnlyTheOmegaTagIsRead()
        ' StopReadTag does not wait, so Idle is awaited before checking for silence.
        Reader.StopReadTag()
        Assert.True(WaitFor(Function() Seen("State:Idle"), 5000))
        AssertNoMoreReads()
    End Sub

    <Fact>
    Public Sub ReadWithTidCarriesTheTidAndStopsWithWait()
        Open(FieldFile(OmegaTid & " " & NewTag.ToString(), SecondTag)).StartReadWithTID(8000)
        AssertOnlyTheOmegaTagIsRead()
        ' The waiting variant returns True once reading has stopped, so no Idle wait is needed
        ' before AssertNoMoreReads.
        Assert.True(Reader.StopReadTagWithWait(4000))
        AssertNoMoreReads()
    End Sub

    <Fact>
    Public Sub WriteTagWritesThenVerifies()
        Dim field As String = FieldFile(BlankTag)
        ' With one blank tag, the write should report WriteSuccess and then Verified.
        Open(field).StartWriteTag(8000, NewTag)
        Assert.True(WaitFor(Function() Seen("Write:Verified"), 6000))
        Assert.Equal({"Write:WriteSuccess", "Write:Verified"}, Logged("Write:"))
        Assert.True(Records(0).NewTag.Matches(NewTag))
        ' The field line should keep its TID, the part before the space, and carry the new tag.
        Assert.Equal(BlankTag.Split(" "c)(0) & " " & NewTag.ToString(), File.ReadAllLines(field).Single())
    End Sub

    <Fact>
    Public Sub WriteTagVerifiesATagAlreadyEncoded()
        ' The tag already carries NewTag, so the first response must be Verified, with no
        ' WriteSuccess and the file untouched.
        Dim line As String = OmegaTid & " " & NewTag.ToString()
        Dim field As String = FieldFile(line)
        Open(field).StartWriteTag(8000, NewTag)
        Assert.True(WaitFor(Function() Logged("Write:").Any(), 5000))
        Assert.Equal("Write:Verified", Logged("Write:").First())
        Assert.Equal(line, File.ReadAllLines(field).Single())
    End Sub

    <Fact>
    Public Sub WriteTagWithTwoTagsGivesAnErrorRecord()
        Dim field As String = FieldFile(BlankTag, SecondTag)
        Open(field).StartWriteTag(8000, NewTag)
        Assert.True(WaitFor(Function() Logged("Write:").Any(), 5000))
        Assert.Equal("Write:WriteError", Logged("Write:").First())
        Assert.False(String.IsNullOrEmpty(Records(0).LastError))
        ' ReadError comes from the record's LastError; a bare WriteError status maps to
        ' CatlabBlank in the table below.
        Assert.Equal(TagRecord.TagStatus.ReadError, TagRecord.GetTagStatus(Records(0)))
        Assert.Equal({BlankTag, SecondTag}, File.ReadAllLines(field))
    End Sub

    <Fact>
    Public Sub StopWriteTagWithWaitEndsTheCycle()
        ' An empty field with a 1.5-second cycle: a stop with wait must end the cycle, so no
        ' Timeout note follows and the reader is idle.
        Open(FieldFile()).StartWriteTag(1500, NewTag)
        Assert.True(WaitFor(Function() Seen("State:WritingTag"), 5000))
        Assert.True(Reader.StopWriteTagWithWait())
        Assert.False(WaitFor(Function() Seen("Timeout"), 700))
        Assert.True(Reader.IsIdle)
    End Sub

    <Fact>
    Public Sub CycleFindingNoTagTimesOut()
        ' A comment line and an empty line count as no tags: no Timeout in the first 0.9 seconds
        ' of the 1-second cycle, then one, and no write responses.
        Open(FieldFile("# no tags here", "")).StartWriteTag(1000, NewTag)
        Assert.False(WaitFor(Function() Seen("Timeout"), 900))
        Assert.True(WaitFor(Function() Seen("Timeout"), 5000))
        Assert.Empty(Logged("Write:"))
    End Sub

    <Fact>
    Public Sub UpsertAddsNewTagsAndRefreshesKnownOnes()
        ' The second record for Tag(1) must update the first object in place, taking its Status
        ' and a later LastSeen but keeping NewTag and FirstSeen; Tag(2) adds a second entry.
        Dim manager As New MassWriteTagManager()
        Dim first As New TagRecord(Tag(1), NewTag)
        manager.UpsertTagRecord(first)
        Dim firstSeen As DateTime = first.FirstSeen, lastSeen As DateTime = first.LastSeen
        ' The pause makes the refreshed LastSeen measurably later.
        Threading.Thread.Sleep(30)
        manager.UpsertTagRecord(New TagRecord(Tag(1), New OMEGA128("186A2")) With {.Status = TagRecord.TagStatus.Verified})
        manager.UpsertTagRecord(New TagRecord(Tag(2), NewTag))
        Assert.Equal(2, manager.Count)
        Assert.Same(first, manager(first.TagTID))
        Assert.Equal(TagRecord.TagStatus.Verified, first.Status)
        Assert.True(first.NewTag.Matches(NewTag))
        Assert.True(first.LastSeen > lastSeen)
        Assert.Equal(firstSeen, first.FirstSeen)
    End Sub

    <Fact>
    Public Sub RecordWithErrorTextIsExpiredAtOnce()
        ' A record built from error text is expired at once; one built from a tag is not.
        Assert.True(New TagRecord("No tag").IsExpired)
        Assert.False(New TagRecord(Tag(1), NewTag).IsExpired)
    End Sub

    <Fact>
    Public Sub TagStatusFollowsTheWriteSequence()
        Assert.Equal(TagRecord.TagStatus.ReadError, TagRecord.GetTagStatus(New TagRecord("No tag")))
        Dim expected As New Dictionary(Of TagRecord.TagStatus, TagRecord.TagStatus) From {
            {TagRecord.TagStatus.None, TagRecord.TagStatus.Empty},
            {TagRecord.TagStatus.WriteSuccess, TagRecord.TagStatus.CatlabUsed},
            {TagRecord.TagStatus.WriteError, TagRecord.TagStatus.CatlabBlank},
            {TagRecord.TagStatus.Verified, TagRecord.TagStatus.CatlabRegistered},
            {TagRecord.TagStatus.MultiTagError, TagRecord.TagStatus.ReadError},
            {TagRecord.TagStatus.Read, TagRecord.TagStatus.ForeignTag}}
        ' A fresh record for each pair, so only Status differs between cases.
        For Each pair In expected
            Assert.Equal(pair.Value, TagRecord.GetTagStatus(New TagRecord(Tag(1), NewTag) With {.Status = pair.Key}))
        Next
    End Sub

    <Fact>
    Public Sub RecordTextShowsTagStatusAndNewTag()
        Dim text As String = New TagRecord(Tag(1), NewTag) With {.Status = TagRecord.TagStatus.Verified}.ToString()
        Assert.Contains(Tag(1).ToString(), text)
        Assert.Contains("Verified", text)
        Assert.Contains(NewTag.ToString(), text)
    End Sub
End Class
