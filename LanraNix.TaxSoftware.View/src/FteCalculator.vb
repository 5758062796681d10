Imports System.Globalization

''' <summary>
''' Full-time equivalent employees, as the ACA counts them to tell an applicable large employer
''' (50 or more): for each month, employees with 130 or more hours of service count as full-time
''' and the hours of the others (at most 120 each) divided by 120 as FTEs; the twelve months'
''' sums are averaged and the average rounded down.
''' </summary>
Public Class FteCalculator
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' At 130 hours or more, an employee counts as full-time for that month.
    ''' </summary>
    Private Const FullTimeHours As Decimal = 130D
    ''' <summary>
    ''' Other employees' hours are capped at this value and divided by it, so one such employee adds
    ''' at most one FTE in a month.
    ''' </summary>
    Private Const FteHours As Decimal = 120D

    Friend WithEvents lblInfo As Label
    Friend WithEvents dgvHours As DataGridView
    Friend WithEvents lblResult As Label
    Friend WithEvents cmdCalculate As Button
    Friend WithEvents cmdClear As Button
    Friend WithEvents cmdClose As Button

    Public Sub New()
        lblInfo = New Label With {
            .Text = "Enter each employee's hours of service for every month of the year, then click Calculate.",
            .Location = New Point(12, 10), .Size = New Size(760, 20)}
        dgvHours = New DataGridView With {
            .Location = New Point(12, 34), .Size = New Size(760, 300), .RowHeadersWidth = 24,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        ' Column 0 holds the name, so month m lives in column m, which Calculate relies on.
        dgvHours.Columns.Add("Employee", "Employee")
        dgvHours.Columns(0).FillWeight = 200
        For month As Integer = 1 To 12
            ' The invariant culture keeps the headers in English month abbreviations whatever the
            ' system language.
            dgvHours.Columns.Add("Month" & month, CultureInfo.InvariantCulture.DateTimeFormat.GetAbbreviatedMonthName(month))
        Next
        lblResult = New Label With {.Location = New Point(12, 342), .Size = New Size(760, 56)}
        cmdCalculate = New Button With {.Text = "Calculate", .Location = New Point(456, 404), .Size = New Size(100, 28)}
        cmdClear = New Button With {.Text = "Clear", .Location = New Point(564, 404), .Size = New Size(100, 28)}
        cmdClose = New Button With {.Text = "Close", .Location = New Point(672, 404), .Size = New Size(100, 28), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {lblInfo, dgvHours, lblResult, cmdCalculate, cmdClear, cmdClose})
        CancelButton = cmdClose
        ClientSize = New Size(784, 444)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "FTE Calculator"
    End Sub

    ''' <summary>Shows and returns the number of full-time and full-time equivalent employees.</summary>
    Public Function Calculate() As Integer
        Dim yearTotal As Decimal = 0D
        ' One month, for example: hours of 140, 200 and 60 give fullTime 2 and otherHours 60,
        ' adding 2 + 60/120 = 2.5. An employee with 125 hours is not full-time, and those hours
        ' are capped at 120, so they add 1.
        For month As Integer = 1 To 12
            Dim fullTime As Integer = 0
            Dim otherHours As Decimal = 0D
            For Each row As DataGridViewRow In dgvHours.Rows
                If row.IsNewRow Then Continue For
                Dim hours As Decimal = ReadHours(row.Cells(month).Value)
                If hours >= FullTimeHours Then
                    fullTime += 1
                Else
                    otherHours += Math.Min(hours, FteHours)
                End If
            Next
            yearTotal += fullTime + otherHours / FteHours
        Next
        ' Every month is divided into the total even when it is left blank, because blank cells
        ' read as 0. For example, a yearTotal of 606 averages 50.5 and rounds down to 50, which is
        ' a large employer. A yearTotal of 599.9 averages 49.99 and rounds down to 49, which is
        ' not.
        Dim average As Decimal = yearTotal / 12D
        Dim count As Integer = CInt(Math.Floor(average))
        lblResult.Text = "Full-time and full-time equivalent employees, monthly average: " & average.ToString("0.00") & vbCrLf &
                         "Full-time equivalent employees (rounded down): " & count & vbCrLf &
                         "Applicable large employer (50 or more): " & If(count >= 50, "Yes", "No")
        Return count
    End Function

    Private Shared Function ReadHours(value As Object) As Decimal
        Dim hours As Decimal
        ' Blank, non-numeric (by the current culture) or negative cells count as 0 hours instead
        ' of stopping the calculation.
        If value Is Nothing OrElse Not Decimal.TryParse(value.ToString(), hours) OrElse hours < 0D Then Return 0D
        Return hours
    End Function

    Private Sub dgvHours_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgvHours.CellValidating
        If e.ColumnIndex = 0 Then Return
        Dim text As String = If(e.FormattedValue, "").ToString().Trim()
        Dim hours As Decimal
        ' An empty cell is allowed. Anything else must parse and fall between 0 and 744.
        If text.Length > 0 AndAlso (Not Decimal.TryParse(text, hours) OrElse hours < 0D OrElse hours > 744D) Then
            dgvHours.Rows(e.RowIndex).ErrorText = "Hours of service for a month are a number from 0 to 744."
            ' Cancel keeps the user in the cell until the value is corrected.
            e.Cancel = True
        Else
            dgvHours.Rows(e.RowIndex).ErrorText = String.Empty
        End If
    End Sub

    Private Sub cmdCalculate_Click(sender As Object, e As EventArgs) Handles cmdCalculate.Click
        ' Commits the cell being edited, so its value is in the grid when Calculate reads it.
        dgvHours.EndEdit()
        Calculate()
    End Sub

    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click
        ' Removes every employee row and the previous result together, so no stale figure stays on
        ' screen.
        dgvHours.Rows.Clear()
        lblResult.Text = String.Empty
    End Sub
End Class
