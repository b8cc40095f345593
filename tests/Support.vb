<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary> Field files for the reader stand-in, and waiting while forms get their messages. </summary>
Module Support
    Public Const BlankTag As String = "E2801105200074B3A1B20001 300833B2DDD9014000000001"
    Public Const SecondTag As String = "E2801105200074B3A1B20002 300833B2DDD9014000000002"

    ''' <summary> A field file named M5E0001 (the reader the host knows) in a new folder. </summary>
    Public Function FieldFile(ParamArray tagLines As String()) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, "M5E0001.field")
        IO.File.WriteAllLines(file, tagLines)
        Return file
    End Function

    ''' <summary> Pumps window messages until the condition holds; False when time ran out. </summary>
    Public Function WaitFor(condition As Func(Of Boolean), Optional timeout_ms As Integer = 8000) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Not condition()
            If watch.ElapsedMilliseconds > timeout_ms Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return True
    End Function
End Module
