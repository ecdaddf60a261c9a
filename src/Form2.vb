''' <summary>
''' When shown, the form works through five item lists in a fixed order, passing each index to its
''' processing routine. A label names the current item, and a percentage label and progress bar
''' track progress over all lists together. A cancel click sets a flag that is checked before each
''' item. Once every list is done, the button turns to OK; clicking it then hides this form, shows
''' Form3 modally, deletes temp files and closes.
''' </summary>
Public Class Form2

    ''' <summary>
    ''' Set by the cancel click and read only at the start of each item, so an item already running
    ''' finishes before temp files are deleted and the form closes.
    ''' </summary>
    Private canceled As Boolean = False

    Private Sub Form2_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
        Me.ControlBox = Not Me.ControlBox
        Me.Text = getExeTitle()
        Button1.Text = "キャンセル"
        Label3.Text = "0%"
        ProgressBar1.Maximum = 100
        ProgressBar1.Minimum = 0
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True

        ' The total across all five lists is the divisor for every percentage; when it is zero, no
        ' loop body runs, so nothing is divided.
        Dim complete As Integer = KisoCsvNum + KozoCsvNum + JudanXlsNum + OdanCsvNum + OdanXlsNum
        Dim index As Integer

        For index = 0 To KisoCsvNum - 1
            If canceled Then delTempFile() : Me.Close() : Exit Sub
            Label2.Text = KisoCsv(index)
            ' DoEvents lets the new label paint and a pending button click reach Button1_Click
            ' before the blocking call.
            Application.DoEvents()
            Kiso(index)
            Label3.Text = CType((index + 1) * 100 / complete, Integer) & "%"
            ProgressBar1.Value = CInt((index + 1) * 100 / complete)
        Next

        For index = 0 To KozoCsvNum - 1
            If canceled Then delTempFile() : Me.Close() : Exit Sub
            Label2.Text = KozoCsv(index)
            Application.DoEvents()
            Kozo(index)
            ' Each later loop adds the counts of the earlier lists to its index, so progress runs
            ' on without restarting; with 2 Kiso and 2 Kozo items, the first Kozo item gives
            ' (0+2+1)*100/4 = 75%.
            Label3.Text = CType((index + KisoCsvNum + 1) * 100 / complete, Integer) & "%"
            ProgressBar1.Value = CInt((index + KisoCsvNum + 1) * 100 / complete)
        Next

        For index = 0 To JudanXlsNum - 1
            If canceled Then delTempFile() : Me.Close() : Exit Sub
            Label2.Text = JudanXls(index)
            Application.DoEvents()
            judanExcel(index)
            Label3.Text = CType((index + KisoCsvNum + KozoCsvNum + 1) * 100 / complete, Integer) & "%"
            ProgressBar1.Value = CInt((index + KisoCsvNum + KozoCsvNum + 1) * 100 / complete)
        Next

        For index = 0 To OdanCsvNum - 1
            If canceled Then delTempFile() : Me.Close() : Exit Sub
            Label2.Text = OdanCsv(index)
            Application.DoEvents()
            odan_c(index)
            Label3.Text = CType((index + KisoCsvNum + KozoCsvNum + JudanXlsNum + 1) * 100 / complete, Integer) & "%"
            ProgressBar1.Value = CInt((index + KisoCsvNum + KozoCsvNum + JudanXlsNum + 1) * 100 / complete)
        Next

        For index = 0 To OdanXlsNum - 1
            If canceled Then delTempFile() : Me.Close() : Exit Sub
            Label2.Text = OdanXls(index)
            Application.DoEvents()
            odanExcel(index)
            Label3.Text = CType((index + KisoCsvNum + KozoCsvNum + JudanXlsNum + OdanCsvNum + 1) * 100 / complete, Integer) & "%"
            ProgressBar1.Value = CInt((index + KisoCsvNum + KozoCsvNum + JudanXlsNum + OdanCsvNum + 1) * 100 / complete)
        Next

        Button1.Text = "OK"

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' The caption selects the button's role: while processing it only raises the flag, and
        ' after the loop it opens Form3 before cleanup.
        If Button1.Text = "キャンセル" Then
            canceled = True
        Else
            Me.Hide()

            Using frm As New Form3
                frm.ShowDialog()
            End Using

            delTempFile()
            Me.Close()
        End If

    End Sub

End Class
