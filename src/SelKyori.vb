''' <summary>
''' Lets the user pick one of several distance markers that match the target river and marker name.
''' Load fills a seven-column list from the 1-based HitDistData, and Button1 returns the chosen row.
''' </summary>
Public Class SelKyori

    ' Lists HitDistData(1) to HitDistData(HitDistNum); the chosen row's index is returned in
    ' SelectedHitDistIdx.
    Private Sub SelKyori_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Label1.Text = "河川名：" & TarRivName & "　　距離標名：" & TarDistName & vbCrLf & _
                      "該当する距離標が複数あります。格納する距離標を選択してください。"
        For Each title As String In New String() {"整備局", "事務所", "管轄", "河川名", "距離標名", "距離", "分派"}
            ListView1.Columns.Add(title, 98)
        Next

        Dim i As Integer
        For i = 1 To HitDistNum
            With HitDistData(i)
                ListView1.Items.Add(New ListViewItem(New String() {.seibi, .office, .kankatsu, .kasen, .mName, .dist, .bunpa}))
            End With
        Next
        ' This assumes HitDistNum is at least 1, because row 0 must exist.
        ListView1.Items(0).Selected = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If ListView1.SelectedIndices.Count = 0 Then Exit Sub
        ' Adding 1 turns the 0-based list index back into HitDistData numbering; if no row is
        ' selected, the form stays open.
        SelectedHitDistIdx = ListView1.SelectedIndices(0) + 1
        Me.Close()
    End Sub

End Class
