''' <summary>
''' Computes the summary table's geometry into Hairetsu.stTable from the current text style:
''' horizontal and vertical lines, the heading position, per-row content positions and the total-row
''' positions. It reads bSitsu, siTxtTypeH and siTxtTypeW, so these must be set before TableMake is
''' called. Each call replaces the earlier arrays through ReDim.
''' </summary>
Module ModelWork
    ''' <summary>
    ''' Lays out the summary table as bands 4*RatH high. With text height 3, RowNum 2 and a room-name
    ''' row, each band is 4 high and the lines run from y 0 down to -16.
    ''' </summary>
    Sub TableMake(RowNum As Integer, ACADflg As Boolean)
        Dim i As Integer, iAllRows As Integer
        Dim RatH As Double, RatW As Double
        Dim iAcadMdsMvY As Single
        ' Sizes are set for text 3 high and 3 wide. For text height 6, RatH is 2, so each band is
        ' 8 high, which is the value stored in Pitch.
        RatH = Hairetsu.siTxtTypeH / 3
        RatW = Hairetsu.siTxtTypeW / 3
        If ACADflg = True Then
            ' Only text positions get this upward shift, not the lines. Text height 3 lifts them
            ' by 0.45.
            iAcadMdsMvY = Hairetsu.siTxtTypeH * 0.15
        Else
            iAcadMdsMvY = 0
        End If
        If Hairetsu.bSitsu = True Then '室名を記載
            ' A room-name row adds one band, which pushes every content row down by one band.
            iAllRows = 1 + RowNum + 1 '室名行+行数+合算行
        Else
            iAllRows = RowNum + 1 '行数+合算行
        End If
        ReDim Hairetsu.stTable.Columns(2)
        ReDim Hairetsu.stTable.Rows(iAllRows)
        ReDim Hairetsu.stTable.CntnsPst(iAllRows, 2)
        ReDim Hairetsu.stTable.BtmSumPst(1)
        Hairetsu.stTable.Pitch = 4 * RatH
        ' The loop runs from 0 to iAllRows inclusive, giving one more line than there are bands,
        ' so the bottom band is closed.
        For i = 0 To iAllRows
            Hairetsu.stTable.Rows(i).stPoint.ptX = 0 * RatW
            Hairetsu.stTable.Rows(i).stPoint.ptY = -4 * i * RatH
            Hairetsu.stTable.Rows(i).enPoint.ptX = 60 * RatW
            Hairetsu.stTable.Rows(i).enPoint.ptY = -4 * i * RatH
        Next
        Hairetsu.stTable.Columns(0).stPoint.ptX = 0 'A柱とB柱の図始点x
        Hairetsu.stTable.Columns(0).stPoint.ptY = 0  'A柱とB柱の図始点y
        Hairetsu.stTable.Columns(0).enPoint.ptX = 0 'A柱とB柱の図終点x
        Hairetsu.stTable.Columns(0).enPoint.ptY = -4 * iAllRows * RatH  'A柱とB柱の図終点y
        Hairetsu.stTable.Columns(1).stPoint.ptX = 30 * RatW
        ' With a room name, the middle divider starts one band down, leaving the top band
        ' undivided across the full 60*RatW width.
        If Hairetsu.bSitsu = True Then '室名を記載
            Hairetsu.stTable.Columns(1).stPoint.ptY = -4 * RatH
        Else
            Hairetsu.stTable.Columns(1).stPoint.ptY = 0
        End If
        Hairetsu.stTable.Columns(1).enPoint.ptX = 30 * RatW
        Hairetsu.stTable.Columns(1).enPoint.ptY = -4 * iAllRows * RatH
        Hairetsu.stTable.Columns(2).stPoint.ptX = 60 * RatW 'B柱とC柱の図始点x
        Hairetsu.stTable.Columns(2).stPoint.ptY = 0 * RatH  'B柱とC柱の図始点y
        Hairetsu.stTable.Columns(2).enPoint.ptX = 60 * RatW 'B柱とC柱の図終点x
        Hairetsu.stTable.Columns(2).enPoint.ptY = -4 * iAllRows * RatH  'B柱とC柱の図終点y
        Hairetsu.stTable.MidashPst.ptX = 3 * RatW
        ' Heading and total text sit 0.4*RatH above the lower line of their band.
        Hairetsu.stTable.MidashPst.ptY = -3.6 * RatH + iAcadMdsMvY
        If Hairetsu.bSitsu = True Then
            For i = 0 To RowNum
                ' Content x sits 5*RatW to the right of each column's left edge at 0 and 30*RatW.
                ' With RatW 1 these are 5 and 35.
                Hairetsu.stTable.CntnsPst(i, 0).ptX = 5 * RatW
                ' Content row i sits on the lower line of band i+1. For example, row 0 is at
                ' -8*RatH, below the room-name band.
                Hairetsu.stTable.CntnsPst(i, 0).ptY = (-8 - 4 * i) * RatH + iAcadMdsMvY
                Hairetsu.stTable.CntnsPst(i, 1).ptX = 35 * RatW
                Hairetsu.stTable.CntnsPst(i, 1).ptY = (-8 - 4 * i) * RatH + iAcadMdsMvY
            Next
        Else
            For i = 0 To RowNum
                Hairetsu.stTable.CntnsPst(i, 0).ptX = 5 * RatW
                ' Without a room name, row i sits on the lower line of band i, so row 0 is at
                ' -4*RatH.
                Hairetsu.stTable.CntnsPst(i, 0).ptY = (-4 - 4 * i) * RatH + iAcadMdsMvY
                Hairetsu.stTable.CntnsPst(i, 1).ptX = 35 * RatW
                Hairetsu.stTable.CntnsPst(i, 1).ptY = (-4 - 4 * i) * RatH + iAcadMdsMvY
            Next
        End If
        ' The totals reuse the content x offsets, so each total lines up under its column.
        Hairetsu.stTable.BtmSumPst(0).ptX = 5 * RatW
        Hairetsu.stTable.BtmSumPst(0).ptY = (-4 * iAllRows + 0.4) * RatH + iAcadMdsMvY
        Hairetsu.stTable.BtmSumPst(1).ptX = 35 * RatW
        Hairetsu.stTable.BtmSumPst(1).ptY = (-4 * iAllRows + 0.4) * RatH + iAcadMdsMvY

    End Sub
End Module
