Imports Microsoft.Office.Interop

Namespace WindowsAppJwwMenseki
Partial Public Class ExcelWork


    ''' <summary>
    ''' Builds a new workbook in its own Excel instance from sArrayR, which holds six slots per row,
    ''' for iRow + 1 rows. Each row gets a number, the base and height in metres, the formula text
    ''' and the rounded area, and a total row is added at the end. The user is then offered a save
    ''' dialog, and Excel is closed and quit in every path that reaches CloseExcel.
    ''' </summary>
    Public Sub ExcelNew()

        ' xlA is the only Excel instance this call starts. It is created with New below, kept
        ' until the workbook is closed, and is the last COM reference released, after Quit, so the
        ' Excel process can end once the method returns.
        Dim xlA As Excel.Application = Nothing
        ' RowS is added to every row index below, in single cells and in formatted ranges alike.
        ' Changing it moves the header, the data rows, the total row and every border and number
        ' format together.
        Dim RowS As Integer
        ' LastRowOfs is the number of sheet data rows minus one: iRow + 1 input rows, plus one
        ' extra sheet row for each split row, less one. For iRow = 4 with two split rows it is 6,
        ' giving seven data rows on sheet rows 2 to 8.
        Dim LastRowOfs As Integer
        Dim xlWorkBooks As Excel.Workbooks = Nothing
        Dim xlWorkSheets As Excel.Sheets = Nothing
        Dim xlWorkRange As Excel.Range = Nothing
        ' PairCnt is declared as a String but holds a count. VB converts it to a number for each
        ' +, and back to text on assignment, so "0" + 1 stores "1". Its sum with iRow is converted
        ' to Integer when it is stored in LastRowOfs.
        Dim PairCnt As String
        ' FeetStart is the column offset added to every column index from 1 to 5. It stays 0, so
        ' the five columns are A to E.
        Dim FeetStart As Integer
        ' sLeft holds the rounded base in metres as plain digits for the area arithmetic. Ab holds
        ' the same rounded base with thousands separators for the formula text. Both come from
        ' slot 1 and are rebuilt on every row.
        Dim sLeft As String
        ' sLeft2 and sLeft3 are the width counterparts of Ab and sLeft. sLeft2 carries separators
        ' for the formula text, and sLeft3 is plain so that Val can read it in the area products.
        Dim sLeft2 As String
        Dim sLeft3 As String
        ' Both loops below run iR from 0 to iRow, and every slot is read as its slot number + iR *
        ' 6.
        Dim iR As Integer = 0
        ' StartNo holds the first row number as text. It is set when iR = 0 and converted back
        ' with CDbl each time a number cell is written.
        Dim StartNo As String
        Dim Ab As String
        ' sNum, sWidth and sHeight first hold the raw millimetre text of slots 1 to 3, then are
        ' overwritten with rounded metre values. The branch tests after the conversions compare
        ' those converted values, not the slot text.
        Dim sNum As String
        Dim sWidth As String
        Dim sHeight As String
        ' sHeightText (with separators) and sHeightCalc (plain) hold the rounded second height.
        ' They are used only for the second triangle of a split row.
        Dim sHeightText As String
        Dim sHeightCalc As String
        ' sFunc first holds slot 4, a shape code or an area, and is later overwritten with the
        ' formatted area text. Every test of the code (the "-1" check and the "/" prefix and
        ' suffix checks) has to run before that overwrite.
        Dim sFunc As String
        ' sMenseki holds slot 5 of the current row. After the loop it still holds the last row's
        ' slot 5, and that is what the total cell receives.
        Dim sMenseki As String
        ' sMenseki1 is the area of a triangle or rectangle row, and sMenseki2 and sMenseki3 are
        ' the two triangles of a split row. As Doubles declared outside the loop, they start at 0
        ' and carry over between rows until they are reassigned.
        Dim sMenseki1 As Double
        Dim sMenseki2 As Double
        Dim sMenseki3 As Double





        ' Each call starts a separate Excel instance, which is closed and quit at CloseExcel.
        xlA = New Excel.Application
        ' With alerts on, Excel shows its own prompts, such as asking before SaveAs overwrites an
        ' existing file. Declining that prompt makes SaveAs raise an error, and the handler set
        ' before the dialog sends it to CloseExcel.
        xlA.DisplayAlerts = True

        ' The Workbooks collection is kept in its own variable so it can be released explicitly
        ' after the workbook is closed.
        xlWorkBooks = xlA.Workbooks
        ' Add creates an empty workbook in this Excel instance. The same workbook object is used
        ' for the save and the close at the end.
        Dim xlWorkBook = xlWorkBooks.Add()
        ' xlWorkSheets is needed only to add the sheet, and it is released right after the cells
        ' are written.
        xlWorkSheets = xlWorkBook.Sheets
        ' Sheets.Add inserts the new sheet before the active sheet, and the workbook keeps its
        ' default sheets.
        Dim xlWorkSheet1 As Excel.Worksheet = xlWorkSheets.Add()
        ' The Object returned by Sheets.Add is converted to Worksheet on assignment. This name
        ' then appears on the new sheet's tab, while the workbook's default sheets keep their own
        ' names.
        xlWorkSheet1.Name = "求積表"

        ' Cells is the sheet's full grid. Inside the With block, .Cells(r, c) goes through Range's
        ' two-argument default member and .Range(a, b) spans from cell a to cell b, so every write
        ' below is addressed by row and column numbers.
        xlWorkRange = xlWorkSheet1.Cells

        ' The count is stored as the text "0", and the loop below increments it once for each
        ' split row.
        PairCnt = 0
        With xlWorkRange
            '基準線位置
            FeetStart = 0
            '開始行の密度取得
            For iR = 0 To iRow
                ' PairCnt counts rows whose code starts with "/". Each one takes two sheet rows, so
                ' the sheet layout below depends on this count matching the split rows the loop
                ' writes.
                If (Left((sArrayR(4 + iR * 6)), 1) = "/") Then
                    ' Only the first character is checked, so any slot-4 text that starts with "/"
                    ' is counted, whatever its suffix.
                    PairCnt = PairCnt + 1
                End If
            Next

            ' LastRowOfs + 3 is the total row. For example, iRow = 2 (three rows) with one split row
            ' gives LastRowOfs = 3, data rows 2–5 and the total on row 6. The data rows run from 2
            ' to LastRowOfs + 2.
            LastRowOfs = iRow + PairCnt
            ' FeetStart shifts every column, and RowS (set from it) shifts every row. Both are 0,
            ' so the header starts at A1.
            RowS = FeetStart
            ' The widths are set for, in order: the number, base, height, formula and area
            ' columns.
            .Range(.Cells.Columns(1 + FeetStart), .Cells.Columns(1 + FeetStart)).EntireColumn.ColumnWidth = 5
            ' .Cells.Columns(k) uses the one-argument default member to pick column k of the grid.
            ' Range with the same column given twice is that single column, and ColumnWidth is
            ' measured in Excel's character-width units.
            .Range(.Cells.Columns(2 + FeetStart), .Cells.Columns(2 + FeetStart)).EntireColumn.ColumnWidth = 10
            .Range(.Cells.Columns(3 + FeetStart), .Cells.Columns(3 + FeetStart)).EntireColumn.ColumnWidth = 10
            .Range(.Cells.Columns(4 + FeetStart), .Cells.Columns(4 + FeetStart)).EntireColumn.ColumnWidth = 30
            .Range(.Cells.Columns(5 + FeetStart), .Cells.Columns(5 + FeetStart)).EntireColumn.ColumnWidth = 12
            '罫線
            .Range(.Cells(1 + RowS, 1 + FeetStart), .Cells(1 + LastRowOfs + 1 + 1 + RowS, 5 + FeetStart)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
            ' Like the borders on the line above, alignment, indent and shrink-to-fit cover the
            ' header, the data rows and the total row: rows 1 to LastRowOfs + 3.
            .Range(.Cells(1 + RowS, 1 + FeetStart), .Cells(1 + LastRowOfs + 1 + 1 + RowS, 5 + FeetStart)).HorizontalAlignment = Excel.Constants.xlLeft
            ' Alignment and indent are applied to the whole block before any value is written, and
            ' the values written later take on these formats.
            .Range(.Cells(1 + RowS, 1 + FeetStart), .Cells(1 + LastRowOfs + 1 + 1 + RowS, 5 + FeetStart)).IndentLevel = 1
            ' With ShrinkToFit on, Excel shrinks the displayed text of a cell that is wider than
            ' its column instead of letting it spill into the next cell. This matters most for the
            ' long formula text in the fourth column.
            .Range(.Cells(1 + RowS, 1 + FeetStart), .Cells(1 + LastRowOfs + 1 + 1 + RowS, 5 + FeetStart)).ShrinkToFit = True

            ' Row numbers come from CDbl, so the number column is shown as whole numbers for the
            ' data rows only.
            .Range(.Cells(2 + RowS, 1 + FeetStart), .Cells(LastRowOfs + 1 + 1 + RowS, 1 + FeetStart)).NumberFormatLocal = "0"

            ' The area column, including the total row, is formatted to iDecimal places. Any value
            ' above 6 falls back to six places, the same as the area rounding.
            If iDecimal = 0 Then
                ' Every branch formats the same range, column 5 from the first data row to the
                ' total row. Only the pattern changes, with one zero after the point per decimal
                ' place.
                .Range(.Cells(2 + RowS, 5 + FeetStart), .Cells(LastRowOfs + 1 + 2 + RowS, 5 + FeetStart)).NumberFormatLocal = "0"
            ElseIf iDecimal = 1 Then
                .Range(.Cells(2 + RowS, 5 + FeetStart), .Cells(LastRowOfs + 1 + 2 + RowS, 5 + FeetStart)).NumberFormatLocal = "0.0"
            ElseIf iDecimal = 2 Then
                .Range(.Cells(2 + RowS, 5 + FeetStart), .Cells(LastRowOfs + 1 + 2 + RowS, 5 + FeetStart)).NumberFormatLocal = "0.00"
            ElseIf iDecimal = 3 Then
                .Range(.Cells(2 + RowS, 5 + FeetStart), .Cells(LastRowOfs + 1 + 2 + RowS, 5 + FeetStart)).NumberFormatLocal = "0.000"
            ElseIf iDecimal = 4 Then
                .Range(.Cells(2 + RowS, 5 + FeetStart), .Cells(LastRowOfs + 1 + 2 + RowS, 5 + FeetStart)).NumberFormatLocal = "0.0000"
            ElseIf iDecimal = 5 Then
                .Range(.Cells(2 + RowS, 5 + FeetStart), .Cells(LastRowOfs + 1 + 2 + RowS, 5 + FeetStart)).NumberFormatLocal = "0.00000"
            ElseIf iDecimal = 6 Then
                .Range(.Cells(2 + RowS, 5 + FeetStart), .Cells(LastRowOfs + 1 + 2 + RowS, 5 + FeetStart)).NumberFormatLocal = "0.000000"
            Else
                ' The Else also catches negative iDecimal values, so these get six places as well.
                .Range(.Cells(2 + RowS, 5 + FeetStart), .Cells(LastRowOfs + 1 + 2 + RowS, 5 + FeetStart)).NumberFormatLocal = "0.000000"
            End If

            ' Merge followed at once by UnMerge leaves columns 1 to 4 of the total row as separate
            ' cells again.
            .Range(.Cells(LastRowOfs + 1 + 1 + 1 + RowS, 1 + FeetStart), .Cells(LastRowOfs + 1 + 1 + 1 + RowS, 4 + FeetStart)).Merge()
            .Range(.Cells(LastRowOfs + 1 + 1 + 1 + RowS, 1 + FeetStart), .Cells(LastRowOfs + 1 + 1 + 1 + RowS, 4 + FeetStart)).UnMerge()
            ' The header always sits on row 1 + RowS, and the data rows start one row below it.
            .Range(.Cells(1 + RowS, 1 + FeetStart), .Cells(1 + RowS, 1 + FeetStart)).Value = "番号"
            ' Each header cell is addressed as a one-cell Range from a cell to itself. The five
            ' labels line up with the five columns sized above.
            .Range(.Cells(1 + RowS, 2 + FeetStart), .Cells(1 + RowS, 2 + FeetStart)).Value = "底辺(m)"
            .Range(.Cells(1 + RowS, 3 + FeetStart), .Cells(1 + RowS, 3 + FeetStart)).Value = "高さ(m)"
            .Range(.Cells(1 + RowS, 4 + FeetStart), .Cells(1 + RowS, 4 + FeetStart)).Value = "計算式(m)"
            .Range(.Cells(1 + RowS, 5 + FeetStart), .Cells(1 + RowS, 5 + FeetStart)).Value = "面積(㎡)"

            ' sV must start at 0 so the first data row lands on sheet row 2, directly under the
            ' header.
            Dim sV As Integer = 0
            ' Each pass reads one input row of six slots, starting at iR * 6. It writes one sheet
            ' row, or two for a split row, at sheet row 2 + iR + sV, so sV may be advanced only
            ' after both rows of a split row are written.
            For iR = 0 To iRow
                ' Slot layout per row: 1 is the base, 2 is the height column, 3 is "/2" or the
                ' second height of a split row, 4 is the shape code or an area, and 5 is the area.
                ' Slots 1–3 are in millimetres. Slot 0 is read only for the first row.
                sNum = sArrayR(1 + iR * 6)
                ' The slots are read as text and nothing is converted yet. An empty slot is ""
                ' here and becomes 0 once Val is applied in the rounding blocks.
                sWidth = sArrayR(2 + iR * 6)
                sHeight = sArrayR(3 + iR * 6)
                sFunc = sArrayR(4 + iR * 6)
                sMenseki = sArrayR(5 + iR * 6)
                ' The row-number base is fixed from the first row only. Later split rows move the
                ' numbering on through sV instead.
                If iR = 0 Then
                    If (Left(sFunc, 1) = "/") Then
                        ' StartNo is set only on the first row and then reused. The first row number is
                        ' sArrayR(0) − 1, or sArrayR(0) − 2 when that row is a split row. Every
                        ' row is then numbered StartNo + iR + sV.
                        StartNo = sArrayR(0) - 2
                    Else
                        ' For example, sArrayR(0) = "5" with a plain first row gives StartNo "4",
                        ' so rows are numbered 4, 5, 6 and so on. If the first row is split,
                        ' StartNo is "3": its two sheet rows are 3 and 4, and the next row (iR =
                        ' 1, sV = 1) gets 3 + 1 + 1 = 5.
                        StartNo = sArrayR(0) - 1
                    End If
                End If

                ' Every length is handled the same way: millimetres / 1000 give metres, iRound 2
                ' rounds up (Ceiling), iRound 3 rounds down (Floor), and any other value keeps the
                ' number so only the Format pattern limits the digits. For example, slot 1 = 1234
                ' with iDecimal 2 gives 1.24 up, 1.23 down, or 1.234 shown as "1.23". Ab keeps the
                ' thousands separator because it only goes into the formula text.
                If iDecimal = 0 Then
                    ' At no decimals, 1234 mm is 1.234 m. Rounded up it becomes 2 and rounded down
                    ' 1. With any other iRound it stays 1.234 until the "#,##0" pattern shows it
                    ' as "1".
                    If iRound = 2 Then
                        ' The 0.0000001 tolerance keeps a product that lands a hair above or below
                        ' a whole step from moving one step too far. An exact 1230 mm then stays
                        ' 1.23 whether it is rounded up or down.
                        sNum = Math.Ceiling(Val(sNum) / 1000 - 0.0000001)
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 + 0.0000001)
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    Ab = Format(Val(sNum), "#,##0").ToString
                ElseIf iDecimal = 1 Then
                    If iRound = 2 Then
                        ' One decimal is handled by scaling by 10 before rounding and dividing
                        ' back. For 1201 mm, 12.01 rounds up to 13 and gives 1.3, or rounds down
                        ' to 12 and gives 1.2.
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 10 - 0.0000001) / 10
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 10 + 0.0000001) / 10
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    Ab = Format(Val(sNum), "#,##0.0").ToString
                ElseIf iDecimal = 2 Then
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 100 - 0.0000001) / 100
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 100 + 0.0000001) / 100
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    Ab = Format(Val(sNum), "#,##0.00").ToString
                ElseIf iDecimal = 3 Then
                    If iRound = 2 Then
                        ' Scaling by 1000 exactly undoes the division by 1000. For
                        ' whole-millimetre slots, Ceiling and Floor therefore leave the value
                        ' unchanged, and all three modes give the same metres: 6789 mm becomes
                        ' 6.789.
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    Ab = Format(Val(sNum), "#,##0.000").ToString
                ElseIf iDecimal = 4 Then
                    If iRound = 2 Then
                        ' From iDecimal 3 upward, lengths are always scaled by 1000 and shown with
                        ' three decimals. Only the area, further down, uses four to six decimals.
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    Ab = Format(Val(sNum), "#,##0.000").ToString
                ElseIf iDecimal = 5 Then
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    Ab = Format(Val(sNum), "#,##0.000").ToString
                ElseIf iDecimal = 6 Then
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    Ab = Format(Val(sNum), "#,##0.000").ToString
                Else
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    Ab = Format(Val(sNum), "#,##0.000").ToString
                End If

                ' sNum now holds the rounded metre value from the block above, so the raw
                ' millimetre slot is read again. Rounding the rounded value would divide by 1000 a
                ' second time.
                sNum = sArrayR(1 + iR * 6)
                ' This second pass repeats the same rounding, so sLeft and Ab always carry the
                ' same digits and differ only in the separator.
                If iDecimal = 0 Then
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 - 0.0000001)
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 + 0.0000001)
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    ' sLeft is the same base written without a thousands separator because it is
                    ' read back with Val to compute the area. Val stops at the first comma, so
                    ' "1,234.50" would read as 1.
                    sLeft = Format(Val(sNum), "###0").ToString
                ElseIf iDecimal = 1 Then
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 10 - 0.0000001) / 10
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 10 + 0.0000001) / 10
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    sLeft = Format(Val(sNum), "###0.0").ToString
                ElseIf iDecimal = 2 Then
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 100 - 0.0000001) / 100
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 100 + 0.0000001) / 100
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    sLeft = Format(Val(sNum), "###0.00").ToString
                ElseIf iDecimal = 3 Then
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    sLeft = Format(Val(sNum), "###0.000").ToString
                ElseIf iDecimal = 4 Then
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    sLeft = Format(Val(sNum), "###0.000").ToString
                ElseIf iDecimal = 5 Then
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    sLeft = Format(Val(sNum), "###0.000").ToString
                ElseIf iDecimal = 6 Then
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    sLeft = Format(Val(sNum), "###0.000").ToString
                Else
                    If iRound = 2 Then
                        sNum = Math.Ceiling(Val(sNum) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sNum = Math.Floor(Val(sNum) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sNum = Val(sNum) / 1000
                    End If
                    sLeft = Format(Val(sNum), "###0.000").ToString
                End If

                ' Slot 2, the width, goes through the same rounding as the base, so a triangle or
                ' rectangle is computed from two lengths rounded the same way. sLeft2 gets the
                ' separators for display.
                If iDecimal = 0 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 - 0.0000001)
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 + 0.0000001)
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft2 = Format(Val(sWidth), "#,##0").ToString
                ElseIf iDecimal = 1 Then
                    If iRound = 2 Then
                        ' For example, 6789 mm at one decimal is 67.89 after scaling. Rounded up
                        ' it gives 68, shown as 6.8; rounded down it gives 67, shown as 6.7.
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 10 - 0.0000001) / 10
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 10 + 0.0000001) / 10
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft2 = Format(Val(sWidth), "#,##0.0").ToString
                ElseIf iDecimal = 2 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 100 - 0.0000001) / 100
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 100 + 0.0000001) / 100
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft2 = Format(Val(sWidth), "#,##0.00").ToString
                ElseIf iDecimal = 3 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft2 = Format(Val(sWidth), "#,##0.000").ToString
                ElseIf iDecimal = 4 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft2 = Format(Val(sWidth), "#,##0.000").ToString
                ElseIf iDecimal = 5 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft2 = Format(Val(sWidth), "#,##0.000").ToString
                ElseIf iDecimal = 6 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft2 = Format(Val(sWidth), "#,##0.000").ToString
                Else
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft2 = Format(Val(sWidth), "#,##0.000").ToString
                End If

                ' The width slot is read again because sWidth was overwritten by the separated
                ' block above. sLeft2 (with separator) goes into the formula text, and sLeft3
                ' (without) goes into the arithmetic.
                sWidth = sArrayR(2 + iR * 6)
                If iDecimal = 0 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 - 0.0000001)
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 + 0.0000001)
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    ' The "###0" pattern never inserts a comma, so Val reads the whole width back
                    ' when the area is computed, even for lengths of a thousand metres or more.
                    sLeft3 = Format(Val(sWidth), "###0").ToString
                ElseIf iDecimal = 1 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 10 - 0.0000001) / 10
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 10 + 0.0000001) / 10
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft3 = Format(Val(sWidth), "###0.0").ToString
                ElseIf iDecimal = 2 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 100 - 0.0000001) / 100
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 100 + 0.0000001) / 100
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft3 = Format(Val(sWidth), "###0.00").ToString
                ElseIf iDecimal = 3 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft3 = Format(Val(sWidth), "###0.000").ToString
                ElseIf iDecimal = 4 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft3 = Format(Val(sWidth), "###0.000").ToString
                ElseIf iDecimal = 5 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft3 = Format(Val(sWidth), "###0.000").ToString
                ElseIf iDecimal = 6 Then
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft3 = Format(Val(sWidth), "###0.000").ToString
                Else
                    If iRound = 2 Then
                        sWidth = Math.Ceiling(Val(sWidth) / 1000 * 1000 - 0.0000001) / 1000
                    ElseIf iRound = 3 Then
                        sWidth = Math.Floor(Val(sWidth) / 1000 * 1000 + 0.0000001) / 1000
                    Else
                        sWidth = Val(sWidth) / 1000
                    End If
                    sLeft3 = Format(Val(sWidth), "###0.000").ToString
                End If

                ' A height of "/2" marks a triangle row. It has no second height to convert, so
                ' the text is left as "/2" for the test further down.
                If Not sHeight = "/2" Then
                    ' The second height, slot 3, is rounded like the base and the width. On a
                    ' split row it is the height of the second triangle. On a rectangle row it
                    ' converts to zero, and that zero is what selects the rectangle branch below.
                    If iDecimal = 0 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 - 0.0000001)
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 + 0.0000001)
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        ' sHeightText uses the separator patterns because it only goes into the
                        ' second triangle's formula text.
                        sHeightText = Format(Val(sHeight), "#,##0").ToString
                    ElseIf iDecimal = 1 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 10 - 0.0000001) / 10
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 10 + 0.0000001) / 10
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightText = Format(Val(sHeight), "#,##0.0").ToString
                    ElseIf iDecimal = 2 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 100 - 0.0000001) / 100
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 100 + 0.0000001) / 100
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightText = Format(Val(sHeight), "#,##0.00").ToString
                    ElseIf iDecimal = 3 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightText = Format(Val(sHeight), "#,##0.000").ToString
                    ElseIf iDecimal = 4 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightText = Format(Val(sHeight), "#,##0.000").ToString
                    ElseIf iDecimal = 5 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightText = Format(Val(sHeight), "#,##0.000").ToString
                    ElseIf iDecimal = 6 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightText = Format(Val(sHeight), "#,##0.000").ToString
                    Else
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightText = Format(Val(sHeight), "#,##0.000").ToString
                    End If

                End If

                ' The height slot is read again for the same reason. sHeightText is for display
                ' and sHeightCalc is for arithmetic. Both are used only by split rows and keep
                ' their earlier values on rows whose height is "/2".
                sHeight = sArrayR(3 + iR * 6)
                ' After this block, sHeight is either the converted height or still "/2", and the
                ' branch tests below read it. An empty slot 3 converts to zero here.
                If Not sHeight = "/2" Then
                    If iDecimal = 0 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 - 0.0000001)
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 + 0.0000001)
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        ' sHeightCalc has no separator, so Val reads it in full when the second
                        ' triangle's area is multiplied out.
                        sHeightCalc = Format(Val(sHeight), "###0").ToString
                    ElseIf iDecimal = 1 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 10 - 0.0000001) / 10
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 10 + 0.0000001) / 10
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightCalc = Format(Val(sHeight), "###0.0").ToString
                    ElseIf iDecimal = 2 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 100 - 0.0000001) / 100
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 100 + 0.0000001) / 100
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightCalc = Format(Val(sHeight), "###0.00").ToString
                    ElseIf iDecimal = 3 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightCalc = Format(Val(sHeight), "###0.000").ToString
                    ElseIf iDecimal = 4 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightCalc = Format(Val(sHeight), "###0.000").ToString
                    ElseIf iDecimal = 5 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightCalc = Format(Val(sHeight), "###0.000").ToString
                    ElseIf iDecimal = 6 Then
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightCalc = Format(Val(sHeight), "###0.000").ToString
                    Else
                        If iRound = 2 Then
                            sHeight = Math.Ceiling(Val(sHeight) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sHeight = Math.Floor(Val(sHeight) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            sHeight = Val(sHeight) / 1000
                        End If
                        sHeightCalc = Format(Val(sHeight), "###0.000").ToString
                    End If

                End If

                ' Triangle row: area = base × width / 2. A code of "-1" in slot 4 makes the area
                ' negative, so it is deducted. The formula text shows the same sign.
                If (sHeight = "/2") Then
                    ' A triangle row writes one sheet row: its number, the two lengths as given,
                    ' the formula text and the rounded area.
                    .Cells(2 + iR + sV + RowS, 1 + FeetStart).value = CDbl(StartNo) + iR + sV

                    If Not sArrayR(1 + iR * 6) = "" Then
                        ' Columns 2 and 3 receive the unrounded metre values straight from the
                        ' slots. Only the formula text and the area use the rounded ones. An empty
                        ' slot leaves the cell blank, since CDbl cannot convert an empty string.
                        .Cells(2 + iR + sV + RowS, 2 + FeetStart).value = CDbl(sArrayR(1 + iR * 6)) / 1000
                    End If

                    If Not sArrayR(2 + iR * 6) = "" Then
                        .Cells(2 + iR + sV + RowS, 3 + FeetStart).value = CDbl(sArrayR(2 + iR * 6)) / 1000
                    End If

                    '三角形の場合
                    If (sFunc = "-1") Then
                        ' The formula reads base × width / 2 from Ab and sLeft2, for example
                        ' "12.34 × 6.78 / 2 × -1 ＝". The ＝ is a full-width character, and the area
                        ' itself goes into column 5.
                        .Cells(2 + iR + sV + RowS, 4 + FeetStart).value = Ab & " × " & sLeft2 & " / 2 × -1 ＝"
                        ' The area uses the rounded lengths, so the displayed formula and the
                        ' displayed area agree. For example, 12345 mm and 6789 mm rounded down at
                        ' 2 decimals give 12.34 × 6.78 / 2 = 41.8326, which is written as 41.83.
                        sMenseki1 = Val(sLeft) * Val(sLeft3) / 2 * -1
                    Else
                        .Cells(2 + iR + sV + RowS, 4 + FeetStart).value = Ab & " × " & sLeft2 & " / 2 ＝"
                        ' Any slot-4 value other than exactly "-1", an empty slot included, counts
                        ' as positive here.
                        sMenseki1 = Val(sLeft) * Val(sLeft3) / 2
                    End If

                    ' The area is rounded by the same iDecimal and iRound rules as the lengths,
                    ' but it keeps up to six decimals. Any iDecimal above 6 uses six.
                    If iDecimal = 0 Then
                        If iRound = 2 Then
                            ' Rounded up at no decimals, an area of 41.8326 becomes 42; rounded
                            ' down it becomes 41.
                            sFunc = Math.Ceiling((sMenseki1) - 0.0000001)
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) + 0.0000001)
                        Else
                            ' With any other iRound, the unrounded product goes through ToString
                            ' and Val, and the Format pattern on the next line does the final
                            ' rounding to the shown digits.
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0").ToString
                    ElseIf iDecimal = 1 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) * 10 - 0.0000001) / 10
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 10 + 0.0000001) / 10
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.0").ToString
                    ElseIf iDecimal = 2 Then
                        If iRound = 2 Then
                            ' At two decimals, rounding up takes 41.8326 × 100 = 4183.26, minus
                            ' the tolerance, to a ceiling of 4184, giving 41.84. Rounding down
                            ' gives 41.83.
                            sFunc = Math.Ceiling((sMenseki1) * 100 - 0.0000001) / 100
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 100 + 0.0000001) / 100
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.00").ToString
                    ElseIf iDecimal = 3 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 1000 + 0.0000001) / 1000
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000").ToString
                    ElseIf iDecimal = 4 Then
                        If iRound = 2 Then
                            ' From four decimals on, the tolerance grows with the scale. It stays
                            ' 1e-10 m² in area terms: 0.000001 / 10000, 0.00001 / 100000 and
                            ' 0.0001 / 1000000 all equal 1e-10. Below four decimals it is
                            ' 0.0000001 of one step.
                            sFunc = Math.Ceiling((sMenseki1) * 10000 - 0.000001) / 10000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 10000 + 0.000001) / 10000
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.0000").ToString
                    ElseIf iDecimal = 5 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) * 100000 - 0.00001) / 100000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 100000 + 0.00001) / 100000
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.00000").ToString
                    ElseIf iDecimal = 6 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) * 1000000 - 0.0001) / 1000000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 1000000 + 0.0001) / 1000000
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        ' At six decimals the pattern pads with zeros, so 83.6652 is shown as
                        ' "83.665200".
                        sFunc = Format(Val(sFunc), "#,##0.000000").ToString
                    Else
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) * 1000000 - 0.0001) / 1000000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 1000000 + 0.0001) / 1000000
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000000").ToString
                    End If
                    ' The area is written as formatted text with thousands separators.
                    .Cells(2 + iR + sV + RowS, 5 + FeetStart).value = sFunc


                ElseIf (Not sNum = 0 And Not sWidth = 0 And sHeight = 0) Then
                    ' A rectangle row has a converted base and width that are both nonzero and a
                    ' converted height of 0. And evaluates all three comparisons, each converting
                    ' text to a number. A height that rounds down to 0, such as 300 mm floored at
                    ' no decimals, also lands here, while a base that rounds to 0 keeps the row
                    ' out.
                    .Cells(2 + iR + sV + RowS, 1 + FeetStart).value = CDbl(StartNo) + iR + sV

                    If Not sArrayR(1 + iR * 6) = "" Then
                        .Cells(2 + iR + sV + RowS, 2 + FeetStart).value = CDbl(sArrayR(1 + iR * 6)) / 1000
                    End If

                    If Not sArrayR(2 + iR * 6) = "" Then
                        .Cells(2 + iR + sV + RowS, 3 + FeetStart).value = CDbl(sArrayR(2 + iR * 6)) / 1000
                    End If

                    '二角形の場合
                    If (sFunc = "-1") Then
                        ' The rectangle formula has no "/ 2": it is base × width, with "× -1" only
                        ' when slot 4 is exactly "-1".
                        .Cells(2 + iR + sV + RowS, 4 + FeetStart).value = Ab & " × " & sLeft2 & " × -1 ＝"
                        sMenseki1 = Val(sLeft) * Val(sLeft3) * -1
                    Else
                        .Cells(2 + iR + sV + RowS, 4 + FeetStart).value = Ab & " × " & sLeft2 & " ＝"
                        ' For example, 12.34 × 6.78 = 83.6652 before rounding.
                        sMenseki1 = Val(sLeft) * Val(sLeft3)
                    End If

                    If iDecimal = 0 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) - 0.0000001)
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) + 0.0000001)
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0").ToString
                    ElseIf iDecimal = 1 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) * 10 - 0.0000001) / 10
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 10 + 0.0000001) / 10
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.0").ToString
                    ElseIf iDecimal = 2 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) * 100 - 0.0000001) / 100
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 100 + 0.0000001) / 100
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.00").ToString
                    ElseIf iDecimal = 3 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 1000 + 0.0000001) / 1000
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000").ToString
                    ElseIf iDecimal = 4 Then
                        If iRound = 2 Then
                            ' At four decimals, 83.6652 × 10000 comes out at 836652, give or take
                            ' a floating-point hair. The 0.000001 tolerance keeps both ceiling and
                            ' floor at 836652, so the area stays 83.6652.
                            sFunc = Math.Ceiling((sMenseki1) * 10000 - 0.000001) / 10000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 10000 + 0.000001) / 10000
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.0000").ToString
                    ElseIf iDecimal = 5 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) * 100000 - 0.00001) / 100000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 100000 + 0.00001) / 100000
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.00000").ToString
                    ElseIf iDecimal = 6 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) * 1000000 - 0.0001) / 1000000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 1000000 + 0.0001) / 1000000
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000000").ToString
                    Else
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki1) * 1000000 - 0.0001) / 1000000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki1) * 1000000 + 0.0001) / 1000000
                        Else
                            sFunc = sMenseki1.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000000").ToString
                    End If
                    ' As with triangles, the formatted text goes into column 5 of the same sheet
                    ' row.
                    .Cells(2 + iR + sV + RowS, 5 + FeetStart).value = sFunc

                ElseIf (Left(sFunc, 1) = "/") Then
                    ' A "/" code reaches this branch only when both the triangle and the rectangle
                    ' tests fail. A split row then fills two consecutive sheet rows, 2 + iR + sV +
                    ' RowS and the row below it, numbered one apart.
                    .Cells(2 + iR + sV + RowS, 1 + FeetStart).value = CDbl(StartNo) + iR + sV
                    .Cells(2 + iR + 1 + sV + RowS, 1 + FeetStart).value = CDbl(StartNo) + iR + 1 + sV

                    If Not sArrayR(1 + iR * 6) = "" Then
                        ' The first sheet row shows the base and width (slots 1 and 2). The second
                        ' shows the same base with the second height (slot 3), so both triangles
                        ' share the base.
                        .Cells(2 + iR + sV + RowS, 2 + FeetStart).value = CDbl(sArrayR(1 + iR * 6)) / 1000
                    End If

                    If Not sArrayR(2 + iR * 6) = "" Then
                        .Cells(2 + iR + sV + RowS, 3 + FeetStart).value = CDbl(sArrayR(2 + iR * 6)) / 1000
                    End If

                    If Not sArrayR(1 + iR * 6) = "" Then
                        .Cells(2 + iR + 1 + sV + RowS, 2 + FeetStart).value = CDbl(sArrayR(1 + iR * 6)) / 1000
                    End If

                    If Not sArrayR(3 + iR * 6) = "" Then
                        .Cells(2 + iR + 1 + sV + RowS, 3 + FeetStart).value = CDbl(sArrayR(3 + iR * 6)) / 1000
                    End If


                    ' The first three characters give the sign of the first triangle: "/1A" is
                    ' positive, "/2A" is negative, and "/3A" shows "× -1 × -1" but stays positive.
                    ' Any other prefix writes no formula, and sMenseki2 keeps its value from an
                    ' earlier row.
                    If (Left(sFunc, 3) = "/1A") Then
                        ' For example, the code "/1A2B" makes the first triangle positive through
                        ' its first three characters and the second negative through its last two.
                        ' Only Left 3 and Right 2 are compared, so any characters between them
                        ' play no part.
                        .Cells(2 + iR + sV + RowS, 4 + FeetStart).value = Ab & " × " & sLeft2 & " / 2 ＝"
                        sMenseki2 = Val(sLeft) * Val(sLeft3) / 2
                    ElseIf (Left(sFunc, 3) = "/2A") Then
                        .Cells(2 + iR + sV + RowS, 4 + FeetStart).value = Ab & " × " & sLeft2 & " / 2 × -1 ＝"
                        sMenseki2 = Val(sLeft) * Val(sLeft3) / 2 * -1
                    ElseIf (Left(sFunc, 3) = "/3A") Then
                        .Cells(2 + iR + sV + RowS, 4 + FeetStart).value = Ab & " × " & sLeft2 & " / 2 × -1 × -1 ＝"
                        sMenseki2 = Val(sLeft) * Val(sLeft3) / 2
                    End If


                    ' The last two characters set the second triangle the same way: "1B" is
                    ' positive, "2B" is negative, and "3B" is a double negation.
                    If (Right(sFunc, 2) = "1B") Then
                        ' The second triangle's formula reads base × second height / 2, using Ab
                        ' and sHeightText for the text and sLeft and sHeightCalc for the area. If
                        ' the suffix matches none of the three, its formula cell is not written
                        ' and sMenseki3 keeps an earlier value.
                        .Cells(2 + iR + 1 + sV + RowS, 4 + FeetStart).value = Ab & " × " & sHeightText & " / 2 ＝"
                        sMenseki3 = Val(sLeft) * Val(sHeightCalc) / 2
                    ElseIf (Right(sFunc, 2) = "2B") Then
                        .Cells(2 + iR + 1 + sV + RowS, 4 + FeetStart).value = Ab & " × " & sHeightText & " / 2 × -1 ＝"
                        sMenseki3 = Val(sLeft) * Val(sHeightCalc) / 2 * -1
                    ElseIf (Right(sFunc, 2) = "3B") Then
                        .Cells(2 + iR + 1 + sV + RowS, 4 + FeetStart).value = Ab & " × " & sHeightText & " / 2 × -1 × -1 ＝"
                        sMenseki3 = Val(sLeft) * Val(sHeightCalc) / 2
                    End If

                    ' sFunc is overwritten from here on. Both the prefix and suffix tests have
                    ' already read the code, so the variable is reused for the two formatted
                    ' areas, one after the other.
                    If iDecimal = 0 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki2) - 0.0000001)
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki2) + 0.0000001)
                        Else
                            sFunc = sMenseki2.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0").ToString
                    ElseIf iDecimal = 1 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki2) * 10 - 0.0000001) / 10
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki2) * 10 + 0.0000001) / 10
                        Else
                            sFunc = sMenseki2.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.0").ToString
                    ElseIf iDecimal = 2 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki2) * 100 - 0.0000001) / 100
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki2) * 100 + 0.0000001) / 100
                        Else
                            sFunc = sMenseki2.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.00").ToString
                    ElseIf iDecimal = 3 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki2) * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki2) * 1000 + 0.0000001) / 1000
                        Else
                            sFunc = sMenseki2.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000").ToString
                    ElseIf iDecimal = 4 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki2) * 10000 - 0.000001) / 10000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki2) * 10000 + 0.000001) / 10000
                        Else
                            sFunc = sMenseki2.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.0000").ToString
                    ElseIf iDecimal = 5 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki2) * 100000 - 0.00001) / 100000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki2) * 100000 + 0.00001) / 100000
                        Else
                            sFunc = sMenseki2.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.00000").ToString
                    ElseIf iDecimal = 6 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki2) * 1000000 - 0.0001) / 1000000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki2) * 1000000 + 0.0001) / 1000000
                        Else
                            sFunc = sMenseki2.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000000").ToString
                    Else
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki2) * 1000000 - 0.0001) / 1000000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki2) * 1000000 + 0.0001) / 1000000
                        Else
                            sFunc = sMenseki2.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000000").ToString
                    End If
                    ' The first triangle's area is written before sFunc is reused for the second,
                    ' so each of the two sheet rows gets its own area.
                    .Cells(2 + iR + sV + RowS, 5 + FeetStart).value = sFunc

                    ' The second triangle's area goes through the same rounding and formatting,
                    ' with the same tolerances.
                    If iDecimal = 0 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki3) - 0.0000001)
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki3) + 0.0000001)
                        Else
                            sFunc = sMenseki3.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0").ToString
                    ElseIf iDecimal = 1 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki3) * 10 - 0.0000001) / 10
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki3) * 10 + 0.0000001) / 10
                        Else
                            sFunc = sMenseki3.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.0").ToString
                    ElseIf iDecimal = 2 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki3) * 100 - 0.0000001) / 100
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki3) * 100 + 0.0000001) / 100
                        Else
                            sFunc = sMenseki3.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.00").ToString
                    ElseIf iDecimal = 3 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki3) * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki3) * 1000 + 0.0000001) / 1000
                        Else
                            sFunc = sMenseki3.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000").ToString
                    ElseIf iDecimal = 4 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki3) * 10000 - 0.000001) / 10000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki3) * 10000 + 0.000001) / 10000
                        Else
                            sFunc = sMenseki3.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.0000").ToString
                    ElseIf iDecimal = 5 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki3) * 100000 - 0.00001) / 100000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki3) * 100000 + 0.00001) / 100000
                        Else
                            sFunc = sMenseki3.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.00000").ToString
                    ElseIf iDecimal = 6 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki3) * 1000000 - 0.0001) / 1000000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki3) * 1000000 + 0.0001) / 1000000
                        Else
                            sFunc = sMenseki3.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000000").ToString
                    Else
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sMenseki3) * 1000000 - 0.0001) / 1000000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sMenseki3) * 1000000 + 0.0001) / 1000000
                        Else
                            sFunc = sMenseki3.ToString
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000000").ToString
                    End If
                    ' The second area lands one sheet row below the first, next to the second
                    ' triangle's formula.
                    .Cells(2 + iR + 1 + sV + RowS, 5 + FeetStart).value = sFunc

                    ' sV counts the split rows written so far. Each one shifts every later sheet
                    ' row and row number down by one.
                    sV = sV + 1
                Else
                    ' Any other row takes slot 4 itself as the area, without the /1000 scaling. It
                    ' writes only the number and that area and blanks the base, height and formula
                    ' cells.
                    If iDecimal = 0 Then
                        ' Here slot 4 is taken as an area already in square metres. When rounding
                        ' up or down, the arithmetic converts the text to a Double implicitly and
                        ' throws for text that is not a number. With any other iRound, the text is
                        ' read only by Val below, which gives 0 for such text.
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sFunc) - 0.0000001)
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sFunc) + 0.0000001)
                        End If
                        ' With any other iRound, sFunc keeps the slot text and only the Format
                        ' pattern sets the digits, so "12.34" is shown as "12".
                        sFunc = Format(Val(sFunc), "#,##0").ToString
                    ElseIf iDecimal = 1 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sFunc) * 10 - 0.0000001) / 10
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sFunc) * 10 + 0.0000001) / 10
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.0").ToString
                    ElseIf iDecimal = 2 Then
                        If iRound = 2 Then
                            ' At two decimals, "12.345" scales to 1234.5. Rounded up, that gives
                            ' 1235 and so 12.35; rounded down, 1234 and 12.34.
                            sFunc = Math.Ceiling((sFunc) * 100 - 0.0000001) / 100
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sFunc) * 100 + 0.0000001) / 100
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.00").ToString
                    ElseIf iDecimal = 3 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sFunc) * 1000 - 0.0000001) / 1000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sFunc) * 1000 + 0.0000001) / 1000
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000").ToString
                    ElseIf iDecimal = 4 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sFunc) * 10000 - 0.000001) / 10000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sFunc) * 10000 + 0.000001) / 10000
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.0000").ToString
                    ElseIf iDecimal = 5 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sFunc) * 100000 - 0.00001) / 100000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sFunc) * 100000 + 0.00001) / 100000
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.00000").ToString
                    ElseIf iDecimal = 6 Then
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sFunc) * 1000000 - 0.0001) / 1000000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sFunc) * 1000000 + 0.0001) / 1000000
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000000").ToString
                    Else
                        If iRound = 2 Then
                            sFunc = Math.Ceiling((sFunc) * 1000000 - 0.0001) / 1000000
                        ElseIf iRound = 3 Then
                            sFunc = Math.Floor((sFunc) * 1000000 + 0.0001) / 1000000
                        End If
                        sFunc = Format(Val(sFunc), "#,##0.000000").ToString
                    End If
                    ' The row number is set here as well, so the fallback rows keep the same
                    ' numbering as the shaped rows.
                    .Cells(2 + iR + sV + RowS, 1 + FeetStart).value = CDbl(StartNo) + iR + sV
                    ' The base, height and formula cells receive empty strings, so this row shows
                    ' only its number and its area.
                    .Cells(2 + iR + sV + RowS, 2 + FeetStart).value = ""
                    .Cells(2 + iR + sV + RowS, 3 + FeetStart).value = ""
                    .Cells(2 + iR + sV + RowS, 4 + FeetStart).value = ""
                    ' The area is written as formatted text, in the same column as the computed
                    ' areas of the shaped rows.
                    .Cells(2 + iR + sV + RowS, 5 + FeetStart).value = sFunc
                End If
            Next iR

            ' The total row sits directly under the last data row, as long as every row whose code
            ' starts with "/" went through the split branch.
            .Cells(LastRowOfs + 1 + 1 + 1 + RowS, 1 + FeetStart).value = "合計"
            ' The total cell takes slot 5 of the last row read. The areas written above are not
            ' added up here.
            .Cells(LastRowOfs + 1 + 1 + 1 + RowS, 5 + FeetStart).value = sMenseki

            ' The message appears once the cells are written, before the save dialog.
            MessageBox.Show("書き出しが完了しました。", "完了通知")
        End With
        ' The range, sheet and sheets references are released once writing is done. The workbook
        ' is still needed for SaveAs, so it is released only after closing.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkRange)
        ' ReleaseComObject drops only this method's reference. The sheet stays in the workbook and
        ' is saved with it below.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkSheet1)
        ' The Sheets collection is released after the sheet obtained from it.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkSheets)
        ' From here on, any error jumps to CloseExcel, so the workbook is still closed and Excel still
        ' quit.
        On Error GoTo CloseExcel


        ' On OK the workbook is saved to the chosen path. A cancelled dialog is shown once more,
        ' and the message tells that nothing was saved only when that one is cancelled too.
        If Form1.SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            ' SaveAs receives only the chosen file name. The later Close(False) does not undo a
            ' save that has already been written.
            xlWorkBook.SaveAs(Form1.SaveFileDialog1.FileName)
        ElseIf Form1.SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            ' The second dialog opens only after the first one is cancelled. It uses the same
            ' dialog object, so FileName is whatever the user picks this time.
            xlWorkBook.SaveAs(Form1.SaveFileDialog1.FileName)

        Else
            ' After this message, control falls through into CloseExcel, which closes the workbook
            ' without saving and discards what was built.
            MessageBox.Show("データは保存されませんでした。", "注意")
        End If

' The label is reached both by falling through after the dialog and by a jump from any error
' raised after On Error, so the cleanup below runs on both paths.
CloseExcel:
        ' False closes without saving again and without asking, so nothing blocks the Quit below.
        xlWorkBook.Close(False)
        ' The workbook is released only after Close, because Close is the last call made on it.
        ' The Workbooks collection follows, as nothing else uses it.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkBook)
        ' Once Workbooks is released, this method holds only xlA.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkBooks)
        ' Quit comes before the last release so that the Excel process can exit once no references
        ' remain.
        xlA.Quit()
        ' Releasing xlA last leaves this method holding no reference into Excel, so the quit
        ' instance can end.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(xlA)


    End Sub


End Class
End Namespace
