' Stand-in for the maker's OMEGA host connection: an in-process host that answers from the plain
' data file omega-host.txt and writes posted tag observations to a post file beside it.
Imports System.Globalization
Imports System.Reflection

Namespace NorthernApex.CabineTRACK.Omega

    Public Class HostControl

        Public Delegate Sub ConnectionStatusChangedDelegate(sender As Object, bConnected As Boolean)
        Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate

        Public Delegate Sub AuthenticationChangedDelegate(sender As Object, auth As AuthenticationReply)
        Public Event AuthenticationChanged As AuthenticationChangedDelegate

        ' The data file; the post file is the same path with extension ".posts.txt".
        Public Shared Property DataFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(HostControl).Assembly.Location), "omega-host.txt")

        Private _primaryHost As String
        Private ReadOnly _readerId As String

        ' Sections of the data file, keyed by header such as "station 1".
        Private _sections As Dictionary(Of String, Dictionary(Of String, String))
        Private _error As String
        Private _lastPostResult As PostResult = PostResult.None
        Private _isResponding As Boolean

        Public Sub New(primaryHost As String, secondaryHost As String, readerId As String)
            _primaryHost = primaryHost
            _readerId = readerId
        End Sub

        ' The stand-in has no cloud, encryption or EDI link to choose.
        Public Sub Initialize(useCloud As Boolean, useEncryption As Boolean, useWebServiceEDI As Boolean)
        End Sub

        Public Sub Connect()
            If Not Answers() Then
                RaiseEvent ConnectionStatusChanged(Me, False)
                Return
            End If

            RaiseEvent ConnectionStatusChanged(Me, True)
            RaiseEvent AuthenticationChanged(Me, BuildReply())
        End Sub

        Public Sub Authenticate(primaryHost As String, secondaryHost As String)
            _primaryHost = primaryHost

            If Not Answers() Then
                RaiseEvent ConnectionStatusChanged(Me, False)
                Return
            End If

            RaiseEvent AuthenticationChanged(Me, BuildReply())
        End Sub

        Public Sub Disconnect(timeout_ms As Integer)
            _isResponding = False
            RaiseEvent ConnectionStatusChanged(Me, False)
        End Sub

        Public Function GetStation(stationNumber As Integer, ByRef station As Station) As Boolean
            station = Nothing
            Dim values As Dictionary(Of String, String) = Nothing
            If Not Lookup("station " & stationNumber.ToString(CultureInfo.InvariantCulture), String.Format("Station {0} is not known to the host.", stationNumber), values) Then Return False

            station = New Station()
            station.Number = stationNumber
            station.Name = ValueOf(values, "Name")
            For i As Integer = 1 To 20
                Dim name As String = "DisplayList_" & i.ToString("00", CultureInfo.InvariantCulture)
                GetType(Station).GetField(name).SetValue(station, ValueOf(values, name))
            Next
            Return True
        End Function

        Public Function GetDailyRecord(barCode As String, ByRef record As DailyRecord) As Boolean
            record = Nothing
            Dim values As Dictionary(Of String, String) = Nothing
            If Not Lookup("door " & If(barCode, "").Trim(), String.Format("Bar code {0} is not known to the host.", barCode), values) Then Return False

            record = New DailyRecord()
            For Each pair As KeyValuePair(Of String, String) In values
                Dim field As FieldInfo = GetType(DailyRecord).GetField(pair.Key, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                If field IsNot Nothing Then
                    field.SetValue(record, Convert.ChangeType(pair.Value, field.FieldType, CultureInfo.InvariantCulture))
                End If
            Next
            Return True
        End Function

        Public Function PostTags(observation As TagObservation) As Boolean
            If Not _isResponding Then
                _lastPostResult = PostResult.Failed
                _error = NoAnswerMessage()
                Return False
            End If

            IO.File.AppendAllText(IO.Path.ChangeExtension(DataFile, ".posts.txt"), observation.ToString() & Environment.NewLine)
            _lastPostResult = PostResult.Success
            Return True
        End Function

        Public ReadOnly Property ErrMsg As String
            Get
                Return _error
            End Get
        End Property

        Public ReadOnly Property LastErrorMessage As String
            Get
                Return _error
            End Get
        End Property

        Public ReadOnly Property LastPostResult As PostResult
            Get
                Return _lastPostResult
            End Get
        End Property

        Public ReadOnly Property IsResponding As Boolean
            Get
                Return _isResponding
            End Get
        End Property

        ' The host answers only on this machine and only when its data file can be read.
        Private Function Answers() As Boolean
            _sections = Nothing
            Dim host As String = If(_primaryHost, "").Trim()
            If (host = "127.0.0.1" OrElse String.Equals(host, "localhost", StringComparison.OrdinalIgnoreCase)) AndAlso IO.File.Exists(DataFile) Then
                _sections = ReadSections(DataFile)
            End If

            _isResponding = _sections IsNot Nothing
            If Not _isResponding Then _error = NoAnswerMessage()
            Return _isResponding
        End Function

        ' The section under key; False with the error set when the host does not answer or lacks it.
        Private Function Lookup(key As String, unknownMessage As String, ByRef values As Dictionary(Of String, String)) As Boolean
            If Not _isResponding Then
                _error = NoAnswerMessage()
                Return False
            End If
            If _sections.TryGetValue(key, values) Then Return True
            _error = unknownMessage
            Return False
        End Function

        Private Function NoAnswerMessage() As String
            Return String.Format("The host at {0} does not answer.", If(_primaryHost, "").Trim())
        End Function

        Private Function BuildReply() As AuthenticationReply
            Dim reply As New AuthenticationReply()
            Dim values As Dictionary(Of String, String) = Nothing
            If _sections.TryGetValue("reader " & If(_readerId, "").Trim(), values) Then
                reply.HasError = False
                Integer.TryParse(ValueOf(values, "Station"), NumberStyles.Integer, CultureInfo.InvariantCulture, reply.AssignedStationNumber)
            Else
                reply.HasError = True
                reply.ErrMsg = String.Format("Reader {0} is not registered with the host.", _readerId)
                reply.AssignedStationNumber = 0
            End If
            Return reply
        End Function

        Private Shared Function ValueOf(values As Dictionary(Of String, String), key As String) As String
            Dim value As String = Nothing
            values.TryGetValue(key, value)
            Return value
        End Function

        ' Reads "[kind name]" sections of "Key=Value" lines; ';' starts a comment line.
        Private Shared Function ReadSections(path As String) As Dictionary(Of String, Dictionary(Of String, String))
            Dim sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
            Dim current As Dictionary(Of String, String) = Nothing

            For Each rawLine As String In IO.File.ReadAllLines(path)
                Dim line As String = rawLine.Trim()
                If line.Length = 0 OrElse line.StartsWith(";") Then Continue For

                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    Dim words As String() = line.Substring(1, line.Length - 2).Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                    current = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    sections(String.Join(" ", words)) = current
                ElseIf current IsNot Nothing AndAlso line.Contains("=") Then
                    Dim i As Integer = line.IndexOf("="c)
                    current(line.Substring(0, i).Trim()) = line.Substring(i + 1).Trim()
                End If
            Next

            Return sections
        End Function

    End Class

End Namespace
