''' <summary>
''' Sets Form1's sender name from TextBox1, then closes.
''' </summary>
Public Class Form2

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Form1.SetMyName(TextBox1.Text)
        Me.Close()
    End Sub
End Class
