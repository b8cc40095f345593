' Stand-in for the maker's forms library: the form validator, the base form, the title bar, the
' hidden string table (it answers with the string's id, never its text), and the two tab control
' types of the DevExpress suite on the plain Windows Forms tabs.
Namespace NorthernApex
Public Module LanguageStrings
    Public Function GetLanguageString(id As Integer) As String
        Return id.ToString()
    End Function
End Module

Public Class StringManager
    Public Shared ReadOnly Property Instance As New StringManager()

    Public Function getLanguageString(id As Integer, ParamArray args As Object()) As String
        Return String.Join(" ", New Object() {id}.Concat(args))
    End Function
End Class

Public NotInheritable Class WinUI
    ''' <summary> Puts a top bar with the form's text on the form. </summary>
    Public Shared Sub AddTitleBarToForm(form As Form)
        Dim bar As New Label With {.Text = form.Text, .Dock = DockStyle.Top, .Height = 32, .TextAlign = ContentAlignment.MiddleLeft,
                                   .BackColor = Color.DimGray, .ForeColor = Color.White, .Font = New Font(form.Font.FontFamily, 12.0F, FontStyle.Bold)}
        form.Controls.Add(bar)
    End Sub
End Class
End Namespace

Namespace NorthernApex.Windows.Forms
Public Class OvertureForm_Neutral
    Inherits Form
End Class

''' <summary> Required-field and pattern rules, checked whenever a ruled control's text changes. </summary>
Public Class FormValidator
    Public Event ControlValidated(control As Control, isValid As Boolean)

    Private ReadOnly mRules As New List(Of Tuple(Of Control, String, String, Boolean))
    Private mContainer As Control

    ''' <summary> Rules may be added for the controls inside container; the numbers and flags are kept by the maker's library only. </summary>
    Public Sub AttachEvents(container As Control, top As Integer, left As Integer, spacing As Integer, showErrors As Boolean, validateOnChange As Boolean)
        mContainer = container
    End Sub

    Public Sub AddControlRule(control As Control, pattern As String, message As String, required As Boolean)
        mRules.Add(Tuple.Create(control, pattern, message, required))
        AddHandler control.TextChanged, Sub(sender As Object, e As EventArgs) RaiseEvent ControlValidated(control, IsValid())
    End Sub

    ''' <summary> True when every rule holds: required text is there and matches its pattern. </summary>
    Public Function IsValid() As Boolean
        Return mRules.All(Function(rule) Not (rule.Item4 AndAlso rule.Item1.Text.Trim().Length = 0) AndAlso
                              (String.IsNullOrEmpty(rule.Item2) OrElse Text.RegularExpressions.Regex.IsMatch(rule.Item1.Text, rule.Item2)))
    End Function
End Class
End Namespace

Namespace DevExpress.XtraTab
Public Class XtraTabControl
    Inherits TabControl
End Class

Public Class XtraTabPage
    Inherits TabPage
End Class
End Namespace
