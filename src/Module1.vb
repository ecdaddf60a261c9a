''' <summary>
''' Checks river survey files and draws charts, leaving one log per file and JPEG images in the
''' temporary folder under the executable's folder. Each check routine takes an index into one of
''' the public path arrays and collects messages in a local array whose slot 0 holds the file
''' heading. It sets ErrExist and that file's error flag when errors remain, then writes its log
''' under a number offset by the counts of earlier file kinds. Row checks share helpers that trim
''' their argument in place, and Check_level decides which blank or placeholder fields pass.
''' delTempFile clears earlier logs and images.
''' </summary>
Public Module Module1

    Public Const MODE As Integer = 1
    ''' <summary>
    ''' Error-count threshold for the row loops in Kiso, Kozo and odan_c, tested after each row. The
    ''' local err_log arrays have 10100 slots, which leaves room for the last row's messages plus
    ''' the stop notice. A Kiso row adds at most nine messages, so the count stops at 10009 or less.
    ''' </summary>
    Public Const LOGLIMIT As Integer = 9999

#Region "定数"

    ''' <summary>
    ''' Elevation bounds used by checkZ. Only values strictly above 3000 or strictly below -50 are
    ''' reported, so 3000.000 and -50.000 both pass.
    ''' </summary>
    Const HYOKOMAX As Double = 3000
    Const HYOKOMIN As Double = -50

#End Region


#Region "変数"

    ' データベース情報
    Public DBPORT As String = ""
    Public DBID As String = ""
    Public DBPASS As String = ""
    Public DBNAME As String = ""
    Public DBSERVER As String = ""
    Public DBENC As String = ""

    ' 河川情報
    Public ConfKsnTB As New List(Of ConfKasen)
    Public Structure ConfKasen
        Public id As String     ' 河川ID
        Public name As String
        Public minDist As Double
        Public maxDist As Double
    End Structure

    ' 水系情報
    Public ConfSuikTB As New List(Of ConfSuikei)
    Public Structure ConfSuikei
        Public id As String     ' 水系ID
        Public name As String
    End Structure

    ' ファイル名に対応する河川コードと名称の定義
    Public KasenNameList As New List(Of ConfkasenNameList)
    ''' <summary>
    ''' One entry of KasenNameList. setKasenCodeIndex matches number against a 10-character river
    ''' code. suikei is compared with a file's water-system name after the word 水系 is removed. names
    ''' holds every river name accepted for that code.
    ''' </summary>
    Public Structure ConfkasenNameList
        Public number As String     ' 河川コード
        Public suikei As String     ' 水系名称
        Public names As List(Of String)
    End Structure

    Public Structure mNameinfo
        Public kasen As String
        Public seibi As String
        Public office As String
        Public kankatsu As String
        Public mName As String
        Public dist As String
        Public bunpa As String
    End Structure

    Public Structure GyoumuInfo
        Public GyoumuID As Integer
        Public GyoumuName As String
        Public SeibiID As Integer
        Public SeibiName As String
        Public OfficeID As Integer
        Public OfficeName As String
        Public Nendo As Integer
    End Structure

    'チェックレベル(実行時)
    Public Check_level As Integer

    Public Judan_space As Boolean

    Public Data_GyoumuInfo As GyoumuInfo

    Public CPath As String

    ''' <summary>
    ''' Full paths of the input files of each kind. Each check routine receives an index into one of
    ''' these arrays, opens that path, and puts the bare file name in its log heading.
    ''' </summary>
    Public KisoCsv() As String
    Public KozoCsv() As String
    Public JudanXls() As String
    Public OdanCsv() As String
    Public OdanXls() As String

    ''' <summary>
    ''' Per-file error flags that run parallel to the path arrays. A check routine sets its entry
    ''' when the file's log holds errors, and pictOdan reads OdanCsvErr to decide whether to draw.
    ''' The arrays must be allocated to match the path arrays before any check runs.
    ''' </summary>
    Public KisoCsvErr() As Boolean
    Public KozoCsvErr() As Boolean
    Public JudanXlsErr() As Boolean
    Public OdanCsvErr() As Boolean
    Public OdanXlsErr() As Boolean

    ''' <summary>
    ''' Set to True by any check routine that ends with errors. Nothing in this module sets it back
    ''' to False.
    ''' </summary>
    Public ErrExist As Boolean

    ''' <summary>
    ''' Counts of each file kind, used here to offset log numbers. Kiso logs take 0 to KisoCsvNum -
    ''' 1, followed in turn by Kozo logs, longitudinal workbooks, cross-section CSVs and
    ''' cross-section workbooks. Example: with 2 Kiso files and 3 Kozo files, Kozo index 1 writes
    ''' temp3.log.
    ''' </summary>
    Public KisoCsvNum As Integer
    Public KozoCsvNum As Integer
    Public JudanXlsNum As Integer
    Public OdanCsvNum As Integer
    Public OdanXlsNum As Integer

    Public AppClose As Boolean

    Public InfoSb As System.Text.StringBuilder


    '河川名
    Public TarRivName As String

    '距離標
    Public TarDistName As String

    ' 上下流フラグ(0:上流、1:下流)
    Public UdFlag As Integer

    'データベース接続OK？
    Public HitDistNum As Integer

    'データベースから取得したデータ
    Public HitDistData() As mNameinfo

    '縦横断を検索対象として選択した距離票行
    Public SelectedHitDistIdx As Integer

    'データベースから取得したデータ格納用の構造体
    Public RuikaData As RuikaClass


#End Region


#Region "基礎データチェック"

    '縦断データ(基礎)のチェック
    '指定のCSVファイルを読み込みチェックを行う
    'parameter   csvIndex:チェック対象ファイルのINDEX
    Public Sub Kiso(ByVal csvIndex As Integer)
        'データを格納する配列
        Dim kisoDT(30000, 7) As String
        Dim lineDat() As String
        '行データ
        Dim line_str As String
        'データ読み取り格納用ストリーム
        Dim sr As System.IO.StreamReader
        '行数カウント
        Dim line_cnt As Integer
        'エラー数カウント
        Dim str_cnt As Integer

        Dim i As Integer

        'エラー情報を格納する配列
        Dim err_log(10100) As String
        ' Flags at indexes 1 to 6 (slot 0 unused), which checkKiso sets when a column it allows to
        ' be blank was blank. 1 and 2 are the stake heights, 3 and 4 the levee heights, and 5 and
        ' 6 the bed heights.
        Dim Zkessoku(6) As Boolean
        ' Water-system and river names taken from the header for the chart title.
        Dim gSkName As String
        Dim gKsnName As String

        ' Start empty so the title still builds if the header has fewer than three fields and
        ' checkKisoHeader leaves them unset.
        gSkName = ""
        gKsnName = ""

        line_cnt = 0
        str_cnt = 0

        'チェック実行
        Try
            ' Decodes the file as code page 932 text. A missing or unreadable file throws here and
            ' lands in the Catch, which logs one read-failure line.
            sr = New System.IO.StreamReader(KisoCsv(csvIndex), System.Text.Encoding.GetEncoding(932))
            Using sr
                'エラー情報格納用配列に初期値を格納
                err_log(0) = "【縦断データ(基礎)  " + System.IO.Path.GetFileName(KisoCsv(csvIndex)) + " 】"

                ' Clears the blank-column flags for this file; index 0 is never touched.
                For i = 1 To 6
                    Zkessoku(i) = False
                Next i

                ' Peek returns -1 at end of stream, so an empty file skips both the header and row
                ' checks and logs a no-data message instead.
                If sr.Peek() <> -1 Then
                    'ファイルを１行ずつ読み込む
                    line_str = sr.ReadLine()

                    'CSVをカンマ区切りで配列lineDatに切り分け代入
                    lineDat = line_str.Split(",")

                    '行数加算
                    line_cnt = line_cnt + 1

                    'ヘッダ行チェック
                    '河川コードから河川名検索
                    checkKisoHeader(lineDat, line_cnt, err_log, str_cnt, gSkName, gKsnName)


                    Do While sr.Peek() <> -1
                        'ファイルを１行ずつ読み込む
                        line_str = sr.ReadLine()

                        'CSVをカンマ区切りで配列lineDatに切り分け代入
                        lineDat = line_str.Split(",")

                        '行数加算
                        line_cnt = line_cnt + 1

                        ' Validation comes before storing. checkDbl and the other helpers trim
                        ' fields of lineDat in place, so kisoDT receives the trimmed text. A row
                        ' with errors is still stored if it has nine or more fields.
                        checkKiso(lineDat, line_cnt, err_log, str_cnt, Zkessoku)

                        ' Rows with fewer than nine fields leave their kisoDT cells as Nothing.
                        ' convertKisoDat treats those as missing because IsNumeric rejects them.
                        If lineDat.Length >= 9 Then
                            For i = 0 To 7
                                kisoDT(line_cnt - 2, i) = lineDat(i)
                            Next i
                        End If

                        ' Tested after the row is checked, so the last row's messages are kept
                        ' before the stop notice is added.
                        If str_cnt > LOGLIMIT Then
                            str_cnt = str_cnt + 1
                            err_log(str_cnt) = "エラーが多すぎたため、チェック処理を中断しました。"
                            Exit Do
                        End If

                    Loop

                Else  'データが入っていなかったケースの処理
                    str_cnt = str_cnt + 1
                    err_log(str_cnt) = "データが入っていません。"
                End If

            End Using
        Catch ex As Exception
            ' Any exception while reading, not only a missing file, is reported as a read failure
            ' of the full path. Messages logged before the exception stay in the log.
            str_cnt = str_cnt + 1
            err_log(str_cnt) = KisoCsv(csvIndex) + "の読み込みに失敗しました。"
        End Try

        ' A non-zero count marks both this file and the whole run as having errors.
        If str_cnt > 0 Then
            ErrExist = True
            KisoCsvErr(csvIndex) = True
        End If

        ' Kiso logs use the file's own index as the log number. The chart call that follows passes
        ' line_cnt - 1, which is the number of data rows without the header.
        outputLog(csvIndex, err_log, str_cnt)

        '図化
        pictKiso(csvIndex, line_cnt - 1, kisoDT, Zkessoku, gSkName, gKsnName)

    End Sub

#End Region

#Region "構造物チェック"

    '縦断データ(構造物)のチェック
    '指定のCSVファイルを読み込みチェックを行う
    'parameter   no:チェック対象ファイルのINDEX
    Public Sub Kozo(ByVal no As Integer)
        'データを格納する配列
        Dim lineDat() As String
        '行データ
        Dim line_str As String
        'データ読み取り格納用ストリーム
        Dim sr As System.IO.StreamReader
        '行数カウント
        Dim line_cnt As Integer
        'エラー数カウント
        Dim str_cnt As Integer

        'エラー情報を格納する配列
        Dim err_log(10100) As String

        ' Kozo follows the same flow as Kiso for the structure CSV. The header goes to
        ' checkKozoHeader, each row goes to checkKozo, and the loop stops after LOGLIMIT. No rows
        ' are kept and nothing is drawn.
        line_cnt = 0
        str_cnt = 0

        'チェック実行
        Try
            sr = New System.IO.StreamReader(KozoCsv(no), System.Text.Encoding.GetEncoding(932))
            Using sr
                'エラー情報格納用配列に初期値を格納
                err_log(0) = "【縦断データ(構造物位置・標高)  " + System.IO.Path.GetFileName(KozoCsv(no)) + " 】"

                If sr.Peek() <> -1 Then
                    'ファイルを１行ずつ読み込む
                    line_str = sr.ReadLine()

                    'CSVをカンマ区切りで配列lineDatに切り分け代入
                    lineDat = line_str.Split(",")

                    '行数加算
                    line_cnt = line_cnt + 1

                    'ヘッダ行チェック
                    '河川コードから河川名検索
                    checkKozoHeader(lineDat, line_cnt, err_log, str_cnt)

                    Do While sr.Peek() <> -1
                        'ファイルを１行ずつ読み込む
                        line_str = sr.ReadLine()

                        'CSVをカンマ区切りで配列lineDatに切り分け代入
                        lineDat = line_str.Split(",")

                        '行数加算
                        line_cnt = line_cnt + 1

                        ' checkKozo adds at most five messages per row, so the stop test leaves
                        ' room in err_log.
                        checkKozo(lineDat, line_cnt, err_log, str_cnt)
                        If str_cnt > LOGLIMIT Then
                            str_cnt = str_cnt + 1
                            err_log(str_cnt) = "エラーが多すぎたため、チェック処理を中断しました。"
                            Exit Do
                        End If
                    Loop

                Else  'データが入っていなかったケースの処理
                    str_cnt = str_cnt + 1
                    err_log(str_cnt) = "データが入っていません。"

                End If

            End Using
        Catch ex As Exception
            str_cnt = str_cnt + 1
            err_log(str_cnt) = KozoCsv(no) + "の読み込みに失敗しました。"

        End Try

        If str_cnt > 0 Then
            ErrExist = True
            KozoCsvErr(no) = True
        End If

        ' Structure logs come after all Kiso logs: the log number is the index plus KisoCsvNum.
        outputLog(no + KisoCsvNum, err_log, str_cnt)

    End Sub

#End Region

