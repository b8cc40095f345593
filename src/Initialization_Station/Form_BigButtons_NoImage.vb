Namespace Initialization_Station
''' <summary>
''' Startup main form; its behavior is inherited entirely from OvertureForm_Neutral.
''' </summary>
Public Class Form_BigButtons_NoImage
    Inherits NorthernApex.Windows.Forms.OvertureForm_Neutral


End Class
End Namespace
