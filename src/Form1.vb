' Main form of a survey-results checker. The user picks a folder named DATA, and the form scans
' its WZYUO_ subfolders and sorts qualifying CSV and XLS files by name into five lists. On Shown
' it loads the kasen and suikei definitions from CSV files next to the executable, reads
' connection settings from config.txt and warns if Excel cannot be found. The chosen folder flows
' from Button15_Click to TextBox1, then to TextChanged, GetTargetFiles and addList. The start
' button copies the five lists into shared path and error-flag arrays, hides this form and runs
' Form2 modally, then closes or reappears depending on the shared AppClose flag.
Imports System.Text
Imports System.IO

Public Class Form1

#Region "Windowsフォーム デザイナによって生成されたコード"

    ''' <summary>
    ''' STAThread is needed because the form opens shell dialogs such as FolderBrowserDialog. Run
    ''' shows the default My.Forms instance and returns when it closes.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(My.Forms.Form1)
    End Sub

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化を InitializeComponent() 呼び出しの後で追加します。

    End Sub

#End Region

    'フォームロード
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.KeyPreview = True

        ListView2.View = View.Details
        ' Each list gets one column 4 pixels narrower than the control. Routing is done in
        ' addList: ListView2 takes A2 code 001, ListView3 takes A2 codes 002 and 003, ListView4
        ' takes A1 .xls, ListView5 takes A4 .csv and ListView6 takes A3 .xls.
        ListView2.Columns.Add("対象ファイル", ListView2.Width - 4, HorizontalAlignment.Left)
        ListView3.View = View.Details
        ListView3.Columns.Add("対象ファイル", ListView3.Width - 4, HorizontalAlignment.Left)
        ListView4.View = View.Details
        ListView4.Columns.Add("対象ファイル", ListView4.Width - 4, HorizontalAlignment.Left)
        ListView5.View = View.Details
        ListView5.Columns.Add("対象ファイル", ListView5.Width - 4, HorizontalAlignment.Left)
        ListView6.View = View.Details
        ListView6.Columns.Add("対象ファイル", ListView6.Width - 4, HorizontalAlignment.Left)
        ' Read-only but kept white so it still looks like an input; its value only ever comes from
        ' the folder dialog.
        TextBox1.ReadOnly = True
        TextBox1.BackColor = Color.White

        '作業ディレクトリの存在チェック
        Dim strDir As String = Application.StartupPath + "\temporary"
        If System.IO.Directory.Exists(strDir) = False Then
            ' フォルダが存在しない場合は作成する
            System.IO.Directory.CreateDirectory(strDir)
        End If

    End Sub

    'ターゲットフォルダ選択テキストボックス変更
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

        ' Every change to the path empties all five lists first, including the reset to "" in
        ' Button15_Click. GetTargetFiles only appends, so without this a second folder's files
        ' would be added to the first folder's.
        ListView2.Items.Clear()
        ListView3.Items.Clear()
        ListView4.Items.Clear()
        ListView5.Items.Clear()
        ListView6.Items.Clear()

        If TextBox1.Text <> "" Then
            GetTargetFiles(TextBox1.Text)
        End If

    End Sub

    '「チェック開始ボタン」押下
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim y As Integer

        ' Start is refused only when all five lists are empty; a single file in any list is enough
        ' to continue.
        If ListView2.Items.Count = 0 And _
             ListView3.Items.Count = 0 And _
             ListView4.Items.Count = 0 And _
             ListView5.Items.Count = 0 And _
             ListView6.Items.Count = 0 Then
            'ファイルが選択されていません
            MessageBox.Show("ファイルが選択されていません。", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        'エラーフラグを初期化
        ErrExist = False

        ' Each list becomes a path array plus a parallel error-flag array, with the count stored
        ' separately. ReDim takes an upper bound, so 3 items give indices 0 to 3, and the loop
        ' fills 0 to 2.
        KisoCsvNum = ListView2.Items.Count
        ReDim KisoCsv(KisoCsvNum)
        ReDim KisoCsvErr(KisoCsvNum)
        For y = 0 To ListView2.Items.Count - 1
            KisoCsv(y) = ListView2.Items(y).Text
            KisoCsvErr(y) = False
        Next

        KozoCsvNum = ListView3.Items.Count
        ReDim KozoCsv(KozoCsvNum)
        ReDim KozoCsvErr(KozoCsvNum)
        For y = 0 To ListView3.Items.Count - 1
            KozoCsv(y) = ListView3.Items(y).Text
            KozoCsvErr(y) = False
        Next

        JudanXlsNum = ListView4.Items.Count
        ReDim JudanXls(JudanXlsNum)
        ReDim JudanXlsErr(JudanXlsNum)
        For y = 0 To ListView4.Items.Count - 1
            JudanXls(y) = ListView4.Items(y).Text
            JudanXlsErr(y) = False
        Next

        OdanCsvNum = ListView5.Items.Count
        ReDim OdanCsv(OdanCsvNum)
        ReDim OdanCsvErr(OdanCsvNum)
        For y = 0 To ListView5.Items.Count - 1
            OdanCsv(y) = ListView5.Items(y).Text
            OdanCsvErr(y) = False
        Next

        OdanXlsNum = ListView6.Items.Count
        ReDim OdanXls(OdanXlsNum)
        ReDim OdanXlsErr(OdanXlsNum)
        For y = 0 To ListView6.Items.Count - 1
            OdanXls(y) = ListView6.Items(y).Text
            OdanXlsErr(y) = False
        Next

        ' The form is hidden while Form2 runs. AppClose is reset just before the dialog and read
        ' after it returns, so whatever sets it during Form2 decides whether this form closes or
        ' shows again.
        Me.Hide()

        AppClose = False

        ' Using disposes Form2 as soon as ShowDialog returns.
        Using frm2 As New Form2()
            frm2.ShowDialog()
        End Using

        If AppClose = True Then
            Me.Close()
        Else
            Me.Visible = True
        End If

    End Sub

    '対象ファイル一覧取得
    Public Sub GetTargetFiles(ByVal folder As String)

        ' Only direct subfolders named WZYUO_ plus exactly one uppercase letter or digit are
        ' scanned. For example, WZYUO_3 passes, WZYUO_3a fails the length test, and WZYUO_a fails
        ' the case-sensitive regex. The lists are not cleared here, because TextBox1_TextChanged
        ' does that before calling.
        Dim folderName As String
        Dim checkFolders As New List(Of String)

        '選択されたフォルダの存在を確認する  
        If System.IO.Directory.Exists(folder) = False Then
            MessageBox.Show("河川測量 測量成果サブフォルダ ( " + folder + " ) がありません", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        checkFolders.Clear()

        Dim ee As Integer
        For Each dm As String In System.IO.Directory.GetDirectories(folder)
            folderName = System.IO.Path.GetFileName(dm)
            If folderName.Length = 7 And Microsoft.VisualBasic.Strings.Left(folderName, 6) = "WZYUO_" Then
                If System.Text.RegularExpressions.Regex.IsMatch(Microsoft.VisualBasic.Strings.Right(folderName, 1), "[0-9A-Z]") = True Then
                    checkFolders.Add(dm)
                End If
            End If
        Next

        ' For each accepted subfolder, CSV files are handled before XLS files, and its last
        ' character is passed on for matching. A three-letter pattern such as *.xls can also
        ' return .xlsx files, but addList rejects those by length.
        For ee = 0 To checkFolders.Count - 1
            'csvファイル
            For Each filePath As String In System.IO.Directory.GetFiles(checkFolders.Item(ee), "*.csv")
                addList(filePath, Microsoft.VisualBasic.Strings.Right(checkFolders.Item(ee), 1))
            Next

            'xlsファイル
            For Each filePath As String In System.IO.Directory.GetFiles(checkFolders.Item(ee), "*.xls")
                addList(filePath, Microsoft.VisualBasic.Strings.Right(checkFolders.Item(ee), 1))
            Next
        Next

        ' This message appears only when no file qualified for any of the five lists.
        If ListView2.Items.Count = 0 And _
            ListView3.Items.Count = 0 And _
            ListView4.Items.Count = 0 And _
            ListView5.Items.Count = 0 And _
            ListView6.Items.Count = 0 Then
            '該当データなし
            MessageBox.Show("該当するデータがありません", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If


    End Sub

    '対象ファイル振り分け
    Private Sub addList(ByVal fpath As String, ByVal str As String)
        ' A name must be exactly 12 characters: WZ, the folder character, a 2-character code, 3
        ' characters and a 4-character extension. For example, WZ3A4012.csv in WZYUO_3 splits into
        ' WZ, 3, A4, the digits 0, 1 and 2, and .csv, so it lands in ListView5.
        Dim fname As String
        fname = System.IO.Path.GetFileName(fpath)

        If fname.Length <> 12 Then
            Exit Sub
        End If

        Dim fm1 As String = Microsoft.VisualBasic.Strings.Left(fname, 2)
        Dim fm2 As String = fname.Substring(2, 1)
        Dim fm3 As String = fname.Substring(3, 2)
        Dim fm4(2) As String
        fm4(0) = fname.Substring(5, 1)
        fm4(1) = fname.Substring(6, 1)
        fm4(2) = fname.Substring(7, 1)
        Dim fm5 As String = Microsoft.VisualBasic.Strings.Right(fname, 4)

        ' The third character must equal the subfolder's last character, so WZ4A4012.csv found
        ' inside WZYUO_3 is ignored.
        If fm1 <> "WZ" Or fm2 <> str Then
            Exit Sub
        End If

        ' A2 files are routed by their three characters alone, with no extension check. Codes 002
        ' and 003 both go to ListView3, and any other value is dropped.
        If fm3 = "A2" Then
            '基礎データチェック
            If fm4(0) + fm4(1) + fm4(2) = "001" Then
                ListView2.Items.Add(fpath)
            ElseIf fm4(0) + fm4(1) + fm4(2) = "002" Then
                ListView3.Items.Add(fpath)
            ElseIf fm4(0) + fm4(1) + fm4(2) = "003" Then
                ListView3.Items.Add(fpath)
            End If
        Else
            '測量成果一覧表チェック
            Dim sr As Integer
            ' For every other code, all three characters must be digits; WZ3A1X01.xls, for
            ' example, is dropped here.
            For sr = 0 To 2
                If System.Text.RegularExpressions.Regex.IsMatch(fm4(sr), "[0-9]") = False Then
                    Exit Sub
                End If
            Next

            ' The extension is compared through UCase, so .csv and .CSV both match. A4 is accepted
            ' only as CSV, and A1 and A3 only as XLS; a pairing such as A4 with .xls matches no
            ' branch.
            If fm3 = "A4" And UCase(fm5) = ".CSV" Then
                ListView5.Items.Add(fpath)
                '"横断データ [CSVファイル]"
            ElseIf fm3 = "A1" And UCase(fm5) = ".XLS" Then
                ListView4.Items.Add(fpath)
                '"様式-縦断測量成果整理表 [EXCELファイル]"
            ElseIf fm3 = "A3" And UCase(fm5) = ".XLS" Then
                ListView6.Items.Add(fpath)
                '"様式-横断測量成果整理表 [EXCELファイル]"
            End If
        End If
    End Sub

    'ターゲットフォルダ選択
    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        Dim fbd As FolderBrowserDialog

        ' Clearing the box first fires TextChanged, which empties the lists. A cancel or a
        ' rejected folder therefore leaves both the box and the lists empty.
        TextBox1.Text = ""

        fbd = Me.FolderBrowserDialog1

        ' ダイアログ上部に表示する説明テキスト
        fbd.Description = "フォルダを指定してください。"

        ' [参照]ボタンが押された時の最初のフォルダを指定する
        fbd.RootFolder = System.Environment.SpecialFolder.Desktop

        '新しいフォルダの作成ボタンを表示しない
        fbd.ShowNewFolderButton = False

        ' ［フォルダーの参照］ダイアログを表示する
        If fbd.ShowDialog(Me) = DialogResult.OK Then


            Dim folderName As String

            folderName = System.IO.Path.GetFileName(fbd.SelectedPath)

            ' Only the selected folder's own name is checked, not its parents; it must be DATA.
            If folderName <> "DATA" Then
                'マスタフォルダ（DATAフォルダ）を選択してください
                MessageBox.Show("フォルダ名が 「DATA」 のフォルダを指定してください", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Assigning the path fires TextChanged, which performs the scan.
            TextBox1.Text = fbd.SelectedPath

            ' [OK]ボタンがクリックされたとき、選択されたディレクトリを利用して
            ' 処理を行う

        End If

        fbd.Dispose()
        fbd = Nothing

    End Sub


    'config.txt読み込み
    Private Sub setDbInfo()

        ' config.txt is read in code page 932 (Shift_JIS) as six lines in a fixed order: server,
        ' port, user id, password, database and encoding. If the file is missing or has fewer than
        ' six lines, ReadLine returns Nothing and Trim throws. The catch then blanks all six
        ' values, including those already read.
        Try

            Using fReader As StreamReader = _
            New StreamReader(Application.StartupPath + "\config.txt", _
            System.Text.Encoding.GetEncoding(932))

                DBSERVER = fReader.ReadLine.Trim
                DBPORT = fReader.ReadLine.Trim
                DBID = fReader.ReadLine.Trim
                DBPASS = fReader.ReadLine.Trim
                DBNAME = fReader.ReadLine.Trim
                DBENC = fReader.ReadLine.Trim

            End Using

        Catch ex As Exception

            DBPORT = ""
            DBID = ""
            DBPASS = ""
            DBNAME = ""
            DBSERVER = ""
            DBENC = ""

        End Try

    End Sub

    'DBより定義情報設定
    Private Function setListDB() As Integer

        'データセットオブジェクトの生成
        Dim myDataSet As DataSet
        'データテーブルオブジェクトの生成
        Dim myDataTable As DataTable
        'データ行オブジェクトの生成
        Dim myDataRow As DataRow

        Dim ConfSuikei As ConfSuikei

        Dim ConfKasen As ConfKasen

        '対象DBの接続情報
        Dim CONNECT_STR As String = "Server=" + DBSERVER + ";Port=" + DBPORT + ";User Id=" + DBID + ";Password=" + DBPASS + ";Database=" + DBNAME + ";Encoding=" + DBENC

        ' The six config values are joined into an Npgsql connection string. Any failure in
        ' connecting, querying or converting a cell returns 1; 0 is returned only after both
        ' tables have loaded.
        Try
            '接続オブジェクト生成
            Using myConnection As New Npgsql.NpgsqlConnection
                With myConnection

                    '接続文字列設定
                    .ConnectionString = CONNECT_STR
                    'DBに接続する
                    .Open()

                End With

                ' Columns are taken by position: suikei column 0 becomes id and column 1 becomes
                ' name.
                Using comd1 As New Npgsql.NpgsqlDataAdapter("select * from suikei;", myConnection)

                    '対象テーブルを登録したデータセットオブジェクトを生成
                    myDataSet = New DataSet("temp")
                    '対象テーブルをデータセットオブジェクトに割り当てる
                    comd1.Fill(myDataSet, "temp")
                    '作成したデータセットからデータテーブルを取得
                    myDataTable = myDataSet.Tables("temp")

                End Using

                'データセットオブジェクトに登録されているテーブルからデータ行オブジェクトを生成（カラムのリストでもある）
                ConfSuikTB.Clear()
                ' ConfSuikTB is cleared only after the suikei query succeeds. If the kasen query
                ' fails afterwards, ConfSuikTB already holds database rows while ConfKsnTB keeps
                ' its previous contents.
                For Each myDataRow In myDataTable.Rows

                    ConfSuikei.id = myDataRow.Item(0)
                    ConfSuikei.name = myDataRow.Item(1)
                    ConfSuikTB.Add(ConfSuikei)

                Next myDataRow

                Using comd1 As New Npgsql.NpgsqlDataAdapter("select * from kasen;", myConnection)

                    '対象テーブルを登録したデータセットオブジェクトを生成
                    myDataSet = New DataSet("temp")
                    '対象テーブルをデータセットオブジェクトに割り当てる
                    comd1.Fill(myDataSet, "temp")
                    '作成したデータセットからデータテーブルを取得
                    myDataTable = myDataSet.Tables("temp")

                End Using


                'データセットオブジェクトに登録されているテーブルからデータ行オブジェクトを生成（カラムのリストでもある）
                ConfKsnTB.Clear()
                For Each myDataRow In myDataTable.Rows

                    ' Kasen columns 0 to 3 map to id, name, minDist and maxDist. Each cell is
                    ' converted implicitly to its field's type, so a database null raises an error
                    ' and the function returns 1.
                    ConfKasen.id = myDataRow.Item(0)
                    ConfKasen.name = myDataRow.Item(1)
                    ConfKasen.minDist = myDataRow.Item(2)
                    ConfKasen.maxDist = myDataRow.Item(3)
                    ConfKsnTB.Add(ConfKasen)

                Next myDataRow

            End Using

            setListDB = 0

        Catch ex As Exception

            setListDB = 1

        End Try

    End Function

    '河川名定義情報ロード
    Public Function setKasenList() As Integer
        ' KasenNameList is cleared before the Try, so after a failure it keeps only the lines read
        ' before the error.
        Dim i As Integer

        KasenNameList.Clear()

        Try

            Using fReader As StreamReader = _
            New StreamReader(Application.StartupPath + "\kasenlist.csv", _
            System.Text.Encoding.GetEncoding(932))

                Dim splitstr() As String
                Dim Kasens As ConfkasenNameList

                Do While fReader.Peek() <> -1
                    ' Each line holds a number, a suikei and any number of names. For example,
                    ' "10,2,nameA,,nameB" gives number 10, suikei 2 and the names nameA and nameB,
                    ' with the empty field skipped. A line with no comma makes splitstr(1) throw,
                    ' and the function returns 1.
                    splitstr = Split(fReader.ReadLine(), ",")
                    Kasens.number = splitstr(0).Trim()
                    Kasens.suikei = splitstr(1).Trim()
                    ' A new list is created for every line, so one line's names are never appended
                    ' to the previous line's list.
                    Kasens.names = New List(Of String)

                    For i = 2 To splitstr.Length - 1
                        If splitstr(i).Trim() <> "" Then
                            Kasens.names.Add(splitstr(i).Trim())
                        End If
                    Next

                    KasenNameList.Add(Kasens)
                Loop

            End Using
            setKasenList = 0

        Catch ex As Exception

            setKasenList = 1

        End Try

    End Function

    '定義情報ロード
    Private Function setListCSV() As Integer

        ' Both tables are cleared up front, so a reload does not duplicate entries. If a later
        ' line fails, the tables are left partly filled and the function returns 1.
        ConfKsnTB.Clear()
        ConfSuikTB.Clear()

        Try

            Dim splitstr() As String

            Using fReader As StreamReader = _
            New StreamReader(Application.StartupPath + "\kasen.csv", _
            System.Text.Encoding.GetEncoding(932))

                Dim ConfKasen As ConfKasen

                ' Peek returns -1 at end of stream. A trailing empty line splits into a single
                ' field, so reading splitstr(1) throws and the whole load reports failure.
                Do While fReader.Peek() <> -1
                    splitstr = Split(fReader.ReadLine(), ",")
                    ConfKasen.id = splitstr(0)
                    ConfKasen.name = splitstr(1)
                    ConfKasen.minDist = splitstr(2)
                    ConfKasen.maxDist = splitstr(3)
                    ConfKsnTB.Add(ConfKasen)
                Loop

            End Using

            Using fReader As StreamReader = _
            New StreamReader(Application.StartupPath + "\suikei.csv", _
            System.Text.Encoding.GetEncoding(932))

                Dim ConfSuikei As ConfSuikei
                Do While fReader.Peek() <> -1
                    splitstr = Split(fReader.ReadLine(), ",")
                    ConfSuikei.id = splitstr(0)
                    ConfSuikei.name = splitstr(1)
                    ConfSuikTB.Add(ConfSuikei)
                Loop

            End Using

            setListCSV = 0

        Catch ex As Exception

            setListCSV = 1

        End Try

    End Function

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Indices 0 to 5 map to levels 6, 5, 2, 1, 3 and 4. With no selection (-1), Check_level is
        ' left unchanged.
        If ComboBox1.SelectedIndex = 0 Then
            Check_level = 6
        ElseIf ComboBox1.SelectedIndex = 1 Then
            Check_level = 5
        ElseIf ComboBox1.SelectedIndex = 2 Then
            Check_level = 2
        ElseIf ComboBox1.SelectedIndex = 3 Then
            Check_level = 1
        ElseIf ComboBox1.SelectedIndex = 4 Then
            Check_level = 3
        ElseIf ComboBox1.SelectedIndex = 5 Then
            Check_level = 4
        End If
    End Sub

    ''' <summary>
    ''' Shown runs once the form is already on screen. The level selector is hidden and the level is
    ''' fixed at 6, the same value index 0 would choose.
    ''' </summary>
    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        ComboBox1.Visible = False
        Label1.Visible = False
        Check_level = 6

        Dim msg As StringBuilder
        Me.Text = getExeTitle()

        '定義ファイルのロード
        If setListCSV() = 1 Then
            MessageBox.Show("定義ファイルの読み込みに失敗しました", "エラー", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If

        '河川名定義情報ロード
        If setKasenList() = 1 Then
            MessageBox.Show("河川データの読み込みに失敗しました", "エラー", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If

        'DB情報ロード
        setDbInfo()

        'excel
        Dim chk6 As System.Type
        Try
            ' GetTypeFromProgID returns Nothing when no Excel.Application ProgID is registered,
            ' which leads to the warning below.
            chk6 = System.Type.GetTypeFromProgID("Excel.Application")
        Catch ex As NotImplementedException
            ' No COM activation here: Excel is found the way CreateObject finds it.
            Try : chk6 = CreateObject("Excel.Application").GetType() : Catch : End Try
        End Try
        ' A missing Excel only produces a warning that the results sheets cannot be checked
        ' correctly; the form stays open and usable.
        If chk6 Is Nothing Then
            msg = New StringBuilder
            msg.Append("Excelがインストールされていないため、")
            msg.Append(ControlChars.NewLine)
            msg.Append("測量成果整理表を正しくチェックすることができません。")
            MessageBox.Show(msg.ToString(), "注意", _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub
End Class
