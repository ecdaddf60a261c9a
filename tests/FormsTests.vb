''' <summary>
''' Drives the forms the way a user would. It covers Form1's start, which reads the definition files
''' and settings; a folder choice sorting files into five lists; a check run in Form2 that is
''' cancelled; and Form3's result list. WithDialogs runs an action, records the dialogs that open
''' during it and can hand each one to a handler, while Pump lets pending window messages run.
''' Shared module state, such as the file arrays, ErrExist and AppClose, is set directly before a
''' form is shown, because the forms read it on load.
''' </summary>
Public Class FormsTests

    <Fact>
    Public Sub StartReadsTheDefinitionFilesAndSettingsWithoutWarning()
        Using f As New Form1
            Dim dialogs As List(Of String) = WithDialogs(Sub()
                                                             f.Show()
                                                             Pump()
                                                         End Sub)
            ' An empty list means the start raised no warning or message.
            Assert.Empty(dialogs)
            Assert.True(f.Visible)
        End Using

        Dim kasen() As String = File.ReadAllLines(AppFile("kasen.csv"), Sjis)
        Assert.Equal(kasen.Length, ConfKsnTB.Count)
        ' In kasen.csv, field 0 becomes the river id and field 3 becomes maxDist, one entry per
        ' line.
        Assert.Equal(kasen.Last().Split(","c)(0), ConfKsnTB.Last().id)
        Assert.Equal(CDbl(kasen.Last().Split(","c)(3)), ConfKsnTB.Last().maxDist)
        Assert.Equal(File.ReadAllLines(AppFile("suikei.csv"), Sjis).Length, ConfSuikTB.Count)
        Dim kasenlist() As String = File.ReadAllLines(AppFile("kasenlist.csv"), Sjis)
        Assert.Equal(kasenlist.Length, KasenNameList.Count)
        ' Each kasenlist.csv line holds its names from the third field onward.
        Assert.Equal(kasenlist(0).Split(","c).Skip(2).ToArray(), KasenNameList(0).names.ToArray())
        ' config.txt holds the six connection settings one per line, in exactly this order.
        Assert.Equal(File.ReadAllLines(AppFile("config.txt"), Sjis), {DBSERVER, DBPORT, DBID, DBPASS, DBNAME, DBENC})
        Assert.True(Directory.Exists(AppFile("temporary")))
    End Sub

    <Fact>
    Public Sub FolderSelectionSortsEachFileIntoItsList()
        Dim data As String = NewFolder("DATA")
        Dim wz As String = Path.Combine(data, "WZYUO_1")
        Directory.CreateDirectory(wz)
        Directory.CreateDirectory(Path.Combine(data, "WZYUO_a"))
        ' Only the five names asserted below reach a list. The extra digit, the 2 in the third
        ' place, the .xlsx, the 2004 number and the file under WZYUO_a are all left out.
        For Each name As String In {"WZ1A2001.csv", "WZ1A2002.csv", "WZ1A1001.xls", "WZ1A4001.csv", "WZ1A3001.xls",
                                    "WZ1A40011.csv", "WZ2A4002.csv", "WZ1A1003.xlsx", "WZ1A2004.csv", "WZaA2001.csv"}
            ' The third character picks the folder, so WZaA2001.csv is written under WZYUO_a.
            File.WriteAllText(Path.Combine(If(name(2) = "a"c, Path.Combine(data, "WZYUO_a"), wz), name), "")
        Next

        Using f As New Form1
            f.Show()
            ' Setting TextBox1.Text alone starts the folder scan; no button click is needed.
            Dim dialogs As List(Of String) = WithDialogs(Sub() f.TextBox1.Text = data)
            Assert.Empty(dialogs)
            Assert.Equal({Path.Combine(wz, "WZ1A2001.csv")}, Texts(f.ListView2))
            Assert.Equal({Path.Combine(wz, "WZ1A2002.csv")}, Texts(f.ListView3))
            Assert.Equal({Path.Combine(wz, "WZ1A1001.xls")}, Texts(f.ListView4))
            Assert.Equal({Path.Combine(wz, "WZ1A4001.csv")}, Texts(f.ListView5))
            Assert.Equal({Path.Combine(wz, "WZ1A3001.xls")}, Texts(f.ListView6))

            ' A folder with no matching file produces exactly one message and nothing else.
            dialogs = WithDialogs(Sub() f.TextBox1.Text = NewFolder("DATA"))
            Assert.Equal({"該当するデータがありません"}, dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub CheckShowsItsProgressAndCanBeCancelled()
        Dim wz As String = NewFolder("DATA", "WZYUO_1")
        ' There are 300 points in each of 50 files, matching the 300 in each header, so the check
        ' runs long enough to be painted and cancelled.
        Dim points As IEnumerable(Of String) = Enumerable.Range(0, 300).Select(Function(p) p + 1 & "," & p.ToString("0.000") & ",5.000")
        For k As Integer = 1 To 50
            File.WriteAllLines(Path.Combine(wz, "WZ1A4" & k.ToString("000") & ".csv"),
                               {"12.400,0.000,10.000,10.500,5.000,5.100,300,8.000,9.000,8.100,9.100,0,20150415,8603040001,利根川水系,利根川"}.Concat(points), Sjis)
        Next

        Using f As New Form1
            f.Show()
            WithDialogs(Sub() f.TextBox1.Text = Path.GetDirectoryName(wz))
            Dim opened As New List(Of String)
            Dim painted As Boolean = False
            ' Form2 is painted and then cancelled with Button1, and any other dialog is closed.
            ' Seeing only Form2 in opened shows that Form3 never opened after the cancel.
            WithDialogs(Sub() f.Button3.PerformClick(),
                        Sub(d)
                            opened.Add(TypeName(d))
                            If TypeOf d Is Form2 Then
                                AddHandler d.Paint, Sub() painted = True
                                d.Refresh()
                                DirectCast(d, Form2).Button1.PerformClick()
                            Else
                                d.Close()
                            End If
                        End Sub)
            ' Form2 paints its progress while it checks, and キャンセル stops it before the results.
            Assert.True(painted)
            Assert.Equal({"Form2"}, opened)
            Assert.True(f.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ResultsListEachFileWithItsFlag()
        ' Each array holds one more entry than its count. With JudanXlsNum at 0, the list has four
        ' rows, which map to temp0.log to temp3.log.
        KisoCsvNum = 1 : KisoCsv = {"kiso.csv", ""} : KisoCsvErr = {True, False}
        KozoCsvNum = 1 : KozoCsv = {"kozo.csv", ""} : KozoCsvErr = {False, False}
        JudanXlsNum = 0 : JudanXls = {""} : JudanXlsErr = {False}
        OdanCsvNum = 1 : OdanCsv = {"odan.csv", ""} : OdanCsvErr = {True, False}
        OdanXlsNum = 1 : OdanXls = {"odan.xls", ""} : OdanXlsErr = {False, False}
        ErrExist = True
        AppClose = False
        Directory.CreateDirectory(AppFile("temporary"))
        For i As Integer = 0 To 3
            File.WriteAllText(AppFile("temporary", "temp" & i & ".log"), "log " & i)
        Next

        Using f As New Form3
            f.Show()
            Pump()
            ' NG or OK follows each file's error flag, in the order base, structure, cross-section
            ' CSV, cross-section Excel.
            Assert.Equal({"NG", "OK", "NG", "OK"}, Texts(f.ListView1))
            Assert.Equal({"kiso.csv", "kozo.csv", "odan.csv", "odan.xls"}, Texts(f.ListView1, 1))
            Assert.Equal("log 0", f.TextBox1.Text)
            ' The store button is off because ErrExist is True.
            Assert.False(f.Button1.Enabled)

            ' The end button must set AppClose, which the back button does not do.
            f.Button3.PerformClick()
            Assert.True(AppClose)
        End Using
    End Sub

End Class
