Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives the program's windows in tests: answers the modal dialogs that open, as a user would.
Friend Module Ui

    ' Runs action. Each modal dialog that opens meanwhile is handed once to answer (it clicks a
    ' button or closes it); without answer it is closed. Returns the texts of the dialogs. A
    ' dialog still open after a minute is closed, so that no test hangs.
    Function WithDialogs(ByVal action As Action, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim handled As New HashSet(Of Form)
        Dim start As Date = Date.Now
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If Not f.Modal OrElse Not f.Visible Then Continue For
                        If handled.Add(f) Then
                            seen.Add(DialogText(f))
                            Try
                                If answer Is Nothing Then f.Close() Else answer(f)
                            Catch ex As Exception
                                f.Close()
                            End Try
                        ElseIf (Date.Now - start).TotalSeconds > 60 Then
                            f.Close()
                        End If
                    Next
                End Sub
            t.Start()
            action()
        End Using
        Return seen
    End Function

    ' A message box's message, or a form's title.
    Function DialogText(ByVal f As Form) As String
        Dim msg As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        Return If(msg Is Nothing, f.Text, CStr(msg.GetValue(f)))
    End Function

    ' Lets the shown forms handle their events.
    Sub Pump()
        For i As Integer = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    Function Texts(ByVal list As ListView, Optional ByVal column As Integer = 0) As String()
        Return list.Items.Cast(Of ListViewItem).Select(Function(item) item.SubItems(column).Text).ToArray()
    End Function

    ' The program's folder, where the data files and temporary\ are.
    Function AppFile(ByVal ParamArray names() As String) As String
        Return Path.Combine({Application.StartupPath}.Concat(names).ToArray())
    End Function

    Friend ReadOnly Sjis As Text.Encoding = Text.Encoding.GetEncoding(932)

    ' A Shift_JIS file of the given lines, in a new folder.
    Function Csv(ByVal name As String, ByVal ParamArray lines() As String) As String
        Dim file As String = Path.Combine(NewFolder(), name)
        IO.File.WriteAllLines(file, lines, Sjis)
        Return file
    End Function

    Function NewFolder(ByVal ParamArray names() As String) As String
        Dim dir As String = Path.Combine({Path.GetTempPath(), "juodan-test", Guid.NewGuid().ToString("N")}.Concat(names).ToArray())
        Directory.CreateDirectory(dir)
        Return dir
    End Function

End Module
