''' <summary>
''' Shows a notice titled with getExeTitle and closes when Button1 is clicked; in StoreTests it
''' opens after the rows have been stored.
''' </summary>
Public Class Form5

    Private Sub Form5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = getExeTitle()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

End Class
