' Builds drawing commands for one measured shape, or for the closing total row of its area table,
' as text lines in the shared list Hairetsu.sArrayJ, then rewrites that list and Hairetsu.sArrayD3
' to their files. DrwFlg 0 can emit outline, diagonal, dimension and height lines, labels near the
' shape's centre and one table row with formula and area; DrwFlg 1 emits only the total row.
' Inputs are shared state: the segments in Hairetsu.iLine, the shape kind, display flags, iRound,
' iDecimal, text sizes and the table layout in Hairetsu.stTable. The list ends in a spare slot
' that new lines fill before the array grows by one, so a "#" placed there survives only if
' nothing follows.
Imports System.IO
Namespace WindowsAppJwwMenseki
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' DrwFlg 0 builds a shape entry and DrwFlg 1 the table's total row; any other value only
    ''' closes the list with "#", updates sArrayD3 and rewrites both files. dLen1 to dLen3, dArea,
    ''' dAreaCon, dAreaSum and the display flags are not declared here, so they come from outside
    ''' this method and keep the values it leaves in them after it returns. The DrwFlg 0 path drops
    ''' the first list entry and then writes at index 0 or above, so it relies on the list holding
    ''' at least two entries when called.
    ''' </summary>
    Public Sub TextOut(ByVal DrwFlg As Integer)

        Dim k As Integer
        Dim i As Integer
        Dim sTxtTmp As String
        Dim j As Integer
        Dim dJhousu As Double
        Dim dX As Double
        Dim dY As Double
        Dim ptX1 As Double
        Dim ptY1 As Double
        Dim ptX2 As Double
        Dim ptY2 As Double
        Dim ptX3 As Double
        Dim ptY3 As Double
        Dim ptX4 As Double
        Dim ptY4 As Double
        Dim ptXp As Double
        Dim ptYp As Double
        Dim ptXs As Double
        Dim ptYs As Double
        Dim dXp As Double
        Dim dYp As Double
        ' Running sums of start-point coordinates for the anchor of a shape with five or more
        ' lines; they must start at zero because that loop only adds to them.
        Dim ptXadd As Double = 0
        Dim ptYadd As Double = 0
        Dim dVecX As Double
        Dim dVecY As Double
        ' Left untyped so it can take each item that MyCal.LineIntSec returns; Val turns each item
        ' into a number before it is stored.
        Dim strTmp
        ' Slots 0 and 1 hold the anchor for the name, area and count labels; slots 2 and 3 hold a
        ' triangle centroid used for the circled numbers of an irregular quadrilateral. Slots that
        ' are not written stay at 0, so a shape with fewer than three lines gets its labels at the
        ' origin.
        Dim dPlace(3) As Double
        Dim dSum As Double
        Dim ptXpq As Double
        Dim ptYpq As Double
        ' Horizontal shift added to every table coordinate. The DrwFlg 0 path sets it to 0 before
        ' the grid is drawn, and in the DrwFlg 1 path it keeps the default 0 of a local Double.
        Dim dXogise As Double
        Dim lD1 As Double
        Dim lD2 As Double
        Dim lD3 As Double
        Dim sLen1 As String
        Dim sLen2 As String
        Dim sLen3 As String
        Dim sVal1 As String
        Dim sVal2 As String
        Dim sVal3 As String
        Dim dAreaL As Double
        Dim dAreaR As Double
        Dim ptXq As Double
        Dim ptYq As Double
        Dim ptXr As Double
        Dim ptYr As Double
        Dim dAreaM As Double
        ' Direction vectors from each of the irregular quadrilateral's two side vertices to its
        ' foot on the diagonal; comparing them tells whether both vertices lie on the same side of
        ' that diagonal.
        Dim PntVecRu As Hairetsu.Vector
        Dim PntVecOt As Hairetsu.Vector
        ' Set to 1 when the two heights point opposite ways, so the area is the sum of the two
        ' triangles, and to 2 when they point the same way, so it is their difference. It selects
        ' both the consistency check and the signs printed in the two formula rows.
        Dim CngDrwFlg As Integer
        Dim sTxtTmp2 As String
        ' Character count used to right-align a number in a table cell; it counts the integer part
        ' of the value and adds one where a thousands comma will appear in the formatted text.
        Dim iMojiSu As Integer

        ' A shape entry: the list is first trimmed and its text-type entry refreshed, then drawing
        ' lines, labels and the table row follow in a fixed order, with line-type switches between
        ' the groups.
        If DrwFlg = 0 Then
            'Layer-------------------------------------------------
            i = UBound(Hairetsu.sArrayJ)
            ' Drops the first entry by shifting every later one down a slot and then shrinking the
            ' array by one; for {a, b, c} the result is {b, c}.
            For k = 0 To i - 1
                Hairetsu.sArrayJ(k) = Hairetsu.sArrayJ(k + 1)
            Next k

            ReDim Preserve Hairetsu.sArrayJ(i - 1)

            i = UBound(Hairetsu.sArrayJ)
            j = 0
            ' Scans the whole list and keeps the index of the last entry that starts with "cn"; j
            ' stays 0 when none does, so index 0 is then the one overwritten below.
            For k = 0 To i
                sTxtTmp = Hairetsu.sArrayJ(k)
                If Strings.Left(sTxtTmp, 2) = "cn" Then
                    j = k
                End If
            Next

            ' Overwrites that entry with the current text type, so the setting is updated in place
            ' rather than added a second time.
            Hairetsu.sArrayJ(j) = "cn" & Hairetsu.iCngTxtType
            ' The free last slot that every entry below writes into first.
            ReDim Preserve Hairetsu.sArrayJ(i + 1)
            ' Chooses the label anchor dPlace by line count: three lines use the corner average,
            ' four use the crossing of the diagonals, and five or more average the start points.
            ' With fewer than three lines nothing is computed and dPlace stays at 0.
            If UBound(Hairetsu.iLine) >= 2 Then
                '図形の中心座標を求める
                If UBound(Hairetsu.iLine) = 2 Then
                    ptX1 = Hairetsu.iLine(0).stPoint.ptX
                    ptY1 = Hairetsu.iLine(0).stPoint.ptY
                    ptX2 = Hairetsu.iLine(1).enPoint.ptX
                    ptY2 = Hairetsu.iLine(1).enPoint.ptY
                    ptX3 = Hairetsu.iLine(1).stPoint.ptX
                    ptY3 = Hairetsu.iLine(1).stPoint.ptY
                    dPlace(0) = (ptX1 + ptX2 + ptX3) / 3
                    dPlace(1) = (ptY1 + ptY2 + ptY3) / 3
                ElseIf UBound(Hairetsu.iLine) = 3 Then
                    ' For four chained lines, p1–p2 joins the first and third corners and p3–p4
                    ' the second and fourth, so both segments are diagonals. The same eight values
                    ' are reused by the crossing-diagonal lines written next.
                    ptX1 = Hairetsu.iLine(0).stPoint.ptX
                    ptY1 = Hairetsu.iLine(0).stPoint.ptY
                    ptX2 = Hairetsu.iLine(1).enPoint.ptX
                    ptY2 = Hairetsu.iLine(1).enPoint.ptY
                    ptX3 = Hairetsu.iLine(1).stPoint.ptX
                    ptY3 = Hairetsu.iLine(1).stPoint.ptY
                    ptX4 = Hairetsu.iLine(2).enPoint.ptX
                    ptY4 = Hairetsu.iLine(2).enPoint.ptY
                    k = 0
                    ' Each item MyCal.LineIntSec yields is parsed with Val into the next dPlace
                    ' slot in order; slots 0 and 1 are the ones later read as the anchor.
                    For Each strTmp In MyCal.LineIntSec(ptX1, ptY1, ptX2, ptY2, ptX3, ptY3, ptX4, ptY4)
                        dPlace(k) = Val(strTmp)
                        k = k + 1
                    Next
                Else ' 五角以上の場合
                    ' Averages start points only, so each corner of a closed chain counts once;
                    ' for a square with corners at 0 and 2000 on both axes the anchor is
                    ' (1000,1000). This corner average can differ from the area centroid when
                    ' corners are unevenly spread.
                    i = UBound(Hairetsu.iLine)
                    For k = 0 To i
                        ptX1 = Hairetsu.iLine(k).stPoint.ptX
                        ptY1 = Hairetsu.iLine(k).stPoint.ptY
                        ptXadd = ptXadd + ptX1
                        ptYadd = ptYadd + ptY1
                    Next
                    dPlace(0) = ptXadd / (UBound(Hairetsu.iLine) + 1)
                    dPlace(1) = ptYadd / (UBound(Hairetsu.iLine) + 1)
                End If


            End If

            'たすき掛け印字---------------------------------------------------
            If Hairetsu.bTasuki = True Then
                ' Crossing diagonals are written only for four lines, and they reuse ptX1 to ptY4
                ' from the anchor block, which holds exactly the two diagonals in that case.
                If UBound(Hairetsu.iLine) = 3 Then
                    i = UBound(Hairetsu.sArrayJ)
                    ' Grows by two so the old spare slot and the first new slot take the two
                    ' diagonals and the new last slot takes "#", which the next entry will
                    ' overwrite.
                    ReDim Preserve Hairetsu.sArrayJ(i + 2)
                    Hairetsu.sArrayJ(i) = ptX1 & " " & ptY1 & " " & ptX2 & " " & ptY2
                    Hairetsu.sArrayJ(i + 1) = ptX3 & " " & ptY3 & " " & ptX4 & " " & ptY4
                    Hairetsu.sArrayJ(i + 2) = "#"
                Else
                    ' Any other line count only shows a notice and writes no diagonals; the rest
                    ' of the entry is still built.
                    MessageBox.Show("たすき掛けは四角形の場合のみ描画されます。", "注意")
                End If
            End If

            '外形印字---------------------------------------------------
            If Hairetsu.bGaikei = True Then
                i = UBound(Hairetsu.iLine)
                For k = 0 To i
                    ptX1 = Hairetsu.iLine(k).stPoint.ptX
                    ptY1 = Hairetsu.iLine(k).stPoint.ptY
                    ptX2 = Hairetsu.iLine(k).enPoint.ptX
                    ptY2 = Hairetsu.iLine(k).enPoint.ptY
                    ' i is reassigned inside the loop, but a For bound is evaluated once when the
                    ' loop starts, so the loop still visits every line of Hairetsu.iLine.
                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    ' A plain line entry is four space-separated numbers, start x and y then end x
                    ' and y; the same layout is used for every segment in the list.
                    Hairetsu.sArrayJ(i) = ptX1 & " " & ptY1 & " " & ptX2 & " " & ptY2
                Next
                i = UBound(Hairetsu.sArrayJ)
                ' Marks the end of the outline group in the spare slot without growing; the next
                ' entry written goes into this same slot.
                Hairetsu.sArrayJ(i) = "#"
            End If


            'Layer番号---------------------------------------------------
            If Hairetsu.bSunpou = True Then
                For k = 0 To UBound(Hairetsu.iLine)
                    If Hairetsu.ShpNum = SHAPE.SIKAKU AndAlso k = 2 Then Exit For

                    ptX1 = Hairetsu.iLine(k).stPoint.ptX
                    ptY1 = Hairetsu.iLine(k).stPoint.ptY
                    ptX2 = Hairetsu.iLine(k).enPoint.ptX
                    ptY2 = Hairetsu.iLine(k).enPoint.ptY
                    ''距離計算
                    dSum = Math.Sqrt((ptX2 - ptX1) ^ 2 + (ptY2 - ptY1) ^ 2)
                    If k = 0 Then
                        dLen1 = dSum
                    ElseIf k = 1 Then
                        dLen2 = dSum
                    End If
                    ''小数点以下表示
                    If iRound = 2 Then 'RoundUP切上げ
                        dSum = Math.Ceiling(dSum - CDec(0.0000001))
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dSum = Math.Floor(dSum + CDec(0.0000001))
                    Else ''四捨五入とkonmaの場合
                        ' Math.Round without a midpoint mode rounds halves to even, so 2500.5
                        ' becomes 2500 while 2501.5 becomes 2502.
                        dSum = Math.Round(dSum, 0)
                    End If
                    ' The label is laid along the side starting from its midpoint, and dVecX and
                    ' dVecY become the text direction written into the entry.
                    dVecX = ptX2 - ptX1
                    dVecY = ptY2 - ptY1
                    ptX3 = (ptX1 + ptX2) / 2
                    ptY3 = (ptY1 + ptY2) / 2

                    ' The vector from MyCal.AxisToUnitC for the same two points gives the
                    ' direction in which the label start is shifted; the call is made twice, once
                    ' per component.
                    ptXpq = MyCal.AxisToUnitC(ptX1, ptY1, ptX2, ptY2).amtX
                    ptYpq = MyCal.AxisToUnitC(ptX1, ptY1, ptX2, ptY2).amtY

                    ' These cases keep the text direction between -45 and 135 degrees so labels do
                    ' not read upside down: vectors pointing down-left or straight down, steeply
                    ' down-right, or shallowly up-left are reversed. Reversed cases shift the
                    ' start with a plus sign along the AxisToUnitC vector, kept cases with a minus
                    ' sign.
                    If dVecX <= 0 And dVecY < 0 Then
                        dVecX = dVecX * -1
                        dVecY = dVecY * -1
                        ' The shift is a quarter of Len × siTxtTypeW / iScale: a label "3640" has
                        ' 4 characters, so the start moves by 4 × siTxtTypeW / iScale / 4, exactly
                        ' one siTxtTypeW / iScale.
                        ptX3 = ptX3 + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        ptY3 = ptY3 + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                    ElseIf dVecX > 0 And dVecY < 0 Then
                        ' Down-right sides steeper than 45 degrees are reversed to point up-left;
                        ' shallower ones, and exactly 45 degrees, keep their direction.
                        If Math.Abs(dVecY / dVecX) > 1 Then
                            dVecX = dVecX * -1
                            dVecY = dVecY * -1
                            ptX3 = ptX3 + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                            ptY3 = ptY3 + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        Else
                            ptX3 = ptX3 + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                            ptY3 = ptY3 + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        End If
                    ElseIf dVecX < 0 And dVecY >= 0 Then
                        ' Up-left sides shallower than 45 degrees are reversed to point
                        ' down-right; steeper ones, and exactly 45 degrees, keep theirs. dVecX is
                        ' strictly negative here, so the slope division has a nonzero divisor.
                        If Math.Abs(dVecY / dVecX) < 1 Then
                            dVecX = dVecX * -1
                            dVecY = dVecY * -1
                            ptX3 = ptX3 + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                            ptY3 = ptY3 + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        Else
                            ptX3 = ptX3 + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                            ptY3 = ptY3 + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        End If
                    Else
                        ptX3 = ptX3 + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        ptY3 = ptY3 + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                    End If


                    ' A text entry is "ch", the start point, the direction vector and then the
                    ' text after one double quote. Growing first and writing at the old last index
                    ' fills the spare slot and leaves a new one.
                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Hairetsu.sArrayJ(i) = "ch " & ptX3 & " " & ptY3 & " " & dVecX & " " & dVecY & " " & """" & dSum

                Next
            End If
            '*******************************************************************************


            If ShpNum = SHAPE.SANKAKU Then
                ' Base and height are computed even when dimensions are off, because the formula
                ' and the area need them. Only the writing depends on bSunpou.
                ' p1 is the start of the first line, p2 its end, and p3 the end of the second
                ' line.
                ptX1 = Hairetsu.iLine(0).stPoint.ptX
                ptY1 = Hairetsu.iLine(0).stPoint.ptY
                ptX2 = Hairetsu.iLine(0).enPoint.ptX
                ptY2 = Hairetsu.iLine(0).enPoint.ptY
                ptX3 = Hairetsu.iLine(1).enPoint.ptX
                ptY3 = Hairetsu.iLine(1).enPoint.ptY
                '点から線に下ろした垂線の足の座標を求める
                ptX4 = MyCal.NormalPntToSegLineC(ptX1, ptY1, ptX2, ptY2, ptX3, ptY3).ptX
                ptY4 = MyCal.NormalPntToSegLineC(ptX1, ptY1, ptX2, ptY2, ptX3, ptY3).ptY
                ''交点が線分上に存在するか否か
                If MyCal.JdgLineSegPoint(ptX4, ptY4, ptX2, ptY2, ptX3, ptY3) = True Then
                    ptXq = ptX1
                    ptYq = ptY1
                    ptXr = ptX4
                    ptYr = ptY4
                    ' dLen1 becomes the base p2–p3 and dLen2 the height from p1 to its foot,
                    ' replacing the side lengths stored by the dimension loop.
                    dLen1 = Math.Sqrt((ptX3 - ptX2) ^ 2 + (ptY3 - ptY2) ^ 2)
                    dLen2 = Math.Sqrt((ptXr - ptXq) ^ 2 + (ptYr - ptYq) ^ 2)
                Else
                    ' Second try: the height from p2 onto the side p3–p1, with p1 and p3 as its
                    ' ends.
                    ptXp = MyCal.NormalPntToSegLineC(ptX2, ptY2, ptX3, ptY3, ptX1, ptY1).ptX
                    ptYp = MyCal.NormalPntToSegLineC(ptX2, ptY2, ptX3, ptY3, ptX1, ptY1).ptY
                    If MyCal.JdgLineSegPoint(ptXp, ptYp, ptX3, ptY3, ptX1, ptY1) = True Then
                        ptXq = ptX2
                        ptYq = ptY2
                        ptXr = ptXp
                        ptYr = ptYp
                        dLen1 = Math.Sqrt((ptX3 - ptX1) ^ 2 + (ptY3 - ptY1) ^ 2)
                        dLen2 = Math.Sqrt((ptXr - ptXq) ^ 2 + (ptYr - ptYq) ^ 2)
                    Else
                        ' A triangle has at most one obtuse angle; if both tries failed, that
                        ' angle is at p3, so the foot from p3 lands on p1–p2 and no further check
                        ' is made.
                        ptXs = MyCal.NormalPntToSegLineC(ptX3, ptY3, ptX1, ptY1, ptX2, ptY2).ptX
                        ptYs = MyCal.NormalPntToSegLineC(ptX3, ptY3, ptX1, ptY1, ptX2, ptY2).ptY
                        ptXq = ptX3
                        ptYq = ptY3
                        ptXr = ptXs
                        ptYr = ptYs
                        dLen1 = Math.Sqrt((ptX2 - ptX1) ^ 2 + (ptY2 - ptY1) ^ 2)
                        dLen2 = Math.Sqrt((ptXr - ptXq) ^ 2 + (ptYr - ptYq) ^ 2)
                    End If

                End If
                If bSunpou = True Then
                    'q-rの線を書き込む
                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "lt" & 3
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Hairetsu.sArrayJ(i) = ptXq & " " & ptYq & " " & ptXr & " " & ptYr

                    ''小数点以下表示
                    If iRound = 2 Then 'RoundUP切上げ
                        ' The height label uses the same rounding rules as the side labels,
                        ' applied to the unrounded height dLen2.
                        dSum = Math.Ceiling(dLen2 - CDec(0.0000001))
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dSum = Math.Floor(dLen2 + CDec(0.0000001))
                    Else ''四捨五入とkonmaの場合
                        dSum = Math.Round(dLen2, 0)
                    End If
                    ' The vector runs from q, the vertex, to r, the foot, so the label starts at
                    ' the middle of the height line before the direction rules adjust it.
                    dVecX = ptXr - ptXq
                    dVecY = ptYr - ptYq
                    ptXp = (ptXq + ptXr) / 2
                    ptYp = (ptYq + ptYr) / 2

                    ptXpq = MyCal.AxisToUnitC(ptXq, ptYq, ptXr, ptYr).amtX
                    ptYpq = MyCal.AxisToUnitC(ptXq, ptYq, ptXr, ptYr).amtY

                    ' Same direction and shift rules as the side labels, applied to the height,
                    ' with ptXp and ptYp as the label start.
                    If dVecX <= 0 And dVecY < 0 Then
                        dVecX = dVecX * -1
                        dVecY = dVecY * -1
                        ptXp = ptXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        ptYp = ptYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                    ElseIf dVecX > 0 And dVecY < 0 Then
                        If Math.Abs(dVecY / dVecX) > 1 Then
                            dVecX = dVecX * -1
                            dVecY = dVecY * -1
                            ptXp = ptXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                            ptYp = ptYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        Else
                            ptXp = ptXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                            ptYp = ptYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        End If
                    ElseIf dVecX < 0 And dVecY >= 0 Then
                        If Math.Abs(dVecY / dVecX) < 1 Then
                            dVecX = dVecX * -1
                            dVecY = dVecY * -1
                            ptXp = ptXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                            ptYp = ptYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        Else
                            ptXp = ptXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                            ptYp = ptYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        End If
                    Else
                        ptXp = ptXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        ptYp = ptYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                    End If


                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    ' Height label entry, the last line of the triangle's dimension group.
                    Hairetsu.sArrayJ(i) = "ch " & ptXp & " " & ptYp & " " & dVecX & " " & dVecY & " " & """" & dSum
                    'Layer番号---------------------------------------------------


                    i = UBound(Hairetsu.sArrayJ)
                    ' Closes the triangle's dimension group with "#" in the spare slot without
                    ' growing, so the "lt1" entry written next replaces it.
                    Hairetsu.sArrayJ(i) = "#"

                End If
            ElseIf ShpNum = SHAPE.DAIKEI Then
                ptX1 = Hairetsu.iLine(0).stPoint.ptX
                ptY1 = Hairetsu.iLine(0).stPoint.ptY
                ptX2 = Hairetsu.iLine(0).enPoint.ptX
                ptY2 = Hairetsu.iLine(0).enPoint.ptY
                ptX3 = Hairetsu.iLine(1).enPoint.ptX
                ptY3 = Hairetsu.iLine(1).enPoint.ptY

                '点から線に下ろした垂線の足の座標を求める
                ptX4 = MyCal.NormalPntToSegLineC(ptX2, ptY2, ptX1, ptY1, ptX3, ptY3).ptX
                ptY4 = MyCal.NormalPntToSegLineC(ptX2, ptY2, ptX1, ptY1, ptX3, ptY3).ptY
                ptXp = Hairetsu.iLine(2).enPoint.ptX
                ptYp = Hairetsu.iLine(2).enPoint.ptY
                ' Foot of the perpendicular from pp onto the same diagonal, the end of the second
                ' height.
                ptXs = MyCal.NormalPntToSegLineC(ptXp, ptYp, ptX1, ptY1, ptX3, ptY3).ptX
                ptYs = MyCal.NormalPntToSegLineC(ptXp, ptYp, ptX1, ptY1, ptX3, ptY3).ptY


                ' Compares the directions from each vertex to its foot. If p2 and pp lie on
                ' opposite sides of the diagonal the two vectors point opposite ways; if on the
                ' same side they point the same way.
                PntVecRu.amtX = MyCal.AxisToUnitC(ptX2, ptY2, ptX4, ptY4).amtX
                PntVecRu.amtY = MyCal.AxisToUnitC(ptX2, ptY2, ptX4, ptY4).amtY
                PntVecOt.amtX = MyCal.AxisToUnitC(ptXp, ptYp, ptXs, ptYs).amtX
                PntVecOt.amtY = MyCal.AxisToUnitC(ptXp, ptYp, ptXs, ptYs).amtY
                ' Both components must differ by less than 0.1 to count as the same direction, as
                ' with (0.6, 0.8) and (0.62, 0.79); that gives CngDrwFlg 2, anything else gives 1.
                If Math.Abs(PntVecRu.amtX - PntVecOt.amtX) < 0.1 And Math.Abs(PntVecRu.amtY - PntVecOt.amtY) < 0.1 Then
                    CngDrwFlg = 2
                Else
                    CngDrwFlg = 1
                End If


                ' "lt3" is written here whatever the flags, unlike the triangle branch, so the
                ' line-type switch appears even when no diagonal or height lines follow it.
                i = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(i) = "lt" & 3
                ReDim Preserve Hairetsu.sArrayJ(i + 1)


                ' The diagonal is written when either the table or the dimensions are on; the two
                ' height lines that follow need bSunpou.
                If bKyuHyou = True Or bSunpou = True Then
                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Hairetsu.sArrayJ(i) = ptX1 & " " & ptY1 & " " & ptX3 & " " & ptY3
                End If

                If bSunpou = True Then
                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    ' Height from p2 to its foot, then the height from pp to its foot; both end on
                    ' the diagonal's line.
                    Hairetsu.sArrayJ(i) = ptX2 & " " & ptY2 & " " & ptX4 & " " & ptY4

                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Hairetsu.sArrayJ(i) = ptXp & " " & ptYp & " " & ptXs & " " & ptYs
                End If

                If bSunpou = True Then

                    ''交点が線分上に存在するか否か
                    If MyCal.JdgLineSegPoint(ptX4, ptY4, ptX1, ptY1, ptX3, ptY3) = False Then
                        ''近い方の端点まで線を延長する
                        If ((ptX4 - ptX1) ^ 2 + (ptY4 - ptY1) ^ 2) < ((ptX4 - ptX3) ^ 2 + (ptY4 - ptY3) ^ 2) Then
                            i = UBound(Hairetsu.sArrayJ)
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)
                            Hairetsu.sArrayJ(i) = ptX4 & " " & ptY4 & " " & ptX1 & " " & ptY1
                        Else
                            i = UBound(Hairetsu.sArrayJ)
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)
                            Hairetsu.sArrayJ(i) = ptX4 & " " & ptY4 & " " & ptX3 & " " & ptY3
                        End If
                    End If
                    ''交点が線分上に存在するか否か
                    If MyCal.JdgLineSegPoint(ptXs, ptYs, ptX1, ptY1, ptX3, ptY3) = False Then
                        ''近い方の端点まで線を延長する
                        If ((ptXs - ptX1) ^ 2 + (ptYs - ptY1) ^ 2) < ((ptXs - ptX3) ^ 2 + (ptYs - ptY3) ^ 2) Then
                            i = UBound(Hairetsu.sArrayJ)
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)
                            Hairetsu.sArrayJ(i) = ptXs & " " & ptYs & " " & ptX1 & " " & ptY1
                        Else
                            i = UBound(Hairetsu.sArrayJ)
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)
                            Hairetsu.sArrayJ(i) = ptXs & " " & ptYs & " " & ptX3 & " " & ptY3
                        End If
                    End If
                End If


                'T1の長さ
                dSum = Math.Sqrt((ptX3 - ptX1) ^ 2 + (ptY3 - ptY1) ^ 2)
                ' dLen1 is the full diagonal p1–p3, the base shared by both triangles and the
                ' first factor of both formula rows.
                dLen1 = dSum
                ''小数点以下表示
                If iRound = 2 Then 'RoundUP切上げ
                    ' The diagonal's label value follows iRound exactly like the side labels; only
                    ' the stored dLen1 stays unrounded.
                    dSum = Math.Ceiling(dSum - CDec(0.0000001))
                ElseIf iRound = 3 Then ' RoundDOWN
                    dSum = Math.Floor(dSum + CDec(0.0000001))
                Else ''四捨五入とkonmaの場合
                    dSum = Math.Round(dSum, 0)
                End If
                dVecX = ptX3 - ptX1
                dVecY = ptY3 - ptY1
                dXp = (ptX3 + ptX1) / 2
                dYp = (ptY3 + ptY1) / 2

                ' The diagonal label uses the same direction and shift rules as the side labels,
                ' with dXp and dYp as its start.
                ptXpq = MyCal.AxisToUnitC(ptX1, ptY1, ptX3, ptY3).amtX
                ptYpq = MyCal.AxisToUnitC(ptX1, ptY1, ptX3, ptY3).amtY

                If dVecX <= 0 And dVecY < 0 Then
                    dVecX = dVecX * -1
                    dVecY = dVecY * -1
                    dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                    dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                ElseIf dVecX > 0 And dVecY < 0 Then
                    If Math.Abs(dVecY / dVecX) > 1 Then
                        dVecX = dVecX * -1
                        dVecY = dVecY * -1
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                    Else
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                    End If
                ElseIf dVecX < 0 And dVecY >= 0 Then
                    If Math.Abs(dVecY / dVecX) < 1 Then
                        dVecX = dVecX * -1
                        dVecY = dVecY * -1
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                    Else
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                    End If
                Else
                    dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                    dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                End If

                ' Labels are written only with bSunpou, but the lengths are stored in every case,
                ' because the area check and the formula below read dLen1 to dLen3.
                If bSunpou = True Then
                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Hairetsu.sArrayJ(i) = "ch " & dXp & " " & dYp & " " & dVecX & " " & dVecY & " " & """" & dSum
                End If
                'T2の長さ
                dSum = Math.Sqrt((ptX4 - ptX2) ^ 2 + (ptY4 - ptY2) ^ 2)
                ' dLen2 is the height from p2 to its foot, the factor of triangle A.
                dLen2 = dSum

                ''小数点以下表示
                If iRound = 2 Then 'RoundUP切上げ
                    dSum = Math.Ceiling(dSum - CDec(0.0000001))
                ElseIf iRound = 3 Then ' RoundDOWN
                    dSum = Math.Floor(dSum + CDec(0.0000001))
                Else ''四捨五入とkonmaの場合
                    dSum = Math.Round(dSum, 0)
                End If
                dVecX = ptX4 - ptX2
                dVecY = ptY4 - ptY2
                dXp = (ptX4 + ptX2) / 2
                dYp = (ptY4 + ptY2) / 2

                ptXpq = MyCal.AxisToUnitC(ptX2, ptY2, ptX4, ptY4).amtX
                ptYpq = MyCal.AxisToUnitC(ptX2, ptY2, ptX4, ptY4).amtY

                If dVecX <= 0 And dVecY < 0 Then
                    dVecX = dVecX * -1
                    dVecY = dVecY * -1
                    dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                    dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                ElseIf dVecX > 0 And dVecY < 0 Then
                    If Math.Abs(dVecY / dVecX) > 1 Then
                        dVecX = dVecX * -1
                        dVecY = dVecY * -1
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                    Else
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                    End If
                ElseIf dVecX < 0 And dVecY >= 0 Then
                    If Math.Abs(dVecY / dVecX) < 1 Then
                        dVecX = dVecX * -1
                        dVecY = dVecY * -1
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                    Else
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                    End If
                Else
                    dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                    dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                End If

                If bSunpou = True Then
                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Hairetsu.sArrayJ(i) = "ch " & dXp & " " & dYp & " " & dVecX & " " & dVecY & " " & """" & dSum
                End If

                'T3の長さ
                dSum = Math.Sqrt((ptXs - ptXp) ^ 2 + (ptYs - ptYp) ^ 2)
                ' dLen3 is the height from pp to its foot, the factor of triangle B; its label
                ' follows the same rounding and placement.
                dLen3 = dSum
                ''小数点以下表示
                If iRound = 2 Then 'RoundUP切上げ
                    dSum = Math.Ceiling(dSum - CDec(0.0000001))
                ElseIf iRound = 3 Then ' RoundDOWN
                    dSum = Math.Floor(dSum + CDec(0.0000001))
                Else ''四捨五入とkonmaの場合
                    dSum = Math.Round(dSum, 0)
                End If
                dVecX = ptXs - ptXp
                dVecY = ptYs - ptYp
                dXp = (ptXs + ptXp) / 2
                dYp = (ptYs + ptYp) / 2

                ptXpq = MyCal.AxisToUnitC(ptXp, ptYp, ptXs, ptYs).amtX
                ptYpq = MyCal.AxisToUnitC(ptXp, ptYp, ptXs, ptYs).amtY

                If dVecX <= 0 And dVecY < 0 Then
                    dVecX = dVecX * -1
                    dVecY = dVecY * -1
                    dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                    dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                ElseIf dVecX > 0 And dVecY < 0 Then
                    If Math.Abs(dVecY / dVecX) > 1 Then
                        dVecX = dVecX * -1
                        dVecY = dVecY * -1
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                    Else
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                    End If
                ElseIf dVecX < 0 And dVecY >= 0 Then
                    If Math.Abs(dVecY / dVecX) < 1 Then
                        dVecX = dVecX * -1
                        dVecY = dVecY * -1
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2
                    Else
                        dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                    End If
                Else
                    dXp = dXp + ptXpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                    dYp = dYp + ptYpq * (Len(dSum.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                End If


                ' The T3 label is the last line of this dimension group; no "#" follows it here,
                ' and the "lt1" entry written next takes the spare slot.
                If bSunpou = True Then
                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Hairetsu.sArrayJ(i) = "ch " & dXp & " " & dYp & " " & dVecX & " " & dVecY & " " & """" & dSum
                End If

                ' Checks the split against dArea, which is set outside this method. Lengths are
                ' divided by 1000 to match the metre units of the formula column, and a gap of 0.1
                ' or more shows an error dialog.
                If CngDrwFlg = 1 Then
                    ' Opposite sides: the two triangles add. A 5 m diagonal with heights 2 m and 3
                    ' m gives 5 and 7.5, total 12.5.
                    If Not (Math.Abs(dLen1 / 1000 * dLen2 / 1000 / 2 + dLen1 / 1000 * dLen3 / 1000 / 2 - dArea) < 0.1) Then
                        MessageBox.Show("不整形な四角形の面積算定に問題があります。" & vbCrLf & (dLen1 / 1000 * dLen2 / 1000 / 2 + dLen1 / 1000 * dLen3 / 1000 / 2) & vbCrLf & 1835 & vbCrLf & dArea, "エラー")
                    End If
                ElseIf CngDrwFlg = 2 Then
                    ' Same side: the smaller triangle is taken from the larger, so the same
                    ' numbers give |5 - 7.5| = 2.5.
                    If Not (Math.Abs(Math.Abs(dLen1 / 1000 * dLen2 / 1000 / 2 - dLen1 / 1000 * dLen3 / 1000 / 2) - dArea) < 0.1) Then
                        MessageBox.Show("不整形な四角形の面積算定に問題があります。" & vbCrLf & Math.Abs(dLen1 / 1000 * dLen2 / 1000 / 2 - dLen1 / 1000 * dLen3 / 1000 / 2) & vbCrLf & 1843 & vbCrLf & dArea, "エラー")
                    End If
                Else
                    MessageBox.Show("不整形な四角形の面積算定に問題があります。" & vbCrLf & 1848, "エラー")
                End If

            End If

            'Layer番号---------------------------------------------------
            i = UBound(Hairetsu.sArrayJ)

            ' Switches back to line type 1 for the labels and table lines that follow.
            Hairetsu.sArrayJ(i) = "lt" & 1
            ReDim Preserve Hairetsu.sArrayJ(i + 1)


            ' Labels near the shape: the irregular quadrilateral puts its circled numbers at its
            ' two triangle centroids, while other shapes put their number at the anchor dPlace.
            If ShpNum = SHAPE.DAIKEI Then
                If bSitsu = True Then
                    sTxtTmp = sSitsuName
                    ' The name is centred on the anchor: dX is half of Len × siTxtTypeW / iScale.
                    ' dY equals -siTxtTypeH / iScale / 1.75, so subtracting it lifts the name
                    ' above the anchor, while the area text goes below.
                    dX = (Len(sTxtTmp) * siTxtTypeW / 2) / iScale
                    dY = ((siTxtTypeH - (siTxtTypeH * 2)) / iScale) / 1.75
                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    ' The name takes the spare slot and "#" goes into the new last slot; the next
                    ' entry overwrites that "#".
                    Hairetsu.sArrayJ(i) = "ch " & dPlace(0) - dX & " " & dPlace(1) - dY & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    Hairetsu.sArrayJ(i + 1) = "#"

                End If

                If bKyuHyou = True Then
                    ' The two entry numbers, FrstNum + TtlNum and the one after it, mark the two
                    ' triangles, and each is drawn as text plus a circle.
                    sTxtTmp = FrstNum + TtlNum
                    ptX1 = iLine(0).stPoint.ptX
                    ptY1 = iLine(0).stPoint.ptY
                    ptX2 = iLine(0).enPoint.ptX
                    ptY2 = iLine(0).enPoint.ptY
                    ptX3 = iLine(1).enPoint.ptX
                    ptY3 = iLine(1).enPoint.ptY

                    ' dX works out to Len × siTxtTypeW / iScale / 4, and the circle below adds the
                    ' same amount back, so the circle centre sits exactly on the centroid while
                    ' the text starts left of it.
                    dX = ((Len(sTxtTmp) * siTxtTypeW / 2) / iScale) - ((sTxtTmp.Length * siTxtTypeW / iScale) / 4)
                    dY = 0

                    ' Centroid of the first triangle p1, p2, p3; for corners (0,0), (4000,0) and
                    ' (2000,3000) it is (2000,1000).
                    dPlace(2) = (ptX1 + ptX2 + ptX3) / 3
                    dPlace(3) = (ptY1 + ptY2 + ptY3) / 3

                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Hairetsu.sArrayJ(i) = "ch " & dPlace(2) - dX & " " & dPlace(3) - dY & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    Hairetsu.sArrayJ(i + 1) = "#"

                    i = UBound(Hairetsu.sArrayJ)
                    ' A "ci" entry: centre x and y, then 0.6 × siTxtTypeH / iScale. The centre is
                    ' raised by 0.535 text heights so the circle surrounds the number rather than
                    ' its baseline.
                    Hairetsu.sArrayJ(i) = "ci " & dPlace(2) - dX + ((sTxtTmp.Length * siTxtTypeW / iScale) / 4) & " " & dPlace(3) - dY + ((siTxtTypeH / iScale) / 2 * 1.07) & " " & (siTxtTypeH / iScale * 1.2) / 2
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                    sTxtTmp = FrstNum + TtlNum + 1

                    ptX1 = iLine(2).stPoint.ptX
                    ptY1 = iLine(2).stPoint.ptY
                    ptX2 = iLine(2).enPoint.ptX
                    ptY2 = iLine(2).enPoint.ptY
                    ptX3 = iLine(3).enPoint.ptX
                    ptY3 = iLine(3).enPoint.ptY

                    dPlace(2) = (ptX1 + ptX2 + ptX3) / 3
                    dPlace(3) = (ptY1 + ptY2 + ptY3) / 3

                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    ' The second number follows the same text-then-circle order, using the same dX
                    ' because both numbers are measured from the first number's length.
                    Hairetsu.sArrayJ(i) = "ch " & dPlace(2) - dX & " " & dPlace(3) - dY & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    Hairetsu.sArrayJ(i + 1) = "#"

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ci " & dPlace(2) - dX + ((sTxtTmp.Length * siTxtTypeW / iScale) / 4) & " " & dPlace(3) - dY + ((siTxtTypeH / iScale) / 2 * 1.07) & " " & (siTxtTypeH / iScale * 1.2) / 2
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)


                End If
            Else
                If bSitsu = True Then
                    sTxtTmp = sSitsuName
                    dX = (Len(sTxtTmp) * siTxtTypeW / 2) / iScale
                    If bRuikei = True Then
                        ' With bRuikei the name is lifted by 3.75 text heights instead of 1 (both
                        ' before the 1.75 divisor), leaving room for the circled number between
                        ' the name and the anchor.
                        dY = ((siTxtTypeH - (siTxtTypeH * 4.75)) / iScale) / 1.75
                    Else
                        dY = ((siTxtTypeH - (siTxtTypeH * 2)) / iScale) / 1.75
                    End If
                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Hairetsu.sArrayJ(i) = "ch " & dPlace(0) - dX & " " & dPlace(1) - dY & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    Hairetsu.sArrayJ(i + 1) = "#"
                End If
                If bRuikei = True Then
                    sTxtTmp = FrstNum + TtlNum

                    If (k + 1) < 10 Then
                        dX = ((Len(sTxtTmp) * siTxtTypeW / 2) / iScale) - ((sTxtTmp.Length * siTxtTypeW / iScale) / 4)
                    Else
                        dX = ((Len(sTxtTmp) * siTxtTypeW / 2) / iScale) - ((sTxtTmp.Length * siTxtTypeW / iScale) / 8)
                    End If

                    ' dY equals -0.675 × siTxtTypeH / iScale, so the running number sits 0.675
                    ' text heights above the anchor, below the raised name.
                    dY = ((siTxtTypeH - (siTxtTypeH * 2.35)) / iScale) / 2

                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Hairetsu.sArrayJ(i) = "ch " & dPlace(0) - dX & " " & dPlace(1) - dY & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    Hairetsu.sArrayJ(i + 1) = "#"

                    i = UBound(Hairetsu.sArrayJ)
                    ' When dX uses the quarter term, the circle centre falls exactly on dPlace(0);
                    ' with the eighth term it sits an eighth of the text width left of it.
                    Hairetsu.sArrayJ(i) = "ci " & dPlace(0) - dX + ((sTxtTmp.Length * siTxtTypeW / iScale) / 4) & " " & dPlace(1) - dY + ((siTxtTypeH / iScale) / 2 * 1.07) & " " & (siTxtTypeH / iScale * 1.2) / 2
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                End If
            End If

            If bKyuHyou = True Then

                ' The table grid is drawn in line type 1; its lines come from Hairetsu.stTable in
                ' table units and are placed by returnPnt and scaled by 1 / iScale.
                i = UBound(Hairetsu.sArrayJ)

                Hairetsu.sArrayJ(i) = "lt" & 1
                ReDim Preserve Hairetsu.sArrayJ(i + 1)

                'Layer番号---------------------------------------------------

                dXogise = 0.0
                For k = 0 To UBound(Hairetsu.stTable.Rows)
                    ' Table coordinates are relative and unscaled: a row end at (2000, 0) with
                    ' iScale 100 lands 20 units right of returnPnt(0).
                    ptX1 = returnPnt(0) + (Hairetsu.stTable.Rows(k).stPoint.ptX / iScale) + dXogise
                    ptY1 = returnPnt(1) + (Hairetsu.stTable.Rows(k).stPoint.ptY / iScale)
                    ptX2 = returnPnt(0) + (Hairetsu.stTable.Rows(k).enPoint.ptX / iScale) + dXogise
                    ptY2 = returnPnt(1) + (Hairetsu.stTable.Rows(k).enPoint.ptY / iScale)

                    'Layer番号---------------------------------------------------
                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = ptX1 & " " & ptY1 & " " & ptX2 & " " & ptY2
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    'Layer番号---------------------------------------------------


                Next

                For k = 0 To UBound(Hairetsu.stTable.Columns)
                    ' Column 1 is left out when there are no running numbers and the shape is not
                    ' an irregular quadrilateral; the number heading below uses the same
                    ' condition, so column and heading appear together.
                    If bRuikei = False And k = 1 And ShpNum <> SHAPE.DAIKEI Then

                    Else
                        ptX1 = returnPnt(0) + (Hairetsu.stTable.Columns(k).stPoint.ptX / iScale) + dXogise
                        ptY1 = returnPnt(1) + (Hairetsu.stTable.Columns(k).stPoint.ptY / iScale)
                        ptX2 = returnPnt(0) + (Hairetsu.stTable.Columns(k).enPoint.ptX / iScale) + dXogise
                        ptY2 = returnPnt(1) + (Hairetsu.stTable.Columns(k).enPoint.ptY / iScale)

                        'Layer番号---------------------------------------------------
                        i = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(i) = ptX1 & " " & ptY1 & " " & ptX2 & " " & ptY2
                        ReDim Preserve Hairetsu.sArrayJ(i + 1)
                        'Layer番号---------------------------------------------------
                    End If
                Next

                '筆名があれば見出し位置に表示する。
                If sSitsuName <> "" Then
                    ' The name goes to the table's heading position whenever sSitsuName is
                    ' non-empty, independent of bSitsu.
                    sTxtTmp = sSitsuName

                    ' MidashPst is the heading position in table units, converted the same way as
                    ' the grid lines.
                    ptX1 = returnPnt(0) + (Hairetsu.stTable.MidashPst.ptX / iScale) + dXogise
                    ptY1 = returnPnt(1) + (Hairetsu.stTable.MidashPst.ptY / iScale)

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                End If

                ' iReadNum -1 marks the first entry, which also writes the column headings: number
                ' (when the number column exists), formula in metres and area in square metres.
                If iReadNum = -1 Then
                    If Not (bRuikei = False And ShpNum <> SHAPE.DAIKEI) Then
                        sTxtTmp = "番号"

                        If k + 1 < 10 Then
                            ptX1 = returnPnt(0) + (Hairetsu.stTable.TopMdsPst(0).ptX / iScale) + dXogise
                        Else
                            ptX1 = returnPnt(0) + (Hairetsu.stTable.TopMdsPst(0).ptX / iScale) + dXogise - ((sTxtTmp.Length * siTxtTypeW / iScale) / 8)
                        End If

                        ptY1 = returnPnt(1) + (Hairetsu.stTable.TopMdsPst(0).ptY / iScale)

                        i = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                        ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    End If

                    sTxtTmp = "計算式(m)"

                    ' The formula and area headings at TopMdsPst(1) and (2) are written for every
                    ' first entry, whether or not the number column exists.
                    ptX1 = returnPnt(0) + (Hairetsu.stTable.TopMdsPst(1).ptX / iScale) + dXogise
                    ptY1 = returnPnt(1) + (Hairetsu.stTable.TopMdsPst(1).ptY / iScale)

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                    sTxtTmp = "面積(㎡)"

                    ptX1 = returnPnt(0) + (Hairetsu.stTable.TopMdsPst(2).ptX / iScale) + dXogise
                    ptY1 = returnPnt(1) + (Hairetsu.stTable.TopMdsPst(2).ptY / iScale)

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)


                End If

            End If


            ' Factors for the formula, in metres. With ceiling or floor rounding the raw lengths
            ' are kept so that the later rounding step sees the exact value.
            If iRound = 2 Or iRound = 3 Then
                If ShpNum = SHAPE.SANKAKU Then
                    lD1 = dLen1 / 1000
                    lD2 = dLen2 / 1000
                ElseIf ShpNum = SHAPE.SIKAKU Then
                    lD1 = dLen1 / 1000
                    lD2 = dLen2 / 1000
                ElseIf ShpNum = SHAPE.DAIKEI Then
                    lD1 = dLen1 / 1000
                    lD2 = dLen2 / 1000
                    lD3 = dLen3 / 1000
                End If
            Else
                ' Otherwise lengths are first rounded to whole units, halves to even, so 2345.6
                ' becomes 2346 and then 2.346.
                If ShpNum = SHAPE.SANKAKU Then
                    lD1 = Math.Round(dLen1) / 1000
                    lD2 = Math.Round(dLen2) / 1000
                ElseIf ShpNum = SHAPE.SIKAKU Then
                    lD1 = Math.Round(dLen1) / 1000
                    lD2 = Math.Round(dLen2) / 1000
                ElseIf ShpNum = SHAPE.DAIKEI Then
                    lD1 = Math.Round(dLen1) / 1000
                    lD2 = Math.Round(dLen2) / 1000
                    lD3 = Math.Round(dLen3) / 1000
                End If
            End If

            ' sLen1 to sLen3 are the display strings of the formula. Only iDecimal 0 to 2 change
            ' the precision; 3 and every larger value use three decimals, so lengths stop at three
            ' decimals.
            If iDecimal = 0 Then
                If iRound = 2 Then 'RoundUP切上げ
                    ' Ceiling and floor act at the chosen precision: with iDecimal 0, 2.346 rounds
                    ' up to 3 and down to 2.
                    lD1 = Math.Ceiling(lD1 - CDec(0.0000001))
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 + CDec(0.0000001))
                End If
                ' sLen1 carries thousands separators and is used for display only. For
                ' example, 12345.6 shows as 12,345.600 with iDecimal 3.
                sLen1 = Strings.Format(lD1, "#,##0").ToString
            ElseIf iDecimal = 1 Then
                If iRound = 2 Then 'RoundUP切上げ
                    ' With one decimal the value is scaled by 10 first: 2.3401 gives 23.401, which
                    ' rounds up to 24 and down to 23, that is 2.4 and 2.3.
                    lD1 = Math.Ceiling(lD1 * 10 - CDec(0.000001)) / 10
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 10 + CDec(0.000001)) / 10
                End If
                sLen1 = Strings.Format(lD1, "#,##0.0").ToString
            ElseIf iDecimal = 2 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 100 - CDec(0.00001)) / 100
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 100 + CDec(0.00001)) / 100
                End If
                sLen1 = Strings.Format(lD1, "#,##0.00").ToString
            ElseIf iDecimal = 3 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen1 = Strings.Format(lD1, "#,##0.000").ToString
            ElseIf iDecimal = 4 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen1 = Strings.Format(lD1, "#,##0.000").ToString
            ElseIf iDecimal = 5 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen1 = Strings.Format(lD1, "#,##0.000").ToString
            ElseIf iDecimal = 6 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen1 = Strings.Format(lD1, "#,##0.000").ToString
            Else
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen1 = Strings.Format(lD1, "#,##0.000").ToString
            End If
            If iDecimal = 0 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 - CDec(0.0000001))
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 + CDec(0.0000001))
                End If
                sLen2 = Strings.Format(lD2, "#,##0").ToString
            ElseIf iDecimal = 1 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 10 - CDec(0.0000001)) / 10
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 10 + CDec(0.0000001)) / 10
                End If
                sLen2 = Strings.Format(lD2, "#,##0.0").ToString
            ElseIf iDecimal = 2 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 100 - CDec(0.0000001)) / 100
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 100 + CDec(0.0000001)) / 100
                End If
                sLen2 = Strings.Format(lD2, "#,##0.00").ToString
            ElseIf iDecimal = 3 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen2 = Strings.Format(lD2, "#,##0.000").ToString
            ElseIf iDecimal = 4 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen2 = Strings.Format(lD2, "#,##0.000").ToString
            ElseIf iDecimal = 5 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen2 = Strings.Format(lD2, "#,##0.000").ToString
            ElseIf iDecimal = 6 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen2 = Strings.Format(lD2, "#,##0.000").ToString
            Else
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen2 = Strings.Format(lD2, "#,##0.000").ToString
            End If
            ' For shapes other than the irregular quadrilateral lD3 is never set and stays 0, so
            ' sLen3 and sVal3 come out as zero.
            If iDecimal = 0 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 - CDec(0.0000001))
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 + CDec(0.0000001))
                End If
                sLen3 = Strings.Format(lD3, "#,##0").ToString
            ElseIf iDecimal = 1 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 10 - CDec(0.0000001)) / 10
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 10 + CDec(0.0000001)) / 10
                End If
                sLen3 = Strings.Format(lD3, "#,##0.0").ToString
            ElseIf iDecimal = 2 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 100 - CDec(0.0000001)) / 100
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 100 + CDec(0.0000001)) / 100
                End If
                sLen3 = Strings.Format(lD3, "#,##0.00").ToString
            ElseIf iDecimal = 3 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen3 = Strings.Format(lD3, "#,##0.000").ToString
            ElseIf iDecimal = 4 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen3 = Strings.Format(lD3, "#,##0.000").ToString
            ElseIf iDecimal = 5 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen3 = Strings.Format(lD3, "#,##0.000").ToString
            ElseIf iDecimal = 6 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen3 = Strings.Format(lD3, "#,##0.000").ToString
            Else
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 1000 + CDec(0.0000001)) / 1000
                End If
                sLen3 = Strings.Format(lD3, "#,##0.000").ToString
            End If


            ' sVal1 to sVal3 repeat the same values without thousands separators because Val stops
            ' at the first comma: Val("1,234.500") is 1, while Val("1234.500") is 1234.5. The area
            ' arithmetic reads these strings.
            If iDecimal = 0 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 - CDec(0.0000001))
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 + CDec(0.0000001))
                End If
                sVal1 = Strings.Format(lD1, "###0").ToString
            ElseIf iDecimal = 1 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 10 - CDec(0.0000001)) / 10
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 10 + CDec(0.0000001)) / 10
                End If
                sVal1 = Strings.Format(lD1, "###0.0").ToString
            ElseIf iDecimal = 2 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 100 - CDec(0.0000001)) / 100
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 100 + CDec(0.0000001)) / 100
                End If
                sVal1 = Strings.Format(lD1, "###0.00").ToString
            ElseIf iDecimal = 3 Then
                If iRound = 2 Then 'RoundUP切上げ
                    ' Rounding an already rounded value again is stable thanks to the tolerance:
                    ' if 3.641 × 1000 came out as 3641.0000000001, the shift of 0.0000001 keeps
                    ' the ceiling at 3641 instead of 3642.
                    lD1 = Math.Ceiling(lD1 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal1 = Strings.Format(lD1, "###0.000").ToString
            ElseIf iDecimal = 4 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal1 = Strings.Format(lD1, "###0.000").ToString
            ElseIf iDecimal = 5 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal1 = Strings.Format(lD1, "###0.000").ToString
            ElseIf iDecimal = 6 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal1 = Strings.Format(lD1, "###0.000").ToString
            Else
                If iRound = 2 Then 'RoundUP切上げ
                    lD1 = Math.Ceiling(lD1 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD1 = Math.Floor(lD1 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal1 = Strings.Format(lD1, "###0.000").ToString
            End If

            ' Second factor: the height for a triangle, the second side for a rectangle, the
            ' height from p2 for an irregular quadrilateral.
            If iDecimal = 0 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 - CDec(0.0000001))
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 + CDec(0.0000001))
                End If
                sVal2 = Strings.Format(lD2, "###0").ToString
            ElseIf iDecimal = 1 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 10 - CDec(0.0000001)) / 10
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 10 + CDec(0.0000001)) / 10
                End If
                sVal2 = Strings.Format(lD2, "###0.0").ToString
            ElseIf iDecimal = 2 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 100 - CDec(0.0000001)) / 100
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 100 + CDec(0.0000001)) / 100
                End If
                sVal2 = Strings.Format(lD2, "###0.00").ToString
            ElseIf iDecimal = 3 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal2 = Strings.Format(lD2, "###0.000").ToString
            ElseIf iDecimal = 4 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal2 = Strings.Format(lD2, "###0.000").ToString
            ElseIf iDecimal = 5 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal2 = Strings.Format(lD2, "###0.000").ToString
            ElseIf iDecimal = 6 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal2 = Strings.Format(lD2, "###0.000").ToString
            Else
                If iRound = 2 Then 'RoundUP切上げ
                    lD2 = Math.Ceiling(lD2 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD2 = Math.Floor(lD2 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal2 = Strings.Format(lD2, "###0.000").ToString
            End If
            ' Third factor, read only by the irregular quadrilateral, where it is the height from
            ' pp.
            If iDecimal = 0 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 - CDec(0.0000001))
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 + CDec(0.0000001))
                End If
                sVal3 = Strings.Format(lD3, "###0").ToString
            ElseIf iDecimal = 1 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 10 - CDec(0.0000001)) / 10
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 10 + CDec(0.0000001)) / 10
                End If
                sVal3 = Strings.Format(lD3, "###0.0").ToString
            ElseIf iDecimal = 2 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 100 - CDec(0.0000001)) / 100
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 100 + CDec(0.0000001)) / 100
                End If
                sVal3 = Strings.Format(lD3, "###0.00").ToString
            ElseIf iDecimal = 3 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal3 = Strings.Format(lD3, "###0.000").ToString
            ElseIf iDecimal = 4 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal3 = Strings.Format(lD3, "###0.000").ToString
            ElseIf iDecimal = 5 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal3 = Strings.Format(lD3, "###0.000").ToString
            ElseIf iDecimal = 6 Then
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal3 = Strings.Format(lD3, "###0.000").ToString
            Else
                If iRound = 2 Then 'RoundUP切上げ
                    lD3 = Math.Ceiling(lD3 * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    lD3 = Math.Floor(lD3 * 1000 + CDec(0.0000001)) / 1000
                End If
                sVal3 = Strings.Format(lD3, "###0.000").ToString
            End If



            ' Entry numbers in the table's first column, each followed by a circle: two rows for
            ' the irregular quadrilateral, one row when running numbers are on.
            If bKyuHyou = True Then
                If ShpNum = SHAPE.DAIKEI Then

                    sTxtTmp = FrstNum + TtlNum

                    ' Numbers of 10 and above start left by an eighth of Len × siTxtTypeW /
                    ' iScale; for "12" that is siTxtTypeW / iScale / 4, keeping the wider number
                    ' near the cell's position.
                    If Val(sTxtTmp) < 10 Then
                        ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 0).ptX / iScale + dXogise
                    Else
                        ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 0).ptX / iScale + dXogise - ((sTxtTmp.Length * siTxtTypeW / iScale) / 8)
                    End If
                    ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(0, 0).ptY / iScale


                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                    i = UBound(Hairetsu.sArrayJ)
                    ' The circle centre adds a quarter of the number's width to its start and is
                    ' raised 0.535 text heights, matching the circles drawn near the shape.
                    Hairetsu.sArrayJ(i) = "ci " & ptX1 + ((sTxtTmp.Length * siTxtTypeW / iScale) / 4) & " " & ptY1 + ((siTxtTypeH / iScale) / 2 * 1.07) & " " & (siTxtTypeH / iScale * 1.2) / 2
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                    ' The second row's number is one more than the first, matching the two numbers
                    ' drawn at the triangle centroids.
                    sTxtTmp = FrstNum + TtlNum + 1

                    If Val(sTxtTmp) < 10 Then
                        ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(1, 0).ptX / iScale + dXogise
                    Else
                        ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(1, 0).ptX / iScale + dXogise - ((sTxtTmp.Length * siTxtTypeW / iScale) / 8)
                    End If
                    ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(1, 0).ptY / iScale

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ci " & ptX1 + ((sTxtTmp.Length * siTxtTypeW / iScale) / 4) & " " & ptY1 + ((siTxtTypeH / iScale) / 2 * 1.07) & " " & (siTxtTypeH / iScale * 1.2) / 2
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                ElseIf bRuikei = True Then
                    ' With running numbers a single row gets its number in cell (0, 0), placed the
                    ' same way.
                    sTxtTmp = FrstNum + TtlNum

                    If Val(sTxtTmp) < 10 Then
                        ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 0).ptX / iScale + dXogise
                    Else
                        ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 0).ptX / iScale + dXogise - ((sTxtTmp.Length * siTxtTypeW / iScale) / 8)
                    End If
                    ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(0, 0).ptY / iScale

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ci " & ptX1 + ((sTxtTmp.Length * siTxtTypeW / iScale) / 4) & " " & ptY1 + ((siTxtTypeH / iScale) / 2 * 1.07) & " " & (siTxtTypeH / iScale * 1.2) / 2
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                End If
            End If
            ' Triangle formula row reads "base × height / 2 ＝", with "× -1" added when bMinus is
            ' set.
            If ShpNum = SHAPE.SANKAKU Then
                If bMinus = True Then
                    sTxtTmp = sLen1 & " × " & sLen2 & " / 2 × -1 ＝"
                Else
                    sTxtTmp = sLen1 & " × " & sLen2 & " / 2 ＝"
                End If
                ' CntnsPst holds cell positions by row and column; column 0 takes the number,
                ' column 1 the formula and column 2 the area.
                ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 1).ptX / iScale + dXogise
                ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(0, 1).ptY / iScale
                If bKyuHyou = True Then

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                End If
                If bMinus = True Then
                    ' The area comes from the printed factors sVal1 and sVal2, not the raw
                    ' lengths, so it agrees with the formula a reader can recompute: 3.5 × 2.4 / 2
                    ' = 4.2.
                    dAreaCon = Val(sVal1) * Val(sVal2) / 2 * -1
                Else
                    dAreaCon = Val(sVal1) * Val(sVal2) / 2
                End If
                ' Area precision follows iDecimal up to six decimals, unlike the factors, which
                ' stop at three.
                If iDecimal = 0 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon - CDec(0.0000001))
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon + CDec(0.0000001))
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0").ToString
                ElseIf iDecimal = 1 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 10 - CDec(0.0000001)) / 10
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 10 + CDec(0.0000001)) / 10
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.0").ToString
                ElseIf iDecimal = 2 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 100 - CDec(0.0000001)) / 100
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 100 + CDec(0.0000001)) / 100
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.00").ToString
                ElseIf iDecimal = 3 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000 - CDec(0.0000001)) / 1000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 1000 + CDec(0.0000001)) / 1000
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.000").ToString
                ElseIf iDecimal = 4 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 10000 - CDec(0.000001)) / 10000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 10000 + CDec(0.000001)) / 10000
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.0000").ToString
                ElseIf iDecimal = 5 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 100000 - CDec(0.00001)) / 100000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 100000 + CDec(0.00001)) / 100000
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.00000").ToString
                ElseIf iDecimal = 6 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.001)) / 1000000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.001)) / 1000000
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.000000").ToString
                Else
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.001)) / 1000000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.001)) / 1000000
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.000000").ToString
                End If
                ' iMojiSu estimates the printed width of the integer part from the floor of the
                ' area as text. Floor moves negative values down, so -12.3 gives "-13", three
                ' characters.
                sTxtTmp2 = Math.Floor(Val(dAreaCon)).ToString
                If Val(dAreaCon) < 0 Then
                    ' Negative: "-1235" prints as "-1,235", so 5 characters count as 6, and 6 and
                    ' 7 likewise gain one; other lengths are used as they are.
                    If sTxtTmp2.Length = 0 Then
                        iMojiSu = 0
                    ElseIf sTxtTmp2.Length = 5 Then
                        iMojiSu = 6
                    ElseIf sTxtTmp2.Length = 6 Then
                        iMojiSu = 7
                    ElseIf sTxtTmp2.Length = 7 Then
                        iMojiSu = 8
                    Else
                        iMojiSu = sTxtTmp2.Length
                    End If
                Else
                    ' Positive: "1234" prints as "1,234", so 4 digits count as 5, and 5 and 6
                    ' digits likewise gain one; other lengths are used as they are.
                    If sTxtTmp2.Length = 0 Then
                        iMojiSu = 0
                    ElseIf sTxtTmp2.Length = 4 Then
                        iMojiSu = 5
                    ElseIf sTxtTmp2.Length = 5 Then
                        iMojiSu = 6
                    ElseIf sTxtTmp2.Length = 6 Then
                        iMojiSu = 7
                    Else
                        iMojiSu = sTxtTmp2.Length
                    End If

                End If
                ' Shifts the area right by (6 - iMojiSu) half-widths of siTxtTypeW / iScale:
                ' "12.5" (iMojiSu 2) moves by 2 × siTxtTypeW / iScale and "1,234.5" (iMojiSu 5) by
                ' half of one.
                ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 2).ptX / iScale + dXogise + (((6 - iMojiSu) * siTxtTypeW / iScale) / 2)
                ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(0, 2).ptY / iScale
                If bKyuHyou = True Then


                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                End If

            ElseIf ShpNum = SHAPE.SIKAKU Then
                ' Rectangle formula row reads "side × side ＝", again with "× -1" when bMinus is
                ' set.
                If bMinus = True Then
                    sTxtTmp = sLen1 & " × " & sLen2 & " × -1 ＝"
                Else
                    sTxtTmp = sLen1 & " × " & sLen2 & " ＝"
                End If

                ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 1).ptX / iScale + dXogise
                ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(0, 1).ptY / iScale
                If bKyuHyou = True Then
                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                End If
                ' Rectangle area from the printed factors, without halving; 3.5 and 2.4 give 8.4.
                If bMinus = True Then
                    dAreaCon = Val(sVal1) * Val(sVal2) * -1
                Else
                    dAreaCon = Val(sVal1) * Val(sVal2)
                End If
                If iDecimal = 0 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon - CDec(0.0000001))
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon + CDec(0.0000001))
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0").ToString
                ElseIf iDecimal = 1 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 10 - CDec(0.0000001)) / 10
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 10 + CDec(0.0000001)) / 10
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.0").ToString
                ElseIf iDecimal = 2 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 100 - CDec(0.0000001)) / 100
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 100 + CDec(0.0000001)) / 100
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.00").ToString
                ElseIf iDecimal = 3 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000 - CDec(0.0000001)) / 1000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 1000 + CDec(0.0000001)) / 1000
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.000").ToString
                ElseIf iDecimal = 4 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 10000 - CDec(0.000001)) / 10000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 10000 + CDec(0.000001)) / 10000
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.0000").ToString
                ElseIf iDecimal = 5 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 100000 - CDec(0.00001)) / 100000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 100000 + CDec(0.00001)) / 100000
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.00000").ToString
                ElseIf iDecimal = 6 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.0001)) / 1000000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.0001)) / 1000000
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.000000").ToString
                Else
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.0001)) / 1000000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.0001)) / 1000000
                    End If
                    sTxtTmp = Strings.Format(dAreaCon, "#,##0.000000").ToString
                End If
                sTxtTmp2 = Math.Floor(Val(dAreaCon)).ToString
                If Val(dAreaCon) < 0 Then
                    If sTxtTmp2.Length = 0 Then
                        iMojiSu = 0
                    ElseIf sTxtTmp2.Length = 5 Then
                        iMojiSu = 6
                    ElseIf sTxtTmp2.Length = 6 Then
                        iMojiSu = 7
                    ElseIf sTxtTmp2.Length = 7 Then
                        iMojiSu = 8
                    Else
                        iMojiSu = sTxtTmp2.Length
                    End If
                Else
                    If sTxtTmp2.Length = 0 Then
                        iMojiSu = 0
                    ElseIf sTxtTmp2.Length = 4 Then
                        iMojiSu = 5
                    ElseIf sTxtTmp2.Length = 5 Then
                        iMojiSu = 6
                    ElseIf sTxtTmp2.Length = 6 Then
                        iMojiSu = 7
                    Else
                        iMojiSu = sTxtTmp2.Length
                    End If

                End If
                ' Area cell of the rectangle row, aligned by iMojiSu in the same way as the
                ' triangle's.
                ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 2).ptX / iScale + dXogise + (((6 - iMojiSu) * siTxtTypeW / iScale) / 2)
                ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(0, 2).ptY / iScale
                If bKyuHyou = True Then

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                End If

            ElseIf ShpNum = SHAPE.DAIKEI Then
                ' The irregular quadrilateral gets two rows: triangle A is diagonal × height from
                ' p2 / 2 and triangle B is diagonal × height from pp / 2, both from the printed
                ' factors.
                If bMinus = True Then
                    dAreaL = Val(sVal1) * Val(sVal2) / 2 * -1
                Else
                    dAreaL = Val(sVal1) * Val(sVal2) / 2
                End If
                If iDecimal = 0 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaL = Math.Ceiling(dAreaL - CDec(0.0000001))
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaL = Math.Floor(dAreaL + CDec(0.0000001))
                    End If
                    ' Formatted without separators because strA and strB are read back with Val
                    ' for the signs and the total.
                    sTxtTmp = Strings.Format(dAreaL, "###0").ToString
                ElseIf iDecimal = 1 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaL = Math.Ceiling(dAreaL * 10 - CDec(0.0000001)) / 10
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaL = Math.Floor(dAreaL * 10 + CDec(0.0000001)) / 10
                    End If
                    sTxtTmp = Strings.Format(dAreaL, "###0.0").ToString
                ElseIf iDecimal = 2 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaL = Math.Ceiling(dAreaL * 100 - CDec(0.0000001)) / 100
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaL = Math.Floor(dAreaL * 100 + CDec(0.0000001)) / 100
                    End If
                    sTxtTmp = Strings.Format(dAreaL, "###0.00").ToString
                ElseIf iDecimal = 3 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaL = Math.Ceiling(dAreaL * 1000 - CDec(0.0000001)) / 1000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaL = Math.Floor(dAreaL * 1000 + CDec(0.0000001)) / 1000
                    End If
                    sTxtTmp = Strings.Format(dAreaL, "###0.000").ToString
                ElseIf iDecimal = 4 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaL = Math.Ceiling(dAreaL * 10000 - CDec(0.000001)) / 10000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaL = Math.Floor(dAreaL * 10000 + CDec(0.000001)) / 10000
                    End If
                    sTxtTmp = Strings.Format(dAreaL, "###0.0000").ToString
                ElseIf iDecimal = 5 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaL = Math.Ceiling(dAreaL * 100000 - CDec(0.00001)) / 100000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaL = Math.Floor(dAreaL * 100000 + CDec(0.00001)) / 100000
                    End If
                    sTxtTmp = Strings.Format(dAreaL, "###0.00000").ToString
                ElseIf iDecimal = 6 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaL = Math.Ceiling(dAreaL * 1000000 - CDec(0.0001)) / 1000000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaL = Math.Floor(dAreaL * 1000000 + CDec(0.0001)) / 1000000
                    End If
                    sTxtTmp = Strings.Format(dAreaL, "###0.000000").ToString
                Else
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaL = Math.Ceiling(dAreaL * 1000000 - CDec(0.0001)) / 1000000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaL = Math.Floor(dAreaL * 1000000 + CDec(0.0001)) / 1000000
                    End If
                    sTxtTmp = Strings.Format(dAreaL, "###0.000000").ToString
                End If


                ' strA keeps triangle A's rounded area as text; strB below does the same for
                ' triangle B.
                Hairetsu.strA = sTxtTmp
                If bMinus = True Then
                    dAreaR = Val(sVal1) * Val(sVal3) / 2 * -1
                Else
                    dAreaR = Val(sVal1) * Val(sVal3) / 2
                End If
                If iDecimal = 0 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaR = Math.Ceiling(dAreaR - CDec(0.0000001))
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaR = Math.Floor(dAreaR + CDec(0.0000001))
                    End If
                    sTxtTmp = Strings.Format(dAreaR, "###0").ToString
                ElseIf iDecimal = 1 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaR = Math.Ceiling(dAreaR * 10 - CDec(0.0000001)) / 10
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaR = Math.Floor(dAreaR * 10 + CDec(0.0000001)) / 10
                    End If
                    sTxtTmp = Strings.Format(dAreaR, "###0.0").ToString
                ElseIf iDecimal = 2 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaR = Math.Ceiling(dAreaR * 100 - CDec(0.0000001)) / 100
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaR = Math.Floor(dAreaR * 100 + CDec(0.0000001)) / 100
                    End If
                    sTxtTmp = Strings.Format(dAreaR, "###0.00").ToString
                ElseIf iDecimal = 3 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaR = Math.Ceiling(dAreaR * 1000 - CDec(0.0000001)) / 1000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaR = Math.Floor(dAreaR * 1000 + CDec(0.0000001)) / 1000
                    End If
                    sTxtTmp = Strings.Format(dAreaR, "###0.000").ToString
                ElseIf iDecimal = 4 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaR = Math.Ceiling(dAreaR * 10000 - CDec(0.000001)) / 10000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaR = Math.Floor(dAreaR * 10000 + CDec(0.000001)) / 10000
                    End If
                    sTxtTmp = Strings.Format(dAreaR, "###0.0000").ToString
                ElseIf iDecimal = 5 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaR = Math.Ceiling(dAreaR * 100000 - CDec(0.00001)) / 100000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaR = Math.Floor(dAreaR * 100000 + CDec(0.00001)) / 100000
                    End If
                    sTxtTmp = Strings.Format(dAreaR, "###0.00000").ToString
                ElseIf iDecimal = 6 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaR = Math.Ceiling(dAreaR * 1000000 - CDec(0.0001)) / 1000000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaR = Math.Floor(dAreaR * 1000000 + CDec(0.0001)) / 1000000
                    End If
                    sTxtTmp = Strings.Format(dAreaR, "###0.000000").ToString
                Else
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaR = Math.Ceiling(dAreaR * 1000000 - CDec(0.0001)) / 1000000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaR = Math.Floor(dAreaR * 1000000 + CDec(0.0001)) / 1000000
                    End If
                    sTxtTmp = Strings.Format(dAreaR, "###0.000000").ToString
                End If


                Hairetsu.strB = sTxtTmp

                ' Formula rows: with CngDrwFlg 1 both triangles keep the sign set by bMinus; with
                ' 2 the smaller triangle gets an extra "× -1" so the two rows add up to the
                ' difference.
                If CngDrwFlg = 1 Then

                    If bMinus = True Then
                        sTxtTmp = sLen1 & " × " & sLen2 & " / 2 × -1 ＝"
                    Else
                        sTxtTmp = sLen1 & " × " & sLen2 & " / 2 ＝"
                    End If
                ElseIf CngDrwFlg = 2 Then
                    ' Compares magnitudes: when A is larger, row A is printed as is and row B
                    ' gains "× -1"; otherwise row A gains it. With bMinus on top, both factors of
                    ' -1 are printed.
                    If Math.Abs(Val(Hairetsu.strA)) - Math.Abs(Val(Hairetsu.strB)) > 0 Then
                        If bMinus = True Then
                            sTxtTmp = sLen1 & " × " & sLen2 & " / 2 × -1 ＝"
                        Else
                            sTxtTmp = sLen1 & " × " & sLen2 & " / 2 ＝"
                        End If
                    Else
                        If bMinus = True Then
                            sTxtTmp = sLen1 & " × " & sLen2 & " / 2 × -1 × -1 ＝"
                        Else
                            sTxtTmp = sLen1 & " × " & sLen2 & " / 2 × -1 ＝"

                        End If
                    End If
                End If

                ' Row 0 formula cell takes triangle A; row 1 below takes triangle B.
                ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 1).ptX / iScale + dXogise
                ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(0, 1).ptY / iScale
                If bKyuHyou = True Then

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                End If

                If CngDrwFlg = 1 Then

                    If bMinus = True Then
                        sTxtTmp = sLen1 & " × " & sLen3 & " / 2 × -1 ＝"
                    Else
                        sTxtTmp = sLen1 & " × " & sLen3 & " / 2 ＝"
                    End If
                ElseIf CngDrwFlg = 2 Then
                    If Math.Abs(Val(Hairetsu.strA)) - Math.Abs(Val(Hairetsu.strB)) > 0 Then
                        If bMinus = True Then
                            sTxtTmp = sLen1 & " × " & sLen3 & " / 2 × -1 × -1 ＝"
                        Else
                            sTxtTmp = sLen1 & " × " & sLen3 & " / 2 × -1 ＝"
                        End If
                    Else
                        If bMinus = True Then
                            sTxtTmp = sLen1 & " × " & sLen3 & " / 2 × -1 ＝"
                        Else
                            sTxtTmp = sLen1 & " × " & sLen3 & " / 2 ＝"

                        End If
                    End If
                End If
                ' Row 1 formula cell for triangle B, at CntnsPst(1, 1).
                ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(1, 1).ptX / iScale + dXogise
                ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(1, 1).ptY / iScale
                If bKyuHyou = True Then

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                End If

                ' Opposite sides: each triangle's area goes to its own row, aligned like the
                ' single-row shapes, and a total or subtotal row follows.
                If CngDrwFlg = 1 Then
                    If bKyuHyou = True Then
                        sTxtTmp2 = Math.Floor(Val(Hairetsu.strA)).ToString
                        If Val(Hairetsu.strA) < 0 Then
                            If sTxtTmp2.Length = 0 Then
                                iMojiSu = 0
                            ElseIf sTxtTmp2.Length = 5 Then
                                iMojiSu = 6
                            ElseIf sTxtTmp2.Length = 6 Then
                                iMojiSu = 7
                            ElseIf sTxtTmp2.Length = 7 Then
                                iMojiSu = 8
                            Else
                                iMojiSu = sTxtTmp2.Length
                            End If
                        Else
                            If sTxtTmp2.Length = 0 Then
                                iMojiSu = 0
                            ElseIf sTxtTmp2.Length = 4 Then
                                iMojiSu = 5
                            ElseIf sTxtTmp2.Length = 5 Then
                                iMojiSu = 6
                            ElseIf sTxtTmp2.Length = 6 Then
                                iMojiSu = 7
                            Else
                                iMojiSu = sTxtTmp2.Length
                            End If
                        End If
                        ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 2).ptX / iScale + dXogise + (((6 - iMojiSu) * siTxtTypeW / iScale) / 2)
                        ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(0, 2).ptY / iScale
                        If bKyuHyou = True Then
                            i = UBound(Hairetsu.sArrayJ)
                            ' The "#,##0.######" format adds separators and drops trailing zeros,
                            ' so strA "2.500" prints as 2.5 and "1234.500" as 1,234.5.
                            Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & Strings.Format(Val(Hairetsu.strA), "#,##0.######")
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)
                        End If
                        sTxtTmp2 = Math.Floor(Val(Hairetsu.strB)).ToString
                        If Val(Hairetsu.strB) < 0 Then
                            If sTxtTmp2.Length = 0 Then
                                iMojiSu = 0
                            ElseIf sTxtTmp2.Length = 5 Then
                                iMojiSu = 6
                            ElseIf sTxtTmp2.Length = 6 Then
                                iMojiSu = 7
                            ElseIf sTxtTmp2.Length = 7 Then
                                iMojiSu = 8
                            Else
                                iMojiSu = sTxtTmp2.Length
                            End If
                        Else
                            If sTxtTmp2.Length = 0 Then
                                iMojiSu = 0
                            ElseIf sTxtTmp2.Length = 4 Then
                                iMojiSu = 5
                            ElseIf sTxtTmp2.Length = 5 Then
                                iMojiSu = 6
                            ElseIf sTxtTmp2.Length = 6 Then
                                iMojiSu = 7
                            Else
                                iMojiSu = sTxtTmp2.Length
                            End If
                        End If
                        ' Row 1 area cell for triangle B, aligned by its own iMojiSu.
                        ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(1, 2).ptX / iScale + dXogise + (((6 - iMojiSu) * siTxtTypeW / iScale) / 2)
                        ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(1, 2).ptY / iScale
                        i = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & Strings.Format(Val(Hairetsu.strB), "#,##0.######")
                        ReDim Preserve Hairetsu.sArrayJ(i + 1)

                        ' The first entry without running numbers gets a "合計" total row; other
                        ' entries get a "(小計 a ＋ b )" subtotal naming their two numbers.
                        If iReadNum = -1 And bRuikei = False Then

                            sTxtTmp = "合計"
                            ' The total label starts 17/3 × siTxtTypeW before BtmSum1Pst(0) in
                            ' table units, and the result is then scaled by 1 / iScale.
                            ptX1 = returnPnt(0) + (Hairetsu.stTable.BtmSum1Pst(0).ptX - ((17 * siTxtTypeW) / 3)) / iScale + dXogise
                            ptY1 = returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(0).ptY / iScale

                            i = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)

                        Else
                            ' With FrstNum + TtlNum equal to 3 the label reads "(小計 3 ＋ 4 )"; "&"
                            ' binds looser than "+", so the sums are taken before the text is
                            ' joined.
                            sTxtTmp = "(小計 " & FrstNum + TtlNum & " ＋ " & FrstNum + TtlNum + 1 & " )"
                            ptX1 = returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(0).ptX / iScale + dXogise
                            ptY1 = returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(0).ptY / iScale

                            i = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)


                            i = UBound(Hairetsu.sArrayJ)
                            ' Circles around the two numbers inside the label: the first sits
                            ' three steps of siTxtTypeW + siTxtTypeD past the label start plus a
                            ' quarter of its width, the second 5 + half the first number's length
                            ' steps plus a quarter of its own width.
                            Hairetsu.sArrayJ(i) = "ci " & ptX1 + 3 * (siTxtTypeW + siTxtTypeD) / iScale + (FrstNum + TtlNum).ToString.Length * siTxtTypeW / iScale / 4 & " " & ptY1 + ((siTxtTypeH / iScale) / 2 * 1.07) & " " & (siTxtTypeH / iScale * 1.2) / 2
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)

                            i = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(i) = "ci " & ptX1 + (5 + ((FrstNum + TtlNum).ToString.Length / 2)) * (siTxtTypeW + siTxtTypeD) / iScale + (FrstNum + TtlNum + 1).ToString.Length * siTxtTypeW / iScale / 4 & " " & ptY1 + ((siTxtTypeH / iScale) / 2 * 1.07) & " " & (siTxtTypeH / iScale * 1.2) / 2
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)


                        End If

                    End If
                    ' Total of the two rows, rounded again at the chosen precision before it is
                    ' printed.
                    dAreaCon = Val(Hairetsu.strA) + Val(Hairetsu.strB)

                    If iDecimal = 0 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon - CDec(0.0000001))
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon + CDec(0.0000001))
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0").ToString
                    ElseIf iDecimal = 1 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 10 - CDec(0.0000001)) / 10
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 10 + CDec(0.0000001)) / 10
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.0").ToString
                    ElseIf iDecimal = 2 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 100 - CDec(0.0000001)) / 100
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 100 + CDec(0.0000001)) / 100
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.00").ToString
                    ElseIf iDecimal = 3 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000 - CDec(0.0000001)) / 1000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 1000 + CDec(0.0000001)) / 1000
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.000").ToString
                    ElseIf iDecimal = 4 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 10000 - CDec(0.000001)) / 10000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 10000 + CDec(0.000001)) / 10000
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.0000").ToString
                    ElseIf iDecimal = 5 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 100000 - CDec(0.00001)) / 100000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 100000 + CDec(0.00001)) / 100000
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.00000").ToString
                    ElseIf iDecimal = 6 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.0001)) / 1000000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.0001)) / 1000000
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.000000").ToString
                    Else
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.0001)) / 1000000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.0001)) / 1000000
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.000000").ToString
                    End If

                    sTxtTmp2 = Math.Floor(Val(dAreaCon)).ToString
                    If Val(dAreaCon) < 0 Then
                        If sTxtTmp2.Length = 0 Then
                            iMojiSu = 0
                        ElseIf sTxtTmp2.Length = 5 Then
                            iMojiSu = 6
                        ElseIf sTxtTmp2.Length = 6 Then
                            iMojiSu = 7
                        ElseIf sTxtTmp2.Length = 7 Then
                            iMojiSu = 8
                        Else
                            iMojiSu = sTxtTmp2.Length
                        End If
                    Else
                        If sTxtTmp2.Length = 0 Then
                            iMojiSu = 0
                        ElseIf sTxtTmp2.Length = 4 Then
                            iMojiSu = 5
                        ElseIf sTxtTmp2.Length = 5 Then
                            iMojiSu = 6
                        ElseIf sTxtTmp2.Length = 6 Then
                            iMojiSu = 7
                        Else
                            iMojiSu = sTxtTmp2.Length
                        End If
                    End If
                    ' The first entry's total is aligned to a six-character field; later entries
                    ' use four and wrap the text in " (…)".
                    If iReadNum = -1 And bRuikei = False Then

                        ptX1 = returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(1).ptX / iScale + dXogise + (((6 - iMojiSu) * siTxtTypeW / iScale) / 2)
                        ptY1 = returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(1).ptY / iScale

                    Else
                        ptX1 = returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(1).ptX / iScale + dXogise + (((4 - iMojiSu) * siTxtTypeW / iScale) / 2)
                        ptY1 = returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(1).ptY / iScale


                        sTxtTmp = " (" & sTxtTmp & ")"
                    End If

                    If bKyuHyou = True Then
                        i = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                        ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    End If

                ElseIf CngDrwFlg = 2 Then
                    If bKyuHyou = True Then

                        ' Negates the smaller triangle's stored area, so its cell shows a negative
                        ' value and the sum becomes the difference: A 7.5 and B 5 become 7.5 and
                        ' -5, total 2.5.
                        If Math.Abs(Val(Hairetsu.strA)) - Math.Abs(Val(Hairetsu.strB)) > 0 Then
                            Hairetsu.strB = Val(Hairetsu.strB) * -1
                        Else
                            Hairetsu.strA = Val(Hairetsu.strA) * -1
                        End If

                        sTxtTmp2 = Math.Floor(Val(Hairetsu.strA)).ToString
                        If Val(Hairetsu.strA) < 0 Then
                            If sTxtTmp2.Length = 0 Then
                                iMojiSu = 0
                            ElseIf sTxtTmp2.Length = 5 Then
                                iMojiSu = 6
                            ElseIf sTxtTmp2.Length = 6 Then
                                iMojiSu = 7
                            ElseIf sTxtTmp2.Length = 7 Then
                                iMojiSu = 8
                            Else
                                iMojiSu = sTxtTmp2.Length
                            End If
                        Else
                            If sTxtTmp2.Length = 0 Then
                                iMojiSu = 0
                            ElseIf sTxtTmp2.Length = 4 Then
                                iMojiSu = 5
                            ElseIf sTxtTmp2.Length = 5 Then
                                iMojiSu = 6
                            ElseIf sTxtTmp2.Length = 6 Then
                                iMojiSu = 7
                            Else
                                iMojiSu = sTxtTmp2.Length
                            End If
                        End If
                        ' Both area cells are then written as in the opposite-side case, now with
                        ' one value negative.
                        ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 2).ptX / iScale + dXogise + (((6 - iMojiSu) * siTxtTypeW / iScale) / 2)
                        ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(0, 2).ptY / iScale
                        If bKyuHyou = True Then
                            i = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & Strings.Format(Val(Hairetsu.strA), "#,##0.######")
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)
                        End If

                        sTxtTmp2 = Math.Floor(Val(Hairetsu.strB)).ToString
                        If Val(Hairetsu.strB) < 0 Then
                            If sTxtTmp2.Length = 0 Then
                                iMojiSu = 0
                            ElseIf sTxtTmp2.Length = 5 Then
                                iMojiSu = 6
                            ElseIf sTxtTmp2.Length = 6 Then
                                iMojiSu = 7
                            ElseIf sTxtTmp2.Length = 7 Then
                                iMojiSu = 8
                            Else
                                iMojiSu = sTxtTmp2.Length
                            End If
                        Else
                            If sTxtTmp2.Length = 0 Then
                                iMojiSu = 0
                            ElseIf sTxtTmp2.Length = 4 Then
                                iMojiSu = 5
                            ElseIf sTxtTmp2.Length = 5 Then
                                iMojiSu = 6
                            ElseIf sTxtTmp2.Length = 6 Then
                                iMojiSu = 7
                            Else
                                iMojiSu = sTxtTmp2.Length
                            End If
                        End If

                        ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(1, 2).ptX / iScale + dXogise + (((6 - iMojiSu) * siTxtTypeW / iScale) / 2)
                        ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(1, 2).ptY / iScale
                        i = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & Strings.Format(Val(Hairetsu.strB), "#,##0.######")
                        ReDim Preserve Hairetsu.sArrayJ(i + 1)

                        If iReadNum = -1 And bRuikei = False Then

                            sTxtTmp = "合計"
                            ptX1 = returnPnt(0) + (Hairetsu.stTable.BtmSum1Pst(0).ptX - ((17 * siTxtTypeW) / 3)) / iScale + dXogise
                            ptY1 = returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(0).ptY / iScale

                            i = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)

                        Else
                            sTxtTmp = "(小計 " & FrstNum + TtlNum & " ＋ " & FrstNum + TtlNum + 1 & " )"
                            ptX1 = returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(0).ptX / iScale + dXogise
                            ptY1 = returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(0).ptY / iScale

                            i = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)


                            i = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(i) = "ci " & ptX1 + 3 * (siTxtTypeW + siTxtTypeD) / iScale + (FrstNum + TtlNum).ToString.Length * siTxtTypeW / iScale / 4 & " " & ptY1 + ((siTxtTypeH / iScale) / 2 * 1.07) & " " & (siTxtTypeH / iScale * 1.2) / 2
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)

                            i = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(i) = "ci " & ptX1 + (5 + ((FrstNum + TtlNum).ToString.Length / 2)) * (siTxtTypeW + siTxtTypeD) / iScale + (FrstNum + TtlNum + 1).ToString.Length * siTxtTypeW / iScale / 4 & " " & ptY1 + ((siTxtTypeH / iScale) / 2 * 1.07) & " " & (siTxtTypeH / iScale * 1.2) / 2
                            ReDim Preserve Hairetsu.sArrayJ(i + 1)

                        End If
                    End If
                    ' Adds strA and strB as they stand, which is the difference when the negation
                    ' above has run.
                    dAreaCon = Val(Hairetsu.strA) + Val(Hairetsu.strB)

                    If iDecimal = 0 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon - CDec(0.0000001))
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon + CDec(0.0000001))
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0").ToString
                    ElseIf iDecimal = 1 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 10 - CDec(0.0000001)) / 10
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 10 + CDec(0.0000001)) / 10
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.0").ToString
                    ElseIf iDecimal = 2 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 100 - CDec(0.0000001)) / 100
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 100 + CDec(0.0000001)) / 100
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.00").ToString
                    ElseIf iDecimal = 3 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000 - CDec(0.0000001)) / 1000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 1000 + CDec(0.0000001)) / 1000
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.000").ToString
                    ElseIf iDecimal = 4 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 10000 - CDec(0.000001)) / 10000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 10000 + CDec(0.000001)) / 10000
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.0000").ToString
                    ElseIf iDecimal = 5 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 100000 - CDec(0.00001)) / 100000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 100000 + CDec(0.00001)) / 100000
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.00000").ToString
                    ElseIf iDecimal = 6 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.0001)) / 1000000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.0001)) / 1000000
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.000000").ToString
                    Else
                        If iRound = 2 Then 'RoundUP切上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.0001)) / 1000000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.0001)) / 1000000
                        End If
                        sTxtTmp = Strings.Format(dAreaCon, "#,##0.000000").ToString
                    End If

                    sTxtTmp2 = Math.Floor(Val(dAreaCon)).ToString
                    If Val(dAreaCon) < 0 Then
                        If sTxtTmp2.Length = 0 Then
                            iMojiSu = 0
                        ElseIf sTxtTmp2.Length = 5 Then
                            iMojiSu = 6
                        ElseIf sTxtTmp2.Length = 6 Then
                            iMojiSu = 7
                        ElseIf sTxtTmp2.Length = 7 Then
                            iMojiSu = 8
                        Else
                            iMojiSu = sTxtTmp2.Length
                        End If
                    Else
                        If sTxtTmp2.Length = 0 Then
                            iMojiSu = 0
                        ElseIf sTxtTmp2.Length = 4 Then
                            iMojiSu = 5
                        ElseIf sTxtTmp2.Length = 5 Then
                            iMojiSu = 6
                        ElseIf sTxtTmp2.Length = 6 Then
                            iMojiSu = 7
                        Else
                            iMojiSu = sTxtTmp2.Length
                        End If
                    End If
                    If iReadNum = -1 And bRuikei = False Then

                        ptX1 = returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(1).ptX / iScale + dXogise + (((6 - iMojiSu) * siTxtTypeW / iScale) / 2)
                        ptY1 = returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(1).ptY / iScale

                    Else
                        ptX1 = returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(1).ptX / iScale + dXogise + (((4 - iMojiSu) * siTxtTypeW / iScale) / 2)
                        ptY1 = returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(1).ptY / iScale


                        sTxtTmp = " (" & sTxtTmp & ")"
                    End If

                    If bKyuHyou = True Then
                        i = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                        ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    End If
                End If
            Else
                ' Other shapes have no formula; the area cell shows dArea itself, negated when
                ' bMinus is set.
                If bMinus = True Then
                    dAreaM = dArea * -1
                Else
                    dAreaM = dArea
                End If
                If iDecimal = 0 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaM = Math.Ceiling(dAreaM - CDec(0.0000001))
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaM = Math.Floor(dAreaM + CDec(0.0000001))
                    End If
                    sTxtTmp = Strings.Format(dAreaM, "#,##0").ToString
                ElseIf iDecimal = 1 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaM = Math.Ceiling(dAreaM * 10 - CDec(0.0000001)) / 10
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaM = Math.Floor(dAreaM * 10 + CDec(0.0000001)) / 10
                    End If
                    sTxtTmp = Strings.Format(dAreaM, "#,##0.0").ToString
                ElseIf iDecimal = 2 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaM = Math.Ceiling(dAreaM * 100 - CDec(0.0000001)) / 100
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaM = Math.Floor(dAreaM * 100 + CDec(0.0000001)) / 100
                    End If
                    sTxtTmp = Strings.Format(dAreaM, "#,##0.00").ToString
                ElseIf iDecimal = 3 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaM = Math.Ceiling(dAreaM * 1000 - CDec(0.0000001)) / 1000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaM = Math.Floor(dAreaM * 1000 + CDec(0.0000001)) / 1000
                    End If
                    sTxtTmp = Strings.Format(dAreaM, "#,##0.000").ToString
                ElseIf iDecimal = 4 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaM = Math.Ceiling(dAreaM * 10000 - CDec(0.000001)) / 10000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaM = Math.Floor(dAreaM * 10000 + CDec(0.000001)) / 10000
                    End If
                    sTxtTmp = Strings.Format(dAreaM, "#,##0.0000").ToString
                ElseIf iDecimal = 5 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaM = Math.Ceiling(dAreaM * 100000 - CDec(0.00001)) / 100000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaM = Math.Floor(dAreaM * 100000 + CDec(0.00001)) / 100000
                    End If
                    sTxtTmp = Strings.Format(dAreaM, "#,##0.00000").ToString
                ElseIf iDecimal = 6 Then
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaM = Math.Ceiling(dAreaM * 1000000 - CDec(0.0001)) / 1000000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaM = Math.Floor(dAreaM * 1000000 + CDec(0.0001)) / 1000000
                    End If
                    sTxtTmp = Strings.Format(dAreaM, "#,##0.000000").ToString
                Else
                    If iRound = 2 Then 'RoundUP切上げ
                        dAreaM = Math.Ceiling(dAreaM * 1000000 - CDec(0.0001)) / 1000000
                    ElseIf iRound = 3 Then ' RoundDOWN
                        dAreaM = Math.Floor(dAreaM * 1000000 + CDec(0.0001)) / 1000000
                    End If
                    sTxtTmp = Strings.Format(dAreaM, "#,##0.000000").ToString
                End If
                sTxtTmp2 = Math.Floor(Val(dAreaM)).ToString
                If Val(dAreaM) < 0 Then
                    If sTxtTmp2.Length = 0 Then
                        iMojiSu = 0
                    ElseIf sTxtTmp2.Length = 5 Then
                        iMojiSu = 6
                    ElseIf sTxtTmp2.Length = 6 Then
                        iMojiSu = 7
                    ElseIf sTxtTmp2.Length = 7 Then
                        iMojiSu = 8
                    Else
                        iMojiSu = sTxtTmp2.Length
                    End If
                Else
                    If sTxtTmp2.Length = 0 Then
                        iMojiSu = 0
                    ElseIf sTxtTmp2.Length = 4 Then
                        iMojiSu = 5
                    ElseIf sTxtTmp2.Length = 5 Then
                        iMojiSu = 6
                    ElseIf sTxtTmp2.Length = 6 Then
                        iMojiSu = 7
                    Else
                        iMojiSu = sTxtTmp2.Length
                    End If

                End If
                ' Area cell of the single row, aligned by iMojiSu like the formula shapes.
                ptX1 = returnPnt(0) + Hairetsu.stTable.CntnsPst(0, 2).ptX / iScale + dXogise + (((6 - iMojiSu) * siTxtTypeW / iScale) / 2)
                ptY1 = returnPnt(1) + Hairetsu.stTable.CntnsPst(0, 2).ptY / iScale
                If bKyuHyou = True Then

                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)

                End If
            End If


            ' ShpNum 3 shows a notice that no formula is written for five or more sides and takes
            ' dArea, negated with bMinus, as the area for the label.
            If ShpNum = 3 Then
                MessageBox.Show("5角形以上は計算式を記載できません。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If bMinus = True Then
                    dAreaCon = dArea * -1
                Else
                    dAreaCon = dArea
                End If
            End If
            ' dAreaCon, set by one of the branches above, is rounded once more and formatted
            ' without separators; the tolerance leaves an already rounded value unchanged.
            If iDecimal = 0 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon - CDec(0.0000001))
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon + CDec(0.0000001))
                End If
                sTxtTmp = Strings.Format(dAreaCon, "###0").ToString
            ElseIf iDecimal = 1 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 10 - CDec(0.0000001)) / 10
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 10 + CDec(0.0000001)) / 10
                End If
                sTxtTmp = Strings.Format(dAreaCon, "###0.0").ToString
            ElseIf iDecimal = 2 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 100 - CDec(0.0000001)) / 100
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 100 + CDec(0.0000001)) / 100
                End If
                sTxtTmp = Strings.Format(dAreaCon, "###0.00").ToString
            ElseIf iDecimal = 3 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 1000 + CDec(0.0000001)) / 1000
                End If
                sTxtTmp = Strings.Format(dAreaCon, "###0.000").ToString
            ElseIf iDecimal = 4 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 10000 - CDec(0.000001)) / 10000
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 10000 + CDec(0.000001)) / 10000
                End If
                sTxtTmp = Strings.Format(dAreaCon, "###0.0000").ToString
            ElseIf iDecimal = 5 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 100000 - CDec(0.00001)) / 100000
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 100000 + CDec(0.00001)) / 100000
                End If
                sTxtTmp = Strings.Format(dAreaCon, "###0.00000").ToString
            ElseIf iDecimal = 6 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.0001)) / 1000000
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.0001)) / 1000000
                End If
                sTxtTmp = Strings.Format(dAreaCon, "###0.000000").ToString
            Else
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.0001)) / 1000000
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.0001)) / 1000000
                End If
                sTxtTmp = Strings.Format(dAreaCon, "###0.000000").ToString
            End If
            ' RuikeiSqr keeps the comma-free area text, which Val can read back in full, as the
            ' count label below does.
            RuikeiSqr = sTxtTmp
            ' Parses that text back, so the label below shows exactly the rounded value, now with
            ' thousands separators.
            dAreaCon = CDbl(sTxtTmp)
            If iDecimal = 0 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon - CDec(0.0000001))
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon + CDec(0.0000001))
                End If
                sTxtTmp = Strings.Format(dAreaCon, "#,##0").ToString
            ElseIf iDecimal = 1 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 10 - CDec(0.0000001)) / 10
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 10 + CDec(0.0000001)) / 10
                End If
                sTxtTmp = Strings.Format(dAreaCon, "#,##0.0").ToString
            ElseIf iDecimal = 2 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 100 - CDec(0.0000001)) / 100
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 100 + CDec(0.0000001)) / 100
                End If
                sTxtTmp = Strings.Format(dAreaCon, "#,##0.00").ToString
            ElseIf iDecimal = 3 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000 - CDec(0.0000001)) / 1000
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 1000 + CDec(0.0000001)) / 1000
                End If
                sTxtTmp = Strings.Format(dAreaCon, "#,##0.000").ToString
            ElseIf iDecimal = 4 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 10000 - CDec(0.000001)) / 10000
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 10000 + CDec(0.000001)) / 10000
                End If
                sTxtTmp = Strings.Format(dAreaCon, "#,##0.0000").ToString
            ElseIf iDecimal = 5 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 100000 - CDec(0.00001)) / 100000
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 100000 + CDec(0.00001)) / 100000
                End If
                sTxtTmp = Strings.Format(dAreaCon, "#,##0.00000").ToString
            ElseIf iDecimal = 6 Then
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.0001)) / 1000000
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.0001)) / 1000000
                End If
                sTxtTmp = Strings.Format(dAreaCon, "#,##0.000000").ToString
            Else
                If iRound = 2 Then 'RoundUP切上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000000 - CDec(0.0001)) / 1000000
                ElseIf iRound = 3 Then ' RoundDOWN
                    dAreaCon = Math.Floor(dAreaCon * 1000000 + CDec(0.0001)) / 1000000
                End If
                sTxtTmp = Strings.Format(dAreaCon, "#,##0.000000").ToString
            End If
            ' Area label at the anchor, with a ㎡ suffix.
            sTxtTmp = sTxtTmp & "㎡"
            ' dX centres the text by its length: "12.50㎡" has 6 characters, giving 1.5 + 0.5 = 2
            ' siTxtTypeW / iScale. dY is half a text height, so the area sits below the anchor.
            dX = (((Len(sTxtTmp) * siTxtTypeW / 2) / iScale) / 2) + ((1 * siTxtTypeW / 2) / iScale)
            dY = siTxtTypeH / iScale / 2

            i = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(i) = "ch " & dPlace(0) - dX & " " & dPlace(1) - dY & " " & 1 & " " & 0 & " " & """" & sTxtTmp
            ReDim Preserve Hairetsu.sArrayJ(i + 1)
            ' Puts "#" in the new last slot after the area text; a count label or the next entry
            ' overwrites it.
            Hairetsu.sArrayJ(i + 1) = "#"
            ' Optional count label in 帖: the area text RuikeiSqr divided by 1.65, written only
            ' when the shape has at least three lines.
            If bJhousu = True Then
                If UBound(Hairetsu.iLine) >= 2 Then
                    ' For "16.5" the quotient is 10 in exact arithmetic; if it came out as
                    ' 10.0000000001, the tolerance in the ceiling branch keeps it at 10.0 with one
                    ' decimal instead of 10.1.
                    dJhousu = Val(RuikeiSqr) / 1.65
                    If iDecimal = 0 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dJhousu = Math.Ceiling(dJhousu - CDec(0.0000001))
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dJhousu = Math.Floor(dJhousu + CDec(0.0000001))
                        End If
                        sTxtTmp = Strings.Format(dJhousu, "#,##0").ToString
                    ElseIf iDecimal = 1 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dJhousu = Math.Ceiling(dJhousu * 10 - CDec(0.0000001)) / 10
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dJhousu = Math.Floor(dJhousu * 10 + CDec(0.0000001)) / 10
                        End If
                        sTxtTmp = Strings.Format(dJhousu, "#,##0.0").ToString
                    ElseIf iDecimal = 2 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dJhousu = Math.Ceiling(dJhousu * 100 - CDec(0.0000001)) / 100
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dJhousu = Math.Floor(dJhousu * 100 + CDec(0.0000001)) / 100
                        End If
                        sTxtTmp = Strings.Format(dJhousu, "#,##0.00").ToString
                    ElseIf iDecimal = 3 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dJhousu = Math.Ceiling(dJhousu * 1000 - CDec(0.0000001)) / 1000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dJhousu = Math.Floor(dJhousu * 1000 + CDec(0.0000001)) / 1000
                        End If
                        sTxtTmp = Strings.Format(dJhousu, "#,##0.000").ToString
                    ElseIf iDecimal = 4 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dJhousu = Math.Ceiling(dJhousu * 10000 - CDec(0.000001)) / 10000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dJhousu = Math.Floor(dJhousu * 10000 + CDec(0.000001)) / 10000
                        End If
                        sTxtTmp = Strings.Format(dJhousu, "#,##0.0000").ToString
                    ElseIf iDecimal = 5 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dJhousu = Math.Ceiling(dJhousu * 100000 - CDec(0.00001)) / 100000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dJhousu = Math.Floor(dJhousu * 100000 + CDec(0.00001)) / 100000
                        End If
                        sTxtTmp = Strings.Format(dJhousu, "#,##0.00000").ToString
                    ElseIf iDecimal = 6 Then
                        If iRound = 2 Then 'RoundUP切上げ
                            dJhousu = Math.Ceiling(dJhousu * 1000000 - CDec(0.0001)) / 1000000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dJhousu = Math.Floor(dJhousu * 1000000 + CDec(0.0001)) / 1000000
                        End If
                        sTxtTmp = Strings.Format(dJhousu, "#,##0.000000").ToString
                    Else
                        If iRound = 2 Then 'RoundUP切上げ
                            dJhousu = Math.Ceiling(dJhousu * 1000000 - CDec(0.0001)) / 1000000
                        ElseIf iRound = 3 Then ' RoundDOWN
                            dJhousu = Math.Floor(dJhousu * 1000000 + CDec(0.0001)) / 1000000
                        End If
                        sTxtTmp = Strings.Format(dJhousu, "#,##0.000000").ToString
                    End If

                    ' Wrapped as, for example, "(10.0帖)"; dX centres this text the same way as the
                    ' area label.
                    sTxtTmp = "(" & sTxtTmp & "帖)"
                    dX = (((Len(sTxtTmp) * siTxtTypeW / 2) / iScale) / 2) + ((1 * siTxtTypeW / 2) / iScale)
                    ' dY is 3 × siTxtTypeH / iScale / 1.85, about 1.6 text heights, so the count
                    ' sits below the area label, which is half a height below the anchor.
                    dY = ((siTxtTypeH + (siTxtTypeH * 2)) / iScale) / 1.85

                    i = UBound(Hairetsu.sArrayJ)
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Hairetsu.sArrayJ(i) = "ch " & dPlace(0) - dX & " " & dPlace(1) - dY & " " & 1 & " " & 0 & " " & """" & sTxtTmp

                    Hairetsu.sArrayJ(i + 1) = "#"
                End If

            End If

            'Layer番号---------------------------------------------------
            i = UBound(Hairetsu.sArrayJ)

            ' Resets line type 1 at the end of the entry, so later entries start in that line
            ' type.
            Hairetsu.sArrayJ(i) = "lt" & 1
            ReDim Preserve Hairetsu.sArrayJ(i + 1)
            'Layer番号---------------------------------------------------
        ElseIf DrwFlg = 1 Then
            ' DrwFlg 1 closes the table: the bottom row line, columns 4 to 6, a "合計" label and the
            ' running total dAreaSum. It reads stTable.Columns up to index 6, so seven or more
            ' columns must exist.
            If bKyuHyou = True Then
                ' The last entry of stTable.Rows is the bottom border of the total row.
                ptX1 = returnPnt(0) + (Hairetsu.stTable.Rows(UBound(Hairetsu.stTable.Rows)).stPoint.ptX / iScale) + dXogise
                ptY1 = returnPnt(1) + (Hairetsu.stTable.Rows(UBound(Hairetsu.stTable.Rows)).stPoint.ptY / iScale)

                ptX2 = returnPnt(0) + (Hairetsu.stTable.Rows(UBound(Hairetsu.stTable.Rows)).enPoint.ptX / iScale) + dXogise
                ptY2 = returnPnt(1) + (Hairetsu.stTable.Rows(UBound(Hairetsu.stTable.Rows)).enPoint.ptY / iScale)

                'Layer番号---------------------------------------------------
                i = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(i) = ptX1 & " " & ptY1 & " " & ptX2 & " " & ptY2
                ReDim Preserve Hairetsu.sArrayJ(i + 1)
                'Layer番号---------------------------------------------------

                For k = 4 To 6
                    ' Columns 4 to 6 are the vertical lines of the total row's cells, placed like
                    ' the other grid lines.
                    ptX1 = returnPnt(0) + (Hairetsu.stTable.Columns(k).stPoint.ptX / iScale) + dXogise
                    ptY1 = returnPnt(1) + (Hairetsu.stTable.Columns(k).stPoint.ptY / iScale)
                    ptX2 = returnPnt(0) + (Hairetsu.stTable.Columns(k).enPoint.ptX / iScale) + dXogise
                    ptY2 = returnPnt(1) + (Hairetsu.stTable.Columns(k).enPoint.ptY / iScale)

                    'Layer番号---------------------------------------------------
                    i = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(i) = ptX1 & " " & ptY1 & " " & ptX2 & " " & ptY2
                    ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    'Layer番号---------------------------------------------------
                Next

                ' The "合計" label goes to BtmSum1Pst(2) and the sum to BtmSum1Pst(3).
                sTxtTmp = "合計"
                ptX1 = returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(2).ptX / iScale + dXogise
                ptY1 = returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(2).ptY / iScale

                i = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                ReDim Preserve Hairetsu.sArrayJ(i + 1)

                ' dAreaSum is formatted to iDecimal places without the ceiling or floor step, so
                ' only the format's own rounding applies.
                If iDecimal = 0 Then
                    sTxtTmp = Strings.Format(dAreaSum, "#,##0").ToString
                ElseIf iDecimal = 1 Then
                    sTxtTmp = Strings.Format(dAreaSum, "#,##0.0").ToString
                ElseIf iDecimal = 2 Then
                    sTxtTmp = Strings.Format(dAreaSum, "#,##0.00").ToString
                ElseIf iDecimal = 3 Then
                    sTxtTmp = Strings.Format(dAreaSum, "#,##0.000").ToString
                ElseIf iDecimal = 4 Then
                    sTxtTmp = Strings.Format(dAreaSum, "#,##0.0000").ToString
                ElseIf iDecimal = 5 Then
                    sTxtTmp = Strings.Format(dAreaSum, "#,##0.00000").ToString
                ElseIf iDecimal = 6 Then
                    sTxtTmp = Strings.Format(dAreaSum, "#,##0.000000").ToString
                Else
                    sTxtTmp = Strings.Format(dAreaSum, "#,##0.000000").ToString
                End If
                sTxtTmp2 = Math.Floor(Val(dAreaSum)).ToString
                If Val(dAreaSum) < 0 Then
                    If sTxtTmp2.Length = 0 Then
                        iMojiSu = 0
                    ElseIf sTxtTmp2.Length = 5 Then
                        iMojiSu = 6
                    ElseIf sTxtTmp2.Length = 6 Then
                        iMojiSu = 7
                    ElseIf sTxtTmp2.Length = 7 Then
                        iMojiSu = 8
                    Else
                        iMojiSu = sTxtTmp2.Length
                    End If
                Else
                    If sTxtTmp2.Length = 0 Then
                        iMojiSu = 0
                    ElseIf sTxtTmp2.Length = 4 Then
                        iMojiSu = 5
                    ElseIf sTxtTmp2.Length = 5 Then
                        iMojiSu = 6
                    ElseIf sTxtTmp2.Length = 6 Then
                        iMojiSu = 7
                    Else
                        iMojiSu = sTxtTmp2.Length
                    End If
                End If
                ' Aligned like the area cells, with the same comma-aware width count.
                ptX1 = returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(3).ptX / iScale + dXogise + (((6 - iMojiSu) * siTxtTypeW / iScale) / 2)
                ptY1 = returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(3).ptY / iScale
                i = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(i) = "ch " & ptX1 & " " & ptY1 & " " & 1 & " " & 0 & " " & """" & sTxtTmp
                ReDim Preserve Hairetsu.sArrayJ(i + 1)
            End If
        End If

        'Layer番号---------------------------------------------------
        i = UBound(Hairetsu.sArrayJ)
        ' Every path ends by putting "#" in the spare slot, closing the list before it is written.
        Hairetsu.sArrayJ(i) = "#"

        'Layer番号---------------------------------------------------

        '区画情報のうち起点データ第3要素、第4要素のセット（計算文字数、行数追加分）
        If iReadNum = -1 Then
            ' For the first entry, slots 1 and 2 of sArrayD3 take the two values of frstPnt.
            Hairetsu.sArrayD3(1) = frstPnt(0)
            Hairetsu.sArrayD3(2) = frstPnt(1)
        End If
        If iReadNum = -1 Then
            If bSitsu = True Then
                If ShpNum = SHAPE.DAIKEI Then
                    ' sArrayD3(3) is AddOffset plus one Pitch per table row this entry uses. The
                    ' heading entry counts 3, or 5 for ShpNum 2, with a name heading, and 2 or 4
                    ' without one. Later entries count 1, or 3 for an irregular quadrilateral's
                    ' two triangle rows plus subtotal.
                    Hairetsu.sArrayD3(3) = AddOffset + Hairetsu.stTable.Pitch * 5 / iScale
                Else
                    Hairetsu.sArrayD3(3) = AddOffset + Hairetsu.stTable.Pitch * 3 / iScale
                End If
            Else
                If ShpNum = SHAPE.DAIKEI Then
                    Hairetsu.sArrayD3(3) = AddOffset + Hairetsu.stTable.Pitch * 4 / iScale
                Else
                    Hairetsu.sArrayD3(3) = AddOffset + Hairetsu.stTable.Pitch * 2 / iScale
                End If
            End If
        Else
            ' With Pitch 700 and iScale 100, a later irregular quadrilateral sets slot 3 to
            ' AddOffset + 21 and any other later shape to AddOffset + 7.
            If ShpNum = SHAPE.DAIKEI Then
                Hairetsu.sArrayD3(3) = AddOffset + Hairetsu.stTable.Pitch * 3 / iScale
            Else
                Hairetsu.sArrayD3(3) = AddOffset + Hairetsu.stTable.Pitch / iScale
            End If
        End If

        ' Both files are rewritten in full on every call, the sArrayD3 file first.
        ' Encoding.Default is the system ANSI code page on .NET Framework but UTF-8 on .NET Core
        ' and later, so the bytes written depend on the runtime.
        File.WriteAllLines(Hairetsu.sFilePathD3, Hairetsu.sArrayD3, System.Text.Encoding.Default)
        ' sArrayJ is written with its closing "#" as the final line.
        File.WriteAllLines(Hairetsu.sFilePathJ, Hairetsu.sArrayJ, System.Text.Encoding.Default)

    End Sub

End Class
End Namespace