#Region "ヘッダー行チェック"

    '縦断データ(基礎)のヘッダ行チェック
    Private Sub checkKisoHeader(ByVal value() As String, ByVal idx As String, ByRef err_str() As String, ByRef err_cnt As Integer _
                                , ByRef gSkName As String, ByRef gKsnName As String)

        ' A base header needs at least the code, water system and river name. With fewer fields
        ' the river check is skipped and the caller's names stay empty.
        If value.Length < 3 Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + " データが足りません。"
            Exit Sub
        End If

        ' Fields are trimmed before the table lookup, so surrounding spaces do not cause
        ' mismatches. The names are handed back to Kiso for the chart title whether or not they
        ' matched the table.
        Dim kasencd, suikei, kasenmei As String
        kasencd = value(0).Trim
        suikei = value(1).Trim
        kasenmei = value(2).Trim
        If checkKasenInfoErr(kasencd, suikei, kasenmei, err_str, err_cnt, idx) = False Then
            gSkName = value(1).Trim
            gKsnName = value(2).Trim
        Else
            gSkName = value(1).Trim
            gKsnName = value(2).Trim
        End If

    End Sub

    '縦断データ(構造物)のヘッダ行チェック
    Private Sub checkKozoHeader(ByVal value() As String, ByVal idx As String, ByRef err_str() As String, ByRef err_cnt As Integer)

        ' A structure header needs a fourth field for the bank side. Unlike the base header, it
        ' uses checkKasenInfo, because no result is needed.
        If value.Length < 4 Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + " データが足りません。"
            Exit Sub
        End If

        Dim kasencd, suikei, kasenmei As String
        kasencd = value(0).Trim
        suikei = value(1).Trim
        kasenmei = value(2).Trim
        checkKasenInfo(kasencd, suikei, kasenmei, err_str, err_cnt, idx)

        '左右岸区分
        If Not (value(3) = "左岸") And Not (value(3) = "右岸") Then
            ' Reached when the bank field, compared without trimming, is neither 左岸 nor 右岸
            ' exactly, so a value with padding spaces is also reported.
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[左右岸区分]に誤りがあります。"
        End If

    End Sub

#End Region

#Region "横断データ(ver.1.7)チェック"

    ''' <summary>
    ''' odan_c checks one cross-section CSV in this order: a header line, then exactly the header's
    ''' point count of coordinate lines, then one structure line when the header's structure flag is
    ''' non-zero, then nothing but blank or comma-only text. A fatal header stops the check at once.
    ''' Origin messages from checkOdan_zahyo are provisional; their err_log positions are kept so
    ''' outputOdanLog can drop them if a valid origin row appears later. Coordinates with three
    ''' fields are collected for pictOdan, which runs after the log is written.
    ''' </summary>
    Public Sub odan_c(ByVal no As Integer)
        Dim corrHead As Boolean
        Dim line_str As String
        Dim line_cnt As Integer
        Dim csvDat() As String
        Dim err_log(10100) As String
        Dim str_cnt As Integer
        Dim sr As System.IO.StreamReader
        Dim Zkozo_flag As String
        Dim Zsokuten_suu As Integer
        Dim Zahyo_suu As Integer
        Dim xy_flag As New List(Of String)
        Dim xy_x As New List(Of String)
        Dim xy_y As New List(Of String)
        Dim name As String
        Dim ZErrlogIndex() As Integer
        Dim ZErrnum As Integer
        Dim ZCorrect As Integer
        Dim Zfin As Boolean
        Dim Znext_Line As String

        name = ""

        ' Positions of provisional origin messages, filled from index 1 upward and grown by
        ' checkOdan_zahyo when needed. ZErrnum counts those messages. ZCorrect holds the origin
        ' state: 0 means undecided, 1 means a mismatch was logged with no valid origin since, and
        ' 2 means a node-1 row at x 0.000 was found.
        ZErrlogIndex = New Integer(100) {}
        line_cnt = 0
        str_cnt = 0
        ZErrnum = 0
        ZCorrect = 0

        'チェック実行
        Try
            sr = New System.IO.StreamReader(OdanCsv(no), System.Text.Encoding.GetEncoding(932))
            Using sr
                'エラー情報格納用配列に初期値を格納
                err_log(0) = "【横断データ  " + System.IO.Path.GetFileName(OdanCsv(no)) + " 】"

                '一行目はヘッダー
                If sr.Peek() <> -1 Then
                    'ファイルを１行ずつ読み込む
                    line_str = sr.ReadLine()
                    csvDat = line_str.Split(",")

                    '河川コード一致チェック
                    '行数加算
                    line_cnt = line_cnt + 1

                    ' The header checks trim csvDat fields in place, so Zkozo_flag and Zsokuten_suu
                    ' below read trimmed text.
                    checkOdan_c_head(csvDat, line_cnt, err_log, str_cnt, corrHead)

                    ' corrHead is False when the header has fewer than 16 fields, or its point
                    ' count or structure flag is invalid. Reading on would misplace every later
                    ' line, so control jumps to the label at the end of the Using block, which
                    ' still closes the stream. The log and the chart are still produced
                    ' afterwards.
                    If corrHead = False Then
                        str_cnt = str_cnt + 1
                        err_log(str_cnt) = " <" & line_cnt & "行目>" & " 致命的なエラーのため、チェック処理を中断しました。"
                        GoTo ERR_HANDLE 'チェックの続行が不能なので強制的に次の処理へ進む
                    End If

                    ' The chart title uses header fields 14, 15 and 0; reaching this point means
                    ' the header had at least 16 fields.
                    name = "水系名：" & csvDat(14).Trim & "  　河川名：" & csvDat(15).Trim & "　　距離標：" & csvDat(0).Trim

                    ' Zfin marks that the file ended before all coordinates were read. It also
                    ' skips the structure-line check.
                    Zfin = False
                    Zkozo_flag = csvDat(11)
                    ' Implicit string-to-Integer conversion. The header check already accepted
                    ' this field with checkInt, or control would have jumped to ERR_HANDLE.
                    Zsokuten_suu = csvDat(6)


                    ' Exactly Zsokuten_suu lines are taken as coordinates, whatever they contain.
                    For Zahyo_suu = 1 To Zsokuten_suu

                        ' If the file runs out of lines before the point count is reached, this is
                        ' reported once against the last line read, and reading stops.
                        If sr.Peek() = -1 Then
                            str_cnt = str_cnt + 1
                            err_log(str_cnt) = " <" & line_cnt & "行目>" & " 座標データが節点数分ないため、チェック処理を中断しました。"
                            Zfin = True
                            Exit For
                        End If

                        line_str = sr.ReadLine()
                        csvDat = line_str.Split(",")

                        '行数加算
                        line_cnt = line_cnt + 1

                        ' Example: at level 1, rows (3, 0.000) and then (1, 0.000) produce one
                        ' provisional message stored at ZErrlogIndex(1) and leave ZCorrect at 2.
                        ' The log then omits that message.
                        checkOdan_zahyo(csvDat, line_cnt, err_log, str_cnt, ZErrlogIndex, ZErrnum, ZCorrect)
                        '作図用にデータ格納
                        If (csvDat.Length >= 3) Then
                            ' Rows with fewer than three fields are logged but not plotted, so the
                            ' graph can have fewer points than Zsokuten_suu.
                            xy_flag.Add(csvDat(0))
                            ' All three lists receive an item or none, so they stay parallel for
                            ' pictOdan.
                            xy_x.Add(csvDat(1))
                            xy_y.Add(csvDat(2))
                        End If

                        ' Same stop rule as the other row loops. Leaving the loop this way keeps
                        ' Zfin False, so the structure and trailing-line checks still read the
                        ' next unread lines.
                        If str_cnt > LOGLIMIT Then
                            str_cnt = str_cnt + 1
                            err_log(str_cnt) = "エラーが多すぎたため、チェック処理を中断しました。"
                            Exit For
                        End If

                    Next

                    If (Zfin = False) Then
                        '河川構造物チェック

                        If CInt(Zkozo_flag) <> 0 Then
                            ' A structure flag of 1 to 4 requires one more line with that
                            ' structure's parameters. If it is missing, the message names the line
                            ' after the last one read.
                            If (sr.Peek() = -1) Then
                                str_cnt = str_cnt + 1
                                err_log(str_cnt) = " <" & (line_cnt + 1) & "行目>" & " 河川構造物のデータが足りません。"

                            Else
                                Znext_Line = sr.ReadLine()

                                csvDat = Znext_Line.Split(",")
                                line_cnt = line_cnt + 1

                                ' The flag text, already trimmed by the header check, selects
                                ' which field layout is checked.
                                checkOdan_kozobutu(csvDat, line_cnt, err_log, str_cnt, Zkozo_flag)
                            End If
                        End If

                    End If

                    ' Only the single next line is inspected. Spaces are trimmed first, then
                    ' commas, so a line such as ",,," counts as empty. Any other content means the
                    ' file has more lines than the declared point count.
                    If sr.Peek() <> -1 Then
                        Znext_Line = sr.ReadLine
                        Znext_Line = Znext_Line.Trim
                        Znext_Line = Znext_Line.Trim(",")
                        If Not (Znext_Line = "") Then
                            str_cnt = str_cnt + 1
                            err_log(str_cnt) = " <" & (line_cnt + 1) & "行目>" & " 座標データが節点数より多いため、チェック処理を中断しました。"
                        End If

                    End If

                Else  'データが入っていなかったケースの処理
                    str_cnt = str_cnt + 1
                    err_log(str_cnt) = "データが入っていません。"

                End If

' Target of the fatal-header jump; execution falls through to the end of the Using block.
ERR_HANDLE:

            End Using
        Catch ex As Exception
            str_cnt = str_cnt + 1
            err_log(str_cnt) = OdanCsv(no) + "の読み込みに失敗しました。"

        End Try

        ' Provisional origin messages do not count by themselves. Example: with two of them and no
        ' other error (str_cnt 2, ZErrnum 2), the file is clean if ZCorrect ended at 2, but
        ' flagged if it ended at 1.
        If (str_cnt - ZErrnum) > 0 Or ZCorrect = 1 Then
            ErrExist = True
            OdanCsvErr(no) = True
        End If

        ' Cross-section CSV logs follow the Kiso, Kozo and longitudinal workbook logs. The chart
        ' is drawn only after OdanCsvErr is set, because pictOdan reads that flag to choose
        ' between a graph and an error notice.
        outputOdanLog(no + KisoCsvNum + KozoCsvNum + JudanXlsNum, err_log, str_cnt, ZErrlogIndex, ZErrnum, ZCorrect)

        '図化
        pictOdan(no, xy_flag, xy_x, xy_y, name)

    End Sub

#End Region

