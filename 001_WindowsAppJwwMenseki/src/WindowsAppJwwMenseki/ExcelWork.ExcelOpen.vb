Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Namespace WindowsAppJwwMenseki
Partial Public Class ExcelWork
    ''' <summary>
    ''' Writes the area table for the sArrayR records into sheet SheetName of the workbook at sPath,
    ''' starting at the cell named by TopCellName, then saves and closes the workbook. The layout
    ''' and rounding logic appear twice, once for an existing sheet and once for a newly added one,
    ''' so any change to one must be made to the other as well.
    ''' </summary>
    Public Sub ExcelOpen()
        ' The application, the Workbooks collection, the workbook, the Sheets collection and the
        ' cell range are each kept in a named variable. That lets every exit path pass them one by
        ' one to Marshal.ReleaseComObject, innermost object first, before the Excel instance is
        ' quit.
        Dim xlsApp As Excel.Application = Nothing
        ' Workbooks is held in its own variable rather than reached through xlsApp.Workbooks.Open
        ' in one expression. That gives the collection object its own reference, which each exit
        ' path releases right after the workbook.
        Dim xlsBooks As Excel.Workbooks = Nothing
        ' xlsBook is the only workbook this method opens. Every cell write, the Save and the final
        ' Close(False) go through it, so the file at sPath is the only file the method can change.
        Dim xlsBook As Excel.Workbook = Nothing
        ' xlsSheets has two roles. The For Each below searches it for SheetName, and when no sheet
        ' matches, Add is called on it to create the target sheet.
        Dim xlsSheets As Excel.Sheets = Nothing
        ' xlsSheet is left without a value and is set only on the new-sheet path. The release code
        ' at the end therefore uses Flg to decide whether this variable is passed to
        ' ReleaseComObject.
        Dim xlsSheet As Excel.Worksheet
        ' xlsCell ends up as the Cells range of whichever sheet is written, existing or new. Both
        ' end-of-method release paths release it, so each relies on one of the two writing blocks
        ' having assigned it.
        Dim xlsCell As Excel.Range = Nothing
        '-------------
        Dim i, n As Integer
        ' idA is the 1-based column and idX the row of the start cell, both parsed from
        ' TopCellName below.
        Dim idA As Integer
        Dim idX As Integer
        ' Several of these Strings hold numbers that VB converts implicitly in arithmetic and
        ' comparisons.
        Dim StartNo, left1, left2, left21, right1, right2, right21, right3 As String
        ' aquery, bquery, cquery, dquery and equery are loaded for each record from entries 3, 4,
        ' 5, 1 and 2. dquery, equery and aquery are then overwritten in place with rounded metres
        ' stored as text, so what they hold depends on how far the loop has got through the
        ' conversion steps.
        Dim aquery, bquery, cquery, dquery, equery As String
        ' dArea holds the signed area of a single triangle or rectangle row, and dAreaA and dAreaB
        ' hold the two triangles of a paired record. They are declared once for the whole method,
        ' so each keeps its value into later records until it is assigned again.
        Dim dArea, dAreaA, dAreaB As Double
        ' Flg only ever holds 0 or 3 here. It is set to 3 right after the matching sheet has been
        ' written, just before that workbook is saved, so by the time the release code reads it, 3
        ' also means the workbook was saved on the existing-sheet path.
        Dim Flg As Integer = 0

        ' A new Excel instance is started for each call. On the path that reaches the end of the
        ' method it is quit after the workbook is closed.
        xlsApp = New Excel.Application()
        ' DisplayAlerts set to True keeps Excel's own confirmation prompts and warnings active for
        ' this instance, instead of letting Excel choose the default answer silently.
        xlsApp.DisplayAlerts = True        '保存時のアラートの表示
        ' The collection is used only to open the workbook. Each exit path releases it right after
        ' the workbook reference.
        xlsBooks = xlsApp.Workbooks
        ' The workbook must already exist. It is opened from sPath, and the table is saved back to
        ' the same file.
        xlsBook = xlsBooks.Open(sPath)

        ' The Sheets collection is taken before the start cell is checked, so the early exit below
        ' has to release it as well, and it does so first.
        xlsSheets = xlsBook.Sheets
        '=============
        '①シートに書き込み

        Dim az As String = "abcdefghijklmnopqrstuvwxyz"
        'EXCELシート１行目
        Dim TopCellNameExcel As String = TopCellName
        ' An empty start cell leaves the method before anything is written to the workbook, which
        ' is closed unsaved and Excel quit, as at the end.
        If TopCellNameExcel = "" Then
            ' In VB a String that is Nothing also compares equal to "", so an unset TopCellName
            ' takes this exit as well. No sheet or cell range has been taken yet, so only the
            ' sheet collection, the workbook, the Workbooks collection and the application are
            ' released.
            Marshal.ReleaseComObject(xlsSheets)
            ' Nothing has been written by this point, so closing without saving leaves the file at
            ' sPath exactly as it was opened.
            xlsBook.Close(False)
            Marshal.ReleaseComObject(xlsBook)
            Marshal.ReleaseComObject(xlsBooks)
            ' Excel is told to quit before its last reference is released, the same order used at
            ' the end of the method.
            xlsApp.Quit()
            Marshal.ReleaseComObject(xlsApp)
            ' The method returns without the completion message, so an empty start cell gives the
            ' user no notice and creates no sheet.
            Exit Sub
        End If
        ' The start cell name must be one or two column letters followed by the row number. A
        ' letter as the second character selects the two-letter branch. Letters are matched
        ' without regard to case, so "b3" and "B3" are read the same.
        Dim CheckTopCellName = Left(TopCellNameExcel, 2)
        ' CheckSecondChar is the second character of the name, or the only character when the name
        ' is one character long, because Left returns the whole string when it is shorter than the
        ' count. "C12" gives "1" and the single-letter branch, and "AC12" gives "C" and the
        ' two-letter branch.
        Dim CheckSecondChar = Right(CheckTopCellName, 1)
        ' TopCellNameLen is typed as String yet holds the numeric length from Len. The
        ' subtractions inside the Right calls below convert it back to a number, so for "AC12" the
        ' length "4" minus 2 gives 2 and Right returns "12".
        Dim TopCellNameLen As String

        ' The one-character String is converted to its first Char for Char.IsLetter. A digit or
        ' any other non-letter in second place selects the single-letter branch, so only the first
        ' character is read as a column letter. The two conditions are exact opposites, so exactly
        ' one branch runs.
        If Char.IsLetter(CheckSecondChar) = False Then
            ' For "C12" the length is 3, so the Right call below takes the last two characters,
            ' "12", as the row.
            TopCellNameLen = Len(TopCellNameExcel)
            ' left1 holds the column letter here. Inside the record loops the same variable is
            ' reused for the formatted base length, so this value is not needed after idA has been
            ' computed.
            left1 = Left(CheckTopCellName, 1)
            ' InStr gives the 1-based alphabet position, which equals the Excel column index for a
            ' single letter. "B3" gives idA 2 and idX 3.
            idA = InStr(1, az, left1, vbTextCompare)
            ' Everything after the letter is the row. It is converted to Integer, so it must be
            ' digits only.
            idX = Right(TopCellNameExcel, TopCellNameLen - 1)
        ElseIf Char.IsLetter(CheckSecondChar) = True Then
            TopCellNameLen = Len(TopCellNameExcel)
            ' For a two-letter column, left1 is the first letter and left2 the second. Both are
            ' cut from the two-character prefix, not from the full name, so the row digits never
            ' reach the letter lookup.
            left1 = Left(CheckTopCellName, 1)
            left2 = Right(CheckTopCellName, 1)
            ' left21 is a String, so the position from InStr is stored as text, and the
            ' multiplication below relies on VB's implicit conversion before storing the product
            ' back as text. The same variable later holds the separator-free base length in the
            ' record loops.
            left21 = InStr(1, az, left1, vbTextCompare)
            ' Two letters give first × 26 + second, the usual Excel column number: "AB12" gives 1
            ' × 26 + 2 = 28 and row 12. Only one- and two-letter columns are read.
            left21 = left21 * 26
            ' n runs from 1 for A to 26 for Z, so no zero-based correction is needed. "AA" gives 1
            ' × 26 + 1 = 27, the column right after Z.
            n = InStr(1, az, left2, vbTextCompare)
            ' With an Integer on one side, VB's + converts the text in left21 to a number and adds
            ' instead of joining strings. "52" plus 3 gives 55 for column "BC".
            idA = left21 + n
            ' Everything after the two letters is the row and must be digits only.
            idX = Right(TopCellNameExcel, TopCellNameLen - 2)
        End If


        ' PairCnt counts records whose entry 4 starts with "/". Each of those is written on two
        ' sheet rows, so the frame needs one extra row per such record. PairCnt is a String, but
        ' VB's implicit conversion makes PairCnt + 1 a numeric add.
        Dim PairCnt As String = 0
        ' j serves only the counting loop. That loop must finish before any formatting, because
        ' y1, which sizes every formatted range, depends on its result.
        Dim j As Integer
        ' This loop must use the same bounds as the writing loop: records 0 to iRow inclusive, so
        ' iRow is the last index, not a count.
        For j = 0 To (iRow) '1(0)行目から
            ' Entry 4 of record j is at index 4 + j × 6, so record 2 reads sArrayR(16). Only the
            ' first character is checked, the same prefix test that sends a record to the paired
            ' branch in the writing loops.
            If Left(sArrayR(4 + (j * 6)), 1) = "/" Then
                PairCnt = PairCnt + 1
            End If
        Next
        ' If each record counted in PairCnt is written as a pair, the last data row is 2 + iRow +
        ' PairCnt + idX whether the last record is single or paired. A single last record has a
        ' shift equal to PairCnt, and a paired one has one less plus its own extra row.
        Dim y1 As Integer
        ' y1 is the offset of the last data row from the first one. With iRow = 4 (five records)
        ' and one paired record, y1 = 5, giving six data rows.
        y1 = (iRow + PairCnt)
        ' Flg stays 0 unless a matching sheet below sets it to 3. That value decides whether a new
        ' sheet is added and which objects are released at the end.
        ' Sheet names are unique within a workbook, so this body runs for at most one sheet and
        ' idA and idX are decremented at most once.
        For Each xlsSheetItem As Excel.Worksheet In xlsSheets
            ' When this matches, the table is written into the existing sheet without clearing it
            ' first. Values already inside the frame are overwritten, and any cell in the frame
            ' that this method does not write, such as an empty-entry base cell, keeps its earlier
            ' content.
            If xlsSheetItem.Name = SheetName Then
                ' xlsCell is the whole Cells range of the sheet, so Cells(row, col) below uses
                ' absolute sheet coordinates. On this path the worksheet itself is never stored in
                ' xlsSheet.
                xlsCell = CType(xlsSheets(SheetName), Excel.Worksheet).Cells
                'Range []内の指定は[行,列]
                '行と列の幅設定
                idA = idA - 1
                ' After the decrement, 1 + idA and 1 + idX name the start cell itself, so column
                ' offsets 1 to 5 and row offset 1 form the header row. With "B3" the header
                ' occupies B3:F3.
                idX = idX - 1
                ' Every range below is built from two corner cells. A single cell is named by
                ' passing the same cell twice, as in the header lines.
                With xlsCell
                    ' Columns(k) counts from column A. The widths apply to whole sheet columns, so
                    ' any other content in those columns is resized too.
                    .Range(.Cells.Columns(1 + idA), .Cells.Columns(1 + idA)).EntireColumn.ColumnWidth = 5 '幅5
                    .Range(.Cells.Columns(2 + idA), .Cells.Columns(2 + idA)).EntireColumn.ColumnWidth = 10 '幅10
                    .Range(.Cells.Columns(3 + idA), .Cells.Columns(3 + idA)).EntireColumn.ColumnWidth = 10 '幅10
                    ' The formula column is the widest because it holds text such as "12.3 × 4.5 /
                    ' 2 × -1 ＝", which grows with the number of decimals and with thousands
                    ' separators.
                    .Range(.Cells.Columns(4 + idA), .Cells.Columns(4 + idA)).EntireColumn.ColumnWidth = 30 '幅30
                    .Range(.Cells.Columns(5 + idA), .Cells.Columns(5 + idA)).EntireColumn.ColumnWidth = 12 '幅12
                    ' 罫線を引く
                    .Range(.Cells(1 + idX, 1 + idA), .Cells(1 + y1 + 1 + 1 + idX, 5 + idA)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    ' This range and the border, indent and shrink ranges around it span the
                    ' header row through the total row; y1 + 3 + idX is the total row. With "B3"
                    ' and y1 = 5 that is B3:F10.
                    .Range(.Cells(1 + idX, 1 + idA), .Cells(1 + y1 + 1 + 1 + idX, 5 + idA)).HorizontalAlignment = Excel.Constants.xlLeft

                    ' With left alignment already set, IndentLevel 1 moves every entry in the
                    ' block one indent step away from the left border of its cell.
                    .Range(.Cells(1 + idX, 1 + idA), .Cells(1 + y1 + 1 + 1 + idX, 5 + idA)).IndentLevel = 1

                    ' ShrinkToFit reduces the displayed size of an entry that is wider than its
                    ' column, so long formula text stays within the widths set above. The stored
                    ' value does not change.
                    .Range(.Cells(1 + idX, 1 + idA), .Cells(1 + y1 + 1 + 1 + idX, 5 + idA)).ShrinkToFit = True

                    ' The number column format covers only the data rows, from 2 + idX to y1 + 2 +
                    ' idX, and leaves out the header and the total row.
                    .Range(.Cells(2 + idX, 1 + idA), .Cells(y1 + 1 + 1 + idX, 1 + idA)).NumberFormatLocal = "0" '書式
                    ' iDecimal chooses the displayed decimals of the area column here. The same
                    ' value later chooses the rounding step of every length and area the loop
                    ' writes.
                    If Hairetsu.iDecimal = 0 Then
                        ' The area column format runs one row further than the number column, so
                        ' the total row also gets the chosen decimals. Values above 6 fall through
                        ' to six places.
                        .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0" '書式
                    ElseIf Hairetsu.iDecimal = 1 Then
                        .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.0" '書式
                    ElseIf Hairetsu.iDecimal = 2 Then
                        .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.00" '書式
                    ElseIf Hairetsu.iDecimal = 3 Then
                        .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.000" '書式
                    ElseIf Hairetsu.iDecimal = 4 Then
                        .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.0000" '書式
                    ElseIf Hairetsu.iDecimal = 5 Then
                        .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.00000" '書式
                    ElseIf Hairetsu.iDecimal = 6 Then
                        .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.000000" '書式
                    Else
                        ' The Else also catches a negative iDecimal, which is shown with six
                        ' places, the same as values above 6.
                        .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.000000" '書式
                    End If

                    ' Merge followed at once by UnMerge leaves the total row's first four cells
                    ' separate again. If several of them held values beforehand, Merge keeps only
                    ' the upper-left one.
                    .Range(.Cells(y1 + 1 + 1 + 1 + idX, 1 + idA), .Cells(y1 + 1 + 1 + 1 + idX, 4 + idA)).Merge() ' 結合
                    .Range(.Cells(y1 + 1 + 1 + 1 + idX, 1 + idA), .Cells(y1 + 1 + 1 + 1 + idX, 4 + idA)).UnMerge() ' 解除
                    ' The five header labels read number, base (m), height (m), formula (m) and
                    ' area (m²), in the same left-to-right order as the column widths above.
                    .Range(.Cells(1 + idX, 1 + idA), .Cells(1 + idX, 1 + idA)).Value = "番号"
                    .Range(.Cells(1 + idX, 2 + idA), .Cells(1 + idX, 2 + idA)).Value = "底辺(m)"
                    .Range(.Cells(1 + idX, 3 + idA), .Cells(1 + idX, 3 + idA)).Value = "高さ(m)"
                    .Range(.Cells(1 + idX, 4 + idA), .Cells(1 + idX, 4 + idA)).Value = "計算式(m)"
                    .Range(.Cells(1 + idX, 5 + idA), .Cells(1 + idX, 5 + idA)).Value = "面積(㎡)"
                    ' g1 counts the extra sheet rows used so far by paired records. Every row
                    ' index below adds it, so each later record moves down one row per earlier
                    ' pair.
                    Dim g1 As Integer = 0
                    ' If iRow is below 0 the loop body never runs, so no data rows are written.
                    For i = 0 To iRow
                        ' Each record takes six consecutive entries: 1 base, 2 height, 3 second
                        ' height or the marker "/2", 4 sign, pair code or area, and 5 the value
                        ' that goes to the total row if this is the last record.
                        dquery = sArrayR(1 + i * 6)
                        ' equery follows the same pattern as dquery: a display pass, a reload, and
                        ' an arithmetic pass that leaves the rounded height in equery.
                        equery = sArrayR(2 + i * 6)
                        ' aquery is converted only when it is not the triangle marker. After the
                        ' conversion steps it holds either "/2" or a rounded second height.
                        aquery = sArrayR(3 + i * 6)
                        ' bquery is never converted. It is compared as text against "-1", against
                        ' the "/" prefix and against the pair codes, and in the last branch it is
                        ' used as the area itself.
                        bquery = sArrayR(4 + i * 6)
                        ' cquery is overwritten on every pass, so only the last record's entry 5
                        ' survives the loop and reaches the total row.
                        cquery = sArrayR(5 + i * 6)
                        ' Only the first record sets StartNo. Every row number is StartNo plus i
                        ' plus the pair shift, so entry 0 of later records is never read.
                        If i = 0 Then
                            If Left(bquery, 1) = ("/") Then
                                ' The numbering start is set from the first record only. It
                                ' subtracts the number of rows that record occupies: two for a
                                ' pair, one otherwise. For example, sArrayR(0) = "3" on a pair
                                ' numbers its two rows 1 and 2.
                                StartNo = sArrayR(0) - 2
                            Else
                                ' In both cases the first record's last row is numbered one less
                                ' than entry 0. With sArrayR(0) = "5" and a single-row first
                                ' record, StartNo is 4, so records are numbered 4, 5, 6 and so on,
                                ' and each pair takes two consecutive numbers.
                                StartNo = sArrayR(0) - 1
                            End If
                        End If
                        ' Lengths are divided by 1000 to give the metres named in the headers,
                        ' then cut to the chosen decimals. iRound 2 rounds up and iRound 3 rounds
                        ' down. Any other value skips the cut, so only Format rounds the number
                        ' for display.
                        If Hairetsu.iDecimal = 0 Then
                            ' A worked case at 0 decimals for 1234 mm: round-up gives
                            ' Ceiling(1.234 − 0.0000001) = 2, and round-down gives
                            ' Floor(1.2340001) = 1. With no mode, dquery keeps 1.234, which Format
                            ' below shows as "1".
                            If Hairetsu.iRound = 2 Then
                                ' The 0.0000001 nudge stops floating-point noise from pushing a
                                ' value that sits on a step to the next step.
                                ' Ceiling(12.0000000001 - 0.0000001) stays at 12 instead of 13.
                                ' The nudge is applied after scaling, so in metres it is 1e-7 at 0
                                ' decimals, 1e-8 at 1, 1e-9 at 2 and 1e-10 at 3.
                                dquery = Math.Ceiling(Val(dquery) / 1000 - 0.0000001)
                            ElseIf Hairetsu.iRound = 3 Then
                                ' The added 0.0000001 works the other way for Floor. A quotient
                                ' that floating-point arithmetic leaves just under a whole step,
                                ' such as 2.9999999999, still floors to 3.
                                dquery = Math.Floor(Val(dquery) / 1000 + 0.0000001)
                            Else
                                ' With no rounding mode, dquery keeps the full quotient, for
                                ' example 1.2345 for 1234.5. Only the text copy made below is
                                ' shortened.
                                dquery = Val(dquery) / 1000
                            End If
                            ' left1 keeps the thousands separator and is used only in the formula
                            ' text shown in column 4. For example, 1234567 with 1 decimal and no
                            ' rounding mode shows as "1,234.6".
                            left1 = Format(Val(dquery), "#,##0").ToString
                        ElseIf Hairetsu.iDecimal = 1 Then
                            ' At one decimal the quotient is scaled by 10 before Ceiling or Floor
                            ' and scaled back after, so the step is 0.1 m. 1234 gives 12.34, which
                            ' rounds up to 13, that is 1.3, and down to 12, that is 1.2.
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 10 - 0.0000001) / 10
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 10 + 0.0000001) / 10
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            ' "#,##0.0" always shows one decimal, so a whole metre such as 2000 mm
                            ' appears as "2.0" in the formula text.
                            left1 = Format(Val(dquery), "#,##0.0").ToString
                        ElseIf Hairetsu.iDecimal = 2 Then
                            ' At two decimals the step is 0.01 m. 1234 gives 123.4, which rounds
                            ' up to 1.24 and down to 1.23.
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 100 - 0.0000001) / 100
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 100 + 0.0000001) / 100
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            left1 = Format(Val(dquery), "#,##0.00").ToString
                        ElseIf Hairetsu.iDecimal = 3 Then
                            If Hairetsu.iRound = 2 Then
                                ' From 3 decimals up, every branch steps at 0.001 and formats with
                                ' three places. Lengths therefore never carry more than three
                                ' decimals, even when the area column shows four to six.
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                ' At three decimals the step is 0.001 m, so only fractions of a
                                ' millimetre are cut. 1234.5 rounds down to 1.234 and up to 1.235,
                                ' and a whole millimetre value such as 1234 stays 1.234 either
                                ' way.
                                dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            ' "#,##0.000" shows 12345 mm as "12.345". Lengths of 1,000 m or more
                            ' get a separator, which is why left1 goes only into formula text and
                            ' is never passed to Val.
                            left1 = Format(Val(dquery), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 4 Then
                            ' At four decimals and above, the length step stays 0.001 m, the same
                            ' as at three. Only the area calculations further down switch to finer
                            ' steps.
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            left1 = Format(Val(dquery), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 5 Then
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            left1 = Format(Val(dquery), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 6 Then
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            left1 = Format(Val(dquery), "#,##0.000").ToString
                        Else
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            ' The Else handles iDecimal values above 6 or below 0 with the
                            ' three-decimal length rules. The areas in the same case use six
                            ' places.
                            left1 = Format(Val(dquery), "#,##0.000").ToString
                        End If
                        ' dquery was overwritten above with the rounded metres, so the raw entry
                        ' is loaded again. Without this, the second conversion would divide by
                        ' 1000 a second time and turn 1234 into 0.001234 instead of 1.234.
                        dquery = sArrayR(1 + i * 6)
                        ' The second pass repeats the rounding choice of the first, so left21
                        ' holds the same number as left1 without the separator. For 1234567 at 0
                        ' decimals with no mode, left1 is "1,235" and left21 is "1235".
                        If Hairetsu.iDecimal = 0 Then
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 - 0.0000001)
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 + 0.0000001)
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            ' left21 has no group separator because Val stops reading at the first
                            ' character it cannot use as part of a number, so Val("1,234.5") gives
                            ' 1. This separator-free copy is the one multiplied into the area. Val
                            ' also reads only "." as the decimal point, so it sees the number only
                            ' when Format writes "." as the decimal mark.
                            left21 = Format(Val(dquery), "###0").ToString
                        ElseIf Hairetsu.iDecimal = 1 Then
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 10 - 0.0000001) / 10
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 10 + 0.0000001) / 10
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            ' "###0.0" keeps one decimal and drops the separator, so 1234500 mm
                            ' gives "1234.5", which Val reads back in full.
                            left21 = Format(Val(dquery), "###0.0").ToString
                        ElseIf Hairetsu.iDecimal = 2 Then
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 100 - 0.0000001) / 100
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 100 + 0.0000001) / 100
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            ' At two decimals a 2500 mm base becomes "2.50", and Val reads it as
                            ' 2.5 for the area.
                            left21 = Format(Val(dquery), "###0.00").ToString
                        ElseIf Hairetsu.iDecimal = 3 Then
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            left21 = Format(Val(dquery), "###0.000").ToString
                        ElseIf Hairetsu.iDecimal = 4 Then
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                dquery = Val(dquery) / 1000
                            End If

                            left21 = Format(Val(dquery), "###0.000").ToString

                        ElseIf Hairetsu.iDecimal = 5 Then
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            left21 = Format(Val(dquery), "###0.000").ToString

                        ElseIf Hairetsu.iDecimal = 6 Then
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            left21 = Format(Val(dquery), "###0.000").ToString
                        Else
                            If Hairetsu.iRound = 2 Then
                                dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                dquery = Val(dquery) / 1000
                            End If
                            ' From three decimals up, left21 always carries three places, so every
                            ' area is computed from lengths cut to the millimetre.
                            left21 = Format(Val(dquery), "###0.000").ToString
                        End If
                        '-----------------------------------------------
                        If Hairetsu.iDecimal = 0 Then
                            ' The height goes through the same display pass as the base. right1 is
                            ' the copy with separators and is used only in the formula text of a
                            ' single row or of the A row of a pair.
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 - 0.0000001)
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 + 0.0000001)
                            Else
                                equery = Val(equery) / 1000
                            End If
                            ' At 0 decimals with no mode, a 2,345,000 mm height shows as "2,345"
                            ' in right1.
                            right1 = Format(Val(equery), "#,##0").ToString
                        ElseIf Hairetsu.iDecimal = 1 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 10 - 0.0000001) / 10
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 10 + 0.0000001) / 10
                            Else
                                equery = Val(equery) / 1000
                            End If
                            right1 = Format(Val(equery), "#,##0.0").ToString
                        ElseIf Hairetsu.iDecimal = 2 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 100 - 0.0000001) / 100
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 100 + 0.0000001) / 100
                            Else
                                equery = Val(equery) / 1000
                            End If
                            right1 = Format(Val(equery), "#,##0.00").ToString
                        ElseIf Hairetsu.iDecimal = 3 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                equery = Val(equery) / 1000
                            End If
                            right1 = Format(Val(equery), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 4 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                equery = Val(equery) / 1000
                            End If
                            right1 = Format(Val(equery), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 5 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                equery = Val(equery) / 1000
                            End If
                            right1 = Format(Val(equery), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 6 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                equery = Val(equery) / 1000
                            End If
                            right1 = Format(Val(equery), "#,##0.000").ToString
                        Else
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                equery = Val(equery) / 1000
                            End If
                            right1 = Format(Val(equery), "#,##0.000").ToString
                        End If
                        '----------------
                        equery = sArrayR(2 + i * 6)
                        ' Without the reload just above, this pass would divide the already
                        ' converted height by 1000 again. Once this pass has run, equery holds the
                        ' rounded height that the rectangle test compares with 0.
                        If Hairetsu.iDecimal = 0 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 - 0.0000001)
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 + 0.0000001)
                            Else
                                equery = Val(equery) / 1000
                            End If
                            ' right2 is the height actually multiplied into dArea and dAreaA. It
                            ' matches right1 apart from the separator.
                            right2 = Format(Val(equery), "###0").ToString
                        ElseIf Hairetsu.iDecimal = 1 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 10 - 0.0000001) / 10
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 10 + 0.0000001) / 10
                            Else
                                equery = Val(equery) / 1000
                            End If
                            ' At one decimal a 3000 mm height becomes "3.0", and Val reads it as
                            ' 3.
                            right2 = Format(Val(equery), "###0.0").ToString
                        ElseIf Hairetsu.iDecimal = 2 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 100 - 0.0000001) / 100
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 100 + 0.0000001) / 100
                            Else
                                equery = Val(equery) / 1000
                            End If
                            right2 = Format(Val(equery), "###0.00").ToString
                        ElseIf Hairetsu.iDecimal = 3 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                equery = Val(equery) / 1000
                            End If
                            right2 = Format(Val(equery), "###0.000").ToString

                        ElseIf Hairetsu.iDecimal = 4 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                equery = Val(equery) / 1000
                            End If

                            right2 = Format(Val(equery), "###0.000").ToString

                        ElseIf Hairetsu.iDecimal = 5 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                equery = Val(equery) / 1000
                            End If

                            right2 = Format(Val(equery), "###0.000").ToString

                        ElseIf Hairetsu.iDecimal = 6 Then
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                equery = Val(equery) / 1000
                            End If

                            right2 = Format(Val(equery), "###0.000").ToString
                        Else
                            If Hairetsu.iRound = 2 Then
                                equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                equery = Val(equery) / 1000
                            End If

                            right2 = Format(Val(equery), "###0.000").ToString
                        End If
                        '---------------------------------------------
                        If aquery <> "/2" Then
                            ' The second height is converted only when entry 3 is not the triangle
                            ' marker. For "/2", aquery keeps the marker so that the triangle test
                            ' below can still see it.
                            If Hairetsu.iDecimal = 0 Then
                                ' For a pair, entry 3 is the B triangle's height. For a rectangle
                                ' it is normally empty, and Val("") is 0, so right21 becomes "0"
                                ' and the rectangle test later sees aquery as 0.
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 - 0.0000001)
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 + 0.0000001)
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                ' right21 appears only in the B row's formula text of a pair. The
                                ' triangle, rectangle and area-only branches do not read it.
                                right21 = Format(Val(aquery), "#,##0").ToString
                            ElseIf Hairetsu.iDecimal = 1 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 10 - 0.0000001) / 10
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 10 + 0.0000001) / 10
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right21 = Format(Val(aquery), "#,##0.0").ToString
                            ElseIf Hairetsu.iDecimal = 2 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 100 - 0.0000001) / 100
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 100 + 0.0000001) / 100
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right21 = Format(Val(aquery), "#,##0.00").ToString
                            ElseIf Hairetsu.iDecimal = 3 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right21 = Format(Val(aquery), "#,##0.000").ToString
                            ElseIf Hairetsu.iDecimal = 4 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right21 = Format(Val(aquery), "#,##0.000").ToString
                            ElseIf Hairetsu.iDecimal = 5 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right21 = Format(Val(aquery), "#,##0.000").ToString
                            ElseIf Hairetsu.iDecimal = 6 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right21 = Format(Val(aquery), "#,##0.000").ToString
                            Else
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right21 = Format(Val(aquery), "#,##0.000").ToString
                            End If
                            ' Entry 3 is loaded again before the arithmetic copy is made.
                            ' Afterwards aquery holds the rounded second height. An empty entry
                            ' becomes 0 through Val, so it counts as having no second height.
                            aquery = sArrayR(3 + i * 6)
                            ' right3 is the separator-free copy of entry 3 used in arithmetic, and
                            ' only dAreaB reads it.
                            If Hairetsu.iDecimal = 0 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 - 0.0000001)
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 + 0.0000001)
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                ' At 0 decimals with no mode, a 1000 mm second height gives right3
                                ' "1", so a B triangle on a 2 m base has area 2 × 1 / 2 = 1.
                                right3 = Format(Val(aquery), "###0").ToString
                            ElseIf Hairetsu.iDecimal = 1 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 10 - 0.0000001) / 10
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 10 + 0.0000001) / 10
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right3 = Format(Val(aquery), "###0.0").ToString
                            ElseIf Hairetsu.iDecimal = 2 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 100 - 0.0000001) / 100
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 100 + 0.0000001) / 100
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right3 = Format(Val(aquery), "###0.00").ToString
                            ElseIf Hairetsu.iDecimal = 3 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right3 = Format(Val(aquery), "###0.000").ToString
                            ElseIf Hairetsu.iDecimal = 4 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right3 = Format(Val(aquery), "###0.000").ToString
                            ElseIf Hairetsu.iDecimal = 5 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right3 = Format(Val(aquery), "###0.000").ToString
                            ElseIf Hairetsu.iDecimal = 6 Then
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right3 = Format(Val(aquery), "###0.000").ToString
                            Else
                                If Hairetsu.iRound = 2 Then
                                    aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                                Else
                                    aquery = Val(aquery) / 1000
                                End If
                                right3 = Format(Val(aquery), "###0.000").ToString
                            End If
                        End If
                        '--------------------------------
                        If aquery = "/2" Then '書式
                            ' StartNo is a String, but when the other operand is numeric VB's +
                            ' adds numbers, so "1" + 0 + 0 writes 1. Row 2 + i + g1 + idX is this
                            ' record's row below the header, moved down by any earlier pairs.
                            .Cells(2 + i + g1 + idX, 1 + idA).value = StartNo + i + g1 'A5
                            ' The raw entry is tested rather than dquery, because dquery now holds
                            ' a rounded number string and is never empty.
                            If sArrayR(1 + i * 6) <> "" Then
                                ' Columns 2 and 3 receive the raw entry converted to metres,
                                ' without the chosen rounding. The formula and area columns use
                                ' the rounded values. An empty entry leaves the cell untouched.
                                .Cells(2 + i + g1 + idX, 2 + idA).value = sArrayR(1 + i * 6) / 1000  'A5
                            End If
                            If sArrayR(2 + i * 6) <> "" Then
                                ' Each length cell receives a Double, so 2000 mm is stored as the
                                ' number 2. These columns get no number format here, so the cell
                                ' shows the value in whatever format it already has.
                                .Cells(2 + i + g1 + idX, 3 + idA).value = sArrayR(2 + i * 6) / 1000  'A5
                            End If
                            ' Entry 4 equal to "-1" marks a triangle that is subtracted: the
                            ' formula text ends with "× -1" and the area is negative.
                            If bquery = "-1" Then '書式
                                ' The formula text joins left1 and right1, the copies with
                                ' separators, and ends with the full-width equals sign. The result
                                ' itself goes into the area column.
                                .Cells(2 + i + g1 + idX, 4 + idA).value = left1 + " × " + right1 + " / 2 × -1 ＝" 'A5
                                ' The area is computed from the rounded, separator-free copies, so
                                ' it agrees with the numbers printed in the formula. Base 1234 and
                                ' height 2000 with 2 decimals, rounded up, give 1.24 × 2.00 / 2 =
                                ' 1.24.
                                dArea = Val(left21) * Val(right2) / 2 * -1
                            Else '書式
                                .Cells(2 + i + g1 + idX, 4 + idA).value = left1 + " × " + right1 + " / 2 ＝" 'A5
                                ' An added triangle with base 3000 and height 2000 at one decimal
                                ' with no mode gives 3.0 × 2.0 / 2 = 3, shown as "3.0".
                                dArea = Val(left21) * Val(right2) / 2
                            End If
                            Dim cstr1 As String
                            ' The area is cut a second time after the lengths were cut. Base 1234
                            ' and height 1234 at one decimal, rounded up, become 1.3 and 1.3, and
                            ' their triangle area 0.845 is rounded up again to 0.9.
                            If Hairetsu.iDecimal = 0 Then
                                If Hairetsu.iRound = 2 Then
                                    ' Areas use the same rounding modes. Ceiling moves toward
                                    ' positive infinity, so round-up shrinks a subtracted area:
                                    ' -1.234 at 2 decimals becomes -1.23 when rounded up and -1.24
                                    ' when rounded down.
                                    cstr1 = Math.Ceiling(dArea - 0.0000001)
                                ElseIf Hairetsu.iRound = 3 Then
                                    ' Floor moves a negative area away from zero, so round-down
                                    ' enlarges a subtracted triangle: −0.845 at one decimal
                                    ' becomes −0.9.
                                    cstr1 = Math.Floor(dArea + 0.0000001)
                                Else
                                    ' With no rounding mode the full double is passed to Format,
                                    ' which rounds it only for display, to the places in the
                                    ' pattern.
                                    cstr1 = dArea.ToString()
                                End If
                                ' At 0 decimals a triangle area of 7.5 becomes 8 when rounded up
                                ' and 7 when rounded down.
                                cstr1 = Format(Val(cstr1), "#,##0").ToString
                            ElseIf Hairetsu.iDecimal = 1 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 10 - 0.0000001) / 10
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 10 + 0.0000001) / 10
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                ' At one decimal an area of 3.14159 rounds up to 3.2 and down to
                                ' 3.1.
                                cstr1 = Format(Val(cstr1), "#,##0.0").ToString
                            ElseIf Hairetsu.iDecimal = 2 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 100 - 0.0000001) / 100
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 100 + 0.0000001) / 100
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                ' At two decimals an area of 1.6625 rounds up to 1.67 and down to
                                ' 1.66.
                                cstr1 = Format(Val(cstr1), "#,##0.00").ToString
                            ElseIf Hairetsu.iDecimal = 3 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 1000 + 0.0000001) / 1000
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                ' At three decimals an area of 0.12345 rounds up to 0.124 and down
                                ' to 0.123.
                                cstr1 = Format(Val(cstr1), "#,##0.000").ToString
                            ElseIf Hairetsu.iDecimal = 4 Then
                                If Hairetsu.iRound = 2 Then
                                    ' Here the nudge grows with the scale so that in square metres
                                    ' it stays at 1e-10 for 3 to 6 decimals. 1e-6 / 10000, 1e-5 /
                                    ' 100000 and 1e-4 / 1000000 all equal 1e-10.
                                    cstr1 = Math.Ceiling(dArea * 10000 - 0.000001) / 10000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 10000 + 0.000001) / 10000
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.0000").ToString
                            ElseIf Hairetsu.iDecimal = 5 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 100000 - 0.00001) / 100000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 100000 + 0.00001) / 100000
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.00000").ToString
                            ElseIf Hairetsu.iDecimal = 6 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 1000000 - 0.0001) / 1000000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 1000000 + 0.0001) / 1000000
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                            Else
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 1000000 - 0.0001) / 1000000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 1000000 + 0.0001) / 1000000
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                ' The Else formats with six places, matching the six-place area
                                ' column format chosen above for iDecimal values outside 0 to 6.
                                cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                            End If
                            ' The area is written as the formatted String, including any thousands
                            ' separator.
                            .Cells(2 + i + g1 + idX, 5 + idA).value = cstr1 'A5
                        ElseIf dquery <> 0 And equery <> 0 And aquery = 0 Then
                            ' A rectangle row is written here. This branch is reached only when
                            ' the rounded base and height are both non-zero and there is no second
                            ' height. The comparisons convert the number strings to Double, and
                            ' And evaluates all three. A length that rounds to 0, such as 400 mm
                            ' at 0 decimals rounded down, fails the test, so that record goes on
                            ' to the pair or area-only branch.
                            .Cells(2 + i + g1 + idX, 1 + idA).value = StartNo + i + g1 'A5
                            If sArrayR(1 + i * 6) <> "" Then
                                ' As in the triangle branch, the base cell takes the raw entry in
                                ' metres, and an empty entry leaves the cell as it was.
                                .Cells(2 + i + g1 + idX, 2 + idA).value = sArrayR(1 + i * 6) / 1000  'A5
                            End If
                            If sArrayR(2 + i * 6) <> "" Then
                                .Cells(2 + i + g1 + idX, 3 + idA).value = sArrayR(2 + i * 6) / 1000  'A5
                            End If
                            ' Same sign rule as for the triangle: "-1" negates the product and
                            ' adds "× -1" to the formula text.
                            If bquery = "-1" Then '書式
                                .Cells(2 + i + g1 + idX, 4 + idA).value = left1 + " × " + right1 + " × -1 ＝" 'A5
                                ' A rectangle subtracted with "-1", with base 2500 and height 3000
                                ' at one decimal, gives 2.5 × 3.0 × -1 = −7.5.
                                dArea = Val(left21) * Val(right2) * -1
                            Else '書式
                                .Cells(2 + i + g1 + idX, 4 + idA).value = left1 + " × " + right1 + " ＝" 'A5
                                ' An added rectangle of 2500 by 3000 at one decimal gives 7.5. The
                                ' formula text reads "2.5 × 3.0 ＝".
                                dArea = Val(left21) * Val(right2)
                            End If
                            Dim cstr1 As String
                            ' Rectangle areas take the same second cut as triangles. 1.25 × 1.33 =
                            ' 1.6625 becomes 1.67 when rounded up and 1.66 when rounded down at
                            ' two decimals.
                            If Hairetsu.iDecimal = 0 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea - 0.0000001)
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea + 0.0000001)
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                ' At 0 decimals with no mode, a rectangle of 12.5 shows as "13",
                                ' because Format rounds the full value only for display.
                                cstr1 = Format(Val(cstr1), "#,##0").ToString
                            ElseIf Hairetsu.iDecimal = 1 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 10 - 0.0000001) / 10
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 10 + 0.0000001) / 10
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.0").ToString
                            ElseIf Hairetsu.iDecimal = 2 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 100 - 0.0000001) / 100
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 100 + 0.0000001) / 100
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                ' At two decimals an area of 1,234.5 shows as "1,234.50",
                                ' separator included, because the area text is built with
                                ' "#,##0.00".
                                cstr1 = Format(Val(cstr1), "#,##0.00").ToString
                            ElseIf Hairetsu.iDecimal = 3 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 1000 + 0.0000001) / 1000
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.000").ToString
                            ElseIf Hairetsu.iDecimal = 4 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 10000 - 0.000001) / 10000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 10000 + 0.000001) / 10000
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.0000").ToString
                            ElseIf Hairetsu.iDecimal = 5 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 100000 - 0.00001) / 100000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 100000 + 0.00001) / 100000
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.00000").ToString
                            ElseIf Hairetsu.iDecimal = 6 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 1000000 - 0.0001) / 1000000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 1000000 + 0.0001) / 1000000
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                            Else
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dArea * 1000000 - 0.0001) / 1000000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dArea * 1000000 + 0.0001) / 1000000
                                Else
                                    cstr1 = dArea.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                            End If
                            ' Only this cell receives the rounded area. The row's number and
                            ' length cells were written at the start of the branch.
                            .Cells(2 + i + g1 + idX, 5 + idA).value = cstr1 'A5
                        ElseIf Left(bquery, 1) = ("/") Then '書式
                            '計算式が//と連続式の処理
                            .Cells(2 + i + g1 + idX, 1 + idA).value = StartNo + i + g1 'A5
                            ' A pair uses two rows: the A triangle on this row and the B triangle
                            ' on the next, each with its own number.
                            .Cells(2 + i + g1 + 1 + idX, 1 + idA).value = StartNo + i + 1 + g1 'A6
                            '~~~~~~~~~~~~~~~
                            If sArrayR(1 + i * 6) <> "" Then
                                ' This is the pair's first row, at the position a single record
                                ' would use. The extra row below it is one of the rows counted in
                                ' PairCnt.
                                .Cells(2 + i + g1 + idX, 2 + idA).value = sArrayR(1 + i * 6) / 1000 'A5
                            End If
                            If sArrayR(2 + i * 6) <> "" Then
                                .Cells(2 + i + g1 + idX, 3 + idA).value = sArrayR(2 + i * 6) / 1000 'A5
                            End If
                            If sArrayR(1 + i * 6) <> "" Then
                                ' Both triangles share the base from entry 1. The A row takes its
                                ' height from entry 2 and the B row from entry 3.
                                .Cells(2 + i + g1 + 1 + idX, 2 + idA).value = sArrayR(1 + i * 6) / 1000 'A6
                            End If
                            If sArrayR(3 + i * 6) <> "" Then
                                .Cells(2 + i + g1 + 1 + idX, 3 + idA).value = sArrayR(3 + i * 6) / 1000 'A6
                            End If
                            ' The pair code in entry 4 has the shape "/nA" followed by "mB". The
                            ' first three characters choose the A sign and the last two choose the
                            ' B sign. 1 adds the area, 2 subtracts it, and 3 prints "× -1 × -1"
                            ' but keeps the area positive.
                            If Left(bquery, 3) = ("/1A") Then '書式
                                ' A worked case with base 2000, entry 2 3000, entry 3 1000 and
                                ' code "/1A2B" at 0 decimals with no mode: the A row shows "2 × 3
                                ' / 2 ＝" and area 3, and the B row shows "2 × 1 / 2 × -1 ＝" and
                                ' area −1.
                                .Cells(2 + i + g1 + idX, 4 + idA).value = left1 + " × " + right1 + " / 2 ＝" 'A5
                                dAreaA = Val(left21) * Val(right2) / 2
                            ElseIf Left(bquery, 3) = ("/2A") Then '書式
                                .Cells(2 + i + g1 + idX, 4 + idA).value = left1 + " × " + right1 + " / 2 × -1 ＝" 'A5
                                ' With "/2A" the A triangle is subtracted: base 2000 and height
                                ' 3000 give −3.
                                dAreaA = Val(left21) * Val(right2) / 2 * -1
                            ElseIf Left(bquery, 3) = ("/3A") Then '書式
                                .Cells(2 + i + g1 + idX, 4 + idA).value = left1 + " × " + right1 + " / 2 × -1 × -1 ＝" 'A5
                                ' The two printed -1 factors cancel, so the stored area has the
                                ' same sign as for "/1A".
                                dAreaA = Val(left21) * Val(right2) / 2
                            End If
                            ' The B row reuses left1 for the base and takes right21 and right3
                            ' from entry 3.
                            If Right(bquery, 2) = ("1B") Then '書式
                                ' The B formula joins left1 with right21, the second height with
                                ' separators, while dAreaB multiplies the separator-free left21
                                ' and right3.
                                .Cells(2 + i + g1 + 1 + idX, 4 + idA).value = left1 + " × " + right21 + " / 2 ＝" 'A6
                                dAreaB = Val(left21) * Val(right3) / 2
                            ElseIf Right(bquery, 2) = ("2B") Then '書式
                                .Cells(2 + i + g1 + 1 + idX, 4 + idA).value = left1 + " × " + right21 + " / 2 × -1 ＝" 'A6
                                dAreaB = Val(left21) * Val(right3) / 2 * -1
                            ElseIf Right(bquery, 2) = ("3B") Then '書式
                                .Cells(2 + i + g1 + 1 + idX, 4 + idA).value = left1 + " × " + right21 + " / 2 × -1 × -1 ＝" 'A6
                                dAreaB = Val(left21) * Val(right3) / 2
                            End If
                            ' cstr1 takes the A area and dquery1 the B area. Each is cut and
                            ' formatted on its own before being written.
                            Dim cstr1, dquery1 As String
                            ' The A area uses the same rounding table as single rows. The B area
                            ' below repeats it, so each triangle of a pair is rounded separately
                            ' rather than as a sum.
                            If Hairetsu.iDecimal = 0 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dAreaA - 0.0000001)
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dAreaA + 0.0000001)
                                Else
                                    cstr1 = dAreaA.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0").ToString
                            ElseIf Hairetsu.iDecimal = 1 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dAreaA * 10 - 0.0000001) / 10
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dAreaA * 10 + 0.0000001) / 10
                                Else
                                    cstr1 = dAreaA.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.0").ToString
                            ElseIf Hairetsu.iDecimal = 2 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dAreaA * 100 - 0.0000001) / 100
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dAreaA * 100 + 0.0000001) / 100
                                Else
                                    cstr1 = dAreaA.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.00").ToString
                            ElseIf Hairetsu.iDecimal = 3 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dAreaA * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dAreaA * 1000 + 0.0000001) / 1000
                                Else
                                    cstr1 = dAreaA.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.000").ToString
                            ElseIf Hairetsu.iDecimal = 4 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dAreaA * 10000 - 0.000001) / 10000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dAreaA * 10000 + 0.000001) / 10000
                                Else
                                    cstr1 = dAreaA.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.0000").ToString
                            ElseIf Hairetsu.iDecimal = 5 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dAreaA * 100000 - 0.00001) / 100000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dAreaA * 100000 + 0.00001) / 100000
                                Else
                                    cstr1 = dAreaA.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.00000").ToString
                            ElseIf Hairetsu.iDecimal = 6 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dAreaA * 1000000 - 0.0001) / 1000000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dAreaA * 1000000 + 0.0001) / 1000000
                                Else
                                    cstr1 = dAreaA.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                            Else
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(dAreaA * 1000000 - 0.0001) / 1000000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(dAreaA * 1000000 + 0.0001) / 1000000
                                Else
                                    cstr1 = dAreaA.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                            End If
                            ' The A area goes on the first row of the pair, and the B area,
                            ' dquery1, goes on the second.
                            .Cells(2 + i + g1 + idX, 5 + idA).value = cstr1 'A5
                            ' The B area follows the same steps as the A area just written.
                            ' Rounded down at one decimal, −0.845 becomes −0.9 here as well.
                            If Hairetsu.iDecimal = 0 Then
                                If Hairetsu.iRound = 2 Then
                                    dquery1 = Math.Ceiling(dAreaB - 0.0000001)
                                ElseIf Hairetsu.iRound = 3 Then
                                    dquery1 = Math.Floor(dAreaB + 0.0000001)
                                Else
                                    dquery1 = dAreaB.ToString()
                                End If
                                dquery1 = Format(Val(dquery1), "#,##0").ToString
                            ElseIf Hairetsu.iDecimal = 1 Then
                                If Hairetsu.iRound = 2 Then
                                    dquery1 = Math.Ceiling(dAreaB * 10 - 0.0000001) / 10
                                ElseIf Hairetsu.iRound = 3 Then
                                    dquery1 = Math.Floor(dAreaB * 10 + 0.0000001) / 10
                                Else
                                    dquery1 = dAreaB.ToString()
                                End If
                                dquery1 = Format(Val(dquery1), "#,##0.0").ToString
                            ElseIf Hairetsu.iDecimal = 2 Then
                                If Hairetsu.iRound = 2 Then
                                    dquery1 = Math.Ceiling(dAreaB * 100 - 0.0000001) / 100
                                ElseIf Hairetsu.iRound = 3 Then
                                    dquery1 = Math.Floor(dAreaB * 100 + 0.0000001) / 100
                                Else
                                    dquery1 = dAreaB.ToString()
                                End If
                                dquery1 = Format(Val(dquery1), "#,##0.00").ToString
                            ElseIf Hairetsu.iDecimal = 3 Then
                                If Hairetsu.iRound = 2 Then
                                    dquery1 = Math.Ceiling(dAreaB * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    dquery1 = Math.Floor(dAreaB * 1000 + 0.0000001) / 1000
                                Else
                                    dquery1 = dAreaB.ToString()
                                End If
                                dquery1 = Format(Val(dquery1), "#,##0.000").ToString
                            ElseIf Hairetsu.iDecimal = 4 Then
                                If Hairetsu.iRound = 2 Then
                                    dquery1 = Math.Ceiling(dAreaB * 10000 - 0.000001) / 10000
                                ElseIf Hairetsu.iRound = 3 Then
                                    dquery1 = Math.Floor(dAreaB * 10000 + 0.000001) / 10000
                                Else
                                    dquery1 = dAreaB.ToString()
                                End If
                                dquery1 = Format(Val(dquery1), "#,##0.0000").ToString
                            ElseIf Hairetsu.iDecimal = 5 Then
                                If Hairetsu.iRound = 2 Then
                                    dquery1 = Math.Ceiling(dAreaB * 100000 - 0.00001) / 100000
                                ElseIf Hairetsu.iRound = 3 Then
                                    dquery1 = Math.Floor(dAreaB * 100000 + 0.00001) / 100000
                                Else
                                    dquery1 = dAreaB.ToString()
                                End If
                                dquery1 = Format(Val(dquery1), "#,##0.00000").ToString
                            ElseIf Hairetsu.iDecimal = 6 Then
                                If Hairetsu.iRound = 2 Then
                                    dquery1 = Math.Ceiling(dAreaB * 1000000 - 0.0001) / 1000000
                                ElseIf Hairetsu.iRound = 3 Then
                                    dquery1 = Math.Floor(dAreaB * 1000000 + 0.0001) / 1000000
                                Else
                                    dquery1 = dAreaB.ToString()
                                End If
                                dquery1 = Format(Val(dquery1), "#,##0.000000").ToString
                            Else
                                If Hairetsu.iRound = 2 Then
                                    dquery1 = Math.Ceiling(dAreaB * 1000000 - 0.0001) / 1000000
                                ElseIf Hairetsu.iRound = 3 Then
                                    dquery1 = Math.Floor(dAreaB * 1000000 + 0.0001) / 1000000
                                Else
                                    dquery1 = dAreaB.ToString()
                                End If
                                dquery1 = Format(Val(dquery1), "#,##0.000000").ToString
                            End If
                            ' The B area goes to the row below the A row, in the area column. Its
                            ' number was already written when the pair branch started.
                            .Cells(2 + i + g1 + 1 + idX, 5 + idA).value = dquery1 'A6
                            ' This moves every later record down one row to make room for the B
                            ' row. The frame sized from PairCnt already includes that row, so borders
                            ' and formats stay aligned.
                            g1 = g1 + 1
                        Else
                            ' An area-only record is written here. It reaches this branch when it
                            ' is not a triangle, not a rectangle and not a pair.
                            Dim cstr1 As String
                            If Hairetsu.iDecimal = 0 Then
                                If Hairetsu.iRound = 2 Then
                                    ' Fallback: entry 4 itself is taken as the area and rounded
                                    ' with the chosen mode, without the division by 1000. In
                                    ' round-up and round-down modes the String is used directly in
                                    ' arithmetic, so it must parse as a number. In the other mode
                                    ' it goes through Val, which reads non-numeric text as 0.
                                    cstr1 = Math.Ceiling(bquery - 0.0000001)
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(bquery + 0.0000001)
                                Else
                                    cstr1 = bquery.ToString()
                                End If
                                ' Worked case: entry 4 "12.345" at two decimals gives 12.35 when
                                ' rounded up and 12.34 when rounded down.
                                cstr1 = Format(Val(cstr1), "#,##0").ToString
                            ElseIf Hairetsu.iDecimal = 1 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(bquery * 10 - 0.0000001) / 10
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(bquery * 10 + 0.0000001) / 10
                                Else
                                    cstr1 = bquery.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.0").ToString
                            ElseIf Hairetsu.iDecimal = 2 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(bquery * 100 - 0.0000001) / 100
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(bquery * 100 + 0.0000001) / 100
                                Else
                                    cstr1 = bquery.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.00").ToString
                            ElseIf Hairetsu.iDecimal = 3 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(bquery * 1000 - 0.0000001) / 1000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(bquery * 1000 + 0.0000001) / 1000
                                Else
                                    cstr1 = bquery.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.000").ToString
                            ElseIf Hairetsu.iDecimal = 4 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(bquery * 10000 - 0.000001) / 10000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(bquery * 10000 + 0.000001) / 10000
                                Else
                                    cstr1 = bquery.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.0000").ToString
                            ElseIf Hairetsu.iDecimal = 5 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(bquery * 100000 - 0.00001) / 100000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(bquery * 100000 + 0.00001) / 100000
                                Else
                                    cstr1 = bquery.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.00000").ToString
                            ElseIf Hairetsu.iDecimal = 6 Then
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(bquery * 1000000 - 0.0001) / 1000000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(bquery * 1000000 + 0.0001) / 1000000
                                Else
                                    cstr1 = bquery.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                            Else
                                If Hairetsu.iRound = 2 Then
                                    cstr1 = Math.Ceiling(bquery * 1000000 - 0.0001) / 1000000
                                ElseIf Hairetsu.iRound = 3 Then
                                    cstr1 = Math.Floor(bquery * 1000000 + 0.0001) / 1000000
                                Else
                                    cstr1 = bquery.ToString()
                                End If
                                cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                            End If
                            '---------------------------------
                            .Cells(2 + i + g1 + idX, 1 + idA).value = StartNo + i + g1 'A5
                            ' This record has no lengths or formula, so columns 2 to 4 are cleared
                            ' and only the number and area are filled.
                            .Cells(2 + i + g1 + idX, 2 + idA).value = "" 'A5
                            .Cells(2 + i + g1 + idX, 3 + idA).value = "" 'A5
                            .Cells(2 + i + g1 + idX, 4 + idA).value = "" 'A5
                            ' The number in column 1 still advances with i and the pair shift, so
                            ' a record without lengths keeps its place in the numbering.
                            .Cells(2 + i + g1 + idX, 5 + idA).value = cstr1 'A5
                        End If
                    Next
                    ' The total row sits one row below the last data row, at y1 + 3 + idX. For
                    ' start cell "B3" with y1 = 5 that is row 10.
                    .Cells(y1 + 1 + 1 + 1 + idX, 1 + idA).value = "合計" 'A10
                    ' cquery holds entry 5 of the last record read in the loop. It is written as
                    ' it stands with no rounding here; the area column format gives it the chosen
                    ' decimals.
                    .Cells(y1 + 1 + 1 + 1 + idX, 5 + idA).value = cquery 'A10

                    ' The message box is modal, so the Save below runs only after the user closes
                    ' it.
                    Windows.Forms.MessageBox.Show("書き出しが完了しました。", "完了通知")
                End With
                ' 3 marks that the existing sheet was used. It skips adding a new sheet and
                ' selects the release path that does not touch xlsSheet.
                Flg = 3

                ' The workbook is saved in place to sPath, and the Close(False) at the end does
                ' not save again.
                xlsBook.Save()
            End If
        Next
        ' No sheet named SheetName was found, so a new one is added, given that name, and the same
        ' table is written into it.
        If Flg <> 3 Then
            ' Sheets.Add places the new sheet before the active sheet.
            xlsSheet = xlsSheets.Add()
            ' Excel rejects sheet names longer than 31 characters or containing characters such as
            ' / or ?, and this assignment then throws.
            xlsSheet.Name = SheetName
            ' A newly added sheet is empty, so unlike on the existing-sheet path, no cell in the
            ' frame holds earlier content.
            xlsCell = xlsSheet.Cells
            'Range []内の指定は[行,列]

            idA = idA - 1
            ' This uses the same conversion to offsets as the existing-sheet path. Only one of the
            ' two paths runs, so the decrement happens once.
            idX = idX - 1
            '行と列の幅設定
            With xlsCell
                ' The widths mirror the existing-sheet path and apply to whole columns counted
                ' from column A.
                .Range(.Cells.Columns(1 + idA), .Cells.Columns(1 + idA)).EntireColumn.ColumnWidth = 5 '幅5
                ' The base and height columns get width 10 each, as on the existing-sheet path, so
                ' both paths produce the same layout.
                .Range(.Cells.Columns(2 + idA), .Cells.Columns(2 + idA)).EntireColumn.ColumnWidth = 10 '幅10
                .Range(.Cells.Columns(3 + idA), .Cells.Columns(3 + idA)).EntireColumn.ColumnWidth = 10 '幅10
                .Range(.Cells.Columns(4 + idA), .Cells.Columns(4 + idA)).EntireColumn.ColumnWidth = 30 '幅30
                .Range(.Cells.Columns(5 + idA), .Cells.Columns(5 + idA)).EntireColumn.ColumnWidth = 12 '幅12
                ' 罫線を引く
                .Range(.Cells(1 + idX, 1 + idA), .Cells(1 + y1 + 1 + 1 + idX, 5 + idA)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                ' These settings span the header row through the total row at y1 + 3 + idX, the
                ' same range as in the existing-sheet path.
                .Range(.Cells(1 + idX, 1 + idA), .Cells(1 + y1 + 1 + 1 + idX, 5 + idA)).HorizontalAlignment = Excel.Constants.xlLeft

                ' IndentLevel and ShrinkToFit match the existing-sheet path, so a table written to
                ' a new sheet looks the same as one written into an existing sheet.
                .Range(.Cells(1 + idX, 1 + idA), .Cells(1 + y1 + 1 + 1 + idX, 5 + idA)).IndentLevel = 1

                .Range(.Cells(1 + idX, 1 + idA), .Cells(1 + y1 + 1 + 1 + idX, 5 + idA)).ShrinkToFit = True

                ' The number column format covers only the data rows.
                .Range(.Cells(2 + idX, 1 + idA), .Cells(y1 + 1 + 1 + idX, 1 + idA)).NumberFormatLocal = "0" '書式
                ' As on the existing-sheet path, iDecimal chooses the decimals shown in the area
                ' column, from the first data row through the total row.
                If Hairetsu.iDecimal = 0 Then
                    ' This range includes the total row, which receives cquery below.
                    .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0" '書式
                ElseIf Hairetsu.iDecimal = 1 Then
                    .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.0" '書式
                ElseIf Hairetsu.iDecimal = 2 Then
                    .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.00" '書式
                ElseIf Hairetsu.iDecimal = 3 Then
                    .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.000" '書式
                ElseIf Hairetsu.iDecimal = 4 Then
                    .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.0000" '書式
                ElseIf Hairetsu.iDecimal = 5 Then
                    .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.00000" '書式
                ElseIf Hairetsu.iDecimal = 6 Then
                    .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.000000" '書式
                Else
                    ' Values of iDecimal outside 0 to 6 fall through to six places here too.
                    .Range(.Cells(2 + idX, 5 + idA), .Cells(y1 + 1 + 2 + idX, 5 + idA)).NumberFormatLocal = "0.000000" '書式
                End If


                ' On a freshly added sheet the total row is still empty, so this merge has no cell
                ' values to discard.
                .Range(.Cells(y1 + 1 + 1 + 1 + idX, 1 + idA), .Cells(y1 + 1 + 1 + 1 + idX, 4 + idA)).Merge() ' 結合
                .Range(.Cells(y1 + 1 + 1 + 1 + idX, 1 + idA), .Cells(y1 + 1 + 1 + 1 + idX, 4 + idA)).UnMerge() ' 解除
                ' The header labels are the same five as on the existing-sheet path, in the same
                ' columns.
                .Range(.Cells(1 + idX, 1 + idA), .Cells(1 + idX, 1 + idA)).Value = "番号"
                .Range(.Cells(1 + idX, 2 + idA), .Cells(1 + idX, 2 + idA)).Value = "底辺(m)"
                .Range(.Cells(1 + idX, 3 + idA), .Cells(1 + idX, 3 + idA)).Value = "高さ(m)"
                .Range(.Cells(1 + idX, 4 + idA), .Cells(1 + idX, 4 + idA)).Value = "計算式(m)"
                .Range(.Cells(1 + idX, 5 + idA), .Cells(1 + idX, 5 + idA)).Value = "面積(㎡)"
                ' g plays the role of g1: each earlier pair pushes later records down one row.
                Dim g As Integer = 0
                ' The loop uses the same bounds as the counting loop, records 0 to iRow inclusive,
                ' so the rows written match the frame sized from y1.
                For i = 0 To iRow
                    ' As on the existing-sheet path, dquery, equery and aquery are later rewritten
                    ' with rounded text, and the raw entries are fetched from sArrayR again where
                    ' needed.
                    dquery = sArrayR(1 + i * 6)
                    equery = sArrayR(2 + i * 6)
                    aquery = sArrayR(3 + i * 6)
                    bquery = sArrayR(4 + i * 6)
                    ' Only the last record's entry 5 survives in cquery after the loop and reaches
                    ' the total row.
                    cquery = sArrayR(5 + i * 6)
                    ' Only the first record sets StartNo, so entry 0 of later records is not read
                    ' on this path either.
                    If i = 0 Then
                        If Left(bquery, 1) = ("/") Then
                            ' The first record sets the numbering start, as in the existing-sheet
                            ' path: subtract two for a pair and one otherwise.
                            StartNo = sArrayR(0) - 2
                        Else
                            StartNo = sArrayR(0) - 1
                        End If
                    End If
                    ' Base in metres, cut to the chosen decimals, for the display copy with
                    ' separators.
                    If Hairetsu.iDecimal = 0 Then
                        ' A worked case at 0 decimals for 5678 mm: round-up gives 6, round-down
                        ' gives 5, and with no mode Format shows 5.678 as "6".
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 - 0.0000001)
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 + 0.0000001)
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left1 = Format(Val(dquery), "#,##0").ToString
                    ElseIf Hairetsu.iDecimal = 1 Then
                        ' At one decimal 5678 gives 56.78, which rounds up to 5.7 and down to 5.6.
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 10 - 0.0000001) / 10
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 10 + 0.0000001) / 10
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left1 = Format(Val(dquery), "#,##0.0").ToString
                    ElseIf Hairetsu.iDecimal = 2 Then
                        ' At two decimals 5678 gives 567.8, which rounds up to 5.68 and down to
                        ' 5.67.
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 100 - 0.0000001) / 100
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 100 + 0.0000001) / 100
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left1 = Format(Val(dquery), "#,##0.00").ToString
                    ElseIf Hairetsu.iDecimal = 3 Then
                        ' At three decimals 5678 gives 5678 exactly, and the nudge keeps it there,
                        ' so both modes give 5.678.
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left1 = Format(Val(dquery), "#,##0.000").ToString
                    ElseIf Hairetsu.iDecimal = 4 Then
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left1 = Format(Val(dquery), "#,##0.000").ToString
                    ElseIf Hairetsu.iDecimal = 5 Then
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left1 = Format(Val(dquery), "#,##0.000").ToString
                    ElseIf Hairetsu.iDecimal = 6 Then
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left1 = Format(Val(dquery), "#,##0.000").ToString
                    Else
                        ' The Else treats iDecimal values above 6 or below 0 with the
                        ' three-decimal length rules.
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left1 = Format(Val(dquery), "#,##0.000").ToString
                    End If
                    ' The raw base is loaded again so the arithmetic copy is not divided by 1000
                    ' twice.
                    dquery = sArrayR(1 + i * 6)
                    ' This pass must match the rounding choice of the display pass above, so
                    ' left21 and left1 carry the same number.
                    If Hairetsu.iDecimal = 0 Then
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 - 0.0000001)
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 + 0.0000001)
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        ' This is the separator-free copy used by Val in the area arithmetic.
                        left21 = Format(Val(dquery), "###0").ToString
                    ElseIf Hairetsu.iDecimal = 1 Then
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 10 - 0.0000001) / 10
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 10 + 0.0000001) / 10
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        ' "###0.0" drops the separator so that Val can read the whole number:
                        ' 1234500 mm gives "1234.5".
                        left21 = Format(Val(dquery), "###0.0").ToString
                    ElseIf Hairetsu.iDecimal = 2 Then
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 100 - 0.0000001) / 100
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 100 + 0.0000001) / 100
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left21 = Format(Val(dquery), "###0.00").ToString
                    ElseIf Hairetsu.iDecimal = 3 Then
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left21 = Format(Val(dquery), "###0.000").ToString
                    ElseIf Hairetsu.iDecimal = 4 Then
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            dquery = Val(dquery) / 1000
                        End If

                        left21 = Format(Val(dquery), "###0.000").ToString

                    ElseIf Hairetsu.iDecimal = 5 Then
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left21 = Format(Val(dquery), "###0.000").ToString

                    ElseIf Hairetsu.iDecimal = 6 Then
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left21 = Format(Val(dquery), "###0.000").ToString
                    Else
                        If Hairetsu.iRound = 2 Then
                            dquery = Math.Ceiling(Val(dquery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            dquery = Math.Floor(Val(dquery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            dquery = Val(dquery) / 1000
                        End If
                        left21 = Format(Val(dquery), "###0.000").ToString
                    End If
                    '-----------------------------------------------
                    If Hairetsu.iDecimal = 0 Then
                        ' The height display pass produces right1, used only in formula text. Its
                        ' thousands separator would stop Val, so it is never used in arithmetic.
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 - 0.0000001)
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 + 0.0000001)
                        Else
                            equery = Val(equery) / 1000
                        End If
                        ' At 0 decimals with no mode, a 2,345,000 mm height shows as "2,345".
                        right1 = Format(Val(equery), "#,##0").ToString
                    ElseIf Hairetsu.iDecimal = 1 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 10 - 0.0000001) / 10
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 10 + 0.0000001) / 10
                        Else
                            equery = Val(equery) / 1000
                        End If
                        right1 = Format(Val(equery), "#,##0.0").ToString
                    ElseIf Hairetsu.iDecimal = 2 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 100 - 0.0000001) / 100
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 100 + 0.0000001) / 100
                        Else
                            equery = Val(equery) / 1000
                        End If
                        right1 = Format(Val(equery), "#,##0.00").ToString
                    ElseIf Hairetsu.iDecimal = 3 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            equery = Val(equery) / 1000
                        End If
                        right1 = Format(Val(equery), "#,##0.000").ToString
                    ElseIf Hairetsu.iDecimal = 4 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            equery = Val(equery) / 1000
                        End If
                        right1 = Format(Val(equery), "#,##0.000").ToString
                    ElseIf Hairetsu.iDecimal = 5 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            equery = Val(equery) / 1000
                        End If
                        right1 = Format(Val(equery), "#,##0.000").ToString
                    ElseIf Hairetsu.iDecimal = 6 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            equery = Val(equery) / 1000
                        End If
                        right1 = Format(Val(equery), "#,##0.000").ToString
                    Else
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            equery = Val(equery) / 1000
                        End If
                        right1 = Format(Val(equery), "#,##0.000").ToString
                    End If
                    '----------------
                    equery = sArrayR(2 + i * 6)
                    ' After the reload, equery becomes the rounded height, which the rectangle
                    ' test reads.
                    If Hairetsu.iDecimal = 0 Then
                        ' Without the reload, this pass would divide the converted height by 1000
                        ' a second time.
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 - 0.0000001)
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 + 0.0000001)
                        Else
                            equery = Val(equery) / 1000
                        End If
                        ' right2 is the height multiplied into dArea and dAreaA on this path.
                        right2 = Format(Val(equery), "###0").ToString
                    ElseIf Hairetsu.iDecimal = 1 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 10 - 0.0000001) / 10
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 10 + 0.0000001) / 10
                        Else
                            equery = Val(equery) / 1000
                        End If
                        right2 = Format(Val(equery), "###0.0").ToString
                    ElseIf Hairetsu.iDecimal = 2 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 100 - 0.0000001) / 100
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 100 + 0.0000001) / 100
                        Else
                            equery = Val(equery) / 1000
                        End If
                        right2 = Format(Val(equery), "###0.00").ToString
                    ElseIf Hairetsu.iDecimal = 3 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            equery = Val(equery) / 1000
                        End If
                        right2 = Format(Val(equery), "###0.000").ToString

                    ElseIf Hairetsu.iDecimal = 4 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            equery = Val(equery) / 1000
                        End If

                        right2 = Format(Val(equery), "###0.000").ToString

                    ElseIf Hairetsu.iDecimal = 5 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            equery = Val(equery) / 1000
                        End If

                        right2 = Format(Val(equery), "###0.000").ToString

                    ElseIf Hairetsu.iDecimal = 6 Then
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            equery = Val(equery) / 1000
                        End If

                        right2 = Format(Val(equery), "###0.000").ToString
                    Else
                        If Hairetsu.iRound = 2 Then
                            equery = Math.Ceiling(Val(equery) / 1000 * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            equery = Math.Floor(Val(equery) / 1000 * 1000 + 0.0000001) / 1000
                        Else
                            equery = Val(equery) / 1000
                        End If

                        right2 = Format(Val(equery), "###0.000").ToString
                    End If
                    '---------------------------------------------
                    If aquery <> "/2" Then
                        ' Skipped for the "/2" marker so that aquery keeps it for the triangle
                        ' test.
                        If Hairetsu.iDecimal = 0 Then
                            ' For a pair, entry 3 is the B triangle's height. For a rectangle it
                            ' is usually empty, which Val reads as 0.
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 - 0.0000001)
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 + 0.0000001)
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            ' right21 is read only by the B row's formula text of a pair.
                            right21 = Format(Val(aquery), "#,##0").ToString
                        ElseIf Hairetsu.iDecimal = 1 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 10 - 0.0000001) / 10
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 10 + 0.0000001) / 10
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right21 = Format(Val(aquery), "#,##0.0").ToString
                        ElseIf Hairetsu.iDecimal = 2 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 100 - 0.0000001) / 100
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 100 + 0.0000001) / 100
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right21 = Format(Val(aquery), "#,##0.00").ToString
                        ElseIf Hairetsu.iDecimal = 3 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right21 = Format(Val(aquery), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 4 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right21 = Format(Val(aquery), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 5 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right21 = Format(Val(aquery), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 6 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right21 = Format(Val(aquery), "#,##0.000").ToString
                        Else
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right21 = Format(Val(aquery), "#,##0.000").ToString
                        End If
                        ' The raw second height is loaded again. Afterwards aquery is the rounded
                        ' value, and an empty entry ends up as 0.
                        aquery = sArrayR(3 + i * 6)
                        ' This pass leaves aquery holding the rounded second height, which the
                        ' rectangle test compares with 0.
                        If Hairetsu.iDecimal = 0 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 - 0.0000001)
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 + 0.0000001)
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            ' right3 is the only copy of the second height used in arithmetic, in
                            ' dAreaB.
                            right3 = Format(Val(aquery), "###0").ToString
                        ElseIf Hairetsu.iDecimal = 1 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 10 - 0.0000001) / 10
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 10 + 0.0000001) / 10
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right3 = Format(Val(aquery), "###0.0").ToString
                        ElseIf Hairetsu.iDecimal = 2 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 100 - 0.0000001) / 100
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 100 + 0.0000001) / 100
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right3 = Format(Val(aquery), "###0.00").ToString
                        ElseIf Hairetsu.iDecimal = 3 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right3 = Format(Val(aquery), "###0.000").ToString
                        ElseIf Hairetsu.iDecimal = 4 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right3 = Format(Val(aquery), "###0.000").ToString
                        ElseIf Hairetsu.iDecimal = 5 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right3 = Format(Val(aquery), "###0.000").ToString
                        ElseIf Hairetsu.iDecimal = 6 Then
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right3 = Format(Val(aquery), "###0.000").ToString
                        Else
                            If Hairetsu.iRound = 2 Then
                                aquery = Math.Ceiling(Val(aquery) / 1000 * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                aquery = Math.Floor(Val(aquery) / 1000 * 1000 + 0.0000001) / 1000
                            Else
                                aquery = Val(aquery) / 1000
                            End If
                            right3 = Format(Val(aquery), "###0.000").ToString
                        End If
                    End If
                    '--------------------------------
                    If aquery = "/2" Then '書式
                        ' Triangle row, numbered from StartNo plus the rows used so far.
                        .Cells(2 + i + g + idX, 1 + idA).value = StartNo + i + g 'A5
                        ' The length cells take the raw entries in metres, not the rounded values
                        ' shown in the formula text.
                        If sArrayR(1 + i * 6) <> "" Then
                            .Cells(2 + i + g + idX, 2 + idA).value = sArrayR(1 + i * 6) / 1000  'A5
                        End If
                        If sArrayR(2 + i * 6) <> "" Then
                            .Cells(2 + i + g + idX, 3 + idA).value = sArrayR(2 + i * 6) / 1000  'A5
                        End If
                        ' Only the exact text "-1" subtracts the triangle. Any other entry 4 with
                        ' the "/2" marker leaves the area positive.
                        If bquery = "-1" Then '書式
                            .Cells(2 + i + g + idX, 4 + idA).value = left1 + " × " + right1 + " / 2 × -1 ＝" 'A5
                            ' A subtracted triangle gets a negative area and "× -1" in the formula
                            ' text.
                            dArea = Val(left21) * Val(right2) / 2 * -1
                        Else '書式
                            .Cells(2 + i + g + idX, 4 + idA).value = left1 + " × " + right1 + " / 2 ＝" 'A5
                            ' An added triangle with base 3000 and height 2000 at one decimal with
                            ' no mode has area 3, shown as "3.0".
                            dArea = Val(left21) * Val(right2) / 2
                        End If
                        Dim cstr1 As String
                        ' The triangle area is cut a second time after the lengths. 1.3 × 1.3 / 2
                        ' = 0.845 becomes 0.9 rounded up at one decimal.
                        If Hairetsu.iDecimal = 0 Then
                            If Hairetsu.iRound = 2 Then
                                ' Ceiling on a negative area moves it toward zero, so round-up
                                ' shrinks subtracted areas here too.
                                cstr1 = Math.Ceiling(dArea - 0.0000001)
                            ElseIf Hairetsu.iRound = 3 Then
                                ' Round-down at one decimal turns −0.845 into −0.9 and 0.845 into
                                ' 0.8.
                                cstr1 = Math.Floor(dArea + 0.0000001)
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            ' At 0 decimals an area of 7.5 becomes 8 rounded up and 7 rounded
                            ' down.
                            cstr1 = Format(Val(cstr1), "#,##0").ToString
                        ElseIf Hairetsu.iDecimal = 1 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 10 - 0.0000001) / 10
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 10 + 0.0000001) / 10
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.0").ToString
                        ElseIf Hairetsu.iDecimal = 2 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 100 - 0.0000001) / 100
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 100 + 0.0000001) / 100
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.00").ToString
                        ElseIf Hairetsu.iDecimal = 3 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 1000 + 0.0000001) / 1000
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 4 Then
                            If Hairetsu.iRound = 2 Then
                                ' The scaled nudge keeps the tolerance at 1e-10 square metres for
                                ' 4 to 6 decimals.
                                cstr1 = Math.Ceiling(dArea * 10000 - 0.000001) / 10000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 10000 + 0.000001) / 10000
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.0000").ToString
                        ElseIf Hairetsu.iDecimal = 5 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 100000 - 0.00001) / 100000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 100000 + 0.00001) / 100000
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.00000").ToString
                        ElseIf Hairetsu.iDecimal = 6 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 1000000 - 0.0001) / 1000000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 1000000 + 0.0001) / 1000000
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                        Else
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 1000000 - 0.0001) / 1000000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 1000000 + 0.0001) / 1000000
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                        End If
                        ' The area is written as the formatted text, the same as on the
                        ' existing-sheet path.
                        .Cells(2 + i + g + idX, 5 + idA).value = cstr1 'A5
                    ElseIf dquery <> 0 And equery <> 0 And aquery = 0 Then
                        ' A rectangle row is written here. This branch requires both rounded
                        ' lengths to be non-zero and aquery to be 0, so a second height or a
                        ' length that rounds to 0 sends the record onward.
                        .Cells(2 + i + g + idX, 1 + idA).value = StartNo + i + g 'A5
                        If sArrayR(1 + i * 6) <> "" Then
                            .Cells(2 + i + g + idX, 2 + idA).value = sArrayR(1 + i * 6) / 1000  'A5
                        End If
                        If sArrayR(2 + i * 6) <> "" Then
                            .Cells(2 + i + g + idX, 3 + idA).value = sArrayR(2 + i * 6) / 1000  'A5
                        End If
                        ' As with triangles, only the exact text "-1" makes the rectangle
                        ' negative.
                        If bquery = "-1" Then '書式
                            .Cells(2 + i + g + idX, 4 + idA).value = left1 + " × " + right1 + " × -1 ＝" 'A5
                            dArea = Val(left21) * Val(right2) * -1
                        Else '書式
                            .Cells(2 + i + g + idX, 4 + idA).value = left1 + " × " + right1 + " ＝" 'A5
                            ' An added rectangle of 2500 by 3000 at one decimal gives 7.5, with
                            ' the formula text "2.5 × 3.0 ＝".
                            dArea = Val(left21) * Val(right2)
                        End If
                        Dim cstr1 As String
                        ' At two decimals, 1.25 × 1.33 = 1.6625 rounds up to 1.67 and down to
                        ' 1.66.
                        If Hairetsu.iDecimal = 0 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea - 0.0000001)
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea + 0.0000001)
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0").ToString
                        ElseIf Hairetsu.iDecimal = 1 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 10 - 0.0000001) / 10
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 10 + 0.0000001) / 10
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.0").ToString
                        ElseIf Hairetsu.iDecimal = 2 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 100 - 0.0000001) / 100
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 100 + 0.0000001) / 100
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.00").ToString
                        ElseIf Hairetsu.iDecimal = 3 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 1000 + 0.0000001) / 1000
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 4 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 10000 - 0.000001) / 10000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 10000 + 0.000001) / 10000
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.0000").ToString
                        ElseIf Hairetsu.iDecimal = 5 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 100000 - 0.00001) / 100000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 100000 + 0.00001) / 100000
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.00000").ToString
                        ElseIf Hairetsu.iDecimal = 6 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 1000000 - 0.0001) / 1000000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 1000000 + 0.0001) / 1000000
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                        Else
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dArea * 1000000 - 0.0001) / 1000000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dArea * 1000000 + 0.0001) / 1000000
                            Else
                                cstr1 = dArea.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                        End If
                        .Cells(2 + i + g + idX, 5 + idA).value = cstr1 'A5
                    ElseIf Left(bquery, 1) = ("/") Then '書式
                        '計算式が//と連続式の処理
                        .Cells(2 + i + g + idX, 1 + idA).value = StartNo + i + g 'A5
                        ' The second row of the pair holds the B triangle and carries the next
                        ' number.
                        .Cells(2 + i + g + 1 + idX, 1 + idA).value = StartNo + i + 1 + g 'A6
                        '~~~~~~~~~~~~~~~
                        If sArrayR(1 + i * 6) <> "" Then
                            ' The A row takes the base and the first height in metres, unrounded.
                            ' The B row below repeats the base with the second height.
                            .Cells(2 + i + g + idX, 2 + idA).value = sArrayR(1 + i * 6) / 1000 'A5
                        End If
                        If sArrayR(2 + i * 6) <> "" Then
                            .Cells(2 + i + g + idX, 3 + idA).value = sArrayR(2 + i * 6) / 1000 'A5
                        End If
                        If sArrayR(1 + i * 6) <> "" Then
                            .Cells(2 + i + g + 1 + idX, 2 + idA).value = sArrayR(1 + i * 6) / 1000 'A6
                        End If
                        If sArrayR(3 + i * 6) <> "" Then
                            .Cells(2 + i + g + 1 + idX, 3 + idA).value = sArrayR(3 + i * 6) / 1000 'A6
                        End If
                        ' The first three characters of the pair code choose the sign of the A
                        ' area.
                        If Left(bquery, 3) = ("/1A") Then '書式
                            ' Worked case with base 2000, entry 2 3000 and "/1A": the A row reads
                            ' "2 × 3 / 2 ＝" at 0 decimals and holds area 3.
                            .Cells(2 + i + g + idX, 4 + idA).value = left1 + " × " + right1 + " / 2 ＝" 'A5
                            dAreaA = Val(left21) * Val(right2) / 2
                        ElseIf Left(bquery, 3) = ("/2A") Then '書式
                            .Cells(2 + i + g + idX, 4 + idA).value = left1 + " × " + right1 + " / 2 × -1 ＝" 'A5
                            dAreaA = Val(left21) * Val(right2) / 2 * -1
                        ElseIf Left(bquery, 3) = ("/3A") Then '書式
                            .Cells(2 + i + g + idX, 4 + idA).value = left1 + " × " + right1 + " / 2 × -1 × -1 ＝" 'A5
                            dAreaA = Val(left21) * Val(right2) / 2
                        End If
                        ' The last two characters choose the sign of the B area, which uses the
                        ' height from entry 3.
                        If Right(bquery, 2) = ("1B") Then '書式
                            ' With "2B", base 2000 and entry 3 1000, the B row reads "2 × 1 / 2 ×
                            ' -1 ＝" and holds −1.
                            .Cells(2 + i + g + 1 + idX, 4 + idA).value = left1 + " × " + right21 + " / 2 ＝" 'A6
                            dAreaB = Val(left21) * Val(right3) / 2
                        ElseIf Right(bquery, 2) = ("2B") Then '書式
                            .Cells(2 + i + g + 1 + idX, 4 + idA).value = left1 + " × " + right21 + " / 2 × -1 ＝" 'A6
                            dAreaB = Val(left21) * Val(right3) / 2 * -1
                        ElseIf Right(bquery, 2) = ("3B") Then '書式
                            .Cells(2 + i + g + 1 + idX, 4 + idA).value = left1 + " × " + right21 + " / 2 × -1 × -1 ＝" 'A6
                            dAreaB = Val(left21) * Val(right3) / 2
                        End If
                        ' cstr1 takes the A area and dquery1 the B area, each rounded on its own.
                        Dim cstr1, dquery1 As String
                        ' The A area follows the same rounding table as single rows.
                        If Hairetsu.iDecimal = 0 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dAreaA - 0.0000001)
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dAreaA + 0.0000001)
                            Else
                                cstr1 = dAreaA.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0").ToString
                        ElseIf Hairetsu.iDecimal = 1 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dAreaA * 10 - 0.0000001) / 10
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dAreaA * 10 + 0.0000001) / 10
                            Else
                                cstr1 = dAreaA.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.0").ToString
                        ElseIf Hairetsu.iDecimal = 2 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dAreaA * 100 - 0.0000001) / 100
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dAreaA * 100 + 0.0000001) / 100
                            Else
                                cstr1 = dAreaA.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.00").ToString
                        ElseIf Hairetsu.iDecimal = 3 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dAreaA * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dAreaA * 1000 + 0.0000001) / 1000
                            Else
                                cstr1 = dAreaA.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 4 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dAreaA * 10000 - 0.000001) / 10000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dAreaA * 10000 + 0.000001) / 10000
                            Else
                                cstr1 = dAreaA.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.0000").ToString
                        ElseIf Hairetsu.iDecimal = 5 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dAreaA * 100000 - 0.00001) / 100000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dAreaA * 100000 + 0.00001) / 100000
                            Else
                                cstr1 = dAreaA.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.00000").ToString
                        ElseIf Hairetsu.iDecimal = 6 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dAreaA * 1000000 - 0.0001) / 1000000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dAreaA * 1000000 + 0.0001) / 1000000
                            Else
                                cstr1 = dAreaA.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                        Else
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(dAreaA * 1000000 - 0.0001) / 1000000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(dAreaA * 1000000 + 0.0001) / 1000000
                            Else
                                cstr1 = dAreaA.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                        End If
                        ' The A area goes on the pair's first row. The B area computed next goes
                        ' on the row below.
                        .Cells(2 + i + g + idX, 5 + idA).value = cstr1 'A5
                        ' The B area is rounded in the same way, independently of the A area.
                        If Hairetsu.iDecimal = 0 Then
                            If Hairetsu.iRound = 2 Then
                                dquery1 = Math.Ceiling(dAreaB - 0.0000001)
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery1 = Math.Floor(dAreaB + 0.0000001)
                            Else
                                dquery1 = dAreaB.ToString()
                            End If
                            dquery1 = Format(Val(dquery1), "#,##0").ToString
                        ElseIf Hairetsu.iDecimal = 1 Then
                            If Hairetsu.iRound = 2 Then
                                dquery1 = Math.Ceiling(dAreaB * 10 - 0.0000001) / 10
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery1 = Math.Floor(dAreaB * 10 + 0.0000001) / 10
                            Else
                                dquery1 = dAreaB.ToString()
                            End If
                            dquery1 = Format(Val(dquery1), "#,##0.0").ToString
                        ElseIf Hairetsu.iDecimal = 2 Then
                            If Hairetsu.iRound = 2 Then
                                dquery1 = Math.Ceiling(dAreaB * 100 - 0.0000001) / 100
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery1 = Math.Floor(dAreaB * 100 + 0.0000001) / 100
                            Else
                                dquery1 = dAreaB.ToString()
                            End If
                            dquery1 = Format(Val(dquery1), "#,##0.00").ToString
                        ElseIf Hairetsu.iDecimal = 3 Then
                            If Hairetsu.iRound = 2 Then
                                dquery1 = Math.Ceiling(dAreaB * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery1 = Math.Floor(dAreaB * 1000 + 0.0000001) / 1000
                            Else
                                dquery1 = dAreaB.ToString()
                            End If
                            dquery1 = Format(Val(dquery1), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 4 Then
                            If Hairetsu.iRound = 2 Then
                                dquery1 = Math.Ceiling(dAreaB * 10000 - 0.000001) / 10000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery1 = Math.Floor(dAreaB * 10000 + 0.000001) / 10000
                            Else
                                dquery1 = dAreaB.ToString()
                            End If
                            dquery1 = Format(Val(dquery1), "#,##0.0000").ToString
                        ElseIf Hairetsu.iDecimal = 5 Then
                            If Hairetsu.iRound = 2 Then
                                dquery1 = Math.Ceiling(dAreaB * 100000 - 0.00001) / 100000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery1 = Math.Floor(dAreaB * 100000 + 0.00001) / 100000
                            Else
                                dquery1 = dAreaB.ToString()
                            End If
                            dquery1 = Format(Val(dquery1), "#,##0.00000").ToString
                        ElseIf Hairetsu.iDecimal = 6 Then
                            If Hairetsu.iRound = 2 Then
                                dquery1 = Math.Ceiling(dAreaB * 1000000 - 0.0001) / 1000000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery1 = Math.Floor(dAreaB * 1000000 + 0.0001) / 1000000
                            Else
                                dquery1 = dAreaB.ToString()
                            End If
                            dquery1 = Format(Val(dquery1), "#,##0.000000").ToString
                        Else
                            If Hairetsu.iRound = 2 Then
                                dquery1 = Math.Ceiling(dAreaB * 1000000 - 0.0001) / 1000000
                            ElseIf Hairetsu.iRound = 3 Then
                                dquery1 = Math.Floor(dAreaB * 1000000 + 0.0001) / 1000000
                            Else
                                dquery1 = dAreaB.ToString()
                            End If
                            dquery1 = Format(Val(dquery1), "#,##0.000000").ToString
                        End If
                        ' The B row's number was written when the pair branch began, one higher
                        ' than the A row's.
                        .Cells(2 + i + g + 1 + idX, 5 + idA).value = dquery1 'A6
                        ' Later records move down one row to leave room for the B row.
                        g = g + 1
                    Else
                        ' An area-only record is written here. It is reached when the record is
                        ' not a triangle, not a rectangle and not a pair.
                        Dim cstr1 As String
                        If Hairetsu.iDecimal = 0 Then
                            If Hairetsu.iRound = 2 Then
                                ' Entry 4 is used as the area directly. In the rounding modes it
                                ' must parse as a number.
                                cstr1 = Math.Ceiling(bquery - 0.0000001)
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(bquery + 0.0000001)
                            Else
                                cstr1 = bquery.ToString()
                            End If
                            ' Worked case: entry 4 "12.345" at two decimals gives 12.35 rounded up
                            ' and 12.34 rounded down, written with the separator pattern.
                            cstr1 = Format(Val(cstr1), "#,##0").ToString
                        ElseIf Hairetsu.iDecimal = 1 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(bquery * 10 - 0.0000001) / 10
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(bquery * 10 + 0.0000001) / 10
                            Else
                                cstr1 = bquery.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.0").ToString
                        ElseIf Hairetsu.iDecimal = 2 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(bquery * 100 - 0.0000001) / 100
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(bquery * 100 + 0.0000001) / 100
                            Else
                                cstr1 = bquery.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.00").ToString
                        ElseIf Hairetsu.iDecimal = 3 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(bquery * 1000 - 0.0000001) / 1000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(bquery * 1000 + 0.0000001) / 1000
                            Else
                                cstr1 = bquery.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000").ToString
                        ElseIf Hairetsu.iDecimal = 4 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(bquery * 10000 - 0.000001) / 10000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(bquery * 10000 + 0.000001) / 10000
                            Else
                                cstr1 = bquery.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.0000").ToString
                        ElseIf Hairetsu.iDecimal = 5 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(bquery * 100000 - 0.00001) / 100000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(bquery * 100000 + 0.00001) / 100000
                            Else
                                cstr1 = bquery.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.00000").ToString
                        ElseIf Hairetsu.iDecimal = 6 Then
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(bquery * 1000000 - 0.0001) / 1000000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(bquery * 1000000 + 0.0001) / 1000000
                            Else
                                cstr1 = bquery.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                        Else
                            If Hairetsu.iRound = 2 Then
                                cstr1 = Math.Ceiling(bquery * 1000000 - 0.0001) / 1000000
                            ElseIf Hairetsu.iRound = 3 Then
                                cstr1 = Math.Floor(bquery * 1000000 + 0.0001) / 1000000
                            Else
                                cstr1 = bquery.ToString()
                            End If
                            cstr1 = Format(Val(cstr1), "#,##0.000000").ToString
                        End If
                        '---------------------------------
                        .Cells(2 + i + g + idX, 1 + idA).value = StartNo + i + g 'A5
                        ' Columns 2 to 4 are set to empty text for this record. On a newly added
                        ' sheet those cells were empty already.
                        .Cells(2 + i + g + idX, 2 + idA).value = "" 'A5
                        .Cells(2 + i + g + idX, 3 + idA).value = "" 'A5
                        .Cells(2 + i + g + idX, 4 + idA).value = "" 'A5
                        ' The area cell holds entry 4 cut to the chosen decimals, with no division
                        ' by 1000.
                        .Cells(2 + i + g + idX, 5 + idA).value = cstr1 'A5
                    End If
                Next
                ' The total row sits one row below the last data row.
                .Cells(y1 + 1 + 1 + 1 + idX, 1 + idA).value = "合計" 'A10
                ' The last record's entry 5 goes into the total cell unchanged.
                .Cells(y1 + 1 + 1 + 1 + idX, 5 + idA).value = cquery 'A10
                ' Because the notice comes before Save, it confirms that the cells are written.
                ' The file on disk changes only after the user closes it.
                Windows.Forms.MessageBox.Show("書き出しが完了しました。", "完了通知")
            End With

            ' The save happens after the modal notice is closed.
            xlsBook.Save()
        End If
        ' On the existing-sheet path xlsSheet was never assigned, so only the objects that were
        ' obtained are released. ReleaseComObject needs an actual COM object, not Nothing.
        If Flg = 3 Then

            ' The cell range is released first, then the collections, and then the workbook is
            ' closed.
            Marshal.ReleaseComObject(xlsCell)
            ' The sheet collection is released before the workbook is closed, the reverse of the
            ' order in which these objects were obtained.
            Marshal.ReleaseComObject(xlsSheets)
            ' The workbook was already saved, so it is closed without saving again.
            xlsBook.Close(False)
            ' xlsBook is released only after Close, because Close is called through this same
            ' reference.
            Marshal.ReleaseComObject(xlsBook)
            ' The Workbooks collection is released next, right after the workbook it opened.
            Marshal.ReleaseComObject(xlsBooks)
            ' Quit comes before the Application reference is released. Each ReleaseComObject drops
            ' one runtime-callable-wrapper reference, and Excel can keep running while references
            ' remain.
            xlsApp.Quit()
            ' This ends the existing-sheet path, and nothing after it touches Excel.
            Marshal.ReleaseComObject(xlsApp)
        Else
            ' On the new-sheet path the cell range is released first, as on the other path.
            Marshal.ReleaseComObject(xlsCell)
            ' Here xlsSheet holds the added worksheet, so it is released between the cell range
            ' and the collection, the reverse of the order in which the three were obtained.
            Marshal.ReleaseComObject(xlsSheet)
            Marshal.ReleaseComObject(xlsSheets)
            ' Close(False) does not save. The Save after the notice has already written the new
            ' sheet to sPath.
            xlsBook.Close(False)
            Marshal.ReleaseComObject(xlsBook)
            ' The Workbooks collection is released after the workbook, in the same order as on the
            ' existing-sheet path.
            Marshal.ReleaseComObject(xlsBooks)
            xlsApp.Quit()
            ' Quit precedes this final release here too, so both end paths shut the instance down
            ' in the same order.
            Marshal.ReleaseComObject(xlsApp)
        End If
    End Sub
End Class
End Namespace
