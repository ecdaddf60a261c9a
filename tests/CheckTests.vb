' The five checks, each run through Module1 as Form2 runs it, read back from the log it wrote.
Public Class CheckTests

    ''' <summary>
    ''' A clean file's log holds only its title line and this line.
    ''' </summary>
    Private Const NoError As String = " チェックプログラムで検出されるエラーはありません。"
    Private Const Header As String = "8603040001,利根川水系,利根川"
    ''' <summary>
    ''' {0} is the number of coordinate rows that follow the header. With {1} as 0, no structure row
    ''' follows; with 1, one 橋 row follows the points.
    ''' </summary>
    Private Const OdanHead As String = "12.400,0.000,10.000,10.500,5.000,5.100,{0},8.000,9.000,8.100,9.100,{1},20150415,8603040001,利根川水系,利根川"

    ''' <summary>
    ''' Every test runs with a new instance, so the shared counts, error flags and ErrExist start
    ''' cleared each time. Each error array needs index 0 to exist, because the checks write file
    ''' 0's flag there.
    ''' </summary>
    Public Sub New()
        Check_level = 6
        ErrExist = False
        KisoCsvNum = 0 : KozoCsvNum = 0 : JudanXlsNum = 0 : OdanCsvNum = 0 : OdanXlsNum = 0
        KisoCsvErr = {False} : KozoCsvErr = {False} : JudanXlsErr = {False} : OdanCsvErr = {False} : OdanXlsErr = {False}
        Directory.CreateDirectory(AppFile("temporary"))
        delTempFile()
        Dim f As New Form1
        f.setKasenList()
    End Sub

    ''' <summary>
    ''' Every check in these tests runs file 0, so its output is always temp0.log, read as
    ''' Shift_JIS.
    ''' </summary>
    Private Shared Function Log() As String()
        Return File.ReadAllLines(AppFile("temporary", "temp0.log"), Sjis)
    End Function

    ''' <summary>
    ''' The file list ends with an extra empty entry after the file itself.
    ''' </summary>
    Private Shared Function Kiso(ByVal ParamArray rows() As String) As String()
        KisoCsvNum = 1 : KisoCsv = {Csv("WZ1A0001.csv", rows), ""}
        Module1.Kiso(0)
        Return Log()
    End Function

    Private Shared Function Odan(ByVal ParamArray rows() As String) As String()
        OdanCsvNum = 1 : OdanCsv = {Csv("WZ1A0001.csv", rows), ""}
        Module1.odan_c(0)
        Return Log()
    End Function

    <Fact>
    Public Sub GoodBaseFileHasNoErrorAndItsGraph()
        ' The blank fourth and seventh fields of the second row pass, so empty values are
        ' accepted.
        Dim lines() As String = Kiso(Header,
                                     "12.400,0.000,10.123,10.456,12.000,12.100,1.234,3.456,20150415",
                                     "12.600,200.000,10.223,,12.100,12.200,,3.556,20150415")
        ' The first log line names the file; the fault tests skip it with Skip(1).
        Assert.Equal({"【縦断データ(基礎)  WZ1A0001.csv 】", NoError}, lines)
        Assert.False(KisoCsvErr(0) Or ErrExist)
        Assert.True(File.Exists(AppFile("temporary", "kiso0.jpg")))
    End Sub

    <Fact>
    Public Sub BaseFileFaultsAreLoggedWithTheirLines()
        ' The faults are as follows. Row 1 has an unknown river code. Row 2 has 10.12, which has
        ' too few decimals. Row 3 has 3000.001, which is over the limit, and a 7-digit date, so
        ' one row yields two log lines. Row 4 is too short.
        Dim lines() As String = Kiso("9999999999,利根川水系,利根川",
                                     "12.400,0.000,10.12,10.456,12.000,12.100,1.234,3.456,20150415",
                                     "12.600,200.000,3000.001,10.556,12.100,12.200,1.334,3.556,2015041",
                                     "12.800,400.000,10.323")
        Assert.Equal({" <1行目>　河川コードと一致する河川がありません。",
                      " <2行目>　[左岸杭高]の数値に誤りがあります。",
                      " <3行目>　[左岸杭高]の数値が上限値を超えています。",
                      " <3行目>　[測量年月日]の数値に誤りがあります。",
                      " <4行目> データが足りません。"}, lines.Skip(1))
        ' And evaluates both flags, so the file flag and ErrExist must both be set.
        Assert.True(KisoCsvErr(0) And ErrExist)
    End Sub

    <Fact>
    Public Sub StructureFileChecksBankSideAndNameLength()
        KozoCsvNum = 1
        KozoCsv = {Csv("WZ1A0001.csv", "8603040001,利根川水系,利根川,中央",
                       "12.400,10.000,水門,15.000,20150415",
                       "12.600,10.000," & New String("門"c, 21) & ",15.000,20150415"), ""}
        Module1.Kozo(0)
        Assert.Equal({" <1行目>　[左右岸区分]に誤りがあります。",
                      " <3行目>　[構造物名称]の文字数が20文字を超えています。"}, Log().Skip(1))
        Assert.True(KozoCsvErr(0))
    End Sub

    <Fact>
    Public Sub GoodCrossSectionWithStructureLine()
        Dim lines() As String = Odan(String.Format(OdanHead, 3, 1),
                                     "1,0.000,10.000", "2,50.000,2.000", "3,100.000,10.500", "橋,5.000,3")
        Assert.Equal({"【横断データ  WZ1A0001.csv 】", NoError}, lines)
        Assert.False(OdanCsvErr(0))
        Assert.True(File.Exists(AppFile("temporary", "odan0.jpg")))
    End Sub

    <Fact>
    Public Sub CrossSectionLineCountsAndStructureLine()
        Assert.Equal({" <3行目> 座標データが節点数分ないため、チェック処理を中断しました。"},
                     Odan(String.Format(OdanHead, 3, 0), "1,0.000,10.000", "2,50.000,2.000").Skip(1))
        Assert.Equal({" <4行目> 座標データが節点数より多いため、チェック処理を中断しました。"},
                     Odan(String.Format(OdanHead, 2, 0), "1,0.000,10.000", "2,50.000,2.000", "3,100.000,10.500").Skip(1))
        Assert.Equal({" <5行目> 河川構造物のデータが足りません。"},
                     Odan(String.Format(OdanHead, 3, 2), "1,0.000,10.000", "2,50.000,2.000", "3,100.000,10.500").Skip(1))
        Assert.True(OdanCsvErr(0))
    End Sub

    <Fact>
    Public Sub FlowCentreRuleSettledByALaterRowOrNot()
        Dim lines() As String = Odan(String.Format(OdanHead, 3, 0), "1,5.000,10.000", "1,0.000,8.000", "2,50.000,2.000")
        Assert.Equal(NoError, lines.Last())
        Assert.False(OdanCsvErr(0))

        lines = Odan(String.Format(OdanHead, 2, 0), "1,5.000,10.000", "2,50.000,2.000")
        Assert.Equal({" <2行目>　[距離(x)]が[0.000]ではありません。"}, lines.Skip(1))
        Assert.True(OdanCsvErr(0))
    End Sub

    ''' <summary>
    ''' The bad sheets are reported by row:column of the wrong caption. A CSV that is not a workbook
    ''' is reported as having no data in Sheet1.
    ''' </summary>
    <Theory>
    <InlineData("judan.xls", "judan_bad.xls", " <セル番号 10:2>　様式が不正です。")>
    <InlineData("odan.xls", "odan_bad.xls", " <セル番号 10:14>　様式が不正です。")>
    Public Sub ExcelSheetCaptionsAreChecked(ByVal good As String, ByVal bad As String, ByVal badLine As String)
        Dim run As Func(Of String, String()) =
            Function(file)
                ' Both theory cases use this one lambda, which picks judanExcel or odanExcel by
                ' the good file's name.
                If good.StartsWith("judan") Then
                    JudanXlsNum = 1 : JudanXls = {file, ""} : judanExcel(0)
                Else
                    OdanXlsNum = 1 : OdanXls = {file, ""} : odanExcel(0)
                End If
                Return Log().Skip(1).ToArray()
            End Function
        Assert.Equal({NoError}, run(AppFile("data", good)))
        Assert.False(ErrExist)
        Assert.Equal({badLine}, run(AppFile("data", bad)))
        Assert.Equal({"Sheet1にデータがありません。"}, run(Csv("WZ1A0001.csv", "no workbook")))
        Assert.True(ErrExist)
    End Sub

End Class
