' Stand-in for the OLE DB text provider (Jet / ACE), which Mono does not have. RuikaClass reads
' its correction-value CSV through these classes, which take precedence over System.Data.OleDb
' in namespace Juodan. Only the members RuikaClass calls are here; the CSV (Shift_JIS) is read
' as the text driver reads it: the first line gives the column names (HDR=YES), and a column
' whose values are all numbers is typed as a number.
Imports System.IO
Imports System.Text.RegularExpressions

Public Class OleDbConnection
    Implements IDisposable

    Friend ReadOnly Folder As String

    Public Sub New(ByVal connectionString As String)
        Folder = Regex.Match(connectionString, "Data Source=([^;]*)").Groups(1).Value.TrimEnd("\"c, "/"c)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class OleDbCommand
    Implements IDisposable

    Public Property Connection As OleDbConnection
    ' SELECT * FROM [file]
    Public Property CommandText As String

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class OleDbDataAdapter
    Implements IDisposable

    Public Property SelectCommand As OleDbCommand

    ' Reads the file named in the command from the connection's folder; a missing file throws.
    Public Function Fill(ByVal table As DataTable) As Integer
        Dim file As String = Regex.Match(SelectCommand.CommandText, "\[(.*)\]").Groups(1).Value
        Dim lines As String() = IO.File.ReadAllLines(Path.Combine(SelectCommand.Connection.Folder, file),
                                                      Text.Encoding.GetEncoding(932))
        Dim rows As New List(Of String())
        For Each line As String In lines.Skip(1)
            If line.Trim() <> "" Then rows.Add(line.Split(","c))
        Next
        Dim names As String() = lines(0).Split(","c)
        For c As Integer = 0 To names.Length - 1
            Dim values = rows.Select(Function(r) If(c < r.Length, r(c).Trim(), "")).Where(Function(v) v <> "")
            Dim type As Type = GetType(String)
            If values.All(Function(v) Long.TryParse(v, Nothing)) Then
                type = GetType(Long)
            ElseIf values.All(Function(v) Double.TryParse(v, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Nothing)) Then
                type = GetType(Double)
            End If
            table.Columns.Add(names(c).Trim(), type)
        Next
        For Each r As String() In rows
            Dim row As DataRow = table.NewRow()
            For c As Integer = 0 To Math.Min(r.Length, names.Length) - 1
                If r(c).Trim() <> "" Then row(c) = Convert.ChangeType(r(c).Trim(), table.Columns(c).DataType, Globalization.CultureInfo.InvariantCulture)
            Next
            table.Rows.Add(row)
        Next
        Return rows.Count
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
