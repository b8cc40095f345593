' Stand-in for the maker's logging library: every entry is written as one line to standard error.
Namespace NorthernApex
Public Class Logger

    Public Enum LogLevel
        Debug
        Info
        Err
        [Error]
        Exception
    End Enum

    Public Shared Sub Log(level As LogLevel, format As String, ParamArray args As Object())
        WriteLine(level, String.Format(format, args))
    End Sub

    Public Shared Sub LogEvent(level As LogLevel, format As String, ParamArray args As Object())
        WriteLine(level, String.Format(format, args))
    End Sub

    Public Shared Sub WriteToLogs(level As LogLevel, title As String, message As String)
        WriteLine(level, title & ": " & message)
    End Sub

    Private Shared Sub WriteLine(level As LogLevel, text As String)
        Console.Error.WriteLine("{0:yyyy-MM-dd HH:mm:ss.fff} {1} {2}", DateTime.Now, level, text)
    End Sub

    ''' <summary> The system log: the same lines as Logger. </summary>
    Public NotInheritable Class LogSys
        Public Shared Sub Log(level As LogLevel, format As String, ParamArray args As Object())
            Logger.Log(level, format, args)
        End Sub
    End Class
End Class
End Namespace
