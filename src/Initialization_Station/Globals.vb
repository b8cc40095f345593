Namespace Initialization_Station
''' <summary> Messages and application helpers shared by the station's forms. </summary>
Public Module Globals

    ''' <summary> The texts of the RFID status label. </summary>
    Public NotInheritable Class FormatMessages
        Public Const ProgramBegin As String = "Place the door's tag on the reader."
        Public Const CatlabUsed As String = "Tag written, verifying..."
        Public Const CatlabBlank As String = "Tag not written, trying again..."
        Public Const CatlabRegistered As String = "Tag written and verified."
        Public Const TimeOut As String = "No tag was written in time."
    End Class

    Public NotInheritable Class AppSettings
        ''' <summary> Leaves the screen readable for a moment, then ends the application. </summary>
        Public Shared Sub WaitAndExit()
            Threading.Thread.Sleep(3000)
            Application.Exit()
        End Sub
    End Class

End Module
End Namespace
