' Lays out a summary table and computes polygon area from the shared globals in Hairetsu.
' TableMake reads the text size, shape, name and read-mode values and rewrites stTable with rule
' lines and text anchor points, all measured in units derived from the text size. AreaCal applies
' the shoelace formula to the start points of iLine. LayerSep and OrgnBrk split space-separated
' lines into fields.
Imports System.Math

Namespace WindowsAppJwwMenseki
Module ModelWork
    ''' <summary>
    ''' DrwFlg 0 gives four columns and two sum anchors; DrwFlg 1 adds one row, three short column
    ''' segments in it and two more anchors. Other values skip the resizing of Columns and
    ''' BtmSum1Pst. ACADflg raises every text anchor by 15% of the text height.
    ''' </summary>
    Public Sub TableMake(ByVal DrwFlg As Integer, ByVal ACADflg As Boolean)
        ' Each row is 4*SP tall, which is 4/3 of the text height, and x positions are multiples of
        ' SW; with a text height and width of 3, SP and SW are both 1 and the table is 100 wide.
        Dim SP As Double = siTxtTypeH / 3
        Dim SW As Double = siTxtTypeW / 3
        Dim TtlLne As Integer
        Dim TtlNum As Integer
        Dim i As Integer
        Dim GpYn As Single
        Dim MultY As Single
        Dim GpWK As Single

        If ACADflg = True Then
            GpWK = siTxtTypeH * 0.15
        Else
            GpWK = 0
        End If

        ' MultY of -1 removes one row from the count when iReadNum is not -1, and the content rows
        ' are raised by one row to match.
        If iReadNum = -1 Then
            MultY = 0
        Else
            MultY = -1
        End If

        ' A title row (GpYn = 1) appears only when a name is set and iReadNum is -1; otherwise
        ' GpYn keeps its default of 0.
        If sSitsuName = "" Then
            GpYn = 0
        Else
            If iReadNum = -1 Then
                GpYn = 1
            End If
        End If

        ' Example: DAIKEI with a name and iReadNum -1 gives TtlNum 1 and TtlLne 1+1+2+1+0 = 5;
        ' another shape with no name and iReadNum 0 gives TtlLne 1+0+1+0-1 = 1. DrwFlg 1 then adds
        ' one to either.
        If ShpNum = SHAPE.DAIKEI Then
            TtlNum = 1
            TtlLne = 1 + TtlNum + 2 + GpYn + MultY
        Else
            TtlNum = 0
            TtlLne = 1 + TtlNum + 1 + GpYn + MultY
        End If

        ReDim stTable.TopMdsPst(2)
        If DrwFlg = 0 Then
            ReDim stTable.Columns(3)
            ReDim stTable.BtmSum1Pst(1)
        ElseIf DrwFlg = 1 Then
            ReDim stTable.Columns(6)
            ReDim stTable.BtmSum1Pst(3)
            TtlLne = TtlLne + 1
        End If

        ReDim stTable.Rows(TtlLne)
        ReDim stTable.CntnsPst(TtlNum, 2)

        stTable.Pitch = 4 * SP

        For i = 0 To TtlLne
            stTable.Rows(i).stPoint.ptX = 0.0# * SW
            stTable.Rows(i).stPoint.ptY = -4 * i * SP
            stTable.Rows(i).enPoint.ptX = 100.0# * SW
            stTable.Rows(i).enPoint.ptY = -4 * i * SP
        Next

        ' Columns 0 and 3 are full-height borders; columns 1 and 2 start below the title row, so
        ' the title spans the whole width.
        stTable.Columns(0).stPoint.ptX = 0
        stTable.Columns(0).stPoint.ptY = 0
        stTable.Columns(0).enPoint.ptX = 0
        stTable.Columns(0).enPoint.ptY = -4 * TtlLne * SP
        stTable.Columns(1).stPoint.ptX = 12.0# * SW
        stTable.Columns(1).stPoint.ptY = -4 * GpYn * SP
        stTable.Columns(1).enPoint.ptX = 12.0# * SW
        ' For DAIKEI the column at x 12 stops one row above the bottom, leaving the last row
        ' undivided there.
        If ShpNum = SHAPE.DAIKEI Then
            stTable.Columns(1).enPoint.ptY = (-4 * TtlLne + 4) * SP
        Else
            stTable.Columns(1).enPoint.ptY = -4 * TtlLne * SP
        End If
        stTable.Columns(2).stPoint.ptX = 71.0# * SW
        stTable.Columns(2).stPoint.ptY = -4 * GpYn * SP
        stTable.Columns(2).enPoint.ptX = 71.0# * SW
        stTable.Columns(2).enPoint.ptY = -4 * TtlLne * SP
        stTable.Columns(3).stPoint.ptX = 100.0# * SW
        stTable.Columns(3).stPoint.ptY = 0.0#
        stTable.Columns(3).enPoint.ptX = 100.0# * SW
        stTable.Columns(3).enPoint.ptY = -4 * TtlLne * SP

        ' These three segments span only the last row, at x 0, 71 and 100. Both branches give the
        ' same values: (-4*(TtlLne+1-1)+4)*SP reduces to -4*(TtlLne-1)*SP, and
        ' (-4*(TtlLne+1)+4)*SP reduces to -4*TtlLne*SP.
        If DrwFlg = 1 Then
            If ShpNum = SHAPE.DAIKEI Then
                stTable.Columns(4).stPoint.ptX = 0
                stTable.Columns(4).stPoint.ptY = (-4 * (TtlLne + 1 - 1) + 4) * SP
                stTable.Columns(4).enPoint.ptX = 0
                stTable.Columns(4).enPoint.ptY = (-4 * (TtlLne + 1) + 4) * SP
                stTable.Columns(5).stPoint.ptX = 71.0# * SW
                stTable.Columns(5).stPoint.ptY = (-4 * (TtlLne + 1 - 1) + 4) * SP
                stTable.Columns(5).enPoint.ptX = 71.0# * SW
                stTable.Columns(5).enPoint.ptY = (-4 * (TtlLne + 1) + 4) * SP
                stTable.Columns(6).stPoint.ptX = 100.0# * SW
                stTable.Columns(6).stPoint.ptY = (-4 * (TtlLne + 1 - 1) + 4) * SP
                stTable.Columns(6).enPoint.ptX = 100.0# * SW
                stTable.Columns(6).enPoint.ptY = (-4 * (TtlLne + 1) + 4) * SP
            Else
                stTable.Columns(4).stPoint.ptX = 0
                stTable.Columns(4).stPoint.ptY = -4 * (TtlLne - 1) * SP
                stTable.Columns(4).enPoint.ptX = 0
                stTable.Columns(4).enPoint.ptY = -4 * TtlLne * SP
                stTable.Columns(5).stPoint.ptX = 71.0# * SW
                stTable.Columns(5).stPoint.ptY = -4 * (TtlLne - 1) * SP
                stTable.Columns(5).enPoint.ptX = 71.0# * SW
                stTable.Columns(5).enPoint.ptY = -4 * TtlLne * SP
                stTable.Columns(6).stPoint.ptX = 100.0# * SW
                stTable.Columns(6).stPoint.ptY = -4 * (TtlLne - 1) * SP
                stTable.Columns(6).enPoint.ptX = 100.0# * SW
                stTable.Columns(6).enPoint.ptY = -4 * TtlLne * SP
            End If
        End If

        ' Text anchors sit 3.6 units below the top of their row; with SP 1, a text height of 3 and
        ' ACADflg set, this anchor lands at y -3.6+0.45 = -3.15.
        stTable.MidashPst.ptX = 3.0# * SW
        stTable.MidashPst.ptY = -3.6 * SP + GpWK

        stTable.TopMdsPst(0).ptX = 3.0# * SW
        stTable.TopMdsPst(0).ptY = -3.6 * SP - 4 * GpYn * SP + GpWK
        stTable.TopMdsPst(1).ptX = 16.0# * SW
        stTable.TopMdsPst(1).ptY = -3.6 * SP - 4 * GpYn * SP + GpWK
        stTable.TopMdsPst(2).ptX = 75.0# * SW
        stTable.TopMdsPst(2).ptY = -3.6 * SP - 4 * GpYn * SP + GpWK

        ' Content row i lies i+1 rows below the header. When MultY is -1, the -4*MultY*SP term
        ' adds one row back, so content row 0 takes the header row's height.
        For i = 0 To TtlNum
            stTable.CntnsPst(i, 0).ptX = 5.0# * SW
            stTable.CntnsPst(i, 0).ptY = (-4 - 4 * i - 3.6) * SP - 4 * GpYn * SP - 4 * MultY * SP + GpWK
            stTable.CntnsPst(i, 1).ptX = 16.0# * SW
            stTable.CntnsPst(i, 1).ptY = (-4 - 4 * i - 3.6) * SP - 4 * GpYn * SP - 4 * MultY * SP + GpWK
            stTable.CntnsPst(i, 2).ptX = 75.0# * SW
            stTable.CntnsPst(i, 2).ptY = (-4 - 4 * i - 3.6) * SP - 4 * GpYn * SP - 4 * MultY * SP + GpWK
        Next

        ' Sum anchors sit 0.4 units above the bottom border, in the last row. For shapes other
        ' than DAIKEI, slots 0 and 1 stay at (0,0) because ReDim cleared them.
        If ShpNum = SHAPE.DAIKEI Then
            stTable.BtmSum1Pst(0).ptX = 45.0# * SW
            stTable.BtmSum1Pst(0).ptY = (-4 * TtlLne + 0.4) * SP + GpWK
            stTable.BtmSum1Pst(1).ptX = 75.0# * SW
            stTable.BtmSum1Pst(1).ptY = (-4 * TtlLne + 0.4) * SP + GpWK
            If DrwFlg = 1 Then
                stTable.BtmSum1Pst(2).ptX = 28.0# * SW
                stTable.BtmSum1Pst(2).ptY = (-4 * TtlLne + 0.4) * SP + GpWK
                stTable.BtmSum1Pst(3).ptX = 75.0# * SW
                stTable.BtmSum1Pst(3).ptY = (-4 * TtlLne + 0.4) * SP + GpWK
            End If
        Else
            If DrwFlg = 1 Then
                stTable.BtmSum1Pst(2).ptX = 28.0# * SW
                stTable.BtmSum1Pst(2).ptY = (-4 * TtlLne + 0.4) * SP + GpWK
                stTable.BtmSum1Pst(3).ptX = 75.0# * SW
                stTable.BtmSum1Pst(3).ptY = (-4 * TtlLne + 0.4) * SP + GpWK
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the signed shoelace area of the start points of iLine, computed as half the sum of
    ''' x(i)*(y(i+1)-y(i-1)) with indices wrapping at both ends; the result is positive for
    ''' counter-clockwise order with y up. Example: (0,0),(1,0),(1,1),(0,1) gives the terms 0, 1, 1
    ''' and 0, so the area is 1. iLine needs at least two entries, because i+1 is read when i is 0.
    ''' </summary>
    Public Function AreaCal() As Double
        ' This local hides the module-level dArea, so the shared value is left unchanged.
        Dim dArea As Double
        Dim Fx As Double
        Dim Pyob As Double
        Dim Pyup As Double
        Dim SumM As Double = 0.0#
        Dim i As Integer
        Dim UBnd As Integer

        UBnd = UBound(iLine)

        For i = 0 To UBnd

            If i = 0 Then

                Fx = iLine(i).stPoint.ptX
                Pyob = iLine(UBnd).stPoint.ptY
                Pyup = iLine(i + 1).stPoint.ptY

            ElseIf i < UBnd Then

                Fx = iLine(i).stPoint.ptX
                Pyob = iLine(i - 1).stPoint.ptY
                Pyup = iLine(i + 1).stPoint.ptY

            Else

                Fx = iLine(UBnd).stPoint.ptX
                Pyob = iLine(UBnd - 1).stPoint.ptY
                Pyup = iLine(0).stPoint.ptY

            End If

            SumM = SumM + Fx * (Pyup - Pyob)

        Next

        dArea = SumM / 2.0#

        Return dArea

    End Function

    ''' <summary>
    ''' Returns 16 fields cut at space positions. sLayer(i) is the text after the (i+1)th space up
    ''' to and including the next space, and sLayer(15) is everything after the 16th space; text
    ''' before the first space is dropped. With one to fifteen spaces a length turns negative and
    ''' Mid throws. With no spaces, fields 0 to 14 are empty and field 15 holds the whole string.
    ''' </summary>
    Public Function LayerSep(sLayerScale As String) As String()

        Dim ln As Integer
        Dim i As Integer
        Dim LSPn(15) As Integer
        Dim sLayer(15) As String

        ln = Len(sLayerScale)
        i = 0
        LSPn(0) = InStr(1, sLayerScale, " ")
        For i = 1 To 15
            LSPn(i) = InStr(LSPn(i - 1) + 1, sLayerScale, " ")
        Next i
        For i = 0 To 14
            sLayer(i) = Mid(sLayerScale, LSPn(i) + 1, LSPn(i + 1) - LSPn(i))
        Next i
        i = 15
        sLayer(i) = Right(sLayerScale, ln - LSPn(i))

        Return sLayer

    End Function

    ''' <summary>
    ''' Splits a header line at its spaces, the tag first: "hn x1 y1 x2 y2" gives "hn", "x1", "y1",
    ''' "x2", "y2". Runs of spaces count as one.
    ''' </summary>
    Public Function OrgnBrk(sLine As String) As String()

        Return sLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

    End Function

End Module
End Namespace
