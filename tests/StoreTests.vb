Imports Npgsql

' The store job against the PostgreSQL server of db/setup.sh, from Form3's データ格納 on, each
' dialog answered as a user would.
Public Class StoreTests

    ''' <summary>
    ''' This river code is also the riv_id of every marker row the tests insert.
    ''' </summary>
    Private Const River As String = "8603040001"
    ''' <summary>
    ''' This job number is inserted into regist by the constructor, so SelGyoumuFrm can list it.
    ''' </summary>
    Private Const Job As Integer = 9001

    ''' <summary>
    ''' Form1 is started first, so the connection settings used by Sql are loaded from config.txt;
    ''' any dialog is absorbed by WithDialogs.
    ''' </summary>
    Public Sub New()
        Using f As New Form1
            WithDialogs(Sub()
                            f.Show()
                            Pump()
                        End Sub)
        End Using
        ' ON CONFLICT and the DELETE let these rows be seeded again on every run. Job 9002 points
        ' at office 999, which has no office row.
        Sql("localhost", "INSERT INTO seibi VALUES (90, '試験整備局') ON CONFLICT (id) DO UPDATE SET name = excluded.name;" &
                         "INSERT INTO office VALUES (101, '試験事務所') ON CONFLICT (id) DO UPDATE SET name = excluded.name;" &
                         "DELETE FROM regist WHERE id IN (9001, 9002);" &
                         "INSERT INTO regist VALUES (9001, '', 90, 101, 2015, '試験業務'), (9002, '', 90, 999, 2016, '別業務');")
        ' Each test starts with nothing stored for the river and one marker, 12.6k at 12.6 with
        ' bunpa 0.
        Sql(DBNAME, "DELETE FROM judan_kiso2 WHERE ksn_id = 8603040001; DELETE FROM judan_kozo2 WHERE ksn_id = 8603040001;" &
                    "DELETE FROM odan2 WHERE ksn_id = 8603040001; DELETE FROM kyorihyo WHERE riv_id = 8603040001;" &
                    "INSERT INTO kyorihyo VALUES (8603040001, '試験整備局', '試験事務所', '国', '利根川', '12.6k', 12.6, 0);")
        ' The job and corrections are set directly for tests that call Form4 or RuikaClass without
        ' going through Form3.
        Data_GyoumuInfo = New GyoumuInfo With {.GyoumuID = Job, .OfficeID = 101}
        RuikaData = New RuikaClass
        RuikaData.inputHoseiList(Application.StartupPath, "hosei.csv")
    End Sub

    ''' <summary>
    ''' One connection is opened per call. A count(*) comes back as a Long, which is why the asserts
    ''' compare against 0L and 2L.
    ''' </summary>
    Private Shared Function Sql(ByVal database As String, ByVal text As String) As Object
        Using conn As New NpgsqlConnection("Server=" & DBSERVER & ";Port=" & DBPORT & ";User Id=" & DBID &
                                           ";Password=" & DBPASS & ";Database=" & database)
            conn.Open()
            Using cmd As New NpgsqlCommand(text, conn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ' Checked files of the three kinds, as Form1 and Form2 leave them, then データ格納 in Form3;
    ' the job is chosen in SelGyoumuFrm and Form6 answered with the given button. The second
    ' base row and the second cross-section have the given survey date. Returns the kinds of the dialogs that opened, but Form4
    ' (it stores while it loads, and under Mono it is shown by then).
    Private Shared Function Store(ByVal overwrite As String, Optional ByVal lastDate As String = "20150315") As List(Of String)
        Dim opened As New List(Of String)
        ' Base row 12.400 matches the 12.6k marker. Row 12.800 has no marker, so it is stored as
        ' temp12.800 at 13.
        KisoCsvNum = 1 : KisoCsv = {Csv("WZ1A2001.csv", "8603040001,利根川水系,利根川",
                                        "12.400,0.000,10.123,10.456,12.000,12.100,1.234,3.456,20150415",
                                        "12.800,400.000,10.323,10.656,12.200,12.300,1.434,3.656," & lastDate), ""}
        ' The structure date is only the year 2015, and it is stored as 20159999 with year 2015.
        KozoCsvNum = 1 : KozoCsv = {Csv("WZ1A2002.csv", "8603040001,利根川水系,利根川,右岸", "12.400,10.000,水門,15.000,2015"), ""}
        JudanXlsNum = 0 : OdanXlsNum = 0
        ' File 1 has structure flag 1 and one 橋 row. File 2 has structure type 4, with its row of
        ' five numbers after the points.
        OdanCsvNum = 2 : OdanCsv = {Csv("WZ1A4001.csv",
                                        "12.400,0.000,10.000,10.500,5.000,5.100,2,8.000,9.000,8.100,9.100,1,20150415,8603040001,利根川水系,利根川",
                                        "1,0.000,10.000", "2,50.000,2.000", "橋,5.000,3"),
                                    Csv("WZ1A4002.csv",
                                        "13.000,0.000,10.000,10.500,5.000,5.100,2,8.000,9.000,8.100,9.100,4," & lastDate & ",8603040001,利根川水系,利根川",
                                        "1,0.000,10.000", "2,50.000,2.000", "1.000,2.000,0.500,30.000,2"), ""}
        ' Each error array is one longer than its count.
        KisoCsvErr = {False, False} : KozoCsvErr = {False, False} : OdanCsvErr = {False, False, False}
        ErrExist = False
        Directory.CreateDirectory(AppFile("temporary"))
        ' Four empty logs, one for each listed row, let Form3 read a log whenever a row is
        ' selected.
        For i As Integer = 0 To 3
            File.WriteAllText(AppFile("temporary", "temp" & i & ".log"), "")
        Next

        Using f3 As New Form3
            f3.Show()
            Pump()
            ' SelGyoumuFrm selects the row of Job, Form6 is answered with the button whose text is
            ' overwrite, and Form5 is closed with its button. Form4 is answered but not recorded,
            ' and any other dialog, such as a message box, is closed.
            WithDialogs(Sub() f3.Button1.PerformClick(),
                               Sub(d)
                                   If TypeOf d IsNot Form4 Then opened.Add(TypeName(d))
                                   If TypeOf d Is SelGyoumuFrm Then
                                       Dim grid As DataGridView = DirectCast(d, SelGyoumuFrm).DataGridView1
                                       grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Cells(0).Value) = Job).Selected = True
                                       DirectCast(d, SelGyoumuFrm).Button1.PerformClick()
                                   ElseIf TypeOf d Is Form6 Then
                                       d.Controls.OfType(Of Button).First(Function(c) c.Text = overwrite).PerformClick()
                                   ElseIf TypeOf d Is Form5 Then
                                       DirectCast(d, Form5).Button1.PerformClick()
                                   ElseIf TypeOf d IsNot Form4 Then
                                       d.Close()
                                   End If
                               End Sub)
            ' Form3 takes clicks again once the dialogs have closed.
            Assert.True(f3.Enabled)
        End Using
        Return opened
    End Function

    <Fact>
    Public Sub StoringInsertsTheRowsOfTheThreeKinds()
        Dim dialogs As List(Of String) = Store("すべていいえ")
        ' On a first store into empty tables, Form6 never opens, because nothing is stored yet.
        Assert.Equal({"SelGyoumuFrm", "Form5"}, dialogs)

        Dim today As String = Date.Today.ToString("yyyy-MM-dd")
        ' Rows are ordered by kyori. A March survey date gives year 2014 and an April date gives
        ' 2015; ryusin takes the second field, 0 or 400, and toroku_date is today.
        Assert.Equal("12.400,12.6,2015,0,9001," & today & ";temp12.800,13,2014,400,9001," & today,
                     Sql(DBNAME, "SELECT string_agg(concat_ws(',', kyori_name, kyori, year, ryusin, gyomu_no, toroku_date), ';' ORDER BY kyori) FROM judan_kiso2 WHERE ksn_id = 8603040001"))
        Assert.Equal("12.400,12.6,2015,R,水門,15,20159999,9001",
                     Sql(DBNAME, "SELECT concat_ws(',', kyori_name, kyori, year, kubun, kozo_name, hyoko, sokuryo_date, gyomu_no) FROM judan_kozo2 WHERE ksn_id = 8603040001"))
        ' sokuten_xy joins each point's number, x and y. The 橋 row gives kozo_name, a toei_haba of
        ' 5 and a kyokyaku_su of 3.
        Assert.Equal("12.6,0,2,1,1,0.000,10.000,2,50.000,2.000,橋,5,3",
                     Sql(DBNAME, "SELECT concat_ws(',', kyori, bunpa, sokuten_su, kozo_flag, sokuten_xy, kozo_name, toei_haba, kyokyaku_su) FROM odan2 WHERE ksn_id = 8603040001 AND kozo_flag = 1"))
    End Sub

    <Fact>
    Public Sub StoringAgainKeepsAllOrOverwritesAll()
        Store("すべていいえ")
        ' Stamping gyomu_no 1 shows which of the five rows (two base, one structure, two
        ' cross-section) a later store rewrites.
        Const Stamp As String = "UPDATE judan_kiso2 SET gyomu_no = 1 WHERE ksn_id = 8603040001; UPDATE judan_kozo2 SET gyomu_no = 1 WHERE ksn_id = 8603040001; UPDATE odan2 SET gyomu_no = 1 WHERE ksn_id = 8603040001;"
        Const Jobs As String = "SELECT concat_ws(',', (SELECT string_agg(gyomu_no::text, ',') FROM judan_kiso2 WHERE ksn_id = 8603040001), (SELECT string_agg(gyomu_no::text, ',') FROM judan_kozo2 WHERE ksn_id = 8603040001), (SELECT string_agg(gyomu_no::text, ',') FROM odan2 WHERE ksn_id = 8603040001))"
        Sql(DBNAME, Stamp)

        Dim dialogs As List(Of String) = Store("すべていいえ")
        Assert.Equal(1, dialogs.Where(Function(t) t = "Form6").Count())
        ' After すべていいえ, all five rows keep the stamp.
        Assert.Equal("1,1,1,1,1", Sql(DBNAME, Jobs))

        dialogs = Store("すべてはい")
        Assert.Equal(1, dialogs.Where(Function(t) t = "Form6").Count())
        ' The cross-section of structure type 4 is overwritten too.
        Assert.Equal("9001,9001,9001,9001,9001", Sql(DBNAME, Jobs))
    End Sub

    <Fact>
    Public Sub SurveyDateOfNullOrWithSeparators()
        ' A date with separators cannot be padded to 8 characters: the load rolls back with its message.
        Assert.Equal({"SelGyoumuFrm", "MessageBoxForm", "Form5"}, Store("すべていいえ", "2015/03/15"))
        ' None of the base rows are kept, not even the first one with a valid date, so the whole
        ' load is undone.
        Assert.Equal(0L, Sql(DBNAME, "SELECT count(*) FROM judan_kiso2 WHERE ksn_id = 8603040001"))

        ' "null" stays as it is and is stored as NULL.
        Assert.Equal({"SelGyoumuFrm", "Form5"}, Store("すべていいえ", "null"))
        ' One base row and one cross-section carry the null date, so the total count is 2.
        Assert.Equal(2L, Sql(DBNAME, "SELECT (SELECT count(*) FROM judan_kiso2 WHERE ksn_id = 8603040001 AND year IS NULL AND sokuryo_date IS NULL) +" &
                                     " (SELECT count(*) FROM odan2 WHERE ksn_id = 8603040001 AND year IS NULL AND sokuryo_date IS NULL)"))
    End Sub

    <Fact>
    Public Sub MarkerSearchWithNoHitOneHitAndSeveralHits()
        ' The 14.2k markers differ only in kankatsu. The 16.2k markers differ in bunpa, 0 and 1.
        ' The 18.2k marker has a NULL bunpa, and the 22.2k marker has a NULL seibi.
        Sql(DBNAME, "INSERT INTO kyorihyo VALUES (8603040001, '試験整備局', '試験事務所', '国', '利根川', '14.2k', 14.2, 0), (8603040001, '試験整備局', '試験事務所', '県', '利根川', '14.2k', 14.2, 0)," &
                    "(8603040001, '試験整備局', '試験事務所', '国', '利根川', '16.2k', 16.2, 0), (8603040001, '試験整備局', '試験事務所', '国', '利根川', '16.2k', 16.2, 1)," &
                    "(8603040001, '試験整備局', '試験事務所', '国', '利根川', '18.2k', 18.2, NULL), (8603040001, NULL, '試験事務所', '国', '利根川', '22.2k', 22.2, 0);")
        ' dist and bunpa are filled in by getMarkName, and name is both read and rewritten.
        Dim dist As String = "", name As String, bunpa As String = ""
        Using f4 As New Form4
            name = "20.000"
            f4.getMarkName(River, dist, name, bunpa, 2)
            ' With no marker for 20.000, the result is 20.200, the name gains a temp prefix and
            ' bunpa is "null".
            Assert.Equal({"20.200", "temp20.000", "null"}, {dist, name, bunpa})

            name = "12.400"
            f4.getMarkName(River, dist, name, bunpa, 2)
            Assert.Equal({"12.600", "12.400", "0"}, {dist, name, bunpa})

            name = "14.000"
            ' The two 14.2k rows share one bunpa and open no SelKyori choice.
            Assert.Empty(WithDialogs(Sub() f4.getMarkName(River, dist, name, bunpa, 2)))
            Assert.Equal({"14.200", "0"}, {dist, bunpa})

            name = "16.000"
            Dim dialogs As List(Of String) =
                WithDialogs(Sub() f4.getMarkName(River, dist, name, bunpa, 2),
                            Sub(d)
                                Dim list As ListView = DirectCast(d, SelKyori).ListView1
                                ' Column 6 of SelKyori is bunpa, so the row with bunpa 1 is
                                ' chosen.
                                list.Items.Cast(Of ListViewItem).First(Function(item) item.SubItems(6).Text = "1").Selected = True
                                DirectCast(d, SelKyori).Button1.PerformClick()
                            End Sub)
            Assert.Equal({"距離標選択"}, dialogs)
            Assert.Equal({"16.200", "1"}, {dist, bunpa})

            ' A marker with no bunpa gives "null", which the SQL writes as NULL.
            name = "18.000"
            f4.getMarkName(River, dist, name, bunpa, 2)
            Assert.Equal({"18.200", "null"}, {dist, bunpa})

            ' A hit that cannot be read is shown and handed on, so that the load rolls back.
            name = "22.000"
            ' The exception passes out of WithDialogs to the caller.
            Assert.Throws(Of InvalidCastException)(Sub() WithDialogs(Sub() f4.getMarkName(River, dist, name, bunpa, 2)))
        End Using
    End Sub

    <Fact>
    Public Sub CorrectionValuesFromTheCsv()
        ' hosei.csv gives office 101 a correction of 0.2 on this river; office 102, which has no
        ' entry, gets 0.0.
        Assert.Equal(0.2, RuikaData.getHoseiValue(101, River))
        Assert.Equal(0.0, RuikaData.getHoseiValue(102, River))
        ' A missing file returns 1, the value Form3 treats as a failed load.
        Assert.Equal(1, New RuikaClass().inputHoseiList(Application.StartupPath, "missing.csv"))
    End Sub

    <Fact>
    Public Sub JobChoiceListsTheJobsAndReturnsTheChosenOne()
        Dim rows As List(Of String) = Nothing
        Dim chosen As GyoumuInfo
        Using f As New SelGyoumuFrm
            WithDialogs(Sub() chosen = f.getGyoumuInfo(),
                        Sub(d)
                            rows = f.DataGridView1.Rows.Cast(Of DataGridViewRow).
                                Select(Function(r) String.Join(",", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).ToList()
                            ' Each grid row joins its cells with commas, so the job's row is found
                            ' by its leading 9001.
                            f.DataGridView1.Rows(rows.FindIndex(Function(r) r.StartsWith("9001,"))).Selected = True
                            f.Button1.PerformClick()
                        End Sub)
        End Using
        Assert.Contains("9001,試験業務,90,試験整備局,101,試験事務所,2015", rows)
        ' The office id 999 has no office row, and it is shown as 該当する事務所がありません.
        Assert.Contains("9002,別業務,90,試験整備局,999,該当する事務所がありません,2016", rows)
        ' Job 9002 is listed above job 9001.
        Assert.True(rows.IndexOf("9002,別業務,90,試験整備局,999,該当する事務所がありません,2016") < rows.IndexOf("9001,試験業務,90,試験整備局,101,試験事務所,2015"))
        Assert.Equal({9001, 101, 2015}, {chosen.GyoumuID, chosen.OfficeID, chosen.Nendo})
        Assert.Equal("試験事務所", chosen.OfficeName)

        Using f As New SelGyoumuFrm
            ' Button2 cancels the choice and gives -999, which Form3 treats as no job chosen.
            WithDialogs(Sub() chosen = f.getGyoumuInfo(), Sub(d) f.Button2.PerformClick())
        End Using
        Assert.Equal(-999, chosen.GyoumuID)
    End Sub

End Class
