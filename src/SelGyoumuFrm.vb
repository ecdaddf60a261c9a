' A modal picker form that lists job records from an ODBC data source and returns the one the user
' selects. getGyoumuInfo resets the result to -999 markers, builds the table layout, fills it,
' formats the grid and then blocks in ShowDialog. Button1 copies the selected row into retInfo and
' Button2 cancels; both close the dialog so that getGyoumuInfo returns retInfo. setDtFormat must
' run before setMdbData, which adds rows to dt by column name.
Imports System.Data.Odbc

Public Class SelGyoumuFrm
    Private dt As DataTable
    Private retInfo As GyoumuInfo

    Public Function getGyoumuInfo() As GyoumuInfo
        ' -999 marks "nothing chosen"; if the dialog closes without Button1, these values are what
        ' the caller gets back.
        retInfo.GyoumuID = -999
        retInfo.GyoumuName = ""
        retInfo.SeibiID = -999
        retInfo.SeibiName = ""
        retInfo.OfficeID = -999
        retInfo.OfficeName = ""
        retInfo.Nendo = -999

        Label2.Text = ""

        setDtFormat()
        setMdbData()
        DataGridView1.DataSource = dt
        DataGridView1.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridView1.RowsDefaultCellStyle.SelectionBackColor = Color.PaleGreen
        DataGridView1.RowsDefaultCellStyle.SelectionForeColor = Color.Black
        ' Column indexes 0 to 6 follow the order set in setDtFormat, so widths and alignments
        ' depend on that order.
        DataGridView1.Columns(0).Width = 80
        DataGridView1.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridView1.Columns(1).Width = 300
        DataGridView1.Columns(2).Width = 80
        DataGridView1.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataGridView1.Columns(3).Width = 120
        DataGridView1.Columns(4).Width = 80
        DataGridView1.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataGridView1.Columns(5).Width = 150
        DataGridView1.Columns(6).Width = 80
        DataGridView1.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        Me.ShowDialog()

        Return Me.retInfo
    End Function

    Private Sub setMdbData()
        ' The connection goes through the list2011 ODBC data source name configured on the
        ' machine.
        Dim sourcestr As String = "DSN=list2011;Database=localhost;"

        Using Conn As New OdbcConnection(sourcestr)

            Dim OdbcTrans As OdbcTransaction = Nothing

            Try
                ''Connを開く
                Conn.Open()

                ''トランザクションを開始する
                OdbcTrans = Conn.BeginTransaction()

                ''Command作成
                Using Cmd As New OdbcCommand()
                    Cmd.Connection = Conn
                    Cmd.Transaction = OdbcTrans

                    Dim dttmp As New DataTable
                    Dim newRow As DataRow
                    Dim cnt As Integer

                    ' Newest records come first (descending id). REGIST columns are read by
                    ' position: 0 job number, 2 bureau ID, 3 office ID, 4 survey year, 5 job name.
                    Cmd.CommandText = "SELECT * FROM REGIST ORDER BY id DESC;"
                    Using da As New OdbcDataAdapter(Cmd)

                        da.Fill(dttmp)

                    End Using

                    For cnt = 0 To dttmp.Rows.Count - 1
                        newRow = dt.NewRow()
                        newRow("業務番号") = dttmp.Rows(cnt)(0)
                        newRow("業務名") = dttmp.Rows(cnt)(5)
                        newRow("整備局ID") = dttmp.Rows(cnt)(2)
                        ' The placeholder text stays when no SEIBI row has that ID; the same
                        ' applies to the office name below.
                        newRow("整備局名") = "該当する整備局がありません"
                        ' One command is reused for both lookups of every row, so its parameters
                        ' are cleared each time; ODBC binds "?" by position, not by the name "ID".
                        Cmd.CommandText = "SELECT NAME FROM SEIBI WHERE ID = ?;"
                        Cmd.Parameters.Clear()
                        Cmd.Parameters.AddWithValue("ID", dttmp.Rows(cnt)(2))
                        Using readedList As OdbcDataReader = Cmd.ExecuteReader()
                            If (readedList.Read()) Then
                                newRow("整備局名") = readedList.GetString(0)
                            End If
                        End Using
                        newRow("事務所ID") = dttmp.Rows(cnt)(3)
                        newRow("事務所名") = "該当する事務所がありません"
                        Cmd.CommandText = "SELECT NAME FROM OFFICE WHERE ID = ?;"
                        Cmd.Parameters.Clear()
                        Cmd.Parameters.AddWithValue("ID", dttmp.Rows(cnt)(3))
                        Using readedList As OdbcDataReader = Cmd.ExecuteReader()
                            If (readedList.Read()) Then
                                newRow("事務所名") = readedList.GetString(0)
                            End If
                        End Using
                        newRow("測量年度") = dttmp.Rows(cnt)(4)
                        dt.Rows.Add(newRow)
                    Next

                End Using

            Catch ex As Exception
                ''例外が発生した時

                ''エラーメッセージを表示する
                MessageBox.Show(ex.ToString())
            Finally
                ' The transaction only wraps reads and is always rolled back, so nothing is
                ' committed; a rollback error is swallowed so it cannot hide the earlier one.
                If OdbcTrans IsNot Nothing Then
                    ''トランザクションをロールバックする
                    Try
                        OdbcTrans.Rollback()
                    Catch ex As Exception
                    End Try
                End If
            End Try

        End Using
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Without a selected row the click does nothing and the dialog stays open.
        If DataGridView1.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        With DataGridView1
            retInfo.GyoumuID = .SelectedRows(0).Cells(0).Value
            retInfo.GyoumuName = .SelectedRows(0).Cells(1).Value
            retInfo.SeibiID = .SelectedRows(0).Cells(2).Value
            retInfo.SeibiName = .SelectedRows(0).Cells(3).Value
            retInfo.OfficeID = .SelectedRows(0).Cells(4).Value
            retInfo.OfficeName = .SelectedRows(0).Cells(5).Value
            retInfo.Nendo = .SelectedRows(0).Cells(6).Value
        End With

        ' Closing ends ShowDialog in getGyoumuInfo; a modal form is not disposed by Close. Under Mono a
        ' Hide would leave the calling form disabled.
        Me.Close()
    End Sub

    Private Sub DataGridView1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.SelectionChanged
        Dim dvg As DataGridView = CType(sender, DataGridView)
        ' With no selection the label shows a red warning; otherwise it shows the chosen job's
        ' number and name.
        If dvg.SelectedRows.Count = 0 Then
            Label2.Text = "選択されていません。"
            Label2.ForeColor = Color.Red
        Else
            Label2.ForeColor = Color.Black
            Label2.Text = "業務番号：" & dvg.SelectedRows(0).Cells(0).Value.ToString & "　　業務名：" & dvg.SelectedRows(0).Cells(1).Value.ToString
        End If

    End Sub

    ''' <summary>
    ''' Defines the seven typed columns that setMdbData fills by name and the grid formats by index.
    ''' </summary>
    Private Sub setDtFormat()
        dt = New DataTable
        dt.Columns.Add("業務番号", GetType(Integer))
        dt.Columns.Add("業務名", GetType(String))
        dt.Columns.Add("整備局ID", GetType(Integer))
        dt.Columns.Add("整備局名", GetType(String))
        dt.Columns.Add("事務所ID", GetType(Integer))
        dt.Columns.Add("事務所名", GetType(String))
        dt.Columns.Add("測量年度", GetType(Integer))

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        'キャンセル
        retInfo.GyoumuID = -999
        ' Only GyoumuID is reset here, so callers detect a cancel by GyoumuID = -999.
        Me.Close()
    End Sub

End Class
