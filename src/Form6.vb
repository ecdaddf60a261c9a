''' <summary>
''' Asks the user how to treat data that is already stored. Load shows the text built up in InfoSb,
''' and each button closes the form after setting UdFlag to the code that Form4 reads.
''' </summary>
Public Class Form6

    ' Form4 reads UdFlag: 3 overwrite this row, 4 keep this row, 1 overwrite all, 2 keep all.
    Private Sub Form6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Label1.Text = InfoSb.ToString()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        UdFlag = 3
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        UdFlag = 4
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' StoreTests sees this dialog open only once per store when すべてはい or すべていいえ is pressed, so
        ' the all-row answers are not asked again.
        UdFlag = 1
        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        UdFlag = 2
        Me.Close()
    End Sub

End Class
