''' <summary>
''' Shows help text, and closing or leaving the window ends the program.
''' </summary>
Public Class Help

    ''' <summary>
    ''' End terminates the whole process, not just this form.
    ''' </summary>
    Private Sub Help_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        End
    End Sub

    Private Sub Help_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        End
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub
End Class
