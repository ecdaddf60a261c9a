Imports Npgsql
Imports System.Text


Public Class Form4
    Const UWAGAKIMODE As Boolean = True                                '上書きフラグにて、使用するメッセージボックスを選択

    ''' <summary>
    ''' Records are stored from index 1, and index 0 is unused. JKisoNum and JKozoNum give the last
    ''' filled index.
    ''' </summary>
    Private JKisoDat() As jKiso
    ''' <summary>
    ''' Refilled for each structure file by setJudanKozoData, which resets JKozoNum to 0 and resizes
    ''' the array with ReDim Preserve to JKozoNum on every row. After a file is read, the array has
    ''' exactly JKozoNum + 1 elements. Every field of elements 1 and up is set again for that file,
    ''' so no row from an earlier file remains.
    ''' </summary>
    Private JKozoDat() As jKozo
    ''' <summary>
    ''' Holds the single record of the current cross-section file, and it is overwritten by each
    ''' file.
    ''' </summary>
    Private OudanDat As odan
    ''' <summary>
    ''' Count of base records read from the current file. The write loop in Form4_Load runs j from 1
    ''' to this value, so a count of 0 skips the file's rows entirely.
    ''' </summary>
    Private JKisoNum As Integer
    ''' <summary>
    ''' Count of structure records read from the current file, used by its write loop in the same
    ''' way as JKisoNum.
    ''' </summary>
    Private JKozoNum As Integer
    ''' <summary>
    ''' Registration date text, set once per load as yyyy-MM-dd. It is written in quotes into
    ''' toroku_date of every inserted or updated row, so all rows of one run share the same date.
    ''' </summary>
    Private KakunoDt As String

    ''' <summary>
    ''' getMarkName uses its own local hosei, not this property.
    ''' </summary>
    Private Property hosei As Double

    ''' <summary>
    ''' Runs the whole import as soon as the form loads. Base files are handled first, then
    ''' structure files, then cross-section files. For each one it reads the file through its reader
    ''' method, then looks up each record by id, fiscal year, distance windows and marker name. A
    ''' record with no stored match is inserted. A record that already exists is updated only when
    ''' UdFlag, usually set through the Form6 dialog, allows it. All writes share one transaction
    ''' that commits after the last file. After that, Form5 is shown and this form closes.
    ''' </summary>
    Private Sub Form4_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'csvデータを読み込み、DBのレコードが存在しない場合は挿入、存在する場合はアップデートクエリをcmdに格納
        Dim dtb As DataTable
        Dim i As Integer, j As Integer
        ' The four bounds are Strings. The Double results of the ±0.0001 arithmetic are converted
        ' to text on assignment, and that text is appended straight into the SQL. They are
        ' reassigned for every record and reused by that record's UPDATE, so the lookup and the
        ' update always use the same window.
        Dim KyoriFrom As String = ""
        Dim KyoriTo As String = ""
        Dim KyoriHyoFrom As String = ""
        Dim KyoriHyoTo As String = ""
        ' query is declared here, outside both Try blocks, so both Catch handlers can still show
        ' the last SQL text that was built.
        Dim query As New StringBuilder

        '登録日時の設定
        Dim kakunoTm As Date = Now.Date
        ' A single date string is used for every record written in this run.
        KakunoDt = kakunoTm.ToString("yyyy-MM-dd")

        'フォームの設定を行う
        FormBorderStyle = FormBorderStyle.FixedSingle
        ' Toggles the control box off from its default, so the window cannot be closed from the
        ' title bar during the load.
        ControlBox = Not ControlBox
        Text = getExeTitle()    '自身のタイトルをファイル名に変更

        Label3.Text = "0%"
        ' The bar runs as a percentage from 0 to 100 rather than as a file count. The value set
        ' after each file is scaled to it by 100 / sum, so with sum 3 the first file gives 33.3
        ' and the label shows 33%.
        ProgressBar1.Maximum = 100
        ProgressBar1.Minimum = 0
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True


        Dim sum As Integer
        ' Progress counts whole files, not rows. With 2 base, 3 structure and 5 cross-section
        ' files, sum is 10 and each finished file adds 10%. With sum 0 no loop runs, so there is
        ' no division by zero.
        sum = KisoCsvNum + KozoCsvNum + OdanCsvNum

        ' Cleared at the start so an overwrite answer left from an earlier load does not carry
        ' into this one.
        UdFlag = 0
        Dim connStr As String
        ' Built from the shared database settings. getMarkName assembles the same string for its
        ' own connection, so both connections reach the same database.
        connStr = "Server=" + DBSERVER + _
                  ";Port=" + DBPORT + _
                  ";User Id=" + DBID + _
                  ";Password=" + DBPASS + _
                  ";Database=" + DBNAME + _
                  ";Encoding=" + DBENC

        ' Every file of all three kinds is written over one connection inside one transaction. Any
        ' exception in the loops rolls back the whole load, including files already finished.
        Try
            'NpgsqlConnectionオブジェクトを作成する
            Using conn As New NpgsqlConnection

                '接続の設定を行う
                conn.ConnectionString = connStr

                'データベースに接続する
                conn.Open()

                '=================================================================
                'トランザクションの開始をPostgreSQLに伝える（BEGIN）
                Using tran As NpgsqlTransaction = conn.BeginTransaction
                    ' Order matters here: all base files are written first, then structure files,
                    ' then cross-section files. The progress arithmetic after each file counts the
                    ' earlier groups through KisoCsvNum and KozoCsvNum, so it depends on this
                    ' order.
                    Try
                        '=================================================================
                        '基礎データの格納
                        '基礎測量のCsv分
                        For i = 0 To KisoCsvNum - 1

                            'Csvを読み込み
                            Label2.Text = KisoCsv(i) & " のデータを格納しています..."
                            ' The load runs on the UI thread, so DoEvents lets the label and
                            ' progress bar repaint between steps.
                            Application.DoEvents()
                            ' Refills JKisoDat and JKisoNum from file i. A marker search per row
                            ' may open the SelKyori dialog before the database writes start.
                            setJudanKisoData(i)

                            'csvレコード数だけ繰り返し
                            For j = 1 To JKisoNum

                                'データ取り込み用Dtb初期化
                                dtb = New System.Data.DataTable
                                dtb.Rows.Clear()

                                ' Distances are matched within ±0.0001 rather than by equality,
                                ' because the columns hold floating values. Mark 12.4 searches
                                ' kyori from 12.3999 to 12.4001.
                                KyoriFrom = CDbl(JKisoDat(j).mark) - 0.0001
                                KyoriTo = CDbl(JKisoDat(j).mark) + 0.0001
                                ' ryusin gets its own ±0.0001 window. A stored row matches only
                                ' when both kyori and ryusin fall inside their windows, so two
                                ' records at the same distance with different ryusin values are
                                ' kept apart.
                                KyoriHyoFrom = CDbl(JKisoDat(j).ryusin) - 0.0001
                                KyoriHyoTo = CDbl(JKisoDat(j).ryusin) + 0.0001

                                '既存レコードの検索
                                query = New StringBuilder
                                ' The lookup key is ksn_id, fiscal year, the kyori window,
                                ' kyori_name and the ryusin window. The UPDATE further down
                                ' repeats the same conditions, so a change to one must be made to
                                ' both; otherwise the update would hit different rows from the
                                ' ones this SELECT found.
                                query.Append("SELECT * FROM judan_kiso2 WHERE ksn_id = ")
                                ' numLiteral throws when the id text is not a number. That ends
                                ' this file's loop and rolls back the whole load through the inner
                                ' Catch, including files already written.
                                query.Append(numLiteral(JKisoDat(j).id))
                                ' The text "null" is matched with IS NULL because "year = NULL"
                                ' never matches in SQL.
                                If JKisoDat(j).sokuryo_date = "null" Then
                                    query.Append(" AND year is null ")
                                Else
                                    query.Append(" AND year = ")
                                    ' Fiscal-year rule: a survey month before April counts toward
                                    ' the previous year. "20150315" is stored as year 2014, and
                                    ' "20150415" as 2015. Characters 4-5 must be a numeric month,
                                    ' so the date must already be padded to 8 characters by the
                                    ' CSV reader.
                                    If (CType(JKisoDat(j).sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                        query.Append(CType(JKisoDat(j).sokuryo_date.Substring(0, 4), Integer) - 1)
                                    Else
                                        query.Append(numLiteral(JKisoDat(j).sokuryo_date.Substring(0, 4)))
                                    End If
                                End If
                                query.Append(" AND kyori >= ")
                                query.Append(KyoriFrom)
                                query.Append(" AND kyori <= ")
                                query.Append(KyoriTo)
                                ' The marker name is bound as a parameter rather than written into
                                ' the SQL text, so a name containing quotes needs no escaping.
                                query.Append(" AND kyori_name = @kyori_name")
                                query.Append(" AND ryusin >= ")
                                query.Append(KyoriHyoFrom)
                                query.Append(" AND ryusin <= ")
                                query.Append(KyoriHyoTo)
                                query.Append(";")

                                'コマンドを作成
                                Using data_adapter As NpgsqlDataAdapter = New NpgsqlDataAdapter(query.ToString, conn)
                                    ' mark_name is the name left by getMarkName. When no kyorihyo
                                    ' row matched, it carries a "temp" prefix, so the record is
                                    ' both looked up and later stored under that prefixed name.
                                    data_adapter.SelectCommand.Parameters.AddWithValue("@kyori_name", JKisoDat(j).mark_name)
                                    'データセット作成
                                    Using data_set As New DataSet("temp")
                                        data_adapter.Fill(data_set, "temp")
                                        ' dtb is the table that Fill creates from the SELECT
                                        ' result. Afterwards only its row count is read, plus, on
                                        ' the update path, the gyomu_no and toroku_date of its
                                        ' first row.
                                        dtb = data_set.Tables("temp")
                                    End Using
                                End Using


                                ' No row within the tolerances means a new insert. Otherwise the
                                ' first matching row supplies the shown business number and
                                ' registration date.
                                If dtb.Rows.Count = 0 Then
                                    'レコードの挿入
                                    query = New StringBuilder
                                    ' Columns and values must stay in the same order. year and
                                    ' sokuryo_date both come from the padded survey date, kyori
                                    ' from getMarkName's distance, and gyomu_no and toroku_date
                                    ' from the current business and KakunoDt.
                                    query.Append("INSERT INTO judan_kiso2 (ksn_id,year,kyori,kyori_name,ryusin,kui_l,kui_r,teibo_l,teibo_r,saisin_kasho,heikin_kasho,sokuryo_date,gyomu_no,toroku_date) values (")
                                    query.Append(numLiteral(JKisoDat(j).id))
                                    query.Append(",")
                                    If JKisoDat(j).sokuryo_date = "null" Then
                                        ' A "null" date writes NULL into year. sokuryo_date
                                        ' further on also becomes NULL, because numLiteral returns
                                        ' "null" unchanged.
                                        query.Append("null")
                                    Else
                                        If (CType(JKisoDat(j).sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                            query.Append(CType(JKisoDat(j).sokuryo_date.Substring(0, 4), Integer) - 1)
                                        Else
                                            query.Append(numLiteral(JKisoDat(j).sokuryo_date.Substring(0, 4)))
                                        End If
                                    End If
                                    query.Append(",")
                                    ' mark holds the three-decimal distance chosen by getMarkName,
                                    ' such as "12.600", so it is appended as it stands without
                                    ' passing through numLiteral.
                                    query.Append(JKisoDat(j).mark)
                                    query.Append(",@kyori_name,")
                                    query.Append(numLiteral(JKisoDat(j).ryusin))
                                    query.Append(",")
                                    query.Append(numLiteral(JKisoDat(j).l_kui))
                                    query.Append(",")
                                    query.Append(numLiteral(JKisoDat(j).r_kui))
                                    query.Append(",")
                                    query.Append(numLiteral(JKisoDat(j).l_teibo))
                                    query.Append(",")
                                    query.Append(numLiteral(JKisoDat(j).r_teibo))
                                    query.Append(",")
                                    query.Append(numLiteral(JKisoDat(j).deepest))
                                    query.Append(",")
                                    query.Append(numLiteral(JKisoDat(j).ave))
                                    query.Append(",")
                                    ' The padded date itself is stored. A CSV date of "2015" is
                                    ' therefore written as 20159999, while year above holds 2015.
                                    query.Append(numLiteral(JKisoDat(j).sokuryo_date))
                                    query.Append(",")
                                    ' Every inserted or updated row is tagged with the current
                                    ' business ID and today's date from KakunoDt.
                                    query.Append(Data_GyoumuInfo.GyoumuID.ToString)
                                    query.Append(",'")
                                    query.Append(KakunoDt)
                                    query.Append("');")

                                    ''コマンドを作成
                                    Using cmd As New NpgsqlCommand(query.ToString, conn)
                                        cmd.Parameters.AddWithValue("@kyori_name", JKisoDat(j).mark_name)
                                        ' The same @kyori_name value as in the lookup is bound.
                                        ' Looking up the same record again therefore finds this
                                        ' row and takes the update path instead of inserting a
                                        ' second copy.
                                        cmd.ExecuteNonQuery()
                                    End Using

                                Else
                                    'アップデート
                                    query = New StringBuilder
                                    ' Only the measured values and the tagging columns are set.
                                    ' The key columns ksn_id, year, kyori and kyori_name stay as
                                    ' they are. ryusin is set to the centre of its own WHERE
                                    ' window, so the row still matches the same key after the
                                    ' update.
                                    query.Append("UPDATE judan_kiso2 SET ryusin = ")
                                    query.Append(numLiteral(JKisoDat(j).ryusin))
                                    query.Append(", kui_l = ")
                                    query.Append(numLiteral(JKisoDat(j).l_kui))
                                    query.Append(", kui_r = ")
                                    query.Append(numLiteral(JKisoDat(j).r_kui))
                                    query.Append(", teibo_l = ")
                                    query.Append(numLiteral(JKisoDat(j).l_teibo))
                                    query.Append(", teibo_r = ")
                                    query.Append(numLiteral(JKisoDat(j).r_teibo))
                                    query.Append(", saisin_kasho = ")
                                    query.Append(numLiteral(JKisoDat(j).deepest))
                                    query.Append(", heikin_kasho = ")
                                    query.Append(numLiteral(JKisoDat(j).ave))
                                    query.Append(", sokuryo_date = ")
                                    query.Append(numLiteral(JKisoDat(j).sokuryo_date))
                                    query.Append(", gyomu_no = ")
                                    query.Append(Data_GyoumuInfo.GyoumuID.ToString)
                                    query.Append(", toroku_date = '")
                                    query.Append(KakunoDt)
                                    ' This WHERE clause repeats the lookup conditions term by
                                    ' term, so the update touches the same rows the SELECT
                                    ' returned, and every one of them if there were several.
                                    query.Append("' where ksn_id = ")
                                    query.Append(numLiteral(JKisoDat(j).id))
                                    If JKisoDat(j).sokuryo_date = "null" Then
                                        query.Append(" and year is null ")
                                    Else
                                        query.Append(" and year = ")
                                        If (CType(JKisoDat(j).sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                            query.Append(CType(JKisoDat(j).sokuryo_date.Substring(0, 4), Integer) - 1)
                                        Else
                                            query.Append(numLiteral(JKisoDat(j).sokuryo_date.Substring(0, 4)))
                                        End If
                                    End If
                                    query.Append(" AND kyori >= ")
                                    query.Append(KyoriFrom)
                                    query.Append(" AND kyori <= ")
                                    query.Append(KyoriTo)
                                    query.Append(" AND kyori_name = @kyori_name")
                                    query.Append(" and ryusin >= ")
                                    query.Append(KyoriHyoFrom)
                                    query.Append(" and ryusin <= ")
                                    query.Append(KyoriHyoTo)
                                    query.Append(";")

                                    ' The water-system and river names serve only the overwrite
                                    ' message. Either lookup returns an empty string when the id
                                    ' is not in its table, and the message then shows a blank
                                    ' name.
                                    Dim skName As String = getSuikeiName(JKisoDat(j).id)
                                    Dim kasenName As String = getKasenName(JKisoDat(j).id)
                                    ' InfoSb is rebuilt from scratch here. When Form6 may open, it
                                    ' therefore describes only this record: the new values from
                                    ' the CSV together with the gyomu_no and toroku_date of the
                                    ' stored row.
                                    InfoSb = New StringBuilder()
                                    InfoSb.Append(" データ種別： 縦断データ(基礎)")
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 水系名： ")
                                    InfoSb.Append(skName)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 河川名： ")
                                    InfoSb.Append(kasenName)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 測量年： ")
                                    If JKisoDat(j).sokuryo_date = "null" Then
                                        InfoSb.Append("空欄です")
                                    Else
                                        ' The message applies the same fiscal-year rule as the
                                        ' SQL, so it shows the year the row is stored under. For
                                        ' example, "20150315" appears as 2014年.
                                        If (CType(JKisoDat(j).sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                            InfoSb.Append(CType(JKisoDat(j).sokuryo_date.Substring(0, 4), Integer) - 1)
                                        Else
                                            InfoSb.Append(JKisoDat(j).sokuryo_date.Substring(0, 4))
                                        End If
                                        InfoSb.Append("年")
                                    End If
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 距離標名： ")
                                    InfoSb.Append(JKisoDat(j).mark_name)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 河口からの距離： ")
                                    InfoSb.Append(JKisoDat(j).mark)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 流心間距離： ")
                                    InfoSb.Append(JKisoDat(j).ryusin)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 業務番号： ")
                                    ' The existing row's values are shown only from the first
                                    ' match. The update, however, applies to every row that falls
                                    ' within the tolerances.
                                    If Convert.IsDBNull(dtb.Rows(0).Item("gyomu_no")) Then
                                        InfoSb.Append("空欄です")
                                    Else
                                        InfoSb.Append(dtb.Rows(0).Item("gyomu_no"))
                                    End If
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 登録日時： ")
                                    If Convert.IsDBNull(dtb.Rows(0).Item("toroku_date")) Then
                                        InfoSb.Append("空欄です")
                                    Else
                                        ' The stored toroku_date is cast to DateTime and shown in
                                        ' the same yyyy-MM-dd form that KakunoDt writes, so old
                                        ' and new registration dates read alike.
                                        InfoSb.Append(CType(dtb.Rows(0).Item("toroku_date"), DateTime).ToString("yyyy-MM-dd"))
                                    End If
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" のデータはすでに存在します。")
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 上書きしますか？")

                                    '上書き問合せダイアログを開く
                                    If Not (UdFlag = 1) And Not (UdFlag = 2) Then
                                        Using upwdg As New Form6
                                            upwdg.ShowDialog()
                                        End Using
                                    End If


                                    ' The stored row is overwritten only when UdFlag is 1 or 3.
                                    ' Any other value leaves the existing row unchanged and moves
                                    ' on to the next record.
                                    If (UdFlag = 1) Or (UdFlag = 3) Then
                                        'コマンドを作成
                                        Using cmd As New NpgsqlCommand(query.ToString, conn)
                                            cmd.Parameters.AddWithValue("@kyori_name", JKisoDat(j).mark_name)
                                            ' The update runs on the load's own connection inside
                                            ' its transaction. It is undone with everything else
                                            ' if any later record or file fails.
                                            cmd.ExecuteNonQuery()
                                        End Using
                                    End If

                                    ' Clearing 3 and 4 makes the dialog ask again for the next
                                    ' existing record.
                                    If (UdFlag = 3) Or (UdFlag = 4) Then
                                        UdFlag = 0
                                    End If

                                End If

                                ' Lets the window repaint and handle pending input between
                                ' records, since the whole load runs on the UI thread.
                                Application.DoEvents()

                            Next j

                            '格納実行状況のプログレスバーを更新
                            Label3.Text = CInt((i + 1) * 100 / sum) & "%"
                            ' After base file i, (i + 1) * 100 / sum gives the percentage of all
                            ' files, which never exceeds 100.
                            ProgressBar1.Value = (i + 1) * 100 / sum
                            Application.DoEvents()

                        Next i

                        '==========================================================================================
                        '構造物データの格納
                        '構造物Csvの数だけループ
                        For i = 0 To KozoCsvNum - 1

                            'Csvを読み込み
                            Label2.Text = KozoCsv(i) & " のデータを格納しています..."
                            Application.DoEvents()
                            ' Refills JKozoDat and JKozoNum from structure file i. getMarkName is
                            ' called for each row, and its dialog may appear, before any structure
                            ' SQL for this file runs.
                            setJudanKozoData(i)

                            '1行ごとのレコード分だけループ
                            For j = 1 To JKozoNum
                                'データ取り込み用Dtb初期化
                                dtb = New System.Data.DataTable
                                dtb.Rows.Clear()

                                ' Holds the stored form of the side for this row. It is computed
                                ' before the lookup because the SELECT, the INSERT and the UPDATE
                                ' all use it.
                                Dim kubunStr As String

                                ' Side text from the header is stored as L or R. Any other value,
                                ' including an empty one, is stored and matched as an empty
                                ' string.
                                If JKozoDat(j).kubun = "左岸" Then
                                    kubunStr = "L"
                                ElseIf JKozoDat(j).kubun = "右岸" Then
                                    kubunStr = "R"
                                Else
                                    kubunStr = ""
                                End If

                                ' mark and fromHyo are strings. Visual Basic converts them to
                                ' Double for the subtraction and converts the result back to text.
                                ' A fromHyo of 5 searches kyori_from_hyo from 4.9999 to 5.0001.
                                KyoriFrom = JKozoDat(j).mark - 0.0001
                                KyoriTo = JKozoDat(j).mark + 0.0001
                                KyoriHyoFrom = JKozoDat(j).fromHyo - 0.0001
                                KyoriHyoTo = JKozoDat(j).fromHyo + 0.0001


                                '既存レコードの検索
                                query = New StringBuilder
                                ' Structure rows are keyed by ksn_id, fiscal year, the kyori
                                ' window, kyori_name, kubun and the kyori_from_hyo window; ryusin
                                ' plays no part here. The UPDATE below repeats exactly these
                                ' conditions.
                                query.Append("select * from judan_kozo2 where ksn_id = ")
                                query.Append(numLiteral(JKozoDat(j).id))
                                If JKozoDat(j).sokuryo_date = "null" Then
                                    query.Append(" AND year is null ")
                                Else
                                    query.Append(" and year = ")
                                    If (CType(JKozoDat(j).sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                        query.Append(CType(JKozoDat(j).sokuryo_date.Substring(0, 4), Integer) - 1)
                                    Else
                                        query.Append(numLiteral(JKozoDat(j).sokuryo_date.Substring(0, 4)))
                                    End If
                                End If
                                query.Append(" AND kyori >= ")
                                query.Append(KyoriFrom)
                                query.Append(" AND kyori <= ")
                                query.Append(KyoriTo)
                                query.Append(" AND kyori_name = @kyori_name")
                                ' kubunStr is only ever "L", "R" or empty, so it is written
                                ' between quotes directly into the text.
                                query.Append(" and kubun = '")
                                query.Append(kubunStr)
                                query.Append("' and kyori_from_hyo >= ")
                                query.Append(KyoriHyoFrom)
                                query.Append(" and kyori_from_hyo <= ")
                                query.Append(KyoriHyoTo)
                                query.Append(";")

                                'コマンドを作成
                                Using data_adapter As NpgsqlDataAdapter = New NpgsqlDataAdapter(query.ToString, conn)
                                    data_adapter.SelectCommand.Parameters.AddWithValue("@kyori_name", JKozoDat(j).mark_name)
                                    'データセット作成
                                    Using data_set As New DataSet("temp")
                                        data_adapter.Fill(data_set, "temp")
                                        dtb = data_set.Tables("temp")
                                    End Using
                                End Using

                                '一致するレコードが不在の場合
                                If dtb.Rows.Count = 0 Then
                                    'レコードの挿入
                                    query = New StringBuilder
                                    ' Column and value order must match. kubun takes the mapped L,
                                    ' R or empty text, while kyori_from_hyo, hyoko and
                                    ' sokuryo_date pass through numLiteral.
                                    query.Append("INSERT INTO judan_kozo2 (ksn_id,year,kyori,kyori_name,kubun,kyori_from_hyo,kozo_name,hyoko,sokuryo_date,gyomu_no,toroku_date")
                                    query.Append(") values (")
                                    query.Append(numLiteral(JKozoDat(j).id))
                                    query.Append(",")
                                    If (CType(JKozoDat(j).sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                        query.Append(CType(JKozoDat(j).sokuryo_date.Substring(0, 4), Integer) - 1)
                                    Else
                                        query.Append(numLiteral(JKozoDat(j).sokuryo_date.Substring(0, 4)))
                                    End If
                                    query.Append(",")
                                    query.Append(JKozoDat(j).mark)
                                    query.Append(",@kyori_name,'")
                                    query.Append(kubunStr)
                                    query.Append("',")
                                    query.Append(numLiteral(JKozoDat(j).fromHyo))
                                    ' The structure name is bound as @kozo_name in the same way as
                                    ' the marker name. Both parameters are added to the command
                                    ' below.
                                    query.Append(",@kozo_name,")
                                    query.Append(numLiteral(JKozoDat(j).height))
                                    query.Append(",")
                                    query.Append(numLiteral(JKozoDat(j).sokuryo_date))
                                    query.Append(",")
                                    query.Append(Data_GyoumuInfo.GyoumuID.ToString)
                                    query.Append(",'")
                                    query.Append(KakunoDt)
                                    query.Append("');")

                                    Using cmd As New NpgsqlCommand(query.ToString, conn)
                                        cmd.Parameters.AddWithValue("@kyori_name", JKozoDat(j).mark_name)
                                        cmd.Parameters.AddWithValue("@kozo_name", JKozoDat(j).name)
                                        cmd.ExecuteNonQuery()
                                    End Using

                                Else 'アップデート
                                    query = New StringBuilder
                                    ' Only kozo_name, hyoko, sokuryo_date, gyomu_no and
                                    ' toroku_date change. Every key column, including kubun and
                                    ' kyori_from_hyo, stays as the lookup found it.
                                    query.Append("UPDATE judan_kozo2 SET kozo_name = @kozo_name")
                                    query.Append(", hyoko = ")
                                    query.Append(numLiteral(JKozoDat(j).height))
                                    query.Append(", sokuryo_date = ")
                                    query.Append(numLiteral(JKozoDat(j).sokuryo_date))
                                    query.Append(", gyomu_no = ")
                                    query.Append(Data_GyoumuInfo.GyoumuID.ToString)
                                    query.Append(", toroku_date = '")
                                    query.Append(KakunoDt)
                                    query.Append("' where ksn_id = ")
                                    query.Append(numLiteral(JKozoDat(j).id))
                                    query.Append(" and year = ")
                                    If (CType(JKozoDat(j).sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                        query.Append(CType(JKozoDat(j).sokuryo_date.Substring(0, 4), Integer) - 1)
                                    Else
                                        query.Append(numLiteral(JKozoDat(j).sokuryo_date.Substring(0, 4)))
                                    End If
                                    query.Append(" AND kyori >= ")
                                    query.Append(KyoriFrom)
                                    query.Append(" AND kyori <= ")
                                    query.Append(KyoriTo)
                                    query.Append(" AND kyori_name = @kyori_name")
                                    query.Append(" and kubun = '")
                                    query.Append(kubunStr)
                                    query.Append("' and kyori_from_hyo >= ")
                                    query.Append(KyoriHyoFrom)
                                    query.Append(" and kyori_from_hyo <= ")
                                    query.Append(KyoriHyoTo)
                                    query.Append(";")

                                    ' As for base rows, the names are used only for the overwrite
                                    ' message and are empty when the id is not found in the name
                                    ' tables.
                                    Dim skName As String = getSuikeiName(JKozoDat(j).id)
                                    Dim kasenName As String = getKasenName(JKozoDat(j).id)
                                    InfoSb = New StringBuilder()
                                    InfoSb.Append(" データ種別： 縦断データ(構造物)")
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 水系名： ")
                                    InfoSb.Append(skName)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 河川名： ")
                                    InfoSb.Append(kasenName)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 測量年： ")
                                    If (CType(JKozoDat(j).sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                        InfoSb.Append(CType(JKozoDat(j).sokuryo_date.Substring(0, 4), Integer) - 1)
                                    Else
                                        InfoSb.Append(JKozoDat(j).sokuryo_date.Substring(0, 4))
                                    End If
                                    InfoSb.Append("年")
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 距離標名： ")
                                    InfoSb.Append(JKozoDat(j).mark_name)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 河口からの距離： ")
                                    InfoSb.Append(JKozoDat(j).mark)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append("  区分： ")
                                    ' The message shows the side as read from the header line, not
                                    ' the mapped L or R stored in the table.
                                    InfoSb.Append(JKozoDat(j).kubun)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 距離標からの距離： ")
                                    InfoSb.Append(JKozoDat(j).fromHyo)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 業務番号： ")
                                    If Convert.IsDBNull(dtb.Rows(0).Item("gyomu_no")) Then
                                        InfoSb.Append("空欄です")
                                    Else
                                        InfoSb.Append(dtb.Rows(0).Item("gyomu_no"))
                                    End If
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 登録日時： ")
                                    If Convert.IsDBNull(dtb.Rows(0).Item("toroku_date")) Then
                                        InfoSb.Append("空欄です")
                                    Else
                                        InfoSb.Append(CType(dtb.Rows(0).Item("toroku_date"), DateTime).ToString("yyyy-MM-dd"))
                                    End If
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" のデータはすでに存在します。")
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(vbCrLf)
                                    InfoSb.Append(" 上書きしますか？")

                                    '上書き問合せダイアログを開く
                                    If Not (UdFlag = 1) And Not (UdFlag = 2) Then
                                        Using upwdg As New Form6
                                            upwdg.ShowDialog()
                                        End Using
                                    End If

                                    If (UdFlag = 1) Or (UdFlag = 3) Then
                                        'コマンドを作成
                                        Using cmd As New NpgsqlCommand(query.ToString, conn)
                                            ' Both named parameters must be bound, since the
                                            ' UPDATE text uses @kozo_name in its SET part and
                                            ' @kyori_name in its WHERE part.
                                            cmd.Parameters.AddWithValue("@kyori_name", JKozoDat(j).mark_name)
                                            cmd.Parameters.AddWithValue("@kozo_name", JKozoDat(j).name)
                                            cmd.ExecuteNonQuery()
                                        End Using
                                    End If

                                    If (UdFlag = 3) Or (UdFlag = 4) Then
                                        UdFlag = 0
                                    End If

                                End If

                                Application.DoEvents()

                            Next j


                            '格納実行状況のプログレスバーを更新
                            Label3.Text = CInt((i + KisoCsvNum + 1) * 100 / sum) & "%"
                            ' Structure files continue counting after all base files. With
                            ' KisoCsvNum 2 and sum 10, the first structure file reaches 30%.
                            ProgressBar1.Value = (i + KisoCsvNum + 1) * 100 / sum
                            Application.DoEvents()
                        Next i

                        '=============================================================================
                        '横断の格納
                        For i = 0 To OdanCsvNum - 1

                            'Csvを読み込み
                            Label2.Text = OdanCsv(i) & " のデータを格納しています..."
                            Application.DoEvents()
                            ' A cross-section file holds one record, so there is no per-row loop
                            ' and progress advances once per file.
                            setOdanData(i)

                            'データ取り込み用Dtb初期化
                            dtb = New System.Data.DataTable
                            dtb.Rows.Clear()

                            ' The bounds come from the single record in OudanDat, which
                            ' setOdanData has just overwritten for file i.
                            KyoriFrom = OudanDat.mark - 0.0001
                            KyoriTo = OudanDat.mark + 0.0001
                            KyoriHyoFrom = OudanDat.ryusin - 0.0001
                            KyoriHyoTo = OudanDat.ryusin + 0.0001

                            '既存レコードが存在するか調べる
                            query = New StringBuilder
                            ' Cross-sections are keyed by ksn_id, fiscal year, the kyori window,
                            ' kyori_name, bunpa and the ryusin window. The UPDATE further down
                            ' repeats the same conditions.
                            query.Append("SELECT * FROM odan2 WHERE ksn_id = ")
                            query.Append(numLiteral(OudanDat.id))
                            If OudanDat.sokuryo_date = "null" Then
                                query.Append(" AND year is null ")
                            Else
                                query.Append(" AND year = ")
                                If (CType(OudanDat.sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                    query.Append(CType(OudanDat.sokuryo_date.Substring(0, 4), Integer) - 1)
                                Else
                                    query.Append(numLiteral(OudanDat.sokuryo_date.Substring(0, 4)))
                                End If
                            End If
                            query.Append(" AND kyori >= ")
                            query.Append(KyoriFrom)
                            query.Append(" AND kyori <= ")
                            query.Append(KyoriTo)
                            query.Append(" AND kyori_name = @kyori_name")
                            ' bunpa comes from the marker search, and "null" there means the
                            ' kyorihyo row had none. It is matched with IS NULL because "= NULL"
                            ' never matches in SQL.
                            If OudanDat.bunpa = "null" Then
                                query.Append(" AND bunpa IS NULL")
                            Else
                                query.Append(" AND bunpa = ")
                                ' A bunpa other than "null" is spliced in without quotes, as the
                                ' text getMarkName took from kyorihyo.
                                query.Append(OudanDat.bunpa)
                            End If
                            query.Append(" AND ryusin >= ")
                            query.Append(KyoriHyoFrom)
                            query.Append(" AND ryusin <= ")
                            query.Append(KyoriHyoTo)
                            query.Append(";")

                            'コマンドを作成
                            Using data_adapter As NpgsqlDataAdapter = New NpgsqlDataAdapter(query.ToString, conn)
                                data_adapter.SelectCommand.Parameters.AddWithValue("@kyori_name", OudanDat.mark_name)
                                'データセット作成
                                Using data_set As New DataSet("temp")
                                    data_adapter.Fill(data_set, "temp")
                                    dtb = data_set.Tables("temp")
                                End Using
                            End Using

                            If dtb.Rows.Count = 0 Then
                                '無ければレコードの挿入
                                query = New StringBuilder
                                ' The base columns come first. The Select Case below closes the
                                ' column list and adds the structure-specific columns for the
                                ' record's flag.
                                query.Append("INSERT INTO odan2 (ksn_id,year,kyori,kyori_name,bunpa,ryusin,kyori_kui_l,kyori_kui_r,mizugiwa_kui_l")
                                query.Append(",mizugiwa_kui_r,sokuten_su,norijiri_l,teinai_heikin_l,norijiri_r,teinai_heikin_r")
                                query.Append(",kozo_flag,sokuryo_date,sokuten_xy,gyomu_no,toroku_date")
                                ' The extra column names added per flag here must stay in the same
                                ' order as the values appended in the second Select Case below.
                                ' Flag 0 adds neither.
                                Select Case OudanDat.flag
                                    ' Each case ends the column list with ") values (", so the
                                    ' values that follow always begin right after it.
                                    Case "0"
                                        query.Append(") values (")
                                    Case "1"                'kozo_flag
                                        query.Append(",kozo_name,toei_haba,kyokyaku_su) values (")
                                    Case "2"
                                        query.Append(",sekidaka,seki_tentan,seki_haba,joryu_kobai,karyu_kobai) values (")
                                    Case "3"
                                        query.Append(",rakusa,haba) values (")
                                    Case "4"
                                        query.Append(",sen_toei_haba,sen_kyokyaku_len,keta_thick,keta_len,sen_kyokyaku_su) values (")
                                End Select
                                ' Values follow the base column order above, starting with ksn_id
                                ' and the fiscal year derived from the padded date.
                                query.Append(numLiteral(OudanDat.id))
                                query.Append(",")
                                If OudanDat.sokuryo_date = "null" Then
                                    query.Append("null")
                                Else
                                    If (CType(OudanDat.sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                        query.Append(CType(OudanDat.sokuryo_date.Substring(0, 4), Integer) - 1)
                                    Else
                                        query.Append(numLiteral(OudanDat.sokuryo_date.Substring(0, 4)))
                                    End If
                                End If
                                query.Append(",")
                                query.Append(OudanDat.mark)
                                query.Append(",@kyori_name,")
                                ' bunpa goes in unquoted, so "null" becomes SQL NULL, and any
                                ' other value is written as kyorihyo gave it.
                                query.Append(OudanDat.bunpa)
                                query.Append(",")
                                query.Append(numLiteral(OudanDat.ryusin))
                                query.Append(",")
                                query.Append(numLiteral(OudanDat.l_mark_kui))
                                query.Append(",")
                                query.Append(numLiteral(OudanDat.r_mark_kui))
                                query.Append(",")
                                query.Append(numLiteral(OudanDat.l_mizu_kui))
                                query.Append(",")
                                query.Append(numLiteral(OudanDat.r_mizu_kui))
                                query.Append(",")
                                query.Append(numLiteral(OudanDat.pNum))
                                query.Append(",")
                                query.Append(numLiteral(OudanDat.l_norijiri))
                                query.Append(",")
                                query.Append(numLiteral(OudanDat.l_teinai))
                                query.Append(",")
                                query.Append(numLiteral(OudanDat.r_norijiri))
                                query.Append(",")
                                query.Append(numLiteral(OudanDat.r_teinai))
                                query.Append(",")
                                ' flag is written into kozo_flag through numLiteral, so it must be
                                ' numeric text such as "0" to "4".
                                query.Append(numLiteral(OudanDat.flag))
                                query.Append(",")
                                query.Append(numLiteral(OudanDat.sokuryo_date))
                                ' The flattened coordinate list from setOdanData is bound as
                                ' @sokuten_xy. With no points it is an empty string.
                                query.Append(",@sokuten_xy")
                                query.Append(",")
                                query.Append(Data_GyoumuInfo.GyoumuID.ToString)
                                query.Append(",'")
                                query.Append(KakunoDt)
                                query.Append("'")
                                ' Values here must follow the column order chosen by the first
                                ' Select Case on flag.
                                Select Case OudanDat.flag
                                    Case "1"
                                        ' Flag 1 binds @kozo_name here. The two numeric values
                                        ' follow it in the order of the column list above.
                                        query.Append(",@kozo_name,")
                                        query.Append(numLiteral(OudanDat.toei_wid))
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.kyokyaku_num))
                                    Case "2"
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.seki_height))
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.seki_tentan))
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.seki_wid))
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.j_kobai))
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.k_kobai))
                                    Case "3"
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.rakusa))
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.rakusa_wid))
                                    Case "4"
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.sen_wid))
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.sen_len))
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.keta_thick))
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.keta_len))
                                        query.Append(",")
                                        query.Append(numLiteral(OudanDat.sen_num))
                                End Select
                                query.Append(");")

                                Using cmd As New NpgsqlCommand(query.ToString, conn)
                                    cmd.Parameters.AddWithValue("@kyori_name", OudanDat.mark_name)
                                    ' @sokuten_xy is named in the insert for every flag, so it is
                                    ' bound unconditionally.
                                    cmd.Parameters.AddWithValue("@sokuten_xy", OudanDat.xy)
                                    ' @kozo_name appears in the SQL only for flag 1, so the
                                    ' parameter is added only then.
                                    If OudanDat.flag = "1" Then
                                        cmd.Parameters.AddWithValue("@kozo_name", OudanDat.name)
                                    End If
                                    cmd.ExecuteNonQuery()
                                End Using

                            Else
                                'レコードが存在すればアップデート

                                query = New StringBuilder
                                ' The base values are always rewritten. The Select Case below then
                                ' sets the structure columns according to flag.
                                query.Append("UPDATE odan2 SET ryusin = ")
                                query.Append(numLiteral(OudanDat.ryusin))
                                query.Append(", kyori_kui_l = ")
                                query.Append(numLiteral(OudanDat.l_mark_kui))
                                query.Append(", kyori_kui_r = ")
                                query.Append(numLiteral(OudanDat.r_mark_kui))
                                query.Append(", mizugiwa_kui_l = ")
                                query.Append(numLiteral(OudanDat.l_mizu_kui))
                                query.Append(", mizugiwa_kui_r = ")
                                query.Append(numLiteral(OudanDat.r_mizu_kui))
                                query.Append(", sokuten_su = ")
                                query.Append(numLiteral(OudanDat.pNum))
                                query.Append(", norijiri_l = ")
                                query.Append(numLiteral(OudanDat.l_norijiri))
                                query.Append(", teinai_heikin_l = ")
                                query.Append(numLiteral(OudanDat.l_teinai))
                                query.Append(", norijiri_r = ")
                                query.Append(numLiteral(OudanDat.r_norijiri))
                                query.Append(", teinai_heikin_r = ")
                                query.Append(numLiteral(OudanDat.r_teinai))
                                query.Append(", kozo_flag = ")
                                query.Append(numLiteral(OudanDat.flag))
                                query.Append(", sokuryo_date = ")
                                query.Append(numLiteral(OudanDat.sokuryo_date))
                                query.Append(", sokuten_xy = @sokuten_xy")
                                query.Append(", gyomu_no = ")
                                query.Append(Data_GyoumuInfo.GyoumuID.ToString)
                                query.Append(", toroku_date = '")
                                query.Append(KakunoDt)
                                query.Append("'")

                                ' Columns of the structure types that do not apply are reset to
                                ' -999. A cross-section that changes structure type therefore
                                ' keeps no old values. kozo_name becomes null for flag 0 and an
                                ' empty string for flags 2 to 4.
                                Select Case OudanDat.flag
                                    Case "0"
                                        query.Append(", kozo_name = null, toei_haba = -999, kyokyaku_su = -999 ")
                                        query.Append(", sekidaka = -999, seki_tentan = -999, seki_haba = -999, joryu_kobai = -999, karyu_kobai = -999 ")
                                        query.Append(", rakusa = -999, haba = -999 ")
                                        query.Append(", sen_toei_haba = -999, sen_kyokyaku_len = -999, keta_thick = -999, keta_len = -999, sen_kyokyaku_su = -999 ")
                                    Case "1"                'kozo_flag
                                        query.Append(", kozo_name = @kozo_name, toei_haba = ")
                                        query.Append(numLiteral(OudanDat.toei_wid))
                                        query.Append(", kyokyaku_su = ")
                                        query.Append(numLiteral(OudanDat.kyokyaku_num))
                                        query.Append(", sekidaka = -999, seki_tentan = -999, seki_haba = -999, joryu_kobai = -999, karyu_kobai = -999 ")
                                        query.Append(", rakusa = -999, haba = -999 ")
                                        query.Append(", sen_toei_haba = -999, sen_kyokyaku_len = -999, keta_thick = -999, keta_len = -999, sen_kyokyaku_su = -999 ")
                                    Case "2"
                                        query.Append(", kozo_name = ''")
                                        query.Append(", toei_haba = -999, kyokyaku_su = -999 ")
                                        query.Append(", sekidaka = ")
                                        query.Append(numLiteral(OudanDat.seki_height))
                                        query.Append(", seki_tentan = ")
                                        query.Append(numLiteral(OudanDat.seki_tentan))
                                        query.Append(", seki_haba = ")
                                        query.Append(numLiteral(OudanDat.seki_wid))
                                        query.Append(", joryu_kobai = ")
                                        query.Append(numLiteral(OudanDat.j_kobai))
                                        query.Append(", karyu_kobai = ")
                                        query.Append(numLiteral(OudanDat.k_kobai))
                                        query.Append(", rakusa = -999, haba = -999 ")
                                        query.Append(", sen_toei_haba = -999, sen_kyokyaku_len = -999, keta_thick = -999, keta_len = -999, sen_kyokyaku_su = -999 ")

                                    Case "3"
                                        query.Append(", kozo_name = ''")
                                        query.Append(", toei_haba = -999, kyokyaku_su = -999 ")
                                        query.Append(", sekidaka = -999, seki_tentan = -999, seki_haba = -999, joryu_kobai = -999, karyu_kobai = -999 ")
                                        query.Append(", rakusa = ")
                                        query.Append(numLiteral(OudanDat.rakusa))
                                        query.Append(", haba = ")
                                        query.Append(numLiteral(OudanDat.rakusa_wid))
                                        query.Append(", sen_toei_haba = -999, sen_kyokyaku_len = -999, keta_thick = -999, keta_len = -999, sen_kyokyaku_su = -999 ")

                                    Case "4"
                                        query.Append(", kozo_name = ''")
                                        query.Append(", toei_haba = -999, kyokyaku_su = -999 ")
                                        query.Append(", sekidaka = -999, seki_tentan = -999, seki_haba = -999, joryu_kobai = -999, karyu_kobai = -999 ")
                                        query.Append(", rakusa = -999, haba = -999 ")
                                        query.Append(", sen_toei_haba = ")
                                        query.Append(numLiteral(OudanDat.sen_wid))
                                        query.Append(", sen_kyokyaku_len = ")
                                        query.Append(numLiteral(OudanDat.sen_len))
                                        query.Append(", keta_thick = ")
                                        query.Append(numLiteral(OudanDat.keta_thick))
                                        query.Append(", keta_len = ")
                                        query.Append(numLiteral(OudanDat.keta_len))
                                        query.Append(", sen_kyokyaku_su = ")
                                        query.Append(numLiteral(OudanDat.sen_num))

                                End Select


                                ' The WHERE clause repeats the lookup conditions, including the
                                ' bunpa test, so the same rows are updated.
                                query.Append(" where ksn_id = ")
                                query.Append(numLiteral(OudanDat.id))
                                If OudanDat.sokuryo_date = "null" Then
                                    query.Append(" and year is null ")
                                Else
                                    query.Append(" and year = ")
                                    If (CType(OudanDat.sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                        query.Append(CType(OudanDat.sokuryo_date.Substring(0, 4), Integer) - 1)
                                    Else
                                        query.Append(numLiteral(OudanDat.sokuryo_date.Substring(0, 4)))
                                    End If
                                End If
                                query.Append(" AND kyori >= ")
                                query.Append(KyoriFrom)
                                query.Append(" AND kyori <= ")
                                query.Append(KyoriTo)
                                query.Append(" AND kyori_name = @kyori_name")
                                If OudanDat.bunpa = "null" Then
                                    query.Append(" AND bunpa IS NULL")
                                Else
                                    query.Append(" AND bunpa = ")
                                    query.Append(OudanDat.bunpa)
                                End If
                                query.Append(" and ryusin >= ")
                                query.Append(KyoriHyoFrom)
                                query.Append(" and ryusin <= ")
                                query.Append(KyoriHyoTo)
                                query.Append(";")

                                ' Names for the overwrite message. An id that is not in the name
                                ' tables gives empty names.
                                Dim skName As String = getSuikeiName(OudanDat.id)
                                Dim kasenName As String = getKasenName(OudanDat.id)
                                InfoSb = New StringBuilder()
                                InfoSb.Append(" データ種別： 横断データ")
                                InfoSb.Append(vbCrLf)
                                InfoSb.Append(" 水系名： ")
                                InfoSb.Append(skName)
                                InfoSb.Append(vbCrLf)
                                InfoSb.Append(" 河川名： ")
                                InfoSb.Append(kasenName)
                                InfoSb.Append(vbCrLf)
                                InfoSb.Append(" 測量年： ")
                                If OudanDat.sokuryo_date = "null" Then
                                    InfoSb.Append("空欄です")
                                Else
                                    If (CType(OudanDat.sokuryo_date.Substring(4, 2), Integer) < 4) Then
                                        InfoSb.Append(CType(OudanDat.sokuryo_date.Substring(0, 4), Integer) - 1)
                                    Else
                                        InfoSb.Append(OudanDat.sokuryo_date.Substring(0, 4))
                                    End If
                                    InfoSb.Append("年")
                                End If
                                InfoSb.Append(vbCrLf)
                                InfoSb.Append(" 距離標名： ")
                                If OudanDat.mark_name = "null" Then
                                    InfoSb.Append("空欄です")
                                Else
                                    InfoSb.Append(OudanDat.mark_name)
                                End If
                                InfoSb.Append(vbCrLf)
                                InfoSb.Append(" 河口からの距離： ")
                                If OudanDat.mark = "null" Then
                                    InfoSb.Append("空欄です")
                                Else
                                    InfoSb.Append(OudanDat.mark)
                                End If
                                InfoSb.Append(vbCrLf)
                                InfoSb.Append(" 本川フラグ： ")
                                ' The message shows bunpa as held in OudanDat. The "null" that
                                ' getMarkName sets for a missing value is shown as 空欄です.
                                If OudanDat.bunpa = "null" Then
                                    InfoSb.Append("空欄です")
                                Else
                                    InfoSb.Append(OudanDat.bunpa)
                                End If
                                InfoSb.Append(vbCrLf)
                                InfoSb.Append(" 業務番号： ")
                                If Convert.IsDBNull(dtb.Rows(0).Item("gyomu_no")) Then
                                    InfoSb.Append("空欄です")
                                Else
                                    InfoSb.Append(dtb.Rows(0).Item("gyomu_no"))
                                End If
                                InfoSb.Append(vbCrLf)
                                InfoSb.Append(" 登録日時： ")
                                If Convert.IsDBNull(dtb.Rows(0).Item("toroku_date")) Then
                                    InfoSb.Append("空欄です")
                                Else
                                    InfoSb.Append(CType(dtb.Rows(0).Item("toroku_date"), DateTime).ToString("yyyy-MM-dd"))
                                End If
                                InfoSb.Append(vbCrLf)
                                InfoSb.Append(" のデータはすでに存在します。")
                                InfoSb.Append(vbCrLf)
                                InfoSb.Append(vbCrLf)
                                InfoSb.Append(" 上書きしますか？")

                                'フォーム6を開き操作するまで実行を一時停止する
                                If Not (UdFlag = 1) And Not (UdFlag = 2) Then
                                    Using upwdg As New Form6
                                        upwdg.ShowDialog()
                                    End Using
                                End If

                                If (UdFlag = 1) Or (UdFlag = 3) Then
                                    'コマンドオブジェクトを作成
                                    Using cmd As New NpgsqlCommand(query.ToString, conn)
                                        cmd.Parameters.AddWithValue("@kyori_name", OudanDat.mark_name)
                                        cmd.Parameters.AddWithValue("@sokuten_xy", OudanDat.xy)
                                        ' @kozo_name is bound only for flag 1, the only case whose
                                        ' SET clause names it.
                                        If OudanDat.flag = "1" Then
                                            cmd.Parameters.AddWithValue("@kozo_name", OudanDat.name)
                                        End If
                                        cmd.ExecuteNonQuery()
                                    End Using
                                End If

                                If (UdFlag = 3) Or (UdFlag = 4) Then
                                    UdFlag = 0
                                End If

                            End If

                            '格納実行状況のプログレスバーを更新
                            Label3.Text = CInt((i + KisoCsvNum + KozoCsvNum + 1) * 100 / sum) & "%"
                            ' Cross-section files count after all base and structure files, so the
                            ' last one reaches exactly 100%.
                            ProgressBar1.Value = (i + KisoCsvNum + KozoCsvNum + 1) * 100 / sum
                            Application.DoEvents()

                        Next i

                        '==========================================================================================================
                        'COMMIT、エラーの場合はロールバック(ROLLBACK)
                        '==========================================================================================================
                        tran.Commit()
                    Catch ex As Exception
                        ' The rollback discards every insert and update from this run. query still
                        ' holds the last SQL text that was built, and the message shows it.
                        tran.Rollback()
                        ' The message shows the failing record's SQL, or the last SQL built before
                        ' the error. The exception is not rethrown, so the code goes on to the
                        ' Form5 part below.
                        MsgBox(ex.Message & vbCrLf & query.ToString, MsgBoxStyle.Information, "エラー")
                    End Try
                End Using
            End Using


        Catch ex As NpgsqlException
            ' This handler is reached only by failures outside the inner Try, such as opening the
            ' connection or starting the transaction. The inner Catch takes every exception raised
            ' while loading.
            MsgBox(ex.Message, MsgBoxStyle.Information, "Pgsqlエラー")
        Catch ex As Exception
            ' Reached by failures outside the inner Try that are not NpgsqlException. query is
            ' still empty when the failure happened before any SQL was built.
            MsgBox(ex.Message & vbCrLf & query.ToString, MsgBoxStyle.Information, "エラー")

        End Try

        '次のフォームを開く-----------------------------------------------------------------------------

        Using f_form As New Form5
            ' Form5 opens whether the load committed, rolled back or failed to connect. This form
            ' closes after Form5 does.
            Me.Hide()
            ' Form5 is shown modally while this form is hidden, and the Using disposes it once its
            ' dialog returns.
            f_form.ShowDialog()
        End Using


        Me.Close()


    End Sub


    ''' <summary>
    ''' One data row of a base file, kept as text. mark is filled by the marker search rather than
    ''' from the CSV. Numeric fields go into the SQL after the numLiteral check.
    ''' </summary>
    Private Structure jKiso             'csv行のデータを格納
        Public id As String
        ''' <summary>
        ''' Three-decimal distance set by getMarkName, never read from the CSV. It is appended into
        ''' the SQL as it stands.
        ''' </summary>
        Public mark As String
        ''' <summary>
        ''' Marker name from column 0. getMarkName may replace it with a "temp"-prefixed name.
        ''' </summary>
        Public mark_name As String
        Public ryusin As String
        Public l_kui As String
        Public r_kui As String
        Public l_teibo As String
        Public r_teibo As String
        Public deepest As String
        Public ave As String
        ''' <summary>
        ''' Either "null" or at least 8 characters after padding. Characters 0 to 3 give the year,
        ''' and characters 4 to 5 the month used for the fiscal year.
        ''' </summary>
        Public sokuryo_date As String
    End Structure

    ''' <summary>
    ''' One data row of a structure file. The id and side come from the file's header line.
    ''' </summary>
    Private Structure jKozo
        ''' <summary>
        ''' River id from column 0 of the file's header line, shared by all rows of the file.
        ''' </summary>
        Public id As String
        Public mark As String
        Public mark_name As String
        ''' <summary>
        ''' Side text as read from header column 3. Form4_Load maps it to L, R or empty when it
        ''' writes the row.
        ''' </summary>
        Public kubun As String
        ''' <summary>
        ''' Distance from the marker, matched within ±0.0001 against kyori_from_hyo.
        ''' </summary>
        Public fromHyo As String
        Public name As String
        Public height As String
        Public sokuryo_date As String
    End Structure

    ''' <summary>
    ''' A cross-section record. xy holds the flattened coordinates, and the fields after it are
    ''' filled only for the structure type named by flag.
    ''' </summary>
    Private Structure odan
        Public id As String
        Public mark As String
        Public mark_name As String
        ''' <summary>
        ''' Set only by getMarkName in mode 2, either to a kyorihyo value or to the text "null".
        ''' </summary>
        Public bunpa As String
        Public ryusin As String
        Public l_mark_kui As String
        Public r_mark_kui As String
        Public l_mizu_kui As String
        Public r_mizu_kui As String
        ''' <summary>
        ''' Number of coordinate lines after the first line, kept as text. It becomes -9999 when the
        ''' column was blank.
        ''' </summary>
        Public pNum As String
        Public l_norijiri As String
        Public l_teinai As String
        Public r_norijiri As String
        Public r_teinai As String
        ''' <summary>
        ''' Text "0" to "4". It decides which extra line the reader takes and which structure
        ''' columns the writer fills.
        ''' </summary>
        Public flag As String
        Public sokuryo_date As String
        ''' <summary>
        ''' The x, y, z values of all points, flattened into one comma-joined string.
        ''' </summary>
        Public xy As String
        Public name As String
        Public toei_wid As String
        Public kyokyaku_num As String
        Public seki_height As String
        Public seki_tentan As String
        Public seki_wid As String
        Public j_kobai As String
        Public k_kobai As String
        Public rakusa As String
        Public rakusa_wid As String
        Public sen_wid As String
        Public sen_len As String
        Public keta_thick As String
        Public keta_len As String
        Public sen_num As String
    End Structure

    ''' <summary>
    ''' Reads structure file no. The header line gives the river id and side, and every later line
    ''' becomes one record from index 1 of JKozoDat. Each record's distance comes from getMarkName
    ''' in mode 1, and each date is padded to 8 characters. JKozoNum ends as the record count.
    ''' </summary>
    Public Sub setJudanKozoData(ByVal no As Integer)
        '構造物Csvを読み込み配列にセットする

        Dim inFile As IO.StreamReader
        Dim inLine, array() As String, offset As Integer
        Dim key_suikei As String
        Dim kubun As String '左右区分キー

        ' Receives the bunpa found by the marker search. Structure rows do not store it.
        Dim bunpa As String = ""
        ' Reset before reading, so the count and the array size derived from it belong to this
        ' file alone.
        JKozoNum = 0

        'csvファイルを読み込む
        inFile = New IO.StreamReader(KozoCsv(no), System.Text.Encoding.GetEncoding(932))

        ' The Finally closes the reader whether the file is read to the end or an exception
        ' propagates to Form4_Load, such as one from a short row or from getMarkName.
        Try
            'IDや区分などを先頭行から取得
            inLine = inFile.ReadLine()
            ' The header line gives the river id in column 0 and the side in column 3. Both are
            ' copied to every data row that follows.
            array = inLine.Split(",")
            ' An empty file makes ReadLine return Nothing, so the Split above throws and the load
            ' rolls back. offset is 0, and every column index below is taken relative to it.
            offset = 0
            key_suikei = array(offset).Trim()
            kubun = array(offset + 3).Trim()

            'データを行ごとに読み込む
            Do While inFile.Peek() <> -1

                'csv一行読み込み
                inLine = inFile.ReadLine()
                ' Fields are split at every comma with no quote handling, so no value may contain
                ' a comma.
                array = inLine.Split(",")

                '一行読み込み終わるごとに用意。
                JKozoNum += 1
                ' Grows the array by one per data row, leaving index 0 unused. A file with only a
                ' header leaves JKozoNum at 0, so no records are loaded.
                ReDim Preserve JKozoDat(JKozoNum)

                'csv を配列にセット
                JKozoDat(JKozoNum).id = key_suikei
                JKozoDat(JKozoNum).kubun = kubun
                ' mark_name is passed ByRef to getMarkName below, which replaces it with a
                ' "temp"-prefixed name when kyorihyo has no match.
                JKozoDat(JKozoNum).mark_name = array(offset).Trim
                JKozoDat(JKozoNum).fromHyo = array(offset + 1).Trim
                JKozoDat(JKozoNum).name = array(offset + 2).Trim
                JKozoDat(JKozoNum).height = array(offset + 3).Trim
                ' Each data row needs at least five columns: marker name, distance from the
                ' marker, structure name, height and survey date. A shorter row throws and rolls
                ' back the load.
                JKozoDat(JKozoNum).sokuryo_date = array(offset + 4).Trim

                '距離標名から距離標を検索
                getMarkName(JKozoDat(JKozoNum).id, JKozoDat(JKozoNum).mark, JKozoDat(JKozoNum).mark_name, bunpa, 1)

                '測量年の長さが8桁になるまで末尾に「99」を加える
                Do While JKozoDat(JKozoNum).sokuryo_date.Length < 8 And JKozoDat(JKozoNum).sokuryo_date <> "null"
                    ' Pads a partial date with "99". "2015" becomes "20159999", and its month 99
                    ' keeps the fiscal year at 2015. "201503" becomes "20150399" and falls into
                    ' 2014. Text of 8 characters or more, and "null", is left as it is.
                    JKozoDat(JKozoNum).sokuryo_date += "99"
                Loop

            Loop

        Finally
            inFile.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads base file no. The header line supplies only the river id from column 0, and each later
    ''' line becomes one record from index 1 of JKisoDat. Blanks in columns 2 to 7 are replaced, and
    ''' the distance is found through getMarkName in mode 1. JKisoNum ends as the record count.
    ''' </summary>
    Public Sub setJudanKisoData(ByVal no As Integer)
        '基礎Csvを読み込み配列にセットする
        Dim inFile As IO.StreamReader
        Dim inLine, array() As String
        Dim key_suikei As String

        Dim i As Integer

        ' Receives the bunpa from getMarkName. Base rows do not store it.
        Dim bunpa As String = ""
        ' Reset so the array built below holds only this file's rows.
        JKisoNum = 0

        'csvファイルを読み込む
        inFile = New IO.StreamReader(KisoCsv(no), System.Text.Encoding.GetEncoding(932))

        Try
            'IDを先頭行から取得
            inLine = inFile.ReadLine()
            array = inLine.Split(",")
            ' Only column 0 of the header line is used; the other header columns are ignored.
            key_suikei = array(0).Trim()


            'データを行ごとに読み込む
            Do While inFile.Peek() <> -1
                'csv一行読み込み
                inLine = inFile.ReadLine()
                ' Split at every comma with no quote handling, as in the structure reader.
                array = inLine.Split(",")

                '空欄は-9999に補正
                For i = 2 To 7
                    ' Blank values in columns 2 to 7 become -9999, so numLiteral always receives a
                    ' number. Each row needs at least nine columns.
                    If array(i).Trim = "" Then
                        array(i) = "-9999"
                    End If
                Next

                '一行読み込み終わるごとに用意
                JKisoNum += 1
                ReDim Preserve JKisoDat(JKisoNum)

                'csv を配列にセット
                JKisoDat(JKisoNum).id = key_suikei
                JKisoDat(JKisoNum).mark_name = array(0).Trim
                ' ryusin in column 1 is not replaced when blank. A blank value reaches CDbl in
                ' Form4_Load, throws there and rolls back the load.
                JKisoDat(JKisoNum).ryusin = array(1).Trim
                JKisoDat(JKisoNum).l_kui = array(2).Trim
                JKisoDat(JKisoNum).r_kui = array(3).Trim
                JKisoDat(JKisoNum).l_teibo = array(4).Trim
                JKisoDat(JKisoNum).r_teibo = array(5).Trim
                JKisoDat(JKisoNum).deepest = array(6).Trim
                JKisoDat(JKisoNum).ave = array(7).Trim
                ' Column 8, the survey date, is either "null" or a date of up to 8 characters
                ' before padding.
                JKisoDat(JKisoNum).sokuryo_date = array(8).Trim

                '距離標名から距離標を検索
                getMarkName(JKisoDat(JKisoNum).id, JKisoDat(JKisoNum).mark, JKisoDat(JKisoNum).mark_name, bunpa, 1)

                '測量年の長さが8桁になるまで末尾に「99」を加える
                Do While JKisoDat(JKisoNum).sokuryo_date.Length < 8 And JKisoDat(JKisoNum).sokuryo_date <> "null"
                    ' Same padding as for structures. "2015" becomes "20159999", and "null" stays.
                    JKisoDat(JKisoNum).sokuryo_date += "99"
                Loop

            Loop

        Finally
            inFile.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads cross-section file no into OudanDat. The first line holds the base values and the
    ''' river id, the next pNum lines hold coordinates, and flags 1 to 4 add one more line.
    ''' getMarkName runs in mode 2, so bunpa is set as well. The coordinates go into xy only after
    ''' the reader is closed.
    ''' </summary>
    Public Sub setOdanData(ByVal no As Integer)
        '横断Csvを読み込みOudanDatにセットする
        Dim xy As New StringBuilder

        Dim inFile As IO.StreamReader
        Dim inLine, array() As String

        Dim i As Integer

        'csvファイルを読み込む
        inFile = New IO.StreamReader(OdanCsv(no), System.Text.Encoding.GetEncoding(932))

        Try

            'csv一行読み込み
            inLine = inFile.ReadLine()
            ' An empty file makes ReadLine return Nothing and this Split throw. The first line
            ' needs at least 14 columns, since the id is taken from column 13.
            array = inLine.Split(",")


            '空欄は-9999に補正
            For i = 1 To 12
                ' Blanks in columns 1 to 12 become -9999. This includes the point count, so a
                ' blank count reads no coordinate lines.
                If array(i).Trim = "" Then
                    array(i) = "-9999"
                End If
            Next


            'csv を配列にセット
            OudanDat.mark_name = array(0).Trim
            OudanDat.ryusin = array(1).Trim
            OudanDat.l_mark_kui = array(2).Trim
            OudanDat.r_mark_kui = array(3).Trim
            OudanDat.l_mizu_kui = array(4).Trim
            OudanDat.r_mizu_kui = array(5).Trim
            OudanDat.pNum = array(6).Trim
            OudanDat.l_norijiri = array(7).Trim
            OudanDat.l_teinai = array(8).Trim
            OudanDat.r_norijiri = array(9).Trim
            OudanDat.r_teinai = array(10).Trim
            OudanDat.flag = array(11).Trim
            OudanDat.sokuryo_date = array(12).Trim
            ' Unlike the other file types, the river id comes from column 13 of the first line
            ' rather than a separate header.
            OudanDat.id = array(13).Trim

            '距離標名から距離標を検索
            getMarkName(OudanDat.id, OudanDat.mark, OudanDat.mark_name, OudanDat.bunpa, 2)

            '測量年の長さが8桁になるまで末尾に「99」を加える
            Do While OudanDat.sokuryo_date.Length < 8 And OudanDat.sokuryo_date <> "null"
                ' Same 8-character padding as the other readers, and "null" stays.
                OudanDat.sokuryo_date += "99"
            Loop


            '横断座標測点数回す
            Dim pNum As Integer
            ' A count of "-9999" from a blank column makes the loop below run zero times. A count
            ' that is not numeric throws and rolls back the load.
            pNum = CType(OudanDat.pNum, Integer)

            ' Reads pNum coordinate lines and joins their first three values into one flat list.
            ' Two points give "x1,y1,z1,x2,y2,z2". A count of zero or less reads nothing and
            ' leaves the list empty.
            For i = 1 To pNum
                ' Each coordinate line needs at least three columns. Only the first three are
                ' kept, and any further columns are ignored.
                inLine = inFile.ReadLine()
                array = inLine.Split(",")
                xy.Append(array(0).Trim)
                xy.Append(",")
                xy.Append(array(1).Trim)
                xy.Append(",")
                xy.Append(array(2).Trim)
                ' No comma follows the last point, so the list holds exactly 3 × pNum values.
                If i <> pNum Then
                    xy.Append(",")
                End If

            Next i

            '追加行ありの場合
            Select Case OudanDat.flag
                ' Flags 1 to 4 each have exactly one extra line after the coordinates. Other flag
                ' values read no further line.
                Case "1"                'kozo_flag
                    'csv一行読み込み
                    inLine = inFile.ReadLine()
                    array = inLine.Split(",")


                    ''csv を配列にセット
                    OudanDat.name = array(0).Trim
                    OudanDat.toei_wid = array(1).Trim
                    OudanDat.kyokyaku_num = array(2).Trim

                Case "2"
                    'csv一行読み込み
                    inLine = inFile.ReadLine()
                    array = inLine.Split(",")

                    ''csv を配列にセット
                    OudanDat.seki_height = array(0).Trim
                    OudanDat.seki_tentan = array(1).Trim
                    OudanDat.seki_wid = array(2).Trim
                    OudanDat.j_kobai = array(3).Trim
                    OudanDat.k_kobai = array(4).Trim
                    ' Only the slopes are filled with -9999 when blank. The other values on this
                    ' line are used as read.
                    If OudanDat.j_kobai = "" Then
                        OudanDat.j_kobai = "-9999"
                    End If
                    If OudanDat.k_kobai = "" Then
                        OudanDat.k_kobai = "-9999"
                    End If

                Case "3"
                    'csv一行読み込み
                    inLine = inFile.ReadLine()
                    array = inLine.Split(",")

                    ''csv を配列にセット
                    OudanDat.rakusa = array(0).Trim
                    OudanDat.rakusa_wid = array(1).Trim

                Case "4"
                    'csv一行読み込み
                    inLine = inFile.ReadLine()
                    array = inLine.Split(",")

                    ''csv を配列にセット
                    OudanDat.sen_wid = array(0).Trim
                    OudanDat.sen_len = array(1).Trim
                    OudanDat.keta_thick = array(2).Trim
                    OudanDat.keta_len = array(3).Trim
                    OudanDat.sen_num = array(4).Trim

            End Select


        Finally
            inFile.Close()
        End Try


        '座標情報を格納------------
        OudanDat.xy = xy.ToString
    End Sub

    Public Function getSuikeiName(ByVal kid As String) As String
        Dim sbsi As Integer

        For sbsi = 0 To ConfSuikTB.Count - 1     '水系名称検索

            ' Only the first six characters of the id identify the water system, so the id must
            ' have at least six characters. An empty string is returned when nothing matches.
            If kid.Substring(0, 6) = ConfSuikTB(sbsi).id Then
                ' The first match wins, so a later entry with the same id is never returned.
                Return ConfSuikTB(sbsi).name
            End If
        Next

        Return ""

    End Function

    Public Function getKasenName(ByVal kid As String) As String
        Dim ksn_i As Integer

        For ksn_i = 0 To ConfKsnTB.Count - 1        '河川名称検索

            ' The river name is looked up by the full id. An empty string is returned when nothing
            ' matches.
            If kid = ConfKsnTB(ksn_i).id Then
                ' The first match wins here too, so later entries with the same id are not
                ' reached.
                Return ConfKsnTB(ksn_i).name
            End If
        Next

        Return ""

    End Function
    'SQL文に埋め込む数値文字列の書式を確認して返す（"null"はそのまま返す）
    Private Shared Function numLiteral(ByVal value As String) As String
        ' "null" passes through unchanged so it is written into the SQL as NULL.
        If value = "null" Then
            Return value
        End If
        ' The parsed result is discarded. The call exists only to throw on text that is not a
        ' number in invariant format, and the caller's Catch rolls back the load. The original
        ' text is what goes into the SQL.
        Double.Parse(value, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
        Return value
    End Function

    Public Function formatDist(ByVal kyori As String) As String
        ' Left-pads with zeros to seven characters, so "12.4" becomes "00012.4". Text longer than
        ' seven characters never reaches that length, and the loop does not end.
        Do While Not kyori.Length = 7
            kyori = "0" & kyori
        Loop

        Return kyori
    End Function
    '距離標名から距離標を検索。見つかった場合、dist,bunpaに値をセットし返す
    Public Sub getMarkName(ByVal id As String, ByRef dist As String, ByRef dName As String, ByRef bunpa As String, ByVal mode As Integer)
        'IDに対応する補正値を取得し、距離標名の距離に補正値を加えて検索する
        Dim stsFrom As String
        ' stsFrom and stsTo hold the open search window as text: the corrected distance minus and
        ' plus 0.0001.
        Dim stsTo As String

        Dim sql As New StringBuilder
        Dim connStr As String
        Dim hosei As Double
        ' A separate connection is opened and disposed within each call. Every row a reader passes
        ' in therefore opens its own connection, apart from the load's transaction.
        Dim Connection As New Npgsql.NpgsqlConnection
        Dim DataSet As DataSet
        Dim DataTable As DataTable
        Dim Row As DataRow
        Dim dist_idx As Integer

        connStr = "Server=" & DBSERVER & ";Port=" & DBPORT & _
                 ";User Id=" & DBID & ";Password=" & DBPASS & ";Database=" & _
                 DBNAME & ";Encoding=" & DBENC

        ' The correction value for this office and river id is added to the distance read from the
        ' marker name before the search. dName "12.4" with a correction of 0.2 searches kyori
        ' strictly between 12.5999 and 12.6001.
        hosei = RuikaData.getHoseiValue(Data_GyoumuInfo.OfficeID, id)       '補正値を取得

        ' Any failure inside is shown and rethrown, so Form4_Load's inner Catch receives it and
        ' rolls back the load.
        Try
            'Npgsql接続
            Connection.ConnectionString = connStr

            ' Reset per call so the hit count and the multiple-hit checks reflect only this
            ' search.
            HitDistNum = 0

            ' dName must parse as a number at this point. Otherwise the conversion throws to the
            ' outer handler, which shows it and hands it on so that the load rolls back.
            stsFrom = CType(dName, Double) + hosei - 0.0001
            stsTo = CType(dName, Double) + hosei + 0.0001
            ' The connection is opened only after the bounds are computed, so a non-numeric dName
            ' fails before any connection is made.
            Connection.Open()

            'トランザクションの開始をPostgreSQLに伝える（BEGIN）
            Using tran As NpgsqlTransaction = Connection.BeginTransaction
                ' This transaction only reads kyorihyo, and the Finally always rolls it back. It
                ' uses its own connection, so it does not see rows the load has written but not
                ' yet committed.
                Try

                    'SQL文を整形
                    sql = New StringBuilder
                    ' DISTINCT over these seven columns merges identical kyorihyo rows, so a
                    ' marker listed twice with the same values counts as a single hit.
                    sql.Append("SELECT DISTINCT sb_name,of_name, kankatsu, riv_name, kyori_name, kyori, bunpa FROM kyorihyo WHERE riv_id = ")
                    ' riv_id must be numeric text, since numLiteral throws otherwise.
                    sql.Append(numLiteral(id))
                    ' Strict > and < are used here, unlike the >= and <= windows in Form4_Load.
                    sql.Append(" AND kyori > ")
                    sql.Append(stsFrom)
                    sql.Append(" AND kyori < ")
                    sql.Append(stsTo)
                    sql.Append(";")


                    Using data_adapter As NpgsqlDataAdapter = New NpgsqlDataAdapter(sql.ToString, Connection)
                        DataSet = New DataSet("temp")
                        data_adapter.Fill(DataSet, "temp")
                        DataTable = DataSet.Tables("temp")
                    End Using


                    '該当距離標数+1個の要素数をもつ、mNameinfo構造体の配列を名称情報にセットする
                    ReDim HitDistData(DataTable.Rows.Count)


                    ' HitDistData is filled from index 1, and index 0 is left unused. That is why
                    ' it was sized to the row count rather than the row count minus one.
                    For Each Row In DataTable.Rows
                        ' HitDistData and HitDistNum live outside this method and stay set after
                        ' it returns. The selection branch below indexes HitDistData by
                        ' SelectedHitDistIdx once SelKyori has closed.
                        HitDistNum += 1

                        HitDistData(HitDistNum).seibi = Row(0)

                        If Row(1) Is DBNull.Value Then      'nullチェック
                            ' Missing text values are replaced with 空欄です, so the hit list holds no
                            ' DBNull in these columns.
                            HitDistData(HitDistNum).office = "空欄です"
                        Else
                            HitDistData(HitDistNum).office = Row(1)
                        End If

                        If Row(2) Is DBNull.Value Then
                            HitDistData(HitDistNum).kankatsu = "空欄です"
                        Else
                            HitDistData(HitDistNum).kankatsu = Row(2)
                        End If

                        If Row(3) Is DBNull.Value Then
                            HitDistData(HitDistNum).kasen = "空欄です"
                        Else
                            HitDistData(HitDistNum).kasen = Row(3)
                        End If

                        If Row(4) Is DBNull.Value Then
                            HitDistData(HitDistNum).mName = "空欄です"
                        Else
                            HitDistData(HitDistNum).mName = Row(4)
                        End If

                        If Row(5) Is DBNull.Value Then
                            HitDistData(HitDistNum).dist = "空欄です"
                        Else
                            ' Distances are formatted to three decimals so hits can be compared as
                            ' strings. Both 12.6 and 12.60 become "12.600".
                            HitDistData(HitDistNum).dist = String.Format("{0:F3}", Row(5))
                        End If

                        If Row(6) Is DBNull.Value Then
                            HitDistData(HitDistNum).bunpa = "空欄です"
                        Else
                            HitDistData(HitDistNum).bunpa = Row(6)
                        End If

                    Next

                    'ヒット数に応じた処理
                    If HitDistNum = 0 Then

                        'ヒットするレコードがない場合、補正値から割り出した数値と新しい距離標名を返す。
                        dist = Format((CType(dName, Double) + hosei), "0.000")
                        ' With no hit, dist becomes the corrected distance, such as "12.600". The
                        ' name gets a "temp" prefix and bunpa becomes the text "null", which the
                        ' SQL writes as NULL.
                        dName = "temp" & dName
                        bunpa = "null"

                    ElseIf HitDistNum > 1 Then
                        'ヒットするレコードが複数ある場合の処理
                        Dim diffFlag As Boolean = False
                        'dist(mode=1)、またはdistとbunpa(mode=2)が1番目のものと異なればtrueにする
                        For dist_idx = 1 To HitDistNum
                            ' Mode 1 treats hits as the same when their distances match. Mode 2,
                            ' used for cross-sections, also requires the bunpa values to match.
                            If mode = 1 Then
                                ' For example, hits at "12.600" and "12.600" count as one
                                ' distance, while "12.600" and "12.700" set diffFlag and the
                                ' choice goes to SelKyori.
                                If Not HitDistData(dist_idx).dist = HitDistData(1).dist Then
                                    diffFlag = True
                                    Exit For
                                End If
                            Else
                                ' In mode 2, two hits at "12.600" with different bunpa values also
                                ' set diffFlag.
                                If Not HitDistData(dist_idx).dist = HitDistData(1).dist Or Not HitDistData(dist_idx).bunpa = HitDistData(1).bunpa Then
                                    diffFlag = True
                                    Exit For
                                End If
                            End If
                        Next

                        ' When all hits agree, the first one is used and no dialog opens.
                        If diffFlag = False Then
                            '同じ値で複数ヒットする場合は一番最初の値を返す
                            dist = HitDistData(1).dist
                            bunpa = HitDistData(1).bunpa
                        Else
                            '異なる値がある場合は距離標選択フォームで選択させる
                            TarRivName = HitDistData(1).kasen
                            TarDistName = dName
                            Dim selDistForm As New SelKyori
                            Using selDistForm
                                selDistForm.ShowDialog()
                            End Using


                            ' SelectedHitDistIdx is read after the dialog closes and must lie
                            ' between 1 and HitDistNum.
                            dist = HitDistData(SelectedHitDistIdx).dist        'フォーム内で選択された配列idxをもとにセットする
                            bunpa = HitDistData(SelectedHitDistIdx).bunpa
                        End If

                    Else
                        'ヒットするレコードが1つの場合の処理
                        dist = HitDistData(1).dist
                        ' With exactly one hit, its distance and bunpa are used. dName is changed
                        ' only in the no-hit branch.
                        bunpa = HitDistData(1).bunpa
                    End If
                    ' A kyorihyo row with no bunpa is listed as "空欄です"; the SQL writes it as NULL.
                    If bunpa = "空欄です" Then bunpa = "null"

                Finally
                    'ロールバックする
                    tran.Rollback()

                End Try
            End Using
        Catch ex As NpgsqlException
            MsgBox(ex.Message & vbCrLf & sql.ToString, MsgBoxStyle.Information, "Pgsqlエラー")
            ' Throw rethrows the same exception, so the caller's Catch also shows a message and
            ' rolls back the load. A single failure therefore produces two messages.
            Throw
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & sql.ToString, MsgBoxStyle.Information, "エラー")
            Throw
        Finally
            ' The connection is disposed on every path, including when opening it failed.
            If Not Connection Is Nothing Then Connection.Dispose()
        End Try
    End Sub
End Class
