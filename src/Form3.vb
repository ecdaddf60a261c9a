''' <summary>
''' Shows the result of the file checks. On load it lists every checked file as OK or NG, in the
''' same order as the log numbering, and keeps a matching list of graph names, so one row index
''' finds both temp{n}.log and the row's picture. Selecting a row shows that log and graph. The
''' store button is enabled only when ErrExist is False; it asks for a job through SelGyoumuFrm,
''' loads hosei.csv into a new RuikaData, then opens Form4 modally. The end button differs from the
''' back button only in setting AppClose before closing.
''' </summary>
Public Class Form3

    ' Graph file of each listed file. A file's place in the list is its log number.
    Private graph As New List(Of String)

    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = getExeTitle()
        ListView1.View = View.Details
        ListView1.Columns.Add("結果", 50, HorizontalAlignment.Center)
        ListView1.Columns.Add("対象ファイル", ListView1.Width - 54, HorizontalAlignment.Left)

        ' The log numbers follow outputLog and outputOdanLog: base CSV, structure CSV, profile
        ' Excel, cross-section CSV, cross-section Excel.
        Dim index As Integer
        For index = 0 To KisoCsvNum - 1
            ' Only base and cross-section CSVs get a graph name, such as kiso0, or odan1 for the
            ' second cross-section file; every other kind passes an empty name and shows no
            ' picture.
            addFile(KisoCsv(index), KisoCsvErr(index), "kiso" & index)
        Next
        For index = 0 To KozoCsvNum - 1
            addFile(KozoCsv(index), KozoCsvErr(index), "")
        Next
        For index = 0 To JudanXlsNum - 1
            addFile(JudanXls(index), JudanXlsErr(index), "")
        Next
        For index = 0 To OdanCsvNum - 1
            addFile(OdanCsv(index), OdanCsvErr(index), "odan" & index)
        Next
        For index = 0 To OdanXlsNum - 1
            addFile(OdanXls(index), OdanXlsErr(index), "")
        Next

        If ErrExist Then
            Label1.Text = "エラーがあります。データ格納はできません。"
            Label1.ForeColor = Color.Red
        Else
            Label1.Text = "エラーはありません。"
        End If
        ' The store button stays off while any listed file failed its check.
        Button1.Enabled = Not ErrExist

        ' Selecting the first row fires SelectedIndexChanged, so temp0.log appears at once; an
        ' empty list shows nothing.
        If ListView1.Items.Count > 0 Then ListView1.Items(0).Selected = True
    End Sub

    Private Sub addFile(ByVal fpath As String, ByVal err As Boolean, ByVal pict As String)
        Dim item As ListViewItem = ListView1.Items.Add(If(err, "NG", "OK"))
        item.SubItems.Add(fpath)
        If err Then item.ForeColor = Color.Red
        graph.Add(pict)
    End Sub

    '選択されたファイルのログとグラフを表示
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.SelectedIndices.Count = 0 Then Exit Sub
        Dim sel As Integer = ListView1.SelectedIndices(0)
        Dim appPath As String = Application.StartupPath

        ' The log is read as code page 932 (Shift_JIS). The row index is the log number, so the
        ' list order must follow the numbering the checks used.
        TextBox1.Text = System.IO.File.ReadAllText(appPath & "\temporary\temp" & sel & ".log", _
                                                   System.Text.Encoding.GetEncoding(932))

        ' The previous image is disposed before it is replaced, so its memory is not held until
        ' collection.
        If PictureBox1.Image IsNot Nothing Then PictureBox1.Image.Dispose()
        PictureBox1.Image = Nothing
        Dim jpg As String = appPath & "\temporary\" & graph(sel) & ".jpg"
        If graph(sel) <> "" AndAlso System.IO.File.Exists(jpg) Then
            ' Read into memory, so the file is not held open and Form2 can delete it.
            PictureBox1.Image = Image.FromStream(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(jpg)))
        End If
    End Sub

    '「データ格納」ボタン押下
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Using frm As New SelGyoumuFrm
            Data_GyoumuInfo = frm.getGyoumuInfo()
        End Using
        ' SelGyoumuFrm returns -999 when its cancel button is pressed, and then nothing is stored.
        If Data_GyoumuInfo.GyoumuID = -999 Then Exit Sub

        RuikaData = New RuikaClass
        ' inputHoseiList returns 1 when the correction file cannot be read, for example when it is
        ' missing; the store stops before Form4 opens.
        If RuikaData.inputHoseiList(Application.StartupPath, "hosei.csv") = 1 Then
            MessageBox.Show("補正値を読み込めませんでした。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Using frm4 As New Form4
            frm4.ShowDialog()
        End Using
    End Sub

    '「戻る」ボタン押下
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    '「終了」ボタン押下
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        AppClose = True
        Me.Close()
    End Sub

End Class