#Region "基礎横断キーチェック"

    ''' <summary>
    ''' Checks one base longitudinal row of at least nine fields, in this order: distance marker,
    ''' thalweg distance, left and right stake heights, left and right levee heights, deepest and
    ''' mean bed heights, and the survey date. Numbers must pass checkDbl's three-decimal format,
    ''' and heights must also pass checkZ's range. Check_level decides which columns may be blank; a
    ''' permitted blank sets its kessoku flag instead of being checked. Each column yields at most
    ''' one message.
    ''' </summary>
    Public Sub checkKiso(ByVal value() As String, ByVal idx As String, ByRef err_str() As String, ByRef err_cnt As Integer _
                  , ByRef kessoku() As Boolean)
        Dim Zreturn As Integer

        ' A short row gets one message and no further checks; Kiso also leaves it out of kisoDT.
        If value.Length < 9 Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + " データが足りません。"
            Exit Sub
        End If

        ' checkDbl trims value(0) in place, and the trimmed text is what Kiso later stores.
        If checkDbl(value(0)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[距離標]の数値に誤りがあります。"
        End If

        ' The thalweg distance may be blank only at level 1. It has no range check and no kessoku
        ' flag.
        If Not (Check_level = 1 And value(1).Trim = "") Then
            If checkDbl(value(1)) = False Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[流心間距離]の数値に誤りがあります。"
            End If
        End If

        '左岸杭高チェック
        If Check_level = 1 And value(2).Trim = "" Then
            ' A blank stake height is accepted at levels 1, 2, 5 and 6. At levels 3 and 4 it
            ' reaches checkDbl and fails.
            kessoku(1) = True
        ElseIf Check_level = 2 And value(2).Trim = "" Then
            kessoku(1) = True
        ElseIf Check_level = 5 And value(2).Trim = "" Then
            kessoku(1) = True
        ElseIf Check_level = 6 And value(2).Trim = "" Then
            kessoku(1) = True
        ElseIf checkDbl(value(2)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸杭高]の数値に誤りがあります。"
        Else
            ' The range check runs only on text that already passed checkDbl, so checkZ's numeric
            ' comparison receives a valid number. Examples: 3000.500 returns 1 (above) and -50.001
            ' returns 2 (below).
            Zreturn = checkZ(value(2))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸杭高]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸杭高]の数値が下限値を下回っています。"
            End If

        End If

        '右岸杭高チェック
        If Check_level = 1 And value(3).Trim = "" Then
            ' The right stake height follows the same level rules as the left: a blank is allowed
            ' at levels 1, 2, 5 and 6.
            kessoku(2) = True
        ElseIf Check_level = 2 And value(3).Trim = "" Then
            kessoku(2) = True
        ElseIf Check_level = 5 And value(3).Trim = "" Then
            kessoku(2) = True
        ElseIf Check_level = 6 And value(3).Trim = "" Then
            kessoku(2) = True
        ElseIf checkDbl(value(3)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸杭高]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(3))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸杭高]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸杭高]の数値が下限値を下回っています。"
            End If

        End If

        '左岸堤防高さチェック

        If Not (Check_level = 3) And value(4).Trim = "" Then
            ' Levee heights may be blank at every level except 3. At level 3 a blank reaches
            ' checkDbl and fails there, because it has no decimal point.
            kessoku(3) = True
        ElseIf checkDbl(value(4)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸堤防高]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(4))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸堤防高]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸堤防高]の数値が下限値を下回っています。"
            End If

        End If

        '右岸堤防高さチェック
        If Not (Check_level = 3) And value(5).Trim = "" Then
            kessoku(4) = True
        ElseIf checkDbl(value(5)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸堤防高]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(5))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸堤防高]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸堤防高]の数値が下限値を下回っています。"

            End If

        End If

        '最深河床高チェック

        If Check_level = 1 And value(6).Trim = "" Then
            ' Bed heights may be blank only at levels 1, 5 and 6. At levels 2, 3 and 4 a blank is
            ' reported as a bad number.
            kessoku(5) = True
        ElseIf Check_level = 5 And value(6).Trim = "" Then
            kessoku(5) = True
        ElseIf Check_level = 6 And value(6).Trim = "" Then
            kessoku(5) = True
        ElseIf checkDbl(value(6)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[最深河床高]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(6))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[最深河床高]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[最深河床高]の数値が下限値を下回っています。"

            End If

        End If

        '平均河床高チェック

        If Check_level = 1 And value(7).Trim = "" Then
            ' The mean bed height uses the same level rules as the deepest bed height.
            kessoku(6) = True
        ElseIf Check_level = 5 And value(7).Trim = "" Then
            kessoku(6) = True
        ElseIf Check_level = 6 And value(7).Trim = "" Then
            kessoku(6) = True
        ElseIf checkDbl(value(7)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[平均河床高]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(7))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[平均河床高]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[平均河床高]の数値が下限値を下回っています。"

            End If

        End If

        ' The survey date is checked at every level and cannot be blank, because checkDate fails
        ' on empty text.
        If checkDate(value(8)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[測量年月日]の数値に誤りがあります。"
        End If
    End Sub

#End Region

#Region "縦断構造物キーチェック"

    ''' <summary>
    ''' Checks one structure row of at least five fields: distance marker, distance from the marker,
    ''' a structure name of at most 20 characters, an elevation with range check, and the survey
    ''' date. No number may be blank at any level, since empty text has no decimal point for
    ''' checkDbl.
    ''' </summary>
    Public Sub checkKozo(ByVal value() As String, ByVal idx As String, ByRef err_str() As String, ByRef err_cnt As Integer)
        Dim Zreturn As Integer

        If value.Length < 5 Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + " データが足りません。"
            Exit Sub
        End If

        If checkDbl(value(0)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[距離標]の数値に誤りがあります。"
        End If
        If checkDbl(value(1)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[距離標からの距離]の数値に誤りがあります。"
        End If
        ' The length is taken on the untrimmed name, so padding spaces count toward the 20
        ' characters.
        If value(2).Length > 20 Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[構造物名称]の文字数が20文字を超えています。"
        End If
        If checkDbl(value(3)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[標高]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(3))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[標高]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[標高]の数値が下限値を下回っています。"
            End If
        End If
        If checkDate(value(4)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[測量年月日]の数値に誤りがあります。"
        End If
    End Sub

#End Region

#Region "横断ヘッダーキーチェック"

    ''' <summary>
    ''' Validates a cross-section header of at least 16 fields and reports through able whether the
    ''' rest of the file can be read. able becomes False for a short header, a point count that
    ''' fails checkInt, or a structure flag outside 0 to 4. Other field errors are logged but do not
    ''' stop reading. Fields 13 to 15 are matched against the river table.
    ''' </summary>
    Public Sub checkOdan_c_head(ByVal value() As String, ByVal idx As String, ByRef err_str() As String, ByRef err_cnt As Integer, ByRef able As Boolean)

        Dim Zreturn As Integer

        ' The header is assumed readable until a fatal problem is found.
        able = True

        If value.Length < 16 Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + " データが足りません。"
            able = False
            Exit Sub
        End If

        If checkDbl(value(0)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[距離標]の数値に誤りがあります。"
        End If

        If Check_level = 1 And value(1).Trim = "" Then
        ElseIf checkDbl(value(1)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[流心間距離]の数値に誤りがあります。"
        End If

        '河川構造物フラグ(Check_level=4のとき)
        Dim keyo As Integer = 0

        ' keyo is non-zero only at level 4 when field 11 is a single numeric character from 1 to
        ' 4. It then allows the stake heights and inland averages to be blank. keyo is computed
        ' from the raw text before checkFlag validates the field.
        If Check_level = 4 And IsNumeric(value(11)) And value(11).Trim.Length = 1 Then
            If CInt(value(11)) > 0 And CInt(value(11)) < 5 Then
                keyo = CInt(value(11))
            End If
        End If

        '左岸距離杭高
        If Check_level = 1 And value(2).Trim = "" Then
        ElseIf Check_level = 2 And value(2).Trim = "" Then
        ElseIf Check_level = 5 And value(2).Trim = "" Then
        ElseIf Check_level = 4 And keyo <> 0 And value(2).Trim = "" Then
        ElseIf Check_level = 2 And value(2).Trim = "-9999.000" Then
        ElseIf Check_level = 5 And value(2).Trim = "-9999.000" Then
        ElseIf Check_level = 6 And value(2).Trim = "" Then
        ElseIf Check_level = 6 And value(2).Trim = "-9999.000" Then
        ElseIf Not checkDbl(value(2)) Then
            ' Reached when no level exemption applies and the text fails checkDbl. A blank is
            ' exempt at levels 1, 2, 5 and 6, and at level 4 when keyo is set. The literal text
            ' -9999.000 is accepted as a placeholder at levels 2, 5 and 6. An exempt value also
            ' skips the range check.
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸距離杭高]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(2))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸距離杭高]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸距離杭高]の数値が下限値を下回っています。"

            End If
        End If

        '右岸距離杭高
        If Check_level = 1 And value(3).Trim = "" Then
        ElseIf Check_level = 2 And value(3).Trim = "" Then
        ElseIf Check_level = 5 And value(3).Trim = "" Then
        ElseIf Check_level = 4 And keyo <> 0 And value(3).Trim = "" Then
        ElseIf Check_level = 2 And value(3).Trim = "-9999.000" Then
        ElseIf Check_level = 5 And value(3).Trim = "-9999.000" Then
        ElseIf Check_level = 6 And value(3).Trim = "" Then
        ElseIf Check_level = 6 And value(3).Trim = "-9999.000" Then
        ElseIf Not checkDbl(value(3)) Then
            ' The right stake height uses exactly the same exemptions as the left.
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸距離杭高]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(3))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸距離杭高]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸距離杭高]の数値が下限値を下回っています。"

            End If
        End If

        '左岸水際杭高
        If Not Check_level = 3 And value(4).Trim = "" Then
        ElseIf value(4) = "" Then
        ElseIf checkDbl(value(4)) = False Then
            ' A blank passes at levels other than 3. At level 3 the untrimmed test before this
            ' lets an empty field pass, but a field of spaces reaches checkDbl and fails.
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸水際杭高]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(4))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸水際杭高]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸水際杭高]の数値が下限値を下回っています。"
            End If
        End If

        '右岸水際杭高
        If Not Check_level = 3 And value(5).Trim = "" Then
        ElseIf value(5) = "" Then
        ElseIf checkDbl(value(5)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸水際杭高]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(5))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸水際杭高]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸水際杭高]の数値が下限値を下回っています。"
            End If
        End If

        '測点数
        If checkInt(value(6)) = False Then
            ' A bad point count is fatal, because odan_c uses it to decide how many coordinate
            ' lines to read.
            err_cnt = err_cnt + 1
            able = False
            err_str(err_cnt) = " <" + idx + "行目>" + "　[測点数]の数値に誤りがあります。"
        End If

        '左岸堤防法尻

        If Not Check_level = 3 And value(7).Trim = "" Then
        ElseIf checkDbl(value(7)) = False Then
            ' Levee toe heights may be blank at any level except 3. No placeholder or level-4 rule
            ' applies to them.
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸堤防法尻]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(7))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸堤防法尻]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸堤防法尻]の数値が下限値を下回っています。"
            End If
        End If


        '左岸堤内地平均
        If Check_level = 1 And value(8).Trim = "" Then
        ElseIf Check_level = 2 And value(8).Trim = "" Then
        ElseIf Check_level = 5 And value(8).Trim = "" Then
        ElseIf Check_level = 6 And value(8).Trim = "" Then
        ElseIf Check_level = 4 And keyo <> 0 And value(8).Trim = "" Then
        ElseIf Not checkDbl(value(8)) Then
            ' Inland averages may be blank at levels 1, 2, 5 and 6, or at level 4 when keyo shows
            ' a structure. Level 3, and level 4 without a structure, require a value. The
            ' -9999.000 placeholder is not accepted here.
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸堤内地平均]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(8))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸堤内地平均]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[左岸堤内地平均]の数値が下限値を下回っています。"
            End If
        End If

        '右岸堤防法尻

        If Not Check_level = 3 And value(9).Trim = "" Then
        ElseIf checkDbl(value(9)) = False Then
            ' The right levee toe follows the same rule as the left.
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸堤防法尻]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(9))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸堤防法尻]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸堤防法尻]の数値が下限値を下回っています。"
            End If
        End If

        '右岸堤内地平均
        If Check_level = 1 And value(10).Trim = "" Then
        ElseIf Check_level = 2 And value(10).Trim = "" Then
        ElseIf Check_level = 5 And value(10).Trim = "" Then
        ElseIf Check_level = 6 And value(10).Trim = "" Then
        ElseIf Check_level = 4 And keyo <> 0 And value(10).Trim = "" Then
        ElseIf Not checkDbl(value(10)) Then
            ' The right inland average follows the same rules as the left.
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸堤内地平均]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(10))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸堤内地平均]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[右岸堤内地平均]の数値が下限値を下回っています。"
            End If
        End If

        '河川構造物フラグ
        If checkFlag(value(11)) = False Then
            ' The flag decides whether odan_c reads a structure line and which layout
            ' checkOdan_kozobutu applies, so a bad value is fatal.
            err_cnt = err_cnt + 1
            able = False
            err_str(err_cnt) = " <" + idx + "行目>" + "　[河川構造物フラグ]の数値に誤りがあります。"
        End If

        '測量年月日
        If checkDate(value(12)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[測量年月日]の数値に誤りがあります。"
        End If

        ' River code, water system and river name are matched against KasenNameList. Mismatches
        ' are logged but never make the header fatal.
        Dim kasencd, suikei, kasenmei As String
        kasencd = value(13).Trim
        suikei = value(14).Trim
        kasenmei = value(15).Trim
        checkKasenInfo(kasencd, suikei, kasenmei, err_str, err_cnt, idx)

    End Sub

#End Region

#Region "横断座標キーチェック"

    ''' <summary>
    ''' Checks one coordinate row: node name (a whole number from 0 to 28), distance x and height y,
    ''' each in checkDbl format, with y also range-checked. Except at level 4, it also looks for the
    ''' origin row, which is node 1 at x 0.000. Until that row is found (pCorrect 2), rows that
    ''' break an origin rule are logged as provisional messages, and their err_log positions are
    ''' recorded in pErrLogIndex.
    ''' </summary>
    Public Sub checkOdan_zahyo(ByVal value() As String, ByVal idx As String, ByRef err_str() As String, ByRef err_cnt As Integer, ByRef pErrLogIndex() As Integer, ByRef pErrNum As Integer, ByRef pCorrect As Integer)

        Dim Zreturn As Integer

        ' A row with fewer than three fields gets one message and none of the origin bookkeeping.
        If value.Length < 3 Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + " データが足りません。"
            Exit Sub
        End If

        If Check_level <> 4 Then
            '流心補正

            If value(0).Trim = "1" Then

                ' First rule: node 1 with x other than 0.000 is a provisional error while no
                ' origin is known. x is compared as raw text, so padded text counts as different.
                If (pCorrect <> 2) And value(1) <> "0.000" Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[距離(x)]が[0.000]ではありません。"
                    pCorrect = 1
                    pErrNum = pErrNum + 1

                    ' Grows the index array by 100 slots when the next position would pass its
                    ' end.
                    If (pErrNum > pErrLogIndex.Length - 1) Then
                        ReDim Preserve pErrLogIndex(pErrNum + 99)
                    End If

                    ' Records where the message sits in err_log so outputOdanLog can hide it
                    ' later.
                    pErrLogIndex(pErrNum) = err_cnt
                ElseIf value(1) = "0.000" Then
                    ' A node-1 row at exactly 0.000 is the origin. From then on, neither origin
                    ' rule logs anything for this file.
                    pCorrect = 2

                End If

            End If


            ' Second rule: a row at x 0.000 must be node 1 or 2 unless the origin is already
            ' known. A node-1 row here also settles the origin.
            If value(1).Trim = "0.000" Then
                If (pCorrect <> 2) And value(0).Trim <> "1" And value(0).Trim <> "2" Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[節点名]が[1]ではありません。"
                    pCorrect = 1
                    pErrNum = pErrNum + 1
                    ReDim Preserve pErrLogIndex(pErrNum)
                    pErrLogIndex(pErrNum) = err_cnt
                ElseIf value(0).Trim = "1" Then
                    pCorrect = 2

                End If
            End If

        End If

        '節点名
        '0～28まで
        If checkInt(value(0)) = False Then
            ' checkInt trims the node field in place, so the CInt range test below receives the
            ' trimmed text. That test runs only when checkInt passed.
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[節点名]の数値に誤りがあります。"

        ElseIf CInt(value(0)) < 0 Or CInt(value(0)) > 28 Then

            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[節点名]の数値が0～28ではありません。"
        End If

        '距離(x)
        If checkDbl(value(1)) = False Then
            ' x gets only the format check; only y is compared with the elevation bounds.
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[距離(x)]の数値に誤りがあります。"
        End If

        '高さ(y)
        If checkDbl(value(2)) = False Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <" + idx + "行目>" + "　[高さ(y)]の数値に誤りがあります。"
        Else
            Zreturn = checkZ(value(2))
            If Zreturn = 1 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[高さ(y)]の数値が上限値を超えています。"
            ElseIf Zreturn = 2 Then
                err_cnt = err_cnt + 1
                err_str(err_cnt) = " <" + idx + "行目>" + "　[高さ(y)]の数値が下限値を下回っています。"
            End If
        End If

    End Sub

#End Region

#Region "横断座標末尾構造物キーチェック"

    ''' <summary>
    ''' Checks the structure line that follows the coordinates. shubetu is the header's structure
    ''' flag and picks the layout. Flag 1 needs 3 fields: pier width in field 1 and pier count in
    ''' field 2, with field 0 unchecked. Flag 2 needs 5 fields: two weir heights with range check, a
    ''' width and two slopes. Flag 3 needs 2 fields: drop and width. Flag 4 needs 5 fields: four
    ''' pier and girder sizes and a pier count. At levels 2, 5 and 6, -9999.000 is accepted for each
    ''' size field but not for the counts.
    ''' </summary>
    Public Sub checkOdan_kozobutu(ByVal value() As String, ByVal idx As String, ByRef err_str() As String, ByRef err_cnt As Integer _
                                 , ByVal shubetu As String)
        Dim Zreturn As Integer

        ' CInt receives text that checkFlag already accepted as a whole number from 0 to 4. odan_c
        ' calls here only when that number is non-zero.
        Select Case CInt(shubetu)
            Case 1
                If value.Length < 3 Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + " データが足りません。"
                    Exit Sub
                End If

                If Check_level = 2 And value(1).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(1).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(1).Trim = "-9999.000" Then

                ElseIf Not checkDbl(value(1)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[橋脚の投影幅]の数値に誤りがあります。"
                End If

                ' The count is checked at every level, with no placeholder exemption.
                If checkInt(value(2)) = False Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[橋脚の本数]の数値に誤りがあります。"
                End If
            Case 2
                If value.Length < 5 Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + " データが足りません。"
                    Exit Sub
                End If

                If Check_level = 2 And value(0).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(0).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(0).Trim = "-9999.000" Then

                ElseIf Not checkDbl(value(0)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[堰高]の数値に誤りがあります。"
                Else
                    Zreturn = checkZ(value(0))
                    If Zreturn = 1 Then
                        err_cnt = err_cnt + 1
                        err_str(err_cnt) = " <" + idx + "行目>" + "　[堰高]の数値が上限値を超えています。"
                    ElseIf Zreturn = 2 Then
                        err_cnt = err_cnt + 1
                        err_str(err_cnt) = " <" + idx + "行目>" + "　[堰高]の数値が下限値を下回っています。"
                    End If
                End If

                If Check_level = 2 And value(1).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(1).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(1).Trim = "-9999.000" Then

                ElseIf Not checkDbl(value(1)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[堰天端高]の数値に誤りがあります。"
                Else
                    Zreturn = checkZ(value(1))
                    If Zreturn = 1 Then
                        err_cnt = err_cnt + 1
                        err_str(err_cnt) = " <" + idx + "行目>" + "　[堰天端高]の数値が上限値を超えています。"
                    ElseIf Zreturn = 2 Then
                        err_cnt = err_cnt + 1
                        err_str(err_cnt) = " <" + idx + "行目>" + "　[堰天端高]の数値が下限値を下回っています。"
                    End If
                End If

                If Check_level = 2 And value(2).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(2).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(2).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Not checkDbl(value(2)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[堰幅]の数値に誤りがあります。"
                End If

                ' At level 6 the two slopes may also be blank. Other levels require a number or
                ' the placeholder.
                If Check_level = 6 And (value(3).Trim = "" Or value(3).Trim = "-9999.000") Then

                ElseIf Check_level = 2 And value(3).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(3).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(3).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Not checkDbl(value(3)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[堰上流側勾配]の数値に誤りがあります。"
                End If

                If Check_level = 6 And (value(4).Trim = "" Or value(4).Trim = "-9999.000") Then

                ElseIf Check_level = 2 And value(4).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(4).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(4).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Not checkDbl(value(4)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[堰下流側勾配]の数値に誤りがあります。"
                End If
            Case 3
                If value.Length < 2 Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + " データが足りません。"
                    Exit Sub
                End If

                If Check_level = 2 And value(0).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(0).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(0).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Not checkDbl(value(0)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[落差]の数値に誤りがあります。"
                End If

                If Check_level = 2 And value(1).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(1).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(1).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Not checkDbl(value(1)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[幅]の数値に誤りがあります。"
                End If

            Case 4
                If value.Length < 5 Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + " データが足りません。"
                    Exit Sub
                End If

                If Check_level = 2 And value(0).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(0).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(0).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Not checkDbl(value(0)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[橋脚の投影幅]の数値に誤りがあります。"
                End If

                If Check_level = 2 And value(1).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(1).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(1).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Not checkDbl(value(1)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[橋脚の長さ]の数値に誤りがあります。"
                End If

                If Check_level = 2 And value(2).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(2).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(2).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Not checkDbl(value(2)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[桁の厚さ]の数値に誤りがあります。"
                End If

                If Check_level = 2 And value(3).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 5 And value(3).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Check_level = 6 And value(3).Trim = "-9999.000" Then
                    '処理なし
                ElseIf Not checkDbl(value(3)) Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[桁の長さ]の数値に誤りがあります。"
                End If

                If checkInt(value(4)) = False Then
                    err_cnt = err_cnt + 1
                    err_str(err_cnt) = " <" + idx + "行目>" + "　[橋脚の本数]の数値に誤りがあります。"
                End If


            ' odan_c never passes 0, and no other value passes checkFlag, so no layout is checked
            ' here.
            Case Else

        End Select
    End Sub

#End Region

#Region "数値チェック"

    'True:正常　False:誤り
    Public Function checkDbl(ByRef value As String) As Boolean
        '初期値をTrue(正常)に設定
        Dim ret As Boolean
        ' Accepts only decimal text with exactly three digits after the point, then requires
        ' Double.Parse to succeed. Examples: 12.345 passes; 12.34 fails because the fourth
        ' character from the end is 2, not the point; 123 fails because it has no point; empty
        ' text fails at the first test. The argument is ByRef and trimmed in place, so the
        ' caller's array element keeps the trimmed text.
        ret = True

        value = value.Trim

        '小数点があるかチェック
        If (value.LastIndexOf(".") = -1) Then
            ret = False
            Return ret
        End If

        '文字列の長さが5より短ければエラー
        If (value.Length < 5) Then
            ' With one digit before the point and three after, five characters is the shortest
            ' valid text, such as 1.234.
            ret = False
            Return ret
        End If

        '小数点以下が3桁か？
        If Not Mid(value, value.Length - 3, 1) = "." Then
            '小数点以下が3桁でない場合エラー
            ret = False
            ' Mid is 1-based: for 12.345 (length 6) it reads position 3, which is the point.
            Return ret
        End If

        '数値に変換できなければエラー
        Try
            ' The shape tests above still let through text such as 1.2.345 or 1a.234; Parse
            ' rejects those.
            Double.Parse(value)
        Catch ex As Exception
            ret = False
            Return ret
        End Try
        Return ret

    End Function

    '標高が妥当な数値内にあるか確認する関数

    Public Function checkZ(ByRef value As String) As Integer
        ' Returns 0 when in range, 1 when above HYOKOMAX and 2 when below HYOKOMIN. The string is
        ' compared with a Double through Visual Basic's implicit conversion, so every caller first
        ' checks the text with checkDbl.
        Dim ret As Integer = 0
        If (value > HYOKOMAX) Then
            ret = 1
        ElseIf (value < HYOKOMIN) Then
            ret = 2
        End If

        Return ret
    End Function

#End Region

#Region "日付チェック"


    ''' <summary>
    ''' Accepts text that parses as a Long whose printed form has exactly eight characters; the text
    ''' is trimmed in place. Example: 12345678 passes, while 01234567 fails because the parsed value
    ''' prints as 1234567. Blank text fails at Parse. No calendar check is made.
    ''' </summary>
    Public Function checkDate(ByRef value As String) As Boolean
        Dim val_date As Long
        Dim ret As Boolean
        ret = True

        value = value.Trim

        '数値に変換失敗ならエラー
        Try
            val_date = Long.Parse(value)
        Catch ex As Exception
            ret = False
        End Try

        If ret Then
            '8桁でなければエラー
            If (Not val_date.ToString.Length = 8) Then
                ret = False
            End If
        End If

        Return ret
    End Function

#End Region

#Region "整数チェック"

    'True:正常　False:誤り
    Public Function checkInt(ByRef value As String) As Boolean
        ' Accepts trimmed text with no decimal point that Double.Parse can read: 12 passes and
        ' 12.000 fails. No range is enforced here; checkOdan_zahyo adds its own 0 to 28 test.
        Dim ret As Boolean
        ret = True

        value = value.Trim
        If (value.LastIndexOf(".") <> -1) Then
            ret = False
            Return ret
        End If

        Try
            Double.Parse(value)
        Catch ex As Exception
            ret = False
            Return ret
        End Try
        Return ret

    End Function

#End Region

#Region "フラグチェック"
    ''' <summary>
    ''' Returns True only for a whole number from 0 to 4 with no point. ret starts as False, so an
    ''' out-of-range number such as 5 falls through both branches and returns False. Non-numeric
    ''' text makes CInt throw, which the Catch turns into False.
    ''' </summary>
    Public Function checkFlag(ByRef value As String) As Boolean
        Dim ret As Boolean

        value = value.Trim
        Try
            If (value.LastIndexOf(".") <> -1) Then
                ret = False
            ElseIf CInt(value) >= 0 And CInt(value) <= 4 Then
                ret = True
            End If
        Catch ex As Exception
            ret = False
        End Try

        Return ret

    End Function

#End Region

#Region "ヘッダー座標キーチェック"

    ''' <summary>
    ''' Looser than checkDbl: any text Double.Parse accepts passes, whatever its decimal places. It
    ''' also trims the argument in place.
    ''' </summary>
    Public Function checkNumber(ByRef value As String) As Boolean
        Dim ret As Boolean

        ret = True

        value = value.Trim

        '値が数値にしておけばよい。
        Try
            Double.Parse(value)
        Catch ex As Exception
            ret = False
        End Try

        Return ret
    End Function

    '河川コードチェックを行う
    'Param code: 対象河川コード
    Public Function checkKasenInfoErr(ByRef code As String, ByRef skName As String, ByRef ksnName As String _
                                      , ByRef log() As String, ByRef log_cnt As Integer, ByVal gyo As Integer) As Boolean
        ' Looks up the river code in KasenNameList and compares the water-system and river names
        ' with that entry, logging each mismatch against line gyo. Returns True when anything was
        ' logged. The water-system name is compared after every 水系 is removed, so a file value
        ' ending in 水系 matches an entry stored without it. The river name must equal one of the
        ' entry's names exactly.
        Dim ret As Boolean
        Dim i As Integer
        Dim j As Integer

        ' -999 stays when setKasenCodeIndex finds nothing, which sends control to the not-found
        ' message.
        j = -999

        ret = False

        Call setKasenCodeIndex(code, j)

        If (j >= 0) Then
            If (skName.Replace("水系", "") <> KasenNameList(j).suikei) Then
                log_cnt = log_cnt + 1
                log(log_cnt) = " <" & gyo & "行目>" & "　河川コードと水系名が一致していません。"
                ret = True
            End If

            Dim match_name As Boolean = False
            For i = 0 To KasenNameList(j).names.Count - 1
                If (ksnName = KasenNameList(j).names(i)) Then
                    match_name = True
                    Exit For
                End If
            Next
            If (match_name = False) Then
                log_cnt = log_cnt + 1
                log(log_cnt) = " <" & gyo & "行目>" & "　河川コードと河川名が一致していません。"
                ret = True
            End If
        Else
            log_cnt = log_cnt + 1
            log(log_cnt) = " <" & gyo & "行目>" & "　河川コードと一致する河川がありません。"
            ret = True
        End If

        Return ret
    End Function

    '河川コードチェックを行う
    '河川コードが一致している場合のみ、水系名、河川名を比較する。
    'Param code: 対象河川コード
    Public Sub checkKasenInfo(ByRef code As String, ByRef skName As String, ByRef ksnName As String _
                               , ByRef log() As String, ByRef log_cnt As Integer, ByVal gyo As Integer)
        ' Same lookup and messages as checkKasenInfoErr but with no result; the structure and
        ' cross-section headers use it because they only need the log.
        Dim i As Integer
        Dim j As Integer

        j = -999
        setKasenCodeIndex(code, j)
        If (j >= 0) Then
            If (skName.Replace("水系", "") <> KasenNameList(j).suikei) Then
                log_cnt = log_cnt + 1
                log(log_cnt) = " <" & gyo & "行目>" & "　河川コードと水系名が一致していません。"
            End If

            Dim match_name As Boolean = False
            For i = 0 To KasenNameList(j).names.Count - 1
                If (ksnName = KasenNameList(j).names(i)) Then
                    match_name = True
                    Exit For
                End If
            Next
            If (match_name = False) Then
                log_cnt = log_cnt + 1
                log(log_cnt) = " <" & gyo & "行目>" & "　河川コードと河川名が一致していません。"
            End If
        Else
            log_cnt = log_cnt + 1
            log(log_cnt) = " <" & gyo & "行目>" & "　河川コードと一致する河川がありません。"
        End If

    End Sub

    ''' <summary>
    ''' Sets index to the position of the first KasenNameList entry whose number equals value,
    ''' compared exactly and without trimming. Codes that are not 10 characters long are never
    ''' looked up. When nothing matches, index keeps whatever the caller put in it; both callers
    ''' preset it to -999.
    ''' </summary>
    Public Sub setKasenCodeIndex(ByVal value As String, ByRef index As Integer)

        Dim i As Integer
        If (value.Length = 10) Then
            For i = 0 To KasenNameList.Count - 1


                If value = KasenNameList(i).number Then
                    index = i
                    Exit For
                End If
            Next
        End If

    End Sub
#End Region

#Region "様式チェック"

    ''' <summary>
    ''' Compares a worksheet cell's text exactly with the expected template heading, adding at most
    ''' one message. idx gives the cell position as row:column; for example, cell A9 is 9:1 and P10
    ''' is 10:16. Both workbook checks share this routine.
    ''' </summary>
    Public Sub checkOdanXls(ByVal cellText As String, ByVal correct As String, ByVal idx As String, ByRef err_str() As String _
                          , ByRef err_cnt As Integer)

        If (cellText <> correct) Then
            err_cnt = err_cnt + 1
            err_str(err_cnt) = " <セル番号 " + idx + ">" + "　様式が不正です。"
        End If
    End Sub

#End Region

#Region "横断Excelチェック"

    ''' <summary>
    ''' Opens one cross-section result workbook through late-bound COM automation of Excel. It
    ''' checks that fixed heading cells in rows 9 to 11 of the first worksheet hold the expected
    ''' template text. Any exception while opening or reading adds a single message that Sheet1 has
    ''' no data. The Finally block closes whatever was opened, quits Excel and releases the COM
    ''' objects before the log is written.
    ''' </summary>
    Public Sub odanExcel(ByVal no As Integer)
        ' 異常があったか？
        ' 異常があった場合、ログを出力
        Dim err_log(10100) As String
        Dim err_cnt As Integer
        Dim excel_app As Object = Nothing
        Dim excel_workbooks As Object = Nothing
        Dim excel_workbook As Object = Nothing
        Dim excel_worksheets As Object = Nothing
        Dim excel_worksheet As Object = Nothing
        Dim excel_cell As Object = Nothing

        err_cnt = 0

        err_log(0) = "【横断測量成果整理表  " + System.IO.Path.GetFileName(OdanXls(no)) + " 】"

        Try
            ' A new Excel instance is started for every workbook and quit in the Finally block.
            excel_app = CreateObject("Excel.Application")
            excel_workbooks = excel_app.Workbooks
            excel_workbook = excel_workbooks.Open(OdanXls(no))
            excel_worksheets = excel_workbook.Worksheets
            ' Item(1) is the first worksheet by position, whatever its name.
            excel_worksheet = excel_worksheets.Item(1)

            '距離標
            excel_cell = excel_worksheet.Range("A9")
            ' Every heading is checked even after an earlier mismatch, so one run lists all wrong
            ' cells.
            checkOdanXls(Trim(excel_cell.Value), "距離標", "9:1", err_log, err_cnt)

            '流心区間距離
            excel_cell = excel_worksheet.Range("B9")
            checkOdanXls(Trim(excel_cell.value), "流心区間距離", "9:2", err_log, err_cnt)

            '距離標間距離
            excel_cell = excel_worksheet.Range("D9")
            checkOdanXls(Trim(excel_cell.value), "距離標間距離", "9:4", err_log, err_cnt)

            '左右岸杭間距離
            excel_cell = excel_worksheet.Range("F9")
            checkOdanXls(Trim(excel_cell.value), "左右岸杭間距離", "9:6", err_log, err_cnt)

            '現況堤防高さ
            excel_cell = excel_worksheet.Range("G9")
            checkOdanXls(Trim(excel_cell.value), "現況堤防高さ", "9:7", err_log, err_cnt)

            '最深河床高
            excel_cell = excel_worksheet.Range("I9")
            checkOdanXls(Trim(excel_cell.value), "最深河床高", "9:9", err_log, err_cnt)

            '平均河床高
            excel_cell = excel_worksheet.Range("J9")
            checkOdanXls(Trim(excel_cell.value), "平均河床高", "9:10", err_log, err_cnt)

            '現況高水敷高
            excel_cell = excel_worksheet.Range("K9")
            checkOdanXls(Trim(excel_cell.value), "現況高水敷高", "9:11", err_log, err_cnt)

            '堤内地盤高
            excel_cell = excel_worksheet.Range("M9")
            checkOdanXls(Trim(excel_cell.value), "堤内地盤高", "9:13", err_log, err_cnt)

            '堤防法尻高
            excel_cell = excel_worksheet.Range("O9")
            checkOdanXls(Trim(excel_cell.value), "堤防法尻高", "9:15", err_log, err_cnt)

            '区間距離
            excel_cell = excel_worksheet.Range("B10")
            checkOdanXls(Trim(excel_cell.value), "区間距離", "10:2", err_log, err_cnt)

            '追加距離
            excel_cell = excel_worksheet.Range("C10")
            checkOdanXls(Trim(excel_cell.value), "追加距離", "10:3", err_log, err_cnt)

            '左岸
            excel_cell = excel_worksheet.Range("D10")
            checkOdanXls(Trim(excel_cell.value), "左岸", "10:4", err_log, err_cnt)

            '右岸
            excel_cell = excel_worksheet.Range("E10")
            checkOdanXls(Trim(excel_cell.value), "右岸", "10:5", err_log, err_cnt)

            '左岸
            excel_cell = excel_worksheet.Range("G10")
            checkOdanXls(Trim(excel_cell.value), "左岸", "10:7", err_log, err_cnt)

            '右岸
            excel_cell = excel_worksheet.Range("H10")
            checkOdanXls(Trim(excel_cell.value), "右岸", "10:8", err_log, err_cnt)

            '河床高
            excel_cell = excel_worksheet.Range("I10")
            checkOdanXls(Trim(excel_cell.value), "河床高", "10:9", err_log, err_cnt)

            '河床高
            excel_cell = excel_worksheet.Range("J10")
            checkOdanXls(Trim(excel_cell.value), "河床高", "10:10", err_log, err_cnt)

            '左岸
            excel_cell = excel_worksheet.Range("K10")
            checkOdanXls(Trim(excel_cell.value), "左岸", "10:11", err_log, err_cnt)

            '右岸
            excel_cell = excel_worksheet.Range("L10")
            checkOdanXls(Trim(excel_cell.value), "右岸", "10:12", err_log, err_cnt)

            '左岸
            excel_cell = excel_worksheet.Range("M10")
            checkOdanXls(Trim(excel_cell.value), "左岸", "10:13", err_log, err_cnt)

            '右岸
            excel_cell = excel_worksheet.Range("N10")
            checkOdanXls(Trim(excel_cell.value), "右岸", "10:14", err_log, err_cnt)

            '左岸
            excel_cell = excel_worksheet.Range("O10")
            checkOdanXls(Trim(excel_cell.value), "左岸", "10:15", err_log, err_cnt)

            '右岸
            excel_cell = excel_worksheet.Range("P10")
            checkOdanXls(Trim(excel_cell.value), "右岸", "10:16", err_log, err_cnt)

            'No
            excel_cell = excel_worksheet.Range("A11")
            checkOdanXls(Trim(excel_cell.value), "No", "11:1", err_log, err_cnt)

            'exit
            excel_app.Visible = False
            excel_app.UserControl = False
            ' The jump leaves the Try block; the Finally block runs before control reaches
            ' ERR_HANDLE.
            GoTo ERR_HANDLE
        Catch ex As Exception
            ' Any failure, including a missing file or a COM error, is reported with this same
            ' message.
            err_cnt = err_cnt + 1
            err_log(err_cnt) = "Sheet1にデータがありません。"
            GoTo ERR_HANDLE
        Finally
            If (excel_app IsNot Nothing) Then
                ' Alerts are turned off so Close does not wait on a prompt.
                excel_app.DisplayAlerts = False
            End If

            ' Workbookを閉じる
            If (excel_workbook IsNot Nothing) Then
                ' Close errors are ignored so that Quit and the COM releases still run.
                Try
                    excel_workbook.Close()
                Catch

                End Try
            End If
            ' アプリケーションも終了する
            If (excel_app IsNot Nothing) Then
                excel_app.Quit()
            End If

            ' COMオブジェクトの参照カウントを解放する
            '（実行していなくてもGCが自動的に解放する）
            If (excel_worksheet IsNot Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(excel_worksheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_worksheet)
            ' References are released from the worksheet up to the application, each only if it
            ' was obtained.
            If (excel_worksheets IsNot Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(excel_worksheets) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_worksheets)
            If (excel_workbook IsNot Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(excel_workbook) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_workbook)
            If (excel_workbooks IsNot Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(excel_workbooks) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_workbooks)
            If (excel_app IsNot Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(excel_app) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_app)
        End Try
ERR_HANDLE:
        If err_cnt > 0 Then
            ErrExist = True
            OdanXlsErr(no) = True
        End If

        ' Cross-section workbook logs come last: the log number is the index plus the counts of
        ' all four other kinds.
        outputLog(no + KisoCsvNum + KozoCsvNum + JudanXlsNum + OdanCsvNum, err_log, err_cnt)
    End Sub

#End Region

#Region "縦断Excelチェック"

    ''' <summary>
    ''' Same procedure as odanExcel for a longitudinal result workbook, checking the headings in
    ''' rows 9 to 11 of its first worksheet. Its logs are numbered right after the Kiso and Kozo
    ''' logs.
    ''' </summary>
    Public Sub judanExcel(ByVal no As Integer)
        ' 異常があったか？
        ' 異常があった場合、ログを出力
        Dim err_log(10100) As String
        Dim err_cnt As Integer
        Dim excel_app As Object = Nothing
        Dim excel_workbooks As Object = Nothing
        Dim excel_workbook As Object = Nothing
        Dim excel_worksheets As Object = Nothing
        Dim excel_worksheet As Object = Nothing
        Dim excel_cell As Object = Nothing

        err_cnt = 0

        err_log(0) = "【縦断測量成果整理表  " + System.IO.Path.GetFileName(JudanXls(no)) + " 】"

        Try
            excel_app = CreateObject("Excel.Application")
            excel_workbooks = excel_app.Workbooks
            excel_workbook = excel_workbooks.Open(JudanXls(no))
            excel_worksheets = excel_workbook.Worksheets
            excel_worksheet = excel_worksheets.Item(1)

            '距離杭諸元
            excel_cell = excel_worksheet.Range("A9")
            ' The messages come from checkOdanXls and use its row:column cell format.
            checkOdanXls(Trim(excel_cell.value), "距離杭諸元", "9:1", err_log, err_cnt)

            '縦断成果
            excel_cell = excel_worksheet.Range("F9")
            checkOdanXls(Trim(excel_cell.value), "縦断成果", "9:6", err_log, err_cnt)

            '計画諸量
            excel_cell = excel_worksheet.Range("J9")
            checkOdanXls(Trim(excel_cell.value), "計画諸量", "9:10", err_log, err_cnt)

            '距離標
            excel_cell = excel_worksheet.Range("A10")
            checkOdanXls(Trim(excel_cell.value), "距離標", "10:1", err_log, err_cnt)

            '流心区間距離
            excel_cell = excel_worksheet.Range("B10")
            checkOdanXls(Trim(excel_cell.value), "流心区間距離", "10:2", err_log, err_cnt)

            '流心区間追加距離
            excel_cell = excel_worksheet.Range("C10")
            checkOdanXls(Trim(excel_cell.value), "流心区間追加距離", "10:3", err_log, err_cnt)

            '左岸距離標追加距離
            excel_cell = excel_worksheet.Range("D10")
            checkOdanXls(Trim(excel_cell.value), "左岸距離標追加距離", "10:4", err_log, err_cnt)

            '右岸距離標追加距離
            excel_cell = excel_worksheet.Range("E10")
            checkOdanXls(Trim(excel_cell.value), "右岸距離標追加距離", "10:5", err_log, err_cnt)

            '距離標高
            excel_cell = excel_worksheet.Range("F10")
            checkOdanXls(Trim(excel_cell.value), "距離標高", "10:6", err_log, err_cnt)

            '堤防高さ
            excel_cell = excel_worksheet.Range("H10")
            checkOdanXls(Trim(excel_cell.value), "堤防高さ", "10:8", err_log, err_cnt)

            '計画河床高さ
            excel_cell = excel_worksheet.Range("J10")
            checkOdanXls(Trim(excel_cell.value), "計画河床高さ", "10:10", err_log, err_cnt)

            '計画高水敷高
            excel_cell = excel_worksheet.Range("K10")
            checkOdanXls(Trim(excel_cell.value), "計画高水敷高", "10:11", err_log, err_cnt)

            '計画高水位高
            excel_cell = excel_worksheet.Range("L10")
            checkOdanXls(Trim(excel_cell.value), "計画高水位高", "10:12", err_log, err_cnt)

            '計画築堤高
            excel_cell = excel_worksheet.Range("M10")
            checkOdanXls(Trim(excel_cell.value), "計画築堤高", "10:13", err_log, err_cnt)

            '計画河床勾配
            excel_cell = excel_worksheet.Range("N10")
            checkOdanXls(Trim(excel_cell.value), "計画河床勾配", "10:14", err_log, err_cnt)

            '計画高水勾配
            excel_cell = excel_worksheet.Range("O10")
            checkOdanXls(Trim(excel_cell.value), "計画高水勾配", "10:15", err_log, err_cnt)

            '計画粗度
            excel_cell = excel_worksheet.Range("P10")
            checkOdanXls(Trim(excel_cell.value), "計画粗度", "10:16", err_log, err_cnt)

            'No
            excel_cell = excel_worksheet.Range("A11")
            checkOdanXls(Trim(excel_cell.value), "No", "11:1", err_log, err_cnt)

            '左岸
            excel_cell = excel_worksheet.Range("F11")
            checkOdanXls(Trim(excel_cell.value), "左岸", "11:6", err_log, err_cnt)

            '右岸
            excel_cell = excel_worksheet.Range("G11")
            checkOdanXls(Trim(excel_cell.value), "右岸", "11:7", err_log, err_cnt)

            '左岸
            excel_cell = excel_worksheet.Range("H11")
            checkOdanXls(Trim(excel_cell.value), "左岸", "11:8", err_log, err_cnt)

            '右岸
            excel_cell = excel_worksheet.Range("I11")
            checkOdanXls(Trim(excel_cell.value), "右岸", "11:9", err_log, err_cnt)

            'exit
            excel_app.Visible = False
            excel_app.UserControl = False
            GoTo ERR_HANDLE
        Catch ex As Exception
            err_cnt = err_cnt + 1
            err_log(err_cnt) = "Sheet1にデータがありません。"
            GoTo ERR_HANDLE
        Finally
            If (excel_app IsNot Nothing) Then
                excel_app.DisplayAlerts = False
            End If

            ' Workbookを閉じる
            If (excel_workbook IsNot Nothing) Then
                Try
                    excel_workbook.Close()
                Catch

                End Try
            End If
            ' アプリケーションも終了する
            If (excel_app IsNot Nothing) Then
                excel_app.Quit()
            End If

            ' COMオブジェクトの参照カウントを解放する
            '（実行していなくてもGCが自動的に解放する）
            If (excel_worksheet IsNot Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(excel_worksheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_worksheet)
            If (excel_worksheets IsNot Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(excel_worksheets) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_worksheets)
            If (excel_workbook IsNot Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(excel_workbook) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_workbook)
            If (excel_workbooks IsNot Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(excel_workbooks) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_workbooks)
            If (excel_app IsNot Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(excel_app) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_app)
        End Try
ERR_HANDLE:
        If err_cnt > 0 Then
            ErrExist = True
            JudanXlsErr(no) = True
        End If

        ' Longitudinal workbook logs follow the Kiso and Kozo logs and come before the
        ' cross-section logs.
        outputLog(no + KisoCsvNum + KozoCsvNum, err_log, err_cnt)

    End Sub

#End Region

#Region "結果記録処理"
    ''' <summary>
    ''' Writes temporary\temp{idx}.log under the executable's folder in code page 932, overwriting
    ''' any earlier file. Entries 0 to num of txt are written; entry 0 is the heading, so num equals
    ''' the message count. With num 0, only the heading and a no-errors line appear. The temporary
    ''' folder must already exist, because StreamWriter does not create folders.
    ''' </summary>
    Public Sub outputLog(ByVal idx As Integer, ByVal txt() As String, ByVal num As Integer)

        Dim appPath As String = System.Windows.Forms.Application.StartupPath

        '書き込むファイルは、実行ファイルのフォルダ内のtemporaryフォルダとする。
        Using sw As New System.IO.StreamWriter(appPath & "\temporary\temp" & idx & ".log", _
                                                False, _
                                                System.Text.Encoding.GetEncoding(932))

            Dim i As Integer

            For i = 0 To num
                sw.WriteLine(txt(i))

            Next
            'エラー内容が0行の場合の処理
            If num = 0 Then
                sw.WriteLine(" チェックプログラムで検出されるエラーはありません。")
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Writes the cross-section log like outputLog. When an origin row was found (pCorrect 2), it
    ''' omits the provisional messages whose positions are listed in pErrlogIndex(1 to pErrNum). The
    ''' no-errors line appears when every message was provisional and pCorrect is not 1.
    ''' </summary>
    Public Sub outputOdanLog(ByVal idx As Integer, ByVal txt() As String, ByVal num As Integer, ByVal pErrlogIndex() As Integer, ByVal pErrNum As Integer, ByVal pCorrect As Integer)

        Dim appPath As String = System.Windows.Forms.Application.StartupPath

        '書き込むファイルは、実行ファイルのフォルダ内のtemporaryフォルダとする。
        Using sw As New System.IO.StreamWriter(appPath & "\temporary\temp" & idx & ".log", _
                                                False, _
                                                System.Text.Encoding.GetEncoding(932))

            Dim i As Integer
            Dim ind As Integer
            Dim flgg As Boolean
            Dim s As Integer
            ' s is the next pErrlogIndex entry to search from. Positions were recorded in
            ' increasing order, so entries already matched need not be scanned again.
            s = 1
            For i = 0 To num
                flgg = False
                If pCorrect = 2 Then
                    ' Example: provisional messages at positions 2 and 5. At i = 2 the search
                    ' matches entry 1 and s becomes 2; at i = 5 it matches entry 2. Both lines are
                    ' skipped and every other line is written.
                    For ind = s To pErrNum
                        If pErrlogIndex(ind) = i Then
                            flgg = True
                            s = s + 1
                            Exit For
                        End If
                    Next
                End If

                If flgg = False Then
                    sw.WriteLine(txt(i))
                End If
            Next


            ' Example: num 3 with pErrNum 3 and pCorrect 2 writes only the heading followed by the
            ' no-errors line.
            If (num - pErrNum = 0 And pCorrect <> 1) Then
                sw.WriteLine(" チェックプログラムで検出されるエラーはありません。")
            End If

        End Using
    End Sub


#End Region

#Region "グラフ処理"
    '基礎CSVの図化
    Public Sub pictKiso(ByVal no As Integer, ByVal datNum As Integer, ByVal dat(,) As String, ByRef kessoku() As Boolean _
                        , ByVal gSkName As String, ByVal gKsnName As String)

        ' Draws the base longitudinal profile as a 972 x 274 JPEG saved as temporary\kiso{no}.jpg.
        ' Six height series are plotted against the distance marker: stake, levee and bed heights
        ' for each bank. convertKisoDat turns the text rows into numbers and integer axis limits.
        ' Each series joins consecutive rows only where both have a distance and a value above
        ' -900, so a missing value leaves a gap rather than a drop to -999.
        Dim ImgW As Integer = 972
        Dim ImgH As Integer
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' 各軸用
        Dim x1 As Integer       'X軸の最小値
        Dim x2 As Integer       'X軸の最大値
        Dim y1 As Integer       'Y軸の最小値
        Dim y2 As Integer       'Y軸の最大値
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' 座標計算用
        Dim cw As Integer       '横軸(≒W)
        Dim ch As Integer       '縦軸(≒H)
        Dim appPath As String
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'マージン
        Dim mgnt As Integer
        Dim mgnb As Integer
        Dim mgnl As Integer
        Dim mgnr As Integer

        ImgH = 274

        appPath = System.Windows.Forms.Application.StartupPath

        'マージン設定
        mgnl = 60
        ' The plot area is 972 - 60 - 300 = 612 pixels wide and 274 - 40 - 40 = 194 pixels high.
        ' The wide right margin holds the axis name and the legend box.
        mgnr = 300
        mgnt = 40
        mgnb = 40

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Bitmapオブジェクトを作成する
        Using bmp As New System.Drawing.Bitmap(ImgW, ImgH)
            'ImageオブジェクトのGraphicsオブジェクトを作成する
            Using g As Graphics = Graphics.FromImage(bmp)

                '内容を白で塗りつぶす
                g.FillRectangle(Brushes.White, g.VisibleClipBounds)

                '日本語フォント作成
                Using font As New System.Drawing.Font( _
                    "MS UI GOTHIC", 10)

                    Dim xKankaku As Integer
                    Dim zKankaku As Integer
                    Dim yKoma As String
                    Dim xKoma As String
                    Dim hXLyousin As Integer
                    Dim hYLyousin As Integer
                    Dim hXHeisei As Integer
                    Dim hYHeisei As Integer
                    Dim yy As Integer
                    Dim xx As Integer
                    Dim i As Integer

                    ' Sized datNum + 1, so the last data row at index datNum - 1 exists.
                    ' convertKisoDat fills rows 0 to datNum - 1.
                    Dim vLyousin(datNum) As Double
                    Dim vHeisei(datNum, 5) As Double

                    '各軸設定-----------------
                    ch = ImgH - mgnt - mgnb                  'y最大
                    cw = ImgW - mgnl - mgnr                  'x最大

                    'データ準備
                    convertKisoDat(datNum, vLyousin, vHeisei, dat, x1, y1, x2, y2)

                    'タイトル・軸名・凡例名
                    g.DrawString("水系名：" & gSkName & "  河川名：" & gKsnName, font, Brushes.Blue, mgnl - 29, mgnt - 35)
                    g.DrawString("標高(Tpm)", font, Brushes.Black, mgnl - 30, mgnt - 20)
                    g.DrawString("距離標(km)", font, Brushes.Black, ImgW - mgnr + 5, ImgH - mgnb - 7)
                    g.DrawString("左岸杭高", font, Brushes.Black, ImgW - mgnr + 110, mgnt + 10)
                    g.DrawString("右岸杭高", font, Brushes.Black, ImgW - mgnr + 110, mgnt + 42)
                    g.DrawString("左岸堤防高", font, Brushes.Black, ImgW - mgnr + 110, mgnt + 74)
                    g.DrawString("右岸堤防高", font, Brushes.Black, ImgW - mgnr + 110, mgnt + 106)
                    g.DrawString("最深河床高", font, Brushes.Black, ImgW - mgnr + 110, mgnt + 138)
                    g.DrawString("平均河床高", font, Brushes.Black, ImgW - mgnr + 110, mgnt + 170)

                    '目盛間隔
                    xKankaku = getKankaku(x1, x2)
                    ' Tick spacing from getKankaku depends only on each axis span.
                    zKankaku = getKankaku(y1, y2)

                    Using zPen As System.Drawing.Pen = New Pen(Color.Black, 1)
                        zPen.DashStyle = Drawing2D.DashStyle.Dash '鎖線
                        '縦目盛--------------------
                        For yy = y1 To y2
                            ' Labels appear only at multiples of the spacing, not at y1 unless y1
                            ' is itself a multiple. Example: y1 = -3 and y2 = 12 give spacing 4
                            ' and labels at 0, 4, 8 and 12.
                            If yy Mod zKankaku = 0 Then

                                yKoma = yy

                                '縦軸座標変換
                                hYLyousin = CInt(ImgH - mgnb - (ImgH - mgnb - mgnt) * ((yy - y1) / (y2 - y1)))

                                '数字描画センタリングのため対応
                                If yKoma.Length = 1 Then
                                    ' Each extra digit moves the label about 7 pixels further
                                    ' left, so numbers end near the axis.
                                    g.DrawString(yKoma, font, Brushes.Black, mgnl - 11, hYLyousin - 7)
                                ElseIf yKoma.Length = 2 Then
                                    g.DrawString(yKoma, font, Brushes.Black, mgnl - 18, hYLyousin - 7)
                                ElseIf yKoma.Length = 3 Then
                                    g.DrawString(yKoma, font, Brushes.Black, mgnl - 25, hYLyousin - 7)
                                Else
                                    g.DrawString(yKoma, font, Brushes.Black, mgnl - 32, hYLyousin - 7)
                                End If

                                ' No dashed line is drawn at y1 itself, because the solid x axis
                                ' is drawn there.
                                If yy <> y1 Then
                                    '横方向の補助線を描画
                                    g.DrawLine(zPen, mgnl, hYLyousin, ImgW - mgnr, hYLyousin)
                                End If
                            End If
                        Next
                    End Using

                    '横目盛--------------------
                    For xx = x1 To x2
                        ' The x axis gets short solid tick marks only; no grid line crosses the
                        ' plot for x.
                        If xx Mod xKankaku = 0 Then

                            xKoma = CStr(xx)

                            '横軸座標変換
                            hXLyousin = CInt(mgnl + cw * ((xx - x1) / (x2 - x1)))

                            '数字描画センタリングのため対応
                            If xKoma.Length = 1 Then
                                g.DrawString(xKoma, font, Brushes.Black, hXLyousin - 4, ImgH - mgnb + 7)
                            ElseIf xKoma.Length = 2 Then
                                g.DrawString(xKoma, font, Brushes.Black, hXLyousin - 7, ImgH - mgnb + 7)
                            ElseIf xKoma.Length = 3 Then
                                g.DrawString(xKoma, font, Brushes.Black, hXLyousin - 10, ImgH - mgnb + 7)
                            Else
                                g.DrawString(xKoma, font, Brushes.Black, hXLyousin - 13, ImgH - mgnb + 7)
                            End If

                            Using xPen As System.Drawing.Pen = New Pen(Color.Black, 1)
                                If xx <> x1 Then
                                    '目盛線を描画
                                    g.DrawLine(xPen, hXLyousin, ImgH - mgnb - 6, hXLyousin, ImgH - mgnb)
                                End If
                            End Using
                        End If
                    Next

                    Using zzPen As New Pen(Color.Black, 2)

                        '縦軸を描画
                        g.DrawLine(zzPen, mgnl, ImgH - mgnb, mgnl, mgnt)

                        '横軸を描画
                        g.DrawLine(zzPen, mgnl, ImgH - mgnb, ImgW - mgnr, ImgH - mgnb)

                    End Using

                    '凡例枠
                    Using XbpenH As System.Drawing.Pen = New Pen(Color.Black, 1)
                        ' The legend box spans x 772 to 932 (ImgW - mgnr + 100 to ImgW - 40) over
                        ' the full plot height. Names sit at x 782 and sample lines run from 862
                        ' to 917.
                        g.DrawLine(XbpenH, ImgW - mgnr + 100, ImgH - mgnb, ImgW - mgnr + 100, mgnt)
                        g.DrawLine(XbpenH, ImgW - 40, ImgH - mgnb, ImgW - 40, mgnt)
                        g.DrawLine(XbpenH, ImgW - mgnr + 100, ImgH - mgnb, ImgW - 40, ImgH - mgnb)
                        g.DrawLine(XbpenH, ImgW - mgnr + 100, mgnt, ImgW - 40, mgnt)
                    End Using

                    'グラフ作成
                    '左岸杭高
                    Using xpen1 As System.Drawing.Pen = New Pen(Color.Red, 1)
                        xpen1.DashStyle = Drawing2D.DashStyle.Solid

                        ' Segments run from row i to row i + 1, so i stops at datNum - 2.
                        For i = 0 To datNum - 2
                            ' Rows whose distance or left stake height was not numeric carry -999
                            ' from convertKisoDat. This test skips them along with any segment
                            ' touching them.
                            If vLyousin(i) > -900 And vLyousin(i + 1) > -900 And vHeisei(i, 0) > -900 And vHeisei(i + 1, 0) > -900 Then

                                ' Maps data to pixels. With x1 = 0 and x2 = 10, a distance of 2.5
                                ' lands at 612 * 0.25 + 60 = 213. With y1 = 0 and y2 = 20, a
                                ' height of 5 gives 274 - 40 - 194 * 0.25 = 185.5, which CInt
                                ' rounds to the even 186.
                                hXLyousin = CInt(cw * ((vLyousin(i) - x1) / (x2 - x1)) + mgnl)
                                hXHeisei = CInt(cw * ((vLyousin(i + 1) - x1) / (x2 - x1)) + mgnl)
                                hYLyousin = CInt(ImgH - mgnb - ch * ((vHeisei(i, 0) - y1) / (y2 - y1)))
                                hYHeisei = CInt(ImgH - mgnb - ch * ((vHeisei(i + 1, 0) - y1) / (y2 - y1)))

                                g.DrawLine(xpen1, hXLyousin, hYLyousin, hXHeisei, hYHeisei)
                            End If
                        Next i

                        '凡例
                        hXLyousin = ImgW - mgnr + 190
                        ' The legend sample sits 4 pixels below the top of its label, level with
                        ' the text.
                        hYLyousin = mgnt + 10 + 4
                        g.DrawLine(xpen1, hXLyousin, hYLyousin, hXLyousin + 55, hYLyousin)
                    End Using

                    '右岸杭高
                    Using xpen2 As System.Drawing.Pen = New Pen(Color.Blue, 1)
                        xpen2.DashStyle = Drawing2D.DashStyle.Solid

                        ' Same pattern for the right stake heights in column 1 of vHeisei. The
                        ' series below use columns 2 to 5 in legend order.
                        For i = 0 To datNum - 2
                            If vLyousin(i) > -900 And vLyousin(i + 1) > -900 And vHeisei(i, 1) > -900 And vHeisei(i + 1, 1) > -900 Then

                                hXLyousin = CInt(cw * ((vLyousin(i) - x1) / (x2 - x1)) + mgnl)
                                hXHeisei = CInt(cw * ((vLyousin(i + 1) - x1) / (x2 - x1)) + mgnl)
                                hYLyousin = CInt(ImgH - mgnb - ch * ((vHeisei(i, 1) - y1) / (y2 - y1)))
                                hYHeisei = CInt(ImgH - mgnb - ch * ((vHeisei(i + 1, 1) - y1) / (y2 - y1)))

                                g.DrawLine(xpen2, hXLyousin, hYLyousin, hXHeisei, hYHeisei)
                            End If
                        Next i

                        '凡例
                        hXLyousin = ImgW - mgnr + 190
                        hYLyousin = mgnt + 42 + 4
                        g.DrawLine(xpen2, hXLyousin, hYLyousin, hXLyousin + 55, hYLyousin)
                    End Using

                    '左岸堤防高
                    Using xpen3 As System.Drawing.Pen = New Pen(Color.Purple, 1)
                        xpen3.DashStyle = Drawing2D.DashStyle.Solid

                        For i = 0 To datNum - 2
                            If vLyousin(i) > -900 And vLyousin(i + 1) > -900 And vHeisei(i, 2) > -900 And vHeisei(i + 1, 2) > -900 Then

                                hXLyousin = CInt(cw * ((vLyousin(i) - x1) / (x2 - x1)) + mgnl)
                                hXHeisei = CInt(cw * ((vLyousin(i + 1) - x1) / (x2 - x1)) + mgnl)
                                hYLyousin = CInt(ImgH - mgnb - ch * ((vHeisei(i, 2) - y1) / (y2 - y1)))
                                hYHeisei = CInt(ImgH - mgnb - ch * ((vHeisei(i + 1, 2) - y1) / (y2 - y1)))

                                g.DrawLine(xpen3, hXLyousin, hYLyousin, hXHeisei, hYHeisei)
                            End If
                        Next i

                        '凡例
                        hXLyousin = ImgW - mgnr + 190
                        hYLyousin = mgnt + 74 + 4
                        g.DrawLine(xpen3, hXLyousin, hYLyousin, hXLyousin + 55, hYLyousin)
                    End Using

                    '右岸堤防高
                    Using xpen4 As System.Drawing.Pen = New Pen(Color.Green, 1)
                        xpen4.DashStyle = Drawing2D.DashStyle.Solid

                        For i = 0 To datNum - 2
                            If vLyousin(i) > -900 And vLyousin(i + 1) > -900 And vHeisei(i, 3) > -900 And vHeisei(i + 1, 3) > -900 Then

                                hXLyousin = CInt(cw * ((vLyousin(i) - x1) / (x2 - x1)) + mgnl)
                                hXHeisei = CInt(cw * ((vLyousin(i + 1) - x1) / (x2 - x1)) + mgnl)
                                hYLyousin = CInt(ImgH - mgnb - ch * ((vHeisei(i, 3) - y1) / (y2 - y1)))
                                hYHeisei = CInt(ImgH - mgnb - ch * ((vHeisei(i + 1, 3) - y1) / (y2 - y1)))

                                g.DrawLine(xpen4, hXLyousin, hYLyousin, hXHeisei, hYHeisei)
                            End If
                        Next i

                        '凡例
                        hXLyousin = ImgW - mgnr + 190
                        hYLyousin = mgnt + 106 + 4
                        g.DrawLine(xpen4, hXLyousin, hYLyousin, hXLyousin + 55, hYLyousin)
                    End Using

                    '最深河床高
                    Using xpen5 As System.Drawing.Pen = New Pen(Color.DeepPink, 1)
                        xpen5.DashStyle = Drawing2D.DashStyle.Solid

                        For i = 0 To datNum - 2
                            If vLyousin(i) > -900 And vLyousin(i + 1) > -900 And vHeisei(i, 4) > -900 And vHeisei(i + 1, 4) > -900 Then

                                hXLyousin = CInt(cw * ((vLyousin(i) - x1) / (x2 - x1)) + mgnl)
                                hXHeisei = CInt(cw * ((vLyousin(i + 1) - x1) / (x2 - x1)) + mgnl)
                                hYLyousin = CInt(ImgH - mgnb - ch * ((vHeisei(i, 4) - y1) / (y2 - y1)))
                                hYHeisei = CInt(ImgH - mgnb - ch * ((vHeisei(i + 1, 4) - y1) / (y2 - y1)))

                                g.DrawLine(xpen5, hXLyousin, hYLyousin, hXHeisei, hYHeisei)
                            End If
                        Next i

                        '凡例
                        hXLyousin = ImgW - mgnr + 190
                        hYLyousin = mgnt + 138 + 4
                        g.DrawLine(xpen5, hXLyousin, hYLyousin, hXLyousin + 55, hYLyousin)
                    End Using

                    '平均河床高
                    Using xpen6 As System.Drawing.Pen = New Pen(Color.Brown, 1)
                        xpen6.DashStyle = Drawing2D.DashStyle.Solid

                        For i = 0 To datNum - 2
                            If vLyousin(i) > -900 And vLyousin(i + 1) > -900 And vHeisei(i, 5) > -900 And vHeisei(i + 1, 5) > -900 Then

                                hXLyousin = CInt(cw * ((vLyousin(i) - x1) / (x2 - x1)) + mgnl)
                                hXHeisei = CInt(cw * ((vLyousin(i + 1) - x1) / (x2 - x1)) + mgnl)
                                hYLyousin = CInt(ImgH - mgnb - ch * ((vHeisei(i, 5) - y1) / (y2 - y1)))
                                hYHeisei = CInt(ImgH - mgnb - ch * ((vHeisei(i + 1, 5) - y1) / (y2 - y1)))

                                g.DrawLine(xpen6, hXLyousin, hYLyousin, hXHeisei, hYHeisei)
                            End If
                        Next i

                        '凡例
                        hXLyousin = ImgW - mgnr + 190
                        hYLyousin = mgnt + 170 + 4
                        g.DrawLine(xpen6, hXLyousin, hYLyousin, hXLyousin + 55, hYLyousin)
                    End Using

                End Using 'end Using

                '保存
                bmp.Save(System.IO.Path.Combine(appPath, "temporary", "kiso" & no & ".jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)

            End Using

        End Using
    End Sub

    '横断CSVの図化
    Public Sub pictOdan(ByVal no As Integer, ByVal xy_flag As List(Of String) _
                        , ByVal xy_x As List(Of String), ByVal xy_y As List(Of String), ByVal name As String)


        ' Draws one cross-section as a 972 x 274 JPEG saved as temporary\odan{no}.jpg. The
        ' collected points are joined in file order by a red line over a dashed grid. When
        ' OdanCsvErr(no) is set, or fewer than two points exist, the image holds only a red
        ' notice. Axis limits come from setOdanMinMaxXY and tick spacing from getKankaku, as in
        ' pictKiso.
        Dim ImgWOY As Integer = 972
        Dim ImgHOY As Integer

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' 各軸用
        Dim x1 As Integer       'X軸の最小値
        Dim x2 As Integer       'X軸の最大値
        Dim y1 As Integer       'Y軸の最小値
        Dim y2 As Integer       'Y軸の最大値
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' 座標計算用
        Dim cw As Integer       '横軸(≒W)
        Dim ch As Integer       '縦軸(≒H)
        Dim appPath As String
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'マージン
        Dim mgnT As Integer
        Dim mgnB As Integer
        Dim mgnL As Integer
        Dim mgnR As Integer

        ImgHOY = 274

        appPath = System.Windows.Forms.Application.StartupPath

        'マージン設定
        mgnL = 60
        ' The right margin is narrower than in pictKiso because there is no legend, giving a plot
        ' area of 972 - 60 - 100 = 812 by 194 pixels.
        mgnR = 100
        mgnT = 40
        mgnB = 40

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Bitmapオブジェクトを作成する
        Using bmp As New System.Drawing.Bitmap(ImgWOY, ImgHOY)
            'ImageオブジェクトのGraphicsオブジェクトを作成する
            Using g As System.Drawing.Graphics = Graphics.FromImage(bmp)

                '内容を白で塗りつぶす
                g.FillRectangle(Brushes.White, g.VisibleClipBounds)

                '日本語フォント作成
                Using font As New Font( _
                    "MS UI GOTHIC", 10)

                    ' Relies on odan_c setting the flag before calling here.
                    If OdanCsvErr(no) Then
                        g.DrawString("エラーのため、グラフを表示できません。", font, Brushes.Red, 5, 5)
                    Else

                        '各軸係数設定------------
                        Dim xKankaku As Integer
                        Dim zKankaku As Integer
                        Dim xySu As Integer
                        Dim I As Integer
                        Dim px1, px2, py1, py2 As Integer

                        ' Only rows with three or more fields were collected, so this count can be
                        ' smaller than the header's point count.
                        xySu = xy_flag.Count

                        Dim dPointx(), dPointy() As Double
                        ' ReDim to xySu gives xySu + 1 slots, so x(0) exists for setOdanMinMaxXY
                        ' even when no points were collected.
                        ReDim dPointx(xySu)                                               'データ点のX座標配列
                        ReDim dPointy(xySu)                                               'データ点のY座標配列

                        '軸描画座標設定-----------
                        ch = ImgHOY - mgnT - mgnB                                               'y最大
                        cw = ImgWOY - mgnL - mgnR                                               'x最大

                        ' Drawing gets here only when odan_c recorded no error. That means each
                        ' stored x and y passed checkDbl, so CDbl receives three-decimal text.
                        For I = 0 To xySu - 1
                            dPointx(I) = CDbl(xy_x.Item(I))
                            dPointy(I) = CDbl(xy_y.Item(I))
                        Next I

                        '軸の最大最小値
                        setOdanMinMaxXY(xySu, dPointx, dPointy, x1, y1, x2, y2)

                        ' With 0 or 1 point there is no segment to draw, and the limits computed
                        ' above go unused.
                        If xySu < 2 Then
                            g.DrawString("測点数が2以下のため、グラフを表示できません。", font, Brushes.Red, 5, 5)
                        Else

                            g.DrawString(name, font, Brushes.Blue, mgnL - 29, mgnT - 35)

                            '軸名
                            g.DrawString("標高(Tpm)", font, Brushes.Black, mgnL - 30, mgnT - 20)
                            g.DrawString("横断方向(m)", font, Brushes.Black, ImgWOY - mgnR + 5, ImgHOY - mgnB - 7)

                            '目盛間隔
                            xKankaku = getKankaku(x1, x2)
                            zKankaku = getKankaku(y1, y2)

                            Using xPen As New Pen(Color.Black, 1)
                                Dim xx As Integer
                                Dim yy As Integer
                                Dim xKoma As String
                                Dim yKoma As String
                                '鎖線
                                xPen.DashStyle = Drawing2D.DashStyle.Dash

                                '縦目盛--------------------
                                For yy = y1 To y2
                                    If yy Mod zKankaku = 0 Then

                                        ' Format with #.0 would print zero as .0, so zero is
                                        ' written explicitly. Examples: 12 gives 12.0 and -5 gives
                                        ' -5.0.
                                        If yy = 0 Then
                                            yKoma = "0.0"
                                        Else
                                            yKoma = Format(yy, "#.0")
                                        End If

                                        '縦軸座標変換
                                        py1 = CInt(ImgHOY - mgnB - (ImgHOY - mgnB - mgnT) * ((yy - y1) / (y2 - y1)))

                                        '数字描画センタリングのため対応
                                        If yKoma.Length = 3 Then
                                            ' Each extra character moves the label about 7 pixels
                                            ' further left, so it ends near the axis.
                                            g.DrawString(yKoma, font, Brushes.Black, mgnL - 25, py1 - 7)

                                        ElseIf yKoma.Length = 4 Then
                                            g.DrawString(yKoma, font, Brushes.Black, mgnL - 32, py1 - 7)

                                        ElseIf yKoma.Length = 5 Then
                                            g.DrawString(yKoma, font, Brushes.Black, mgnL - 39, py1 - 7)

                                        End If

                                        If yy <> y1 Then
                                            '横方向の補助線を描画
                                            g.DrawLine(xPen, mgnL, py1, ImgWOY - mgnR, py1)
                                        End If
                                    End If
                                Next

                                '横目盛--------------------
                                For xx = x1 To x2
                                    ' Unlike pictKiso, the x axis gets dashed grid lines across
                                    ' the plot and one-decimal labels. The label offset grows by 4
                                    ' pixels per character for lengths 3 to 7.
                                    If xx Mod xKankaku = 0 Then

                                        If xx = 0 Then
                                            xKoma = "0.0"
                                        Else
                                            xKoma = Format(xx, "#.0")
                                        End If

                                        '横軸座標変換
                                        px1 = CInt(mgnL + cw * ((xx - x1) / (x2 - x1)))

                                        '数字描画センタリングのため対応
                                        If xKoma.Length = 3 Then
                                            g.DrawString(xKoma, font, Brushes.Black, px1 - 9, ImgHOY - mgnB + 7)

                                        ElseIf xKoma.Length = 4 Then
                                            g.DrawString(xKoma, font, Brushes.Black, px1 - 13, ImgHOY - mgnB + 7)

                                        ElseIf xKoma.Length = 5 Then
                                            g.DrawString(xKoma, font, Brushes.Black, px1 - 17, ImgHOY - mgnB + 7)

                                        ElseIf xKoma.Length = 6 Then
                                            g.DrawString(xKoma, font, Brushes.Black, px1 - 21, ImgHOY - mgnB + 7)

                                        ElseIf xKoma.Length = 7 Then
                                            g.DrawString(xKoma, font, Brushes.Black, px1 - 25, ImgHOY - mgnB + 7)

                                        End If


                                        If xx <> x1 Then
                                            '縦方向の補助線を描画
                                            g.DrawLine(xPen, px1, mgnT, px1, ImgHOY - mgnB)
                                        End If
                                    End If
                                Next

                            End Using

                            '縦軸・横軸を描画
                            Using zzPen As New Pen(Color.Black, 2)

                                '縦軸を描画
                                g.DrawLine(zzPen, mgnL, ImgHOY - mgnB, mgnL, mgnT)

                                '横軸を描画
                                g.DrawLine(zzPen, mgnL, ImgHOY - mgnB, ImgWOY - mgnR, ImgHOY - mgnB)

                            End Using

                            ' Points are joined in the order they appeared in the file; they are
                            ' not sorted by x.
                            Using xPen As New Pen(Color.Red, 1)
                                '実線
                                xPen.DashStyle = Drawing2D.DashStyle.Solid

                                '測点を結ぶ線を描く
                                For I = 0 To xySu - 2
                                    ' Example: with x1 = -10 and x2 = 30, a point at x = 10 maps
                                    ' to 812 * 0.5 + 60 = 466.
                                    px1 = CInt(cw * ((dPointx(I) - x1) / (x2 - x1)) + mgnL)
                                    px2 = CInt(cw * ((dPointx(I + 1) - x1) / (x2 - x1)) + mgnL)

                                    py1 = CInt(ImgHOY - mgnB - ch * ((dPointy(I) - y1) / (y2 - y1)))
                                    py2 = CInt(ImgHOY - mgnB - ch * ((dPointy(I + 1) - y1) / (y2 - y1)))

                                    g.DrawLine(xPen, px1, py1, px2, py2)
                                Next
                            End Using

                        End If

                    End If
                End Using 'end Using

                '保存
                bmp.Save(System.IO.Path.Combine(appPath, "temporary", "odan" & no & ".jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)

            End Using 'end Using

        End Using 'end Using

    End Sub

    ''' <summary>
    ''' Turns the stored text rows into numbers for pictKiso. Column 0 becomes kyori, columns 2 to 7
    ''' become ret columns 0 to 5, and any cell IsNumeric rejects becomes -999. Min and max cover
    ''' numeric cells only and are floored and ceiled to integer limits. When the limits meet, they
    ''' are widened by one on each side so later divisions by x2 - x1 and y2 - y1 have a non-zero
    ''' divisor. Example: distances 1.2 to 4.8 give x1 = 1 and x2 = 5.
    ''' </summary>
    Public Sub convertKisoDat(ByVal dataNum As Integer, ByRef kyori() As Double, ByRef ret(,) As Double, ByVal imp(,) As String _
                              , ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim min1 As Double
        Dim max1 As Double
        Dim min2 As Double
        Dim max2 As Double

        ' The first numeric distance replaces both seeds, provided it lies between -999 and 9999.
        min1 = 9999
        max1 = -999

        For i = 0 To dataNum - 1
            If IsNumeric(imp(i, 0)) Then
                kyori(i) = CDbl(imp(i, 0))
                If (kyori(i) < min1) Then
                    min1 = kyori(i)
                End If

                If (kyori(i) > max1) Then
                    max1 = kyori(i)
                End If

            Else
                kyori(i) = -999
            End If
        Next

        ' The height seeds are wider, at plus and minus 99999.
        min2 = 99999
        max2 = -99999

        For i = 0 To dataNum - 1
            For j = 0 To 5
                ' Column 1, the thalweg distance, is not plotted, which is why heights start at
                ' column 2.
                If IsNumeric(imp(i, j + 2)) Then
                    ret(i, j) = CDbl(imp(i, j + 2))

                    If (ret(i, j) < min2) Then
                        min2 = ret(i, j)
                    End If

                    If (ret(i, j) > max2) Then
                        max2 = ret(i, j)
                    End If

                Else
                    ret(i, j) = -999
                End If
            Next
        Next
        ' Floor and Ceiling already give whole numbers, so storing them in the Integer parameters
        ' loses nothing.
        x1 = Math.Floor(min1)
        x2 = Math.Ceiling(max1)
        y1 = Math.Floor(min2)
        y2 = Math.Ceiling(max2)

        ' Example: a single distance of 3.0 gives x1 = x2 = 3, which is widened to 2 and 4.
        If (x1 = x2) Then
            x1 = x1 - 1
            x2 = x2 + 1
        End If

        If (y1 = y2) Then
            y1 = y1 - 1
            y2 = y2 + 1
        End If

    End Sub

    ''' <summary>
    ''' Finds the bounding box of the first zahyo_su points and returns it as integer limits,
    ''' floored below and ceiled above, widening a zero-width range by one on each side. Example: x
    ''' from -12.5 to 40.2 gives -13 and 41.
    ''' </summary>
    Public Sub setOdanMinMaxXY(ByVal zahyo_su As Integer, ByVal x() As Double, ByVal y() As Double _
                              , ByRef minX As Integer, ByRef minY As Integer, ByRef maxX As Integer, ByRef maxY As Integer)
        Dim i As Integer
        Dim xMin As Double
        Dim xMax As Double
        Dim yMin As Double
        Dim yMax As Double

        ' Starting from x(0) and y(0) means that with zahyo_su 0 the limits come from that unused
        ' slot, which holds 0, giving -1 to 1 on both axes.
        xMin = x(0)
        xMax = x(0)
        yMin = y(0)
        yMax = y(0)

        For i = 0 To zahyo_su - 1
            If xMin > x(i) Then
                xMin = x(i)
            End If
            If xMax < x(i) Then
                xMax = x(i)
            End If
            If yMin > y(i) Then
                yMin = y(i)
            End If
            If yMax < y(i) Then
                yMax = y(i)
            End If
        Next
        minX = Math.Floor(xMin)
        maxX = Math.Ceiling(xMax)
        minY = Math.Floor(yMin)
        maxY = Math.Ceiling(yMax)

        If (minX = maxX) Then
            minX = minX - 1
            maxX = maxX + 1
        End If

        If (minY = maxY) Then
            minY = minY - 1
            maxY = maxY + 1
        End If

    End Sub

    ''' <summary>
    ''' Picks a tick spacing from the span max - min. Spans under 5 use 1, and spans under 25 use 2
    ''' to 5 as the span grows by fives. Larger spans step through 10, 20, 50, 100, 200, 500 and
    ''' 1000, and spans of 5000 or more use 2000. Example: a span of 194 (under 250) gives 50, so a
    ''' 0 to 194 axis is labelled 0, 50, 100 and 150.
    ''' </summary>
    Public Function getKankaku(ByVal min As Integer, ByVal max As Integer) As Integer
        Dim kankaku As Integer
        If max - min < 5 Then
            kankaku = 1
        ElseIf max - min < 10 Then
            kankaku = 2
        ElseIf max - min < 15 Then
            kankaku = 3
        ElseIf max - min < 20 Then
            kankaku = 4
        ElseIf max - min < 25 Then
            kankaku = 5
        ElseIf max - min < 50 Then
            kankaku = 10
        ElseIf max - min < 100 Then
            kankaku = 20
        ElseIf max - min < 250 Then
            kankaku = 50
        ElseIf max - min < 500 Then
            kankaku = 100
        ElseIf max - min < 1000 Then
            kankaku = 200
        ElseIf max - min < 2500 Then
            kankaku = 500
        ElseIf max - min < 5000 Then
            kankaku = 1000
        Else
            kankaku = 2000
        End If
        Return kankaku
    End Function

#End Region

#Region "一時ファイル削除"

    '一時出力ファイル（前回実行ファイル）を全て消去
    Public Sub delTempFile()
        ' Deletes every .log and .jpg file in the temporary folder under the executable's folder,
        ' clearing the results of an earlier run; other files are left. Directory.GetFiles throws
        ' if the folder does not exist.
        Dim appPath As String = System.Windows.Forms.Application.StartupPath

        For Each foundFile As String In System.IO.Directory.GetFiles(appPath + "\temporary", "*.log")
            System.IO.File.Delete(foundFile)
        Next foundFile

        For Each foundFile As String In System.IO.Directory.GetFiles(appPath + "\temporary", "*.jpg")
            System.IO.File.Delete(foundFile)
        Next foundFile

    End Sub

#End Region

    ''' <summary>
    ''' Builds the window title from Check_level. Levels 1, 2, 3, 5 and 6 each have a title; level 4
    ''' or any other value gives an empty string.
    ''' </summary>
    Public Function getExeTitle() As String
        Dim ret As String = ""

        Select Case Check_level
            Case 1
                ret = "定期縦横断データ  チェックプログラム    2008版"
            Case 2
                ret = "定期縦横断データ  チェックプログラム    Ver_1.7"
            Case 3
                ret = "定期縦横断データ  チェックプログラム    Ver_1.0"
            Case 5
                ret = "定期縦横断データ  チェックプログラム    Ver_1.8.2"
            Case 6
                ret = "定期縦横断データ  チェックプログラム    Ver_1.9"
        End Select

        Return ret
    End Function
End Module
