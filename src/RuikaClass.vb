' Loads a correction table from a CSV file through the OLE DB text driver and looks up one value
' in it by office code and river code. inputHoseiList must run first, because it creates and fills
' _HoseiTB, which getHoseiValue then filters.
Imports System.Data.OleDb

Public Class RuikaClass
    Private _HoseiValue As Double = 0

    Private _DataNum As Integer
    Private _HoseiTB As DataTable

    ''' <summary>
    ''' csvから流下能力データを取得するメソッド
    ''' </summary>
    ''' <param name="folder">フォルダー名</param>
    ''' <param name="file">ファイル名</param>
    ''' <returns>取得数成功時に０が返る</returns>
    ''' <remarks>失敗時は１が返る</remarks>
    Public Function inputHoseiList(ByVal folder As String, ByVal file As String) As Integer

        'OLE DBのプロバイダ(csvが開けて、HDRのありなし、区切り文字を選択できるもの)
        Dim ProvStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & folder &
                                "\;Extended Properties=""Text;HDR=YES;FMT=Delimited"""
        ' A 64-bit process cannot load the Jet 4.0 provider, so the ACE 12.0 provider is used
        ' instead; both treat the folder as the database and each CSV file as a table, with the
        ' first row as column names.
        If Environment.Is64BitProcess Then
            ProvStr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & folder &
                      "\;Extended Properties=""Text;HDR=YES;FMT=Delimited"""
        End If
        _HoseiTB = New DataTable

        Try
            Using cn As New OleDbConnection(ProvStr)
                Using cmd As New OleDbCommand()
                    cmd.Connection = cn
                    cmd.CommandText = "SELECT * FROM [" & file & "]"
                    Using da As New OleDbDataAdapter()
                        da.SelectCommand = cmd
                        da.Fill(_HoseiTB)
                    End Using
                End Using
            End Using

        Catch ex As Exception
            'データがなかった場合、横断図データのＮＧを吐くように仕向けることができる
            _DataNum = 0
            ' On any failure 1 is returned and _HoseiTB is left as the empty table created above,
            ' so later lookups find no rows.
            Return 1
        End Try

        Return 0
    End Function

    Public Function getHoseiValue(ByVal officeID As Integer, ByVal ksnID As String) As Double
        Dim selDataRows() As DataRow

        ' The office code is compared as a number and the river code as a quoted string, using the
        ' CSV header names as columns.
        selDataRows = _HoseiTB.Select("事務所コード=" & officeID.ToString & " AND 河川コード='" & ksnID & "'")

        ' With no match nothing is assigned and 0.0, the default of Double, is returned; with
        ' several matches only the first row's third column is used.
        If selDataRows.Length > 0 Then
            getHoseiValue = CType(selDataRows(0)(2), Double)
        End If


    End Function

End Class
