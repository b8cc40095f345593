Namespace Initialization_Station
''' <summary>
''' Startup main form on OvertureForm_Neutral; its one big button opens the station form.
''' </summary>
Public Class Form_BigButtons_NoImage
    Inherits NorthernApex.Windows.Forms.OvertureForm_Neutral

    Private Sub OnStationClick(sender As Object, e As EventArgs) Handles btnStation.Click
        Using station As New frmMain()
            Global.App.Holders.StartupApplication.ApplyFormDefaults(station)
            station.ShowDialog(Me)
        End Using
    End Sub

End Class
End Namespace
