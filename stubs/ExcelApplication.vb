' Stand-in for Microsoft Excel, a host program that cannot run here. judanExcel and odanExcel
' create it with CreateObject("Excel.Application") and read the captions of the first sheet
' through it. It has only the members they call, and reads the real .xls with ExcelDataReader.
Imports System.IO
Imports System.Runtime.InteropServices
Imports ExcelDataReader

<ProgId("Excel.Application")>
Public Class ExcelApplication
    Public Property Visible As Boolean
    Public Property UserControl As Boolean
    Public Property DisplayAlerts As Boolean
    Public ReadOnly Property Workbooks As New ExcelWorkbooks

    Public Sub Quit()
    End Sub
End Class

Public Class ExcelWorkbooks
    ' Reads every sheet of the workbook; a file that is no workbook throws.
    Public Function Open(ByVal path As String) As ExcelWorkbook
        Dim book As New ExcelWorkbook
        Using stream As FileStream = File.OpenRead(path)
            Using reader As IExcelDataReader = ExcelReaderFactory.CreateBinaryReader(stream)
                Do
                    Dim sheet As New ExcelWorksheet
                    While reader.Read()
                        Dim row(reader.FieldCount - 1) As Object
                        For i As Integer = 0 To reader.FieldCount - 1
                            row(i) = reader.GetValue(i)
                        Next
                        sheet.Rows.Add(row)
                    End While
                    book.Worksheets.Sheets.Add(sheet)
                Loop While reader.NextResult()
            End Using
        End Using
        Return book
    End Function
End Class

Public Class ExcelWorkbook
    Public ReadOnly Property Worksheets As New ExcelWorksheets

    Public Sub Close()
    End Sub
End Class

Public Class ExcelWorksheets
    Friend ReadOnly Sheets As New List(Of ExcelWorksheet)

    ' Numbered from 1, as in Excel.
    Public Function Item(ByVal index As Integer) As ExcelWorksheet
        Return Sheets(index - 1)
    End Function
End Class

Public Class ExcelWorksheet
    Friend ReadOnly Rows As New List(Of Object())

    ' Address of one cell, such as "M10": column letters, then the row number.
    Public Function Range(ByVal address As String) As ExcelRange
        Dim col As Integer = 0
        Dim pos As Integer = 0
        While Char.IsLetter(address(pos))
            col = col * 26 + Asc(Char.ToUpper(address(pos))) - Asc("A") + 1
            pos += 1
        End While
        Dim row As Integer = Integer.Parse(address.Substring(pos))
        Dim cell As New ExcelRange
        If row <= Rows.Count AndAlso col <= Rows(row - 1).Length Then
            cell.Value = Rows(row - 1)(col - 1)
        End If
        Return cell
    End Function
End Class

Public Class ExcelRange
    ' Nothing for an empty cell.
    Public Property Value As Object
End Class
