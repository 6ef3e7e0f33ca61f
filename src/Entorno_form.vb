''' <summary>
''' Lets the user choose between two environments with two radio buttons and keeps the choice in the
''' shared field entorno, which stays set after the form closes. Load shows the stored value, a
''' change to the second button writes 1 or 0, and the accept button closes the form.
''' </summary>
Public Class Entorno_form
    Public Shared entorno As Integer = 0
    Public Shared _auth As String
    Private Sub Entorno_form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The buttons are enabled only for this exact value of _auth.
        If _auth = "usuario.admin" Then
            RadioButton1.Enabled = True
            RadioButton2.Enabled = True
        End If
        ' Any value other than 1 selects the first button.
        If entorno = 1 Then
            RadioButton2.Checked = True
        Else
            RadioButton1.Checked = True
        End If
        Me.BringToFront()
    End Sub

    Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked = True Then
            entorno = 1
        Else
            ' Unchecking this button stores 0.
            entorno = 0
        End If
    End Sub

    Private Sub aceptar_entorno_Click(sender As Object, e As EventArgs) Handles aceptar_entorno.Click
        Me.Close()
    End Sub

    Private Sub Entorno_form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter (character code 13) is marked handled, so it does nothing here.
        If Asc(e.KeyChar) = Keys.Return Then
            e.Handled = True
        End If
    End Sub
End Class
