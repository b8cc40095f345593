Namespace Initialization_Station
''' <summary> Asks for the password that guards the options. </summary>
Public Class frmEnterPassword
    Inherits Form

    ''' <summary>
    ''' Setting UseSystemPasswordChar masks what is typed, but PasswordText still returns the real
    ''' text.
    ''' </summary>
    Private ReadOnly txtPassword As New TextBox With {.UseSystemPasswordChar = True, .Location = New Point(12, 12), .Width = 276}
    ''' <summary>
    ''' Because DialogResult is set on both buttons, clicking one closes the modal dialog, and
    ''' ShowDialog returns that result with no click handler needed.
    ''' </summary>
    Private ReadOnly btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(132, 48)}
    Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(213, 48)}

    Public Sub New()
        Me.Text = "Password"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(300, 84)
        Me.Controls.AddRange(New Control() {txtPassword, btnOK, btnCancel})
        ' Enter acts as OK and Escape as Cancel, so the keyboard closes the dialog with the same
        ' results as the buttons.
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    Public ReadOnly Property PasswordText As String
        Get
            ' A modal form is hidden, not disposed, when it closes, so callers can read this after
            ' ShowDialog returns and before they dispose the form.
            Return txtPassword.Text
        End Get
    End Property

End Class
End Namespace
