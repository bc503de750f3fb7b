' Draws one area calculation into the AutoCAD instance that is already running, using the shape
' sides in Hairetsu.iLine and the flags, rounding mode and decimal count held in shared fields.
' With DrwFlg 0 it draws the outline, diagonals, dimensions and dashed helper heights, the labels
' inside the shape, one row of the table at returnPnt, and the area text. With DrwFlg 1 or 2 it
' closes the table with its total row and reports completion. Lengths are turned into metres and
' stepped to iDecimal places by iRound, and each area is recomputed from the displayed values so
' that formula and table agree. Every call ends by moving returnPnt(1) down so the next row lands
' below.
Imports System.IO

Namespace WindowsAppJwwMenseki
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any DrwFlg other than 0, 1 or 2 draws nothing. It still runs the final step that moves
    ''' returnPnt(1) down, and it still releases AcadApp.
    ''' </summary>
    Sub AcadOut(ByVal DrwFlg As Integer)

        'DrwFlg＝0:面積求積　1:求積表　2:求積図

        Dim c As Integer
        Dim strY As String
        ' The single-letter Doubles are scratch values that every block reuses for coordinates,
        ' offsets and lengths. A block may read them only after it has set them itself. The one
        ' exception is the diagonal drawing for four sides, which reads m to t as the
        ' placement-point step left them.
        Dim j As Double, k As Double, l As Double
        Dim m As Double, n As Double, o As Double, p As Double
        Dim q As Double, r As Double, s As Double, t As Double
        Dim u As Double, v As Double, w As Double, x As Double
        Dim y As Double, z As Double, aj As Double, ak As Double, al As Double, am As Double
        ' These are running sums of the vertex coordinates, used only for shapes with five or more
        ' sides. They start at 0 because the loop adds each start point to them.
        Dim sPntX As Double = 0    '座標値合計
        Dim sPntY As Double = 0    '座標値合計

        ' d is the length currently being labelled. It is first measured exactly, then stepped by
        ' iRound before it is written.
        Dim d As Double

        ' This is a late-bound COM reference to the running AutoCAD application. It is released at
        ' the end of the normal path.
        Dim AcadApp As AutoCAD.AcadApplication

        ' hs and vs are the x and y run of the segment being labelled. Their signs decide whether
        ' the text is flipped and which text angle is used.
        Dim hs As Double
        Dim vs As Double
        Dim vPnt As Object

        ' Slots 0 and 1 hold the point where the area, the room name and the 帖 text are centred.
        ' Slots 2 and 3 hold a second point, used for the numbered circles inside the DAIKEI
        ' triangles.
        Dim pnt_hai(3) As Double   '配置点座標

        Dim pntPoint(2) As Double   'ポイント座標
        Dim pntCircle(2) As Double  '円の中心座標

        Dim pntStart(2) As Double   '始点
        Dim pntEnd(2) As Double     '終点

        Dim ang As Double       '角度
        Dim unitX As Double
        Dim unitY As Double
        Dim vecX As Double
        Dim vecY As Double
        Dim pi As Double

        ' These are the metre values with thousands separators, as they appear in the written
        ' formula.
        Dim sLen1 As String, sLen2 As String, sLen3 As String   '計算式用の寸法数値
        ' These are the same metre values with no separators, so that Val can read them back when
        ' the area is recomputed.
        Dim sVal1 As String, sVal2 As String, sVal3 As String   '面積計算用の寸法数値

        ' These hold the areas of the two triangles that a DAIKEI shape is split into, in square
        ' metres, after stepping.
        Dim sCal_A As Double
        Dim sCal_B As Double
        Dim sCalAreaCon As Double

        ' The height segment of the triangle runs from the apex (vpX0, vpY0) to its foot (vpX1,
        ' vpY1).
        Dim vpX0 As Double, vpY0 As Double, vpX1 As Double, vpY1 As Double

        ' 1 means the DAIKEI area is the sum of its two triangles. 2 means it is their difference.
        Dim JosenCnt As Integer
        Dim jj As Integer
        ' This holds the text of the integer part of a value about to be written in an area
        ' column. Its length decides how far right the value is pushed.
        Dim dbPoint As String

        ' These are unit vectors from each side vertex to its foot on the diagonal, and they are
        ' compared to tell whether both vertices lie on the same side.
        Dim ptA As New Hairetsu.Vector
        Dim ptB As New Hairetsu.Vector

        Dim strText As String

        ' This remembers the linetype that was active when the call began, so that each dashed
        ' helper line can be followed by a return to it.
        Dim ltBefore As Object


        ' Atan(1) is π/4, so this gives π at full Double precision, about 3.14159.
        pi = Math.Atan(1) * 4
        ' GetObject with no path attaches to an AutoCAD that is already running. If none is
        ' running it raises an error before On Error GoTo L1 is set, so the error reaches the
        ' caller.
        AcadApp = GetObject(, "AutoCAD.Application")
        AcadApp.Visible = True

        If DrwFlg = 0 Then

            With AcadApp
                'ハイドン線対策
                ltBefore = .ActiveDocument.ActiveLinetype
                ' Errors are ignored only for the next line, so that a missing HIDDEN linetype
                ' shows up in Err instead of stopping the call.
                On Error Resume Next
                ' Setting HIDDEN here also checks whether it is already loaded in the drawing.
                ' Later steps switch to it without loading it themselves.
                .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("HIDDEN")
                ' A non-zero Err.Number means Item("HIDDEN") failed. The linetype is then loaded
                ' from acad.lin and made active once more, to confirm it now exists.
                If Err.Number Then
                    '読み込んでいないとき
                    .ActiveDocument.Linetypes.Load("HIDDEN", "acad.lin")
                    .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("HIDDEN")
                    Err.Clear()
                End If
                ' Normal error handling is back from here until the handler is set, so an error in
                ' the placement-point prompt goes to the caller.
                On Error GoTo 0

                ' The original linetype is restored at once, so the outline and text are drawn in
                ' the linetype the user had.
                .ActiveDocument.ActiveLinetype = ltBefore

                '求積表の場合

                '配置点
                If Hairetsu.bKyuHyou = True Then
                    ' When iReadNum is -1, the user is asked for the table position on every call,
                    ' so each row starts wherever they click.
                    If Hairetsu.iReadNum = -1 Then  '特定メーカーの場合2017/02/09

                        Dim My_Form8 As Form8 = New Form8
                        My_Form8.Show()
                        ' GetPoint returns the picked point as an x, y, z array. That array
                        ' becomes the anchor for every table line and text this call writes.
                        Hairetsu.returnPnt = .ActiveDocument.Utility.GetPoint(Type.Missing, "配置点を指定: ")
                        My_Form8.Close()

                        '他メーカーの場合
                    Else
                        ' For any other iReadNum, the prompt appears only while returnPnt(0) is
                        ' still 0. Later calls then reuse the anchor that the previous call moved
                        ' down.
                        If Hairetsu.returnPnt(0) = 0 Then
                            Dim My_Form8 As Form8 = New Form8
                            My_Form8.Show()
                            Hairetsu.returnPnt = .ActiveDocument.Utility.GetPoint(Type.Missing, "配置点を指定: ")
                            My_Form8.Close()
                        End If
                    End If

                End If

            End With

            ' From here on, any runtime error jumps to L1. There it shows a message and empties
            ' the debug files instead of drawing the rest.
            On Error GoTo L1

            ' This keeps the y of this row's anchor before the final step lowers returnPnt(1). A
            ' later DrwFlg 1 or 2 call positions the total row from LastPnt.
            Hairetsu.LastPnt = Hairetsu.returnPnt(1)

            '形状計算型の場合
            If UBound(Hairetsu.iLine) >= 2 Then

                ' UBound 2 means three sides. A shape with fewer than three sides skips all of
                ' this, and pnt_hai keeps its initial zeros, so the labels are placed at the
                ' origin.
                If UBound(Hairetsu.iLine) = 2 Then      '3角なら1点

                    m = Hairetsu.iLine(0).stPoint.ptX
                    n = Hairetsu.iLine(0).stPoint.ptY
                    o = Hairetsu.iLine(1).enPoint.ptX
                    p = Hairetsu.iLine(1).enPoint.ptY
                    q = Hairetsu.iLine(1).stPoint.ptX
                    r = Hairetsu.iLine(1).stPoint.ptY

                    ' The label point is the average of the three vertices. For example, (0,0),
                    ' (6000,0) and (0,3000) give (2000,1000).
                    pnt_hai(0) = (m + o + q) / 3      '配置点[0]
                    pnt_hai(1) = (n + p + r) / 3

                ElseIf UBound(Hairetsu.iLine) = 3 Then    '4角なら2点 ※5角以上は別に，この右下に，添え字2から始めて書き込む

                    ' For four sides, m to t are the start of side 0, the end of side 1, the start
                    ' of side 1 and the end of side 2. The two pairs join opposite corners.
                    m = Hairetsu.iLine(0).stPoint.ptX
                    n = Hairetsu.iLine(0).stPoint.ptY

                    o = Hairetsu.iLine(1).enPoint.ptX
                    p = Hairetsu.iLine(1).enPoint.ptY
                    q = Hairetsu.iLine(1).stPoint.ptX
                    r = Hairetsu.iLine(1).stPoint.ptY

                    s = Hairetsu.iLine(2).enPoint.ptX
                    t = Hairetsu.iLine(2).enPoint.ptY

                    c = 0
                    ' Whatever MyCal.LineIntSec returns is copied into pnt_hai in order, so its
                    ' first two values become the label's x and y. pnt_hai has room for four
                    ' values.
                    For Each vPnt In MyCal.LineIntSec(m, n, o, p, q, r, s, t)
                        pnt_hai(c) = Val(vPnt)
                        c += 1
                    Next

                Else

                    ' For five or more sides, the label point is the average of each side's start
                    ' point. For example, a pentagon whose starts sum to (15000,10000) gives
                    ' (3000,2000).
                    For c = 0 To UBound(Hairetsu.iLine) '5角以上のとき

                        m = Hairetsu.iLine(c).stPoint.ptX
                        n = Hairetsu.iLine(c).stPoint.ptY

                        sPntX += m
                        sPntY += n

                    Next

                    pnt_hai(0) = sPntX / (UBound(Hairetsu.iLine) + 1) '配置点[0]
                    pnt_hai(1) = sPntY / (UBound(Hairetsu.iLine) + 1)

                End If

            End If

            ' The crossed lines reuse m to t exactly as the four-side placement step set them. No
            ' other shape count draws them, even with bTasuki on.
            If Hairetsu.bTasuki = True Then

                'たすき掛け線

                If UBound(Hairetsu.iLine) = 3 Then 'たすき掛け線 x1
                    ' The first line joins the start of side 0 to the end of side 1. The second
                    ' joins the start of side 1 to the end of side 2.
                    pntStart(0) = m
                    pntStart(1) = n
                    pntStart(2) = 0
                    pntEnd(0) = o
                    pntEnd(1) = p
                    pntEnd(2) = 0

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddLine(pntStart, pntEnd)
                    End With
                    pntStart(0) = q
                    pntStart(1) = r
                    pntStart(2) = 0
                    pntEnd(0) = s
                    pntEnd(1) = t
                    pntEnd(2) = 0
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddLine(pntStart, pntEnd)
                    End With

                End If

            End If

            If Hairetsu.bGaikei = True Then

                ' Each side is drawn as a separate LINE from its start to its end, so gaps or
                ' overlaps in iLine show up in the drawing.
                For c = 0 To UBound(Hairetsu.iLine)
                    m = Hairetsu.iLine(c).stPoint.ptX
                    n = Hairetsu.iLine(c).stPoint.ptY
                    o = Hairetsu.iLine(c).enPoint.ptX
                    p = Hairetsu.iLine(c).enPoint.ptY

                    '起点の座標値の設定

                    pntStart(0) = m
                    pntStart(1) = n
                    pntStart(2) = 0

                    '終点座標の設定
                    pntEnd(0) = o
                    pntEnd(1) = p
                    pntEnd(2) = 0

                    '線分を描く
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddLine(pntStart, pntEnd)
                    End With

                Next

            End If

            ' Each side's length is written beside it, rotated along the side.
            If Hairetsu.bSunpou = True Then

                '寸法線を記入する

                For c = 0 To UBound(Hairetsu.iLine)
                    ' A SIKAKU shape stops after sides 0 and 1. Those are the two lengths that
                    ' feed dLen1 and dLen2 for its formula.
                    If Hairetsu.ShpNum = SHAPE.SIKAKU Then
                        If c = 2 Then
                            '3角目以降
                            Exit For
                        End If
                    End If

                    m = Hairetsu.iLine(c).stPoint.ptX
                    n = Hairetsu.iLine(c).stPoint.ptY
                    o = Hairetsu.iLine(c).enPoint.ptX
                    p = Hairetsu.iLine(c).enPoint.ptY
                    ' This is the exact Euclidean length in drawing units. It is stored in dLen1
                    ' or dLen2 before any rounding, so the formula later works from the unrounded
                    ' value.
                    d = Math.Sqrt((o - m) ^ 2 + (p - n) ^ 2)

                    ' Only sides 0 and 1 are stored. For SANKAKU and DAIKEI, the triangle and
                    ' quadrilateral steps later overwrite these with base and height.
                    If c = 0 Then
                        dLen1 = d
                    ElseIf c = 1 Then
                        dLen2 = d
                    End If

                    '不動産向け
                    '切り上げ
                    If Hairetsu.iRound = 2 Then
                        ' Subtracting 1e-7 keeps a length that is a whole number plus float noise
                        ' from being bumped up. For example, 3000.00000001 becomes
                        ' Ceiling(2999.99999991) = 3000, not 3001.
                        d = Math.Ceiling(d - (10 ^ (-7))) '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        ' Adding 1e-7 keeps a length just under a whole number from dropping a
                        ' unit. For example, 2999.99999995 becomes Floor(3000.00000005) = 3000.
                        d = Math.Floor(d + (10 ^ (-7))) '切り捨て

                        '四捨五入
                    Else
                        ' Math.Round with no mode rounds halves to the even neighbour. So 2500.5
                        ' gives 2500 and 2501.5 gives 2502.
                        d = Math.Round(d, 0) '四捨五入

                    End If


                    ' These are taken from start to end. The flip test below may negate them, and
                    ' that changes only the text angle, not the side.
                    hs = o - m
                    vs = p - n

                    ' The text starts from the side's midpoint and is then pushed along and across
                    ' the side.
                    q = (m + o) / 2       '座標（収得）
                    r = (n + p) / 2


                    ' The unit vector along the side is used to slide the text by half its
                    ' estimated width, so the number ends up centred on the midpoint.
                    unitX = MyCal.AxisToUnitC(m, n, o, p).amtX
                    unitY = MyCal.AxisToUnitC(m, n, o, p).amtY


                    ' The vector from MyCal.NormalVectorLC moves the text 0.2 × sTextH off the
                    ' side, so the number does not sit on the line.
                    vecX = MyCal.NormalVectorLC(MyCal.AxisToUnitC(m, n, o, p)).amtX
                    vecY = MyCal.NormalVectorLC(MyCal.AxisToUnitC(m, n, o, p)).amtY

                    ' A side heading down and left is flipped, so its text reads the other way and
                    ' is not upside down. Because it is read backwards, the start moves forward
                    ' along the unit vector and the normal offset changes sign.
                    If hs <= 0.0 And vs < 0.0 Then
                        hs = hs * (-1)
                        vs = vs * (-1)

                        '文字原点座標を求める
                        q = q + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                        r = r + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                    ElseIf hs > 0.0 And vs < 0.0 Then
                        ' A side going down to the right is flipped only when it is steeper than
                        ' 45°. For example, hs 1000 and vs -3000 give a ratio of 3, so it is
                        ' flipped, while hs 3000 and vs -1000 keep their direction.
                        If Math.Abs(vs / hs) > 1.0 Then
                            hs = hs * (-1)
                            vs = vs * (-1)

                            '文字原点座標を求める
                            q = q + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                            r = r + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                        Else

                            q = q + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                            r = r + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                        End If

                    ElseIf hs < 0.0 And vs >= 0.0 Then
                        ' A side going left is flipped only when it is shallower than 45°. For
                        ' example, (3000,1000) to (0,1000) has hs -3000 and vs 0, so it becomes hs
                        ' 3000, giving angle 0.
                        If Math.Abs(vs / hs) < 1.0 Then
                            hs = hs * (-1)
                            vs = vs * (-1)

                            '文字原点座標を求める
                            q = q + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                            r = r + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                        Else
                            q = q + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                            r = r + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                        End If

                    Else
                        ' Sides that keep their direction start half the estimated width before
                        ' the midpoint. For example, d 3000 has Len 4; with siTxtTypeW 3 and
                        ' iScale 1 that is 4 × 3 / 2 / 2 = 3 units back, plus 0.5 along the normal
                        ' for sTextH 2.5.
                        q = q + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                        r = r + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                    End If

                    '文字の反転
                    If (hs = 0 And vs = 0) = True Then
                        ' A zero-length side gets angle 0, so its text is written flat at the
                        ' midpoint.
                        ang = 0
                    ElseIf (hs = 0 And vs > 0) = True Then
                        ang = pi / 2.0

                    ElseIf (hs = 0 And vs < 0) = True Then
                        ang = pi / 2.0 * (-1)

                    ElseIf (vs = 0 And hs > 0) = True Then
                        ang = 0

                    ElseIf (vs = 0 And hs < 0) = True Then
                        ' This case is reached only when vs is 0 and hs is still negative, which
                        ' cannot happen after the flip test. It is kept for completeness of the
                        ' axis cases.
                        ang = pi

                    Else

                        '象限判定
                        ' Atan only returns -90° to 90°, so π is added when hs is negative to
                        ' reach the 2nd and 3rd quadrants. The axis cases above keep a zero hs out
                        ' of the division.
                        If vs < 0 And hs > 0 Then
                            '第4象限
                            ang = Math.Atan(vs / hs)

                        ElseIf vs < 0 And hs < 0 Then
                            '第3象限
                            ang = Math.Atan(vs / hs) + pi

                        ElseIf vs > 0 And hs > 0 Then
                            '第1象限
                            ang = Math.Atan(vs / hs)

                        ElseIf vs > 0 And hs < 0 Then
                            '第2象限
                            ang = Math.Atan(vs / hs) + pi

                        Else
                            '真上 真下
                            ang = Math.Atan(vs / hs) + pi

                        End If

                    End If

                    ' Only x and y are set. pntPoint(2) keeps its initial 0, so all text lies in
                    ' the z = 0 plane.
                    pntPoint(0) = q
                    pntPoint(1) = r


                    With AcadApp.ActiveDocument
                        ' AutoCAD's Rotate turns the new text about its own insertion point by ang
                        ' radians, so the alignment point stays where it was computed.
                        .ModelSpace.AddText(d, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With


                Next

            End If


            '寸法線を記入する

            If ShpNum = SHAPE.SANKAKU Then

                '計算式等を記入する

                ' Base dLen1 and height dLen2 are computed even when dimensions are off, because
                ' the formula and the area need them. Only the drawing depends on bSunpou.
                m = Hairetsu.iLine(0).stPoint.ptX
                ' The three vertices are the start and end of side 0, then the end of side 1. Each
                ' is tried in turn as the apex until the height's foot falls within the opposite
                ' side.
                n = Hairetsu.iLine(0).stPoint.ptY
                o = Hairetsu.iLine(0).enPoint.ptX
                p = Hairetsu.iLine(0).enPoint.ptY

                q = Hairetsu.iLine(1).enPoint.ptX
                r = Hairetsu.iLine(1).enPoint.ptY

                ' MyCal.NormalPntToSegLineC is called with the apex (m, n) and the side from (o,
                ' p) to (q, r). The point it returns is used as the height's foot, as the length
                ' below shows.
                s = MyCal.NormalPntToSegLineC(m, n, o, p, q, r).ptX
                t = MyCal.NormalPntToSegLineC(m, n, o, p, q, r).ptY

                ' The first apex is used only when MyCal.JdgLineSegPoint accepts the foot on that
                ' side. Otherwise an obtuse angle would put the foot beyond the base.
                If MyCal.JdgLineSegPoint(s, t, o, p, q, r) Then

                    vpX0 = m
                    vpY0 = n
                    vpX1 = s
                    vpY1 = t

                    ' The base is the side opposite the apex, and the height is the distance from
                    ' the apex to its foot. Both are in drawing units and are divided by 1000
                    ' later.
                    dLen1 = Math.Sqrt((q - o) ^ 2 + (r - p) ^ 2)
                    dLen2 = Math.Sqrt((vpX1 - vpX0) ^ 2 + (vpY1 - vpY0) ^ 2)

                Else

                    ' Second try: the apex is (o, p) and the base runs from (q, r) to (m, n).
                    u = MyCal.NormalPntToSegLineC(o, p, q, r, m, n).ptX
                    v = MyCal.NormalPntToSegLineC(o, p, q, r, m, n).ptY

                    If MyCal.JdgLineSegPoint(u, v, q, r, m, n) Then
                        vpX0 = o
                        vpY0 = p
                        vpX1 = u
                        vpY1 = v

                        dLen1 = Math.Sqrt((q - m) ^ 2 + (r - n) ^ 2)
                        dLen2 = Math.Sqrt((vpX1 - vpX0) ^ 2 + (vpY1 - vpY0) ^ 2)

                    Else

                        ' Third try: the apex is (q, r) and the base is side 0. This one is taken
                        ' without a test, because at least one vertex of any triangle has its foot
                        ' on the opposite side.
                        w = MyCal.NormalPntToSegLineC(q, r, m, n, o, p).ptX
                        x = MyCal.NormalPntToSegLineC(q, r, m, n, o, p).ptY

                        vpX0 = q
                        vpY0 = r
                        vpX1 = w
                        vpY1 = x

                        dLen1 = Math.Sqrt((o - m) ^ 2 + (p - n) ^ 2)
                        dLen2 = Math.Sqrt((vpX1 - vpX0) ^ 2 + (vpY1 - vpY0) ^ 2)
                        '他の線の線上に頂点があるとき
                    End If

                End If
                ' Only the drawing of the dashed height and its text depends on bSunpou. dLen1 and
                ' dLen2 above are already set for the formula.
                If bSunpou = True Then

                    '仮清書き

                    With AcadApp

                        ' Switching to HIDDEN works without loading it, because the start of the
                        ' call has already made sure it is in the drawing.
                        .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("HIDDEN")

                    End With

                    ' The height runs from the apex to its foot and is the only dashed line drawn
                    ' for a SANKAKU shape.
                    pntStart(0) = vpX0
                    pntStart(1) = vpY0
                    pntStart(2) = 0
                    pntEnd(0) = vpX1
                    pntEnd(1) = vpY1
                    pntEnd(2) = 0

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddLine(pntStart, pntEnd)
                    End With

                    With AcadApp

                        ' The original linetype is restored before the height text, so the text
                        ' and any later lines keep it.
                        .ActiveDocument.ActiveLinetype = ltBefore

                    End With

                    '不動産向け
                    '切り上げ
                    If Hairetsu.iRound = 2 Then

                        ' Only the written value is stepped. dLen2 stays exact, because it feeds
                        ' the metre values used in the formula.
                        d = Math.Ceiling(dLen2 - (10 ^ (-7))) '切り上げ
                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then

                        d = Math.Floor(dLen2 + (10 ^ (-7))) '切り捨て
                        '四捨五入
                    Else

                        d = Math.Round(dLen2, 0) '四捨五入

                    End If

                    ' The height text follows the same flip and offset rules as the side
                    ' dimensions, with the height as its segment.
                    hs = vpX1 - vpX0
                    vs = vpY1 - vpY0

                    ' The height's midpoint is the starting anchor for its text.
                    u = (vpX0 + vpX1) / 2  '座標（左）
                    v = (vpY0 + vpY1) / 2

                    ' The unit vector and normal here follow the height from apex to foot, so the
                    ' text sits beside the dashed line.
                    unitX = MyCal.AxisToUnitC(vpX0, vpY0, vpX1, vpY1).amtX
                    unitY = MyCal.AxisToUnitC(vpX0, vpY0, vpX1, vpY1).amtY

                    vecX = MyCal.NormalVectorLC(MyCal.AxisToUnitC(vpX0, vpY0, vpX1, vpY1)).amtX
                    vecY = MyCal.NormalVectorLC(MyCal.AxisToUnitC(vpX0, vpY0, vpX1, vpY1)).amtY
                    ' A height pointing down and left is read backwards, like a side, so its text
                    ' is flipped to stay upright.
                    If hs <= 0.0 And vs < 0.0 Then
                        hs = hs * (-1)
                        vs = vs * (-1)

                        '文字原点座標を求める
                        u = u + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                        v = v + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                    ElseIf hs > 0.0 And vs < 0.0 Then
                        ' A downward-right height steeper than 45° is flipped. For a vertical
                        ' drop, hs 0 and vs < 0 fall into the first flip case instead.
                        If Math.Abs(vs / hs) > 1.0 Then
                            hs = hs * (-1)
                            vs = vs * (-1)

                            '文字原点座標を求める
                            u = u + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                            v = v + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                        Else

                            u = u + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                            v = v + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                        End If

                    ElseIf hs < 0.0 And vs >= 0.0 Then
                        ' A leftward height shallower than 45° is flipped, so a horizontal height
                        ' drawn right to left still reads left to right.
                        If Math.Abs(vs / hs) < 1.0 Then
                            hs = hs * (-1)
                            vs = vs * (-1)

                            '文字原点座標を求める
                            u = u + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                            v = v + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                        Else
                            u = u + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                            v = v + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                        End If

                    Else
                        ' An unflipped height places its text start before the midpoint, against
                        ' the direction of the height.
                        u = u + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                        v = v + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                    End If

                    '文字の反転
                    If (hs = 0 And vs = 0) = True Then
                        ' A height of zero length leaves the text unrotated.
                        ang = 0
                    ElseIf (hs = 0 And vs > 0) = True Then
                        ang = pi / 2.0

                    ElseIf (hs = 0 And vs < 0) = True Then
                        ang = pi / 2.0 * (-1)

                    ElseIf (vs = 0 And hs > 0) = True Then
                        ang = 0

                    ElseIf (vs = 0 And hs < 0) = True Then
                        ang = pi

                    Else

                        '象限判定
                        If vs < 0 And hs > 0 Then
                            '第4象限
                            ang = Math.Atan(vs / hs)

                        ElseIf vs < 0 And hs < 0 Then
                            '第3象限
                            ang = Math.Atan(vs / hs) + pi

                        ElseIf vs > 0 And hs > 0 Then
                            '第1象限
                            ang = Math.Atan(vs / hs)

                        ElseIf vs > 0 And hs < 0 Then
                            '第2象限
                            ang = Math.Atan(vs / hs) + pi

                        Else
                            '真上 真下
                            ang = Math.Atan(vs / hs) + pi

                        End If

                    End If

                    ' The text goes at the height's midpoint after the offsets, with z left at 0.
                    pntPoint(0) = u
                    pntPoint(1) = v

                    With AcadApp.ActiveDocument
                        ' The rotation uses the angle just chosen for the height, not the one left
                        ' over from the last side dimension.
                        .ModelSpace.AddText(d, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                End If


            ElseIf ShpNum = SHAPE.DAIKEI Then  '三角形以上の多角形の場合

                ' v0 is the start of side 0, v1 is its end, v2 is the end of side 1, and v3 is the
                ' end of side 2. The diagonal from v0 to v2 is the common base of both triangles.
                m = Hairetsu.iLine(0).stPoint.ptX
                n = Hairetsu.iLine(0).stPoint.ptY
                o = Hairetsu.iLine(0).enPoint.ptX
                p = Hairetsu.iLine(0).enPoint.ptY

                ' (q, r) is v2, the far end of the base diagonal from (m, n).
                q = Hairetsu.iLine(1).enPoint.ptX
                r = Hairetsu.iLine(1).enPoint.ptY


                ' (s, t) is the foot of the height from v1 onto the diagonal, so the length from
                ' v1 to it is the first triangle's height.
                s = MyCal.NormalPntToSegLineC(o, p, m, n, q, r).ptX
                t = MyCal.NormalPntToSegLineC(o, p, m, n, q, r).ptY

                ' (u, v) is v3, the apex of the second triangle on the same diagonal.
                u = Hairetsu.iLine(2).enPoint.ptX
                v = Hairetsu.iLine(2).enPoint.ptY

                ' (w, x) is the foot of the height from v3 onto the diagonal.
                w = MyCal.NormalPntToSegLineC(u, v, m, n, q, r).ptX
                x = MyCal.NormalPntToSegLineC(u, v, m, n, q, r).ptY

                ' ptA is the unit direction from v1 towards its foot. If it matches ptB, both
                ' apexes approach the diagonal from the same side.
                ptA.amtX = MyCal.AxisToUnitC(o, p, s, t).amtX
                ptA.amtY = MyCal.AxisToUnitC(o, p, s, t).amtY

                ptB.amtX = MyCal.AxisToUnitC(u, v, w, x).amtX
                ptB.amtY = MyCal.AxisToUnitC(u, v, w, x).amtY
                ' Both x and y must agree within 0.1 for the directions to count as the same. For
                ' example, v1 (2000,3000) and v3 (3000,1000) over a base on the x axis both give
                ' (0,-1).
                If Math.Abs(ptA.amtX - ptB.amtX) < 0.1 And Math.Abs(ptA.amtY - ptB.amtY) < 0.1 Then
                    ' With both vertices on the same side, the shape folds back over the diagonal,
                    ' so its area is the difference of the two triangles.
                    JosenCnt = 2
                Else
                    ' With the vertices on opposite sides, for example v1 (2000,3000) and v3
                    ' (3000,-2000), the area is the sum of the two triangles.
                    JosenCnt = 1
                End If

                'プライベート変数に保存する必要があるかも

                '今姿勢（仮予算）
                '不整形な四角形の場合
                'Option1.仮清書き

                With AcadApp
                    ' HIDDEN stays active for the diagonal, the heights and any extensions, and it
                    ' is restored after them whether or not any were drawn.
                    .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("HIDDEN")

                End With

                '入力したデータの基本線（求積表用?）
                If bKyuHyou = True Or bSunpou = True Then
                    ' The diagonal is drawn for the table as well as for the dimensions, because
                    ' its length is written in both.
                    pntStart(0) = m
                    pntStart(1) = n
                    pntStart(2) = 0
                    pntEnd(0) = q
                    pntEnd(1) = r
                    pntEnd(2) = 0

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddLine(pntStart, pntEnd)
                    End With
                End If

                ' The two heights and their extensions appear only when dimensions are on.
                If bSunpou = True Then
                    ' This is the first triangle's height, from v1 to its foot.
                    pntStart(0) = o
                    pntStart(1) = p
                    pntStart(2) = 0
                    pntEnd(0) = s
                    pntEnd(1) = t
                    pntEnd(2) = 0
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddLine(pntStart, pntEnd)
                    End With

                    ' This is the second triangle's height, from v3 to its foot.
                    pntStart(0) = u
                    pntStart(1) = v
                    pntStart(2) = 0
                    pntEnd(0) = w
                    pntEnd(1) = x
                    pntEnd(2) = 0
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddLine(pntStart, pntEnd)
                    End With

                    '底面
                    If Not MyCal.JdgLineSegPoint(s, t, m, n, q, r) Then

                        ' If the foot falls outside the diagonal segment, a dashed extension joins
                        ' it to the nearer end. Squared distances are compared, since the order is
                        ' the same without the square root.
                        If (s - m) ^ 2 + (t - n) ^ 2 < (s - q) ^ 2 + (t - r) ^ 2 Then
                            pntStart(0) = s
                            pntStart(1) = t
                            pntStart(2) = 0
                            pntEnd(0) = m
                            pntEnd(1) = n
                            pntEnd(2) = 0
                            With AcadApp.ActiveDocument
                                .ModelSpace.AddLine(pntStart, pntEnd)
                            End With
                        Else
                            pntStart(0) = s
                            pntStart(1) = t
                            pntStart(2) = 0
                            pntEnd(0) = q
                            pntEnd(1) = r
                            pntEnd(2) = 0
                            With AcadApp.ActiveDocument
                                .ModelSpace.AddLine(pntStart, pntEnd)
                            End With
                        End If
                    End If

                    ' The same extension is drawn for the second height's foot.
                    If Not MyCal.JdgLineSegPoint(w, x, m, n, q, r) Then

                        If (w - m) ^ 2 + (x - n) ^ 2 < (w - q) ^ 2 + (x - r) ^ 2 Then
                            pntStart(0) = w
                            pntStart(1) = x
                            pntStart(2) = 0
                            pntEnd(0) = m
                            pntEnd(1) = n
                            pntEnd(2) = 0
                            With AcadApp.ActiveDocument
                                .ModelSpace.AddLine(pntStart, pntEnd)
                            End With
                        Else
                            pntStart(0) = w
                            pntStart(1) = x
                            pntStart(2) = 0
                            pntEnd(0) = q
                            pntEnd(1) = r
                            pntEnd(2) = 0
                            With AcadApp.ActiveDocument
                                .ModelSpace.AddLine(pntStart, pntEnd)
                            End With
                        End If
                    End If

                End If
                ' The original linetype returns here on every DAIKEI path, including when bSunpou
                ' is off.
                With AcadApp
                    '元に戻す
                    .ActiveDocument.ActiveLinetype = ltBefore
                End With


                ' The diagonal's exact length becomes dLen1, the shared base of both triangles in
                ' every formula row.
                d = Math.Sqrt((q - m) ^ 2 + (r - n) ^ 2)
                ' dLen1 keeps the exact length. d is stepped just below, for the text only.
                dLen1 = d

                '不動産向け
                '切り上げ
                If Hairetsu.iRound = 2 Then
                    ' The same 1e-7 margin as for the sides keeps float noise from crossing a
                    ' whole number.
                    d = Math.Ceiling(d - (10 ^ (-7))) '切り上げ
                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    d = Math.Floor(d + (10 ^ (-7))) '切り捨て
                Else
                    d = Math.Round(d, 0) '四捨五入
                End If

                '文字列への変換
                If Hairetsu.iDecimal = 0 Then
                    ' strY gets the length with separators and iDecimal places. The text written
                    ' on the drawing is the stepped number d.
                    strY = Format(d, "#,##0").ToString

                ElseIf Hairetsu.iDecimal = 1 Then
                    strY = Format(d, "#,##0.0").ToString

                ElseIf Hairetsu.iDecimal = 2 Then
                    strY = Format(d, "#,##0.00").ToString

                ElseIf Hairetsu.iDecimal = 3 Then
                    strY = Format(d, "#,##0.000").ToString

                ElseIf Hairetsu.iDecimal = 4 Then
                    strY = Format(d, "#,##0.0000").ToString

                ElseIf Hairetsu.iDecimal = 5 Then
                    strY = Format(d, "#,##0.00000").ToString

                ElseIf Hairetsu.iDecimal = 6 Then
                    strY = Format(d, "#,##0.000000").ToString

                End If

                ' The diagonal's label uses the same flip rules, measured from v0 to v2.
                hs = q - m
                vs = r - n

                ' The label starts at the diagonal's midpoint.
                y = (q + m) / 2       '座標（左）
                z = (r + n) / 2

                ' The text slides along the diagonal from v0 to v2 and is pushed off it along the
                ' normal.
                unitX = MyCal.AxisToUnitC(m, n, q, r).amtX
                unitY = MyCal.AxisToUnitC(m, n, q, r).amtY

                vecX = MyCal.NormalVectorLC(MyCal.AxisToUnitC(m, n, q, r)).amtX
                vecY = MyCal.NormalVectorLC(MyCal.AxisToUnitC(m, n, q, r)).amtY

                ' A diagonal heading down and left is read backwards, so its text is flipped
                ' upright.
                If hs <= 0.0 And vs < 0.0 Then
                    hs = hs * (-1)
                    vs = vs * (-1)

                    '文字原点座標を求める
                    y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                    z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                ElseIf hs > 0.0 And vs < 0.0 Then
                    If Math.Abs(vs / hs) > 1.0 Then
                        hs = hs * (-1)
                        vs = vs * (-1)

                        '文字原点座標を求める

                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                    Else
                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                    End If

                ElseIf hs < 0.0 And vs >= 0.0 Then
                    If Math.Abs(vs / hs) < 1.0 Then
                        hs = hs * (-1)
                        vs = vs * (-1)

                        '文字原点座標を求める
                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                    Else
                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                    End If

                Else

                    y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                    z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)

                End If

                '文字の反転
                If (hs = 0 And vs = 0) = True Then
                    ang = 0

                ElseIf (hs = 0 And vs > 0) = True Then

                    ang = pi / 2.0

                ElseIf (hs = 0 And vs < 0) = True Then

                    ang = pi / 2.0 * (-1)

                ElseIf (vs = 0 And hs > 0) = True Then

                    ang = 0

                ElseIf (vs = 0 And hs < 0) = True Then

                    ang = pi

                Else

                    '象限判定
                    If vs < 0 And hs > 0 Then
                        '第4象限
                        ang = Math.Atan(vs / hs)

                    ElseIf vs < 0 And hs < 0 Then
                        '第3象限
                        ang = Math.Atan(vs / hs) + pi

                    ElseIf vs > 0 And hs > 0 Then
                        '第1象限
                        ang = Math.Atan(vs / hs)

                    ElseIf vs > 0 And hs < 0 Then
                        '第2象限
                        ang = Math.Atan(vs / hs) + pi

                    Else
                        '真上 真下
                        ang = Math.Atan(vs / hs) + pi

                    End If

                End If


                ' The diagonal's length is written only when dimensions are on. dLen1 is set
                ' either way.
                If bSunpou = True Then
                    pntPoint(0) = y
                    pntPoint(1) = z

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(d, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With
                End If


                '不整形な四角形の場合「2点目で折り返している場合」
                d = Math.Sqrt((s - o) ^ 2 + (t - p) ^ 2)
                ' dLen2 is the first triangle's height, from v1 to its foot, kept exact.
                dLen2 = d

                '不動産向け
                '切り上げ
                If Hairetsu.iRound = 2 Then
                    d = Math.Ceiling(d - (10 ^ (-7))) '切り上げ
                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    d = Math.Floor(d + (10 ^ (-7))) '切り捨て
                Else
                    d = Math.Round(d, 0) '四捨五入
                End If

                '文字列への変換

                If Hairetsu.iDecimal = 0 Then
                    strY = Format(d, "#,##0").ToString

                ElseIf Hairetsu.iDecimal = 1 Then
                    strY = Format(d, "#,##0.0").ToString

                ElseIf Hairetsu.iDecimal = 2 Then
                    strY = Format(d, "#,##0.00").ToString

                ElseIf Hairetsu.iDecimal = 3 Then
                    strY = Format(d, "#,##0.000").ToString

                ElseIf Hairetsu.iDecimal = 4 Then
                    strY = Format(d, "#,##0.0000").ToString

                ElseIf Hairetsu.iDecimal = 5 Then
                    strY = Format(d, "#,##0.00000").ToString

                ElseIf Hairetsu.iDecimal = 6 Then
                    strY = Format(d, "#,##0.000000").ToString

                End If


                ' The first height's label direction runs from v1 towards its foot.
                hs = s - o
                vs = t - p

                y = (s + o) / 2       '座標（左）
                z = (t + p) / 2

                ' The unit vector and normal follow the first height, so its text lies beside the
                ' dashed line.
                unitX = MyCal.AxisToUnitC(o, p, s, t).amtX
                unitY = MyCal.AxisToUnitC(o, p, s, t).amtY

                vecX = MyCal.NormalVectorLC(MyCal.AxisToUnitC(o, p, s, t)).amtX
                vecY = MyCal.NormalVectorLC(MyCal.AxisToUnitC(o, p, s, t)).amtY
                If hs <= 0.0 And vs < 0.0 Then
                    hs = hs * (-1)
                    vs = vs * (-1)

                    '文字原点座標を求める
                    y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                    z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                ElseIf hs > 0.0 And vs < 0.0 Then
                    If Math.Abs(vs / hs) > 1.0 Then
                        hs = hs * (-1)
                        vs = vs * (-1)

                        '文字原点座標を求める

                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                    Else
                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                    End If

                ElseIf hs < 0.0 And vs >= 0.0 Then
                    If Math.Abs(vs / hs) < 1.0 Then
                        hs = hs * (-1)
                        vs = vs * (-1)

                        '文字原点座標を求める
                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                    Else
                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                    End If

                Else

                    y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                    z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)

                End If

                '文字の反転
                If (hs = 0 And vs = 0) = True Then
                    ang = 0

                ElseIf (hs = 0 And vs > 0) = True Then

                    ang = pi / 2.0

                ElseIf (hs = 0 And vs < 0) = True Then

                    ang = pi / 2.0 * (-1)

                ElseIf (vs = 0 And hs > 0) = True Then

                    ang = 0

                ElseIf (vs = 0 And hs < 0) = True Then

                    ang = pi

                Else

                    '象限判定
                    If vs < 0 And hs > 0 Then
                        '第4象限
                        ang = Math.Atan(vs / hs)

                    ElseIf vs < 0 And hs < 0 Then
                        '第3象限
                        ang = Math.Atan(vs / hs) + pi

                    ElseIf vs > 0 And hs > 0 Then
                        '第1象限
                        ang = Math.Atan(vs / hs)

                    ElseIf vs > 0 And hs < 0 Then
                        '第2象限
                        ang = Math.Atan(vs / hs) + pi

                    Else
                        '真上 真下
                        ang = Math.Atan(vs / hs) + pi

                    End If

                End If

                ' The first height's length is written only when dimensions are on.
                If bSunpou = True Then
                    pntPoint(0) = y
                    pntPoint(1) = z

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(d, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With
                End If

                '不整形な四角形の場合「2点目で折り返している場合 頂点を追加する」
                d = Math.Sqrt((w - u) ^ 2 + (x - v) ^ 2)
                ' dLen3 is the second triangle's height, from v3 to its foot, kept exact for the
                ' second formula row.
                dLen3 = d
                '不動産向け
                '切り上げ
                If Hairetsu.iRound = 2 Then
                    d = Math.Ceiling(d - (10 ^ (-7))) '切り上げ
                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    d = Math.Floor(d + (10 ^ (-7))) '切り捨て
                Else
                    d = Math.Round(d, 0) '四捨五入
                End If

                '文字列への変換

                If Hairetsu.iDecimal = 0 Then
                    strY = Format(d, "#,##0").ToString

                ElseIf Hairetsu.iDecimal = 1 Then
                    strY = Format(d, "#,##0.0").ToString

                ElseIf Hairetsu.iDecimal = 2 Then
                    strY = Format(d, "#,##0.00").ToString

                ElseIf Hairetsu.iDecimal = 3 Then
                    strY = Format(d, "#,##0.000").ToString

                ElseIf Hairetsu.iDecimal = 4 Then
                    strY = Format(d, "#,##0.0000").ToString

                ElseIf Hairetsu.iDecimal = 5 Then
                    strY = Format(d, "#,##0.00000").ToString

                ElseIf Hairetsu.iDecimal = 6 Then
                    strY = Format(d, "#,##0.000000").ToString

                End If


                ' The second height's label direction runs from v3 towards its foot.
                hs = w - u
                vs = x - v

                y = (w + u) / 2       '座標（左）
                z = (x + v) / 2

                unitX = MyCal.AxisToUnitC(u, v, w, x).amtX
                unitY = MyCal.AxisToUnitC(u, v, w, x).amtY

                vecX = MyCal.NormalVectorLC(MyCal.AxisToUnitC(u, v, w, x)).amtX
                vecY = MyCal.NormalVectorLC(MyCal.AxisToUnitC(u, v, w, x)).amtY

                If hs <= 0.0 And vs < 0.0 Then
                    hs = hs * (-1)
                    vs = vs * (-1)

                    '文字原点座標を求める
                    y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                    z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                ElseIf hs > 0.0 And vs < 0.0 Then
                    If Math.Abs(vs / hs) > 1.0 Then
                        hs = hs * (-1)
                        vs = vs * (-1)

                        '文字原点座標を求める
                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                    Else
                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                    End If

                ElseIf hs < 0.0 And vs >= 0.0 Then
                    If Math.Abs(vs / hs) < 1.0 Then
                        hs = hs * (-1)
                        vs = vs * (-1)

                        '文字原点座標を求める
                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 - (vecY * sTextH * 0.2)
                    Else
                        y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                        z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)
                    End If

                Else

                    y = y + (unitX * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecX * sTextH * 0.2)
                    z = z + (unitY * (Len(d.ToString) * siTxtTypeW / iScale) / 2) / 2 * (-1) + (vecY * sTextH * 0.2)

                End If

                '文字の反転
                If (hs = 0 And vs = 0) = True Then
                    ang = 0

                ElseIf (hs = 0 And vs > 0) = True Then

                    ang = pi / 2.0

                ElseIf (hs = 0 And vs < 0) = True Then

                    ang = pi / 2.0 * (-1)

                ElseIf (vs = 0 And hs > 0) = True Then

                    ang = 0

                ElseIf (vs = 0 And hs < 0) = True Then

                    ang = pi

                Else

                    '象限判定
                    If vs < 0 And hs > 0 Then
                        '第4象限
                        ang = Math.Atan(vs / hs)

                    ElseIf vs < 0 And hs < 0 Then
                        '第3象限
                        ang = Math.Atan(vs / hs) + pi

                    ElseIf vs > 0 And hs > 0 Then
                        '第1象限
                        ang = Math.Atan(vs / hs)

                    ElseIf vs > 0 And hs < 0 Then
                        '第2象限
                        ang = Math.Atan(vs / hs) + pi

                    Else
                        '真上 真下
                        ang = Math.Atan(vs / hs) + pi

                    End If

                End If

                ' The second height's length is written only when dimensions are on.
                If bSunpou = True Then
                    pntPoint(0) = y
                    pntPoint(1) = z

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(d, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With
                End If

                ' This checks the drawn construction against dArea in square metres. For example,
                ' base 5000 with heights 3000 and 2000 gives 7.5 + 5 = 12.5 for the sum, or |7.5 -
                ' 5| = 2.5 for the difference.
                If JosenCnt = 1 Then

                    '対角線で分割した三角形の面積の足し算

                    If Math.Abs((dLen1 / 1000) * (dLen2 / 1000) / 2 + (dLen1 / 1000) * (dLen3 / 1000) / 2 - dArea) < 0.1 Then

                    Else
                        ' The message shows the area rebuilt from base and heights, then dArea, so
                        ' the two can be compared. Drawing continues after it.
                        MessageBox.Show("不整形な四角形の面積算定に問題があります。" & vbCrLf & ((dLen1 / 1000) * (dLen2 / 1000) / 2 + (dLen1 / 1000) * (dLen3 / 1000) / 2) & vbCrLf & (1835) & vbCrLf & dArea, "エラー")
                    End If

                ElseIf JosenCnt = 2 Then

                    '三角形の面積の引き算
                    If Math.Abs(Math.Abs((dLen1 / 1000) * (dLen2 / 1000) / 2 - (dLen1 / 1000) * (dLen3 / 1000) / 2) - dArea) < 0.1 Then

                    Else
                        ' For the folded case, the message shows the absolute difference of the
                        ' two triangle areas beside dArea.
                        MessageBox.Show("不整形な四角形の面積算定に問題があります。" & vbCrLf & Math.Abs((dLen1 / 1000) * (dLen2 / 1000) / 2 - (dLen1 / 1000) * (dLen3 / 1000) / 2) & vbCrLf & (1843) & vbCrLf & dArea, "エラー")
                    End If


                Else
                    '演算子エラー
                    MessageBox.Show("不整形な四角形の面積算定に問題があります。" & vbCrLf & (1848), "エラー")
                End If


            End If

            If ShpNum = SHAPE.DAIKEI Then

                '室名称を記入する

                If bSitsu = True Then

                    '始点と終点の定義
                    strY = sSitsuName
                    ' k is half the name's estimated width, Len × siTxtTypeW / iScale / 2, so the
                    ' name is centred on the placement point.
                    k = Len(strY) * siTxtTypeW / 2 / iScale
                    ' This works out to -siTxtTypeH / iScale / 2, so subtracting it lifts the name
                    ' half a text height above the placement point. For example, siTxtTypeH 3
                    ' lifts it by 1.5.
                    l = (siTxtTypeH - siTxtTypeH * 2) / iScale / 2
                    ang = 0

                    ' The name is placed relative to pnt_hai(0) and pnt_hai(1), the same point the
                    ' area text uses, so the two stack vertically.
                    pntPoint(0) = pnt_hai(0) - k
                    pntPoint(1) = pnt_hai(1) - l

                    strText = strY

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                End If


                ' The number marks inside the two triangles are drawn for the table and for
                ' running totals.
                If bKyuHyou = True Or bRuikei = True Then

                    '求積表転写用

                    strY = FrstNum + TtlNum
                    ' The first mark goes at the centroid of v0, v1 and v2, the triangle on sides
                    ' 0 and 1.
                    m = Hairetsu.iLine(0).stPoint.ptX
                    n = Hairetsu.iLine(0).stPoint.ptY

                    o = Hairetsu.iLine(0).enPoint.ptX
                    p = Hairetsu.iLine(0).enPoint.ptY

                    q = Hairetsu.iLine(1).enPoint.ptX
                    r = Hairetsu.iLine(1).enPoint.ptY


                    '四角形の時に使用する
                    k = Len(strY) * siTxtTypeW / 2 / iScale
                    '始点と終点の定義

                    '4角形の場合,用途を複合で記入

                    l = 0

                    ' pnt_hai(2) and (3) are used here, so the area's placement point in slots 0
                    ' and 1 is left as it is.
                    pnt_hai(2) = (m + o + q) / 3      '配置点[2]
                    pnt_hai(3) = (n + p + r) / 3

                    ang = 0

                    pntPoint(0) = pnt_hai(2) - k
                    pntPoint(1) = pnt_hai(3) - l

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                    ' The circle's centre is a quarter of Len × siTxtTypeW / iScale to the right
                    ' and half a text height up. For one digit with siTxtTypeW 3, sTextH 3 and
                    ' iScale 1, that is 0.75 right and 1.5 up.
                    pntCircle(0) = pnt_hai(2) - k + (strY.Length * siTxtTypeW / iScale / 4)
                    ' Half of sTextH / iScale brings the centre up to the middle of the digits.
                    pntCircle(1) = pnt_hai(3) - l + sTextH / iScale / 2

                    pntCircle(2) = 0


                    With AcadApp.ActiveDocument
                        ' The radius is 0.6 × siTxtTypeH / iScale, for example 1.8 for height 3 at
                        ' scale 1.
                        .ModelSpace.AddCircle(pntCircle, siTxtTypeH / iScale * 1.2 / 2)
                    End With

                    ' The second triangle takes the next number. It reuses k from the first
                    ' number, so both marks are shifted by the same amount.
                    strY = FrstNum + TtlNum + 1
                    ' The second mark goes at the centroid of the start and end of side 2 and the
                    ' end of side 3, which is the triangle on the far side of the diagonal.
                    m = Hairetsu.iLine(2).stPoint.ptX
                    n = Hairetsu.iLine(2).stPoint.ptY

                    o = Hairetsu.iLine(2).enPoint.ptX
                    p = Hairetsu.iLine(2).enPoint.ptY

                    q = Hairetsu.iLine(3).enPoint.ptX
                    r = Hairetsu.iLine(3).enPoint.ptY


                    '4角形の場合,用途を複合で記入

                    pnt_hai(2) = (m + o + q) / 3      '配置点[2]
                    ' This overwrites the first triangle's centroid in slots 2 and 3, which have
                    ' already been used for the first mark.
                    pnt_hai(3) = (n + p + r) / 3

                    ang = 0

                    pntPoint(0) = pnt_hai(2) - k
                    pntPoint(1) = pnt_hai(3) - l

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                    ' The second circle is centred on the second number in the same way as the
                    ' first.
                    pntCircle(0) = pnt_hai(2) - k + (strY.Length * siTxtTypeW / iScale / 4)
                    pntCircle(1) = pnt_hai(3) - l + sTextH / iScale / 2

                    pntCircle(2) = 0

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddCircle(pntCircle, siTxtTypeH / iScale * 1.2 / 2)
                    End With

                End If

            Else

                '室名称を記入する

                If bSitsu = True Then

                    '始点と終点の定義
                    strY = sSitsuName
                    ' For shapes other than DAIKEI, the name is centred on the placement point
                    ' with half its estimated width.
                    k = Len(strY) * siTxtTypeW / 2 / iScale
                    ' With running totals, the name is lifted higher to make room for the circled
                    ' number drawn between it and the area.
                    If bRuikei = True Then
                        ' This is -1.875 × siTxtTypeH / iScale. For height 3 at scale 1, it lifts
                        ' the name by 5.625.
                        l = (siTxtTypeH - siTxtTypeH * 4.75) / iScale / 2
                    Else
                        l = (siTxtTypeH - siTxtTypeH * 2) / iScale / 2
                    End If

                    ang = 0

                    pntPoint(0) = pnt_hai(0) - k
                    pntPoint(1) = pnt_hai(1) - l

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With


                End If


                ' With running totals, one circled number marks this shape above its area text.
                If bRuikei = True Then
                    ' The two-digit test below is on the marker number itself.
                    strY = FrstNum + TtlNum

                    '他の3角形に対してのNo.追加２桁目以降を丸数字で記入

                    If Val(strY) < 10 Then

                        ' For a one-digit number, k is half its estimated width, which centres the
                        ' number horizontally.
                        k = Len(strY) * siTxtTypeW / 2 / iScale

                    Else

                        ' When the number is 10 or more, it moves right by an eighth of Len ×
                        ' siTxtTypeW / iScale. That is 0.75 for a two-digit number with siTxtTypeW
                        ' 3 and iScale 1.
                        k = Len(strY) * siTxtTypeW / 2 / iScale - strY.Length * siTxtTypeW / iScale / 8

                    End If

                    ' This is -0.675 × siTxtTypeH / iScale. For height 3 at scale 1 the number
                    ' sits 2.025 above the placement point, between the name and the area.
                    l = (siTxtTypeH - siTxtTypeH * 2.35) / iScale / 2

                    ang = 0

                    pntPoint(0) = pnt_hai(0) - k
                    pntPoint(1) = pnt_hai(1) - l


                    strText = strY

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                    ' The circle centre follows the number's start point, a quarter of its
                    ' estimated width to the right and half a text height up.
                    pntCircle(0) = pnt_hai(0) - k + (strY.Length * siTxtTypeW / iScale / 4)
                    pntCircle(1) = pnt_hai(1) - l + sTextH / iScale / 2

                    pntCircle(2) = 0


                    With AcadApp.ActiveDocument
                        ' The circle has the same radius as the table's marks, 0.6 × siTxtTypeH /
                        ' iScale.
                        .ModelSpace.AddCircle(pntCircle, siTxtTypeH / iScale * 1.2 / 2)
                    End With

                End If

            End If

            ' This draws this shape's row in the table. Every line and text is offset from
            ' returnPnt, with stTable's template coordinates divided by iScale.
            If bKyuHyou = True Then

                '求積表入力

                aj = 0

                ' aj stays 0 in this call, so each row line lies exactly at the template offset
                ' from the anchor.
                For c = 0 To UBound(stTable.Rows)
                    ' For example, a template point (1000, -500) at iScale 100 lands 10 right and
                    ' 5 down from the anchor.
                    m = returnPnt(0) + (stTable.Rows(c).stPoint.ptX / iScale) + aj
                    n = returnPnt(1) + (stTable.Rows(c).stPoint.ptY / iScale)

                    o = returnPnt(0) + (stTable.Rows(c).enPoint.ptX / iScale) + aj
                    p = returnPnt(1) + (stTable.Rows(c).enPoint.ptY / iScale)

                    pntStart(0) = m
                    pntStart(1) = n
                    pntStart(2) = 0
                    pntEnd(0) = o
                    pntEnd(1) = p
                    pntEnd(2) = 0

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddLine(pntStart, pntEnd)

                    End With

                Next


                ' The vertical lines of the row come from stTable.Columns in the same scaled way.
                For c = 0 To UBound(stTable.Columns)
                    ' Column 1 is left out when the row has no number, meaning not cumulative and
                    ' not DAIKEI. That matches the missing 番号 heading.
                    If bRuikei = False And c = 1 And ShpNum <> SHAPE.DAIKEI Then
                        Continue For
                    End If
                    m = returnPnt(0) + (stTable.Columns(c).stPoint.ptX / iScale) + aj
                    n = returnPnt(1) + (stTable.Columns(c).stPoint.ptY / iScale)

                    o = returnPnt(0) + (stTable.Columns(c).enPoint.ptX / iScale) + aj
                    p = returnPnt(1) + (stTable.Columns(c).enPoint.ptY / iScale)

                    pntStart(0) = m
                    pntStart(1) = n
                    pntStart(2) = 0
                    pntEnd(0) = o
                    pntEnd(1) = p
                    pntEnd(2) = 0


                    With AcadApp.ActiveDocument
                        .ModelSpace.AddLine(pntStart, pntEnd)

                    End With

                Next

                ' The room name is written as the row's heading when one is set.
                If Not sSitsuName = "" Then
                    strY = sSitsuName
                    ' The heading position comes from stTable.MidashPst, scaled and offset from
                    ' the anchor like every other table item.
                    m = returnPnt(0) + (stTable.MidashPst.ptX / iScale) + aj
                    n = returnPnt(1) + (stTable.MidashPst.ptY / iScale)

                    ang = 0

                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With
                End If

                ' The column headings are written on every row only when iReadNum is -1. For other
                ' values, no headings are drawn here.
                If iReadNum = -1 Then  '特定メーカーの場合2017/02/09
                    ' No 番号 heading is written when the row carries no number, matching the
                    ' skipped column 1.
                    If bRuikei = False And ShpNum <> SHAPE.DAIKEI Then

                    Else
                        strY = "番号"
                        ' Under a test on the leftover c, the heading shifts left by an eighth of
                        ' Len × siTxtTypeW / iScale.
                        If c + 1 < 10 Then
                            ' After the column loop, c is one past its last index. With seven
                            ' columns (UBound 6), c is 7 and c + 1 is 8, so this unshifted
                            ' position is used.
                            m = returnPnt(0) + (stTable.TopMdsPst(0).ptX / iScale) + aj
                        Else
                            ' The shift is an eighth of Len("番号") × siTxtTypeW / iScale. For
                            ' example, that is 0.75 for siTxtTypeW 3 at scale 1.
                            m = returnPnt(0) + (stTable.TopMdsPst(0).ptX / iScale) + aj - strY.Length * siTxtTypeW / iScale / 8
                        End If

                        n = returnPnt(1) + (stTable.TopMdsPst(0).ptY / iScale)

                        ang = 0

                        pntPoint(0) = m
                        pntPoint(1) = n

                        strText = strY
                        With AcadApp.ActiveDocument
                            .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                        End With

                    End If

                    ' The formula column heading is written at the second TopMdsPst position.
                    strY = "計算式(m)"
                    m = returnPnt(0) + (stTable.TopMdsPst(1).ptX / iScale) + aj
                    n = returnPnt(1) + (stTable.TopMdsPst(1).ptY / iScale)

                    ang = 0

                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                    ' The area column heading is written at the third TopMdsPst position.
                    strY = "面積(㎡)"
                    m = returnPnt(0) + (stTable.TopMdsPst(2).ptX / iScale) + aj
                    n = returnPnt(1) + (stTable.TopMdsPst(2).ptY / iScale)

                    ang = 0

                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                End If

            End If

            '小数点の1位で四捨五入する2011/9/30

            If iRound = 2 Or iRound = 3 Then

                ' With ceiling or floor rounding, the exact lengths are turned from drawing units
                ' into metres, and stepping happens below.
                If ShpNum = SHAPE.SANKAKU Then
                    ak = dLen1 / 1000
                    al = dLen2 / 1000
                ElseIf ShpNum = SHAPE.SIKAKU Then '三角なのになぜ四角にしているんだっけ２０１３/01/18 修正
                    ak = dLen1 / 1000
                    al = dLen2 / 1000
                ElseIf ShpNum = SHAPE.DAIKEI Then
                    ak = dLen1 / 1000
                    al = dLen2 / 1000
                    am = dLen3 / 1000
                End If

            Else

                ' Otherwise, each length is first rounded to a whole drawing unit with the
                ' even-neighbour rule. For example, 2999.6 becomes 3000, which is 3.000 m.
                If ShpNum = SHAPE.SANKAKU Then
                    ' ak, al and am are local, so a shape that does not set am keeps it at 0. Its
                    ' third length text then shows zero.
                    ak = System.Math.Round(dLen1) / 1000
                    al = System.Math.Round(dLen2) / 1000
                ElseIf ShpNum = SHAPE.SIKAKU Then '三角なのになぜ四角にしているんだっけ２０１３/01/18 修正
                    ak = System.Math.Round(dLen1) / 1000
                    al = System.Math.Round(dLen2) / 1000
                ElseIf ShpNum = SHAPE.DAIKEI Then
                    ak = System.Math.Round(dLen1) / 1000
                    al = System.Math.Round(dLen2) / 1000
                    am = System.Math.Round(dLen3) / 1000
                End If
            End If


            ' iDecimal 0 steps ak to whole metres for ceiling or floor. Otherwise Format's own
            ' rounding gives the places.
            If Hairetsu.iDecimal = 0 Then
                ' The 1e-7 margin works here in metres, so 3.0000000001 m stays 3 when rounding
                ' up.
                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak - (10 ^ (-7))) '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ' Floor with the margin keeps 2.99999999995 m at 3 rather than 2.
                    ak = Math.Floor(ak + (10 ^ (-7))) '切り捨て
                End If


                ' sLen1 carries thousands separators, because it is only displayed in the formula.
                sLen1 = Format(ak, "#,##0").ToString

            ElseIf Hairetsu.iDecimal = 1 Then

                ' For one decimal, the value is scaled by 10, stepped, and scaled back. For
                ' example, 2.96 rounded up becomes Ceiling(29.6 - 1e-7) / 10 = 3.0.
                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 10 - (10 ^ (-7))) / 10 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 10 + (10 ^ (-7))) / 10 '切り捨て

                End If

                '四捨五入
                sLen1 = Format(ak, "#,##0.0").ToString

            ElseIf Hairetsu.iDecimal = 2 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 100 - (10 ^ (-7))) / 100 '切り上げ
                ElseIf Hairetsu.iRound = 3 Then
                    '切り捨て
                    ak = Math.Floor(ak * 100 + (10 ^ (-7))) / 100 '切り捨て
                End If
                '四捨五入
                sLen1 = Format(ak, "#,##0.00").ToString

            ElseIf Hairetsu.iDecimal = 3 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                End If
                '四捨五入
                sLen1 = Format(ak, "#,##0.000").ToString

            ElseIf Hairetsu.iDecimal = 4 Then

                ' For iDecimal 4, 5, 6 or any other value, lengths are stepped and shown at three
                ' decimals, the same as for 3.
                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                End If
                '四捨五入
                sLen1 = Format(ak, "#,##0.000").ToString

            ElseIf Hairetsu.iDecimal = 5 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                End If

                sLen1 = Format(ak, "#,##0.000").ToString

            ElseIf Hairetsu.iDecimal = 6 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                End If
                ' Even with six requested places, lengths stay at three decimals. Only areas use
                ' more places.
                sLen1 = Format(ak, "#,##0.000").ToString

            Else

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                End If
                sLen1 = Format(ak, "#,##0.000").ToString

            End If

            ' al gets the same stepping and formatting as ak, so base and height in the formula
            ' use the same precision.
            If Hairetsu.iDecimal = 0 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al - (10 ^ (-7))) '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al + (10 ^ (-7))) '切り捨て

                End If


                ' sLen2 shows the height with separators, for example 1,250 at zero decimals for a
                ' 1250 m height.
                sLen2 = Format(al, "#,##0").ToString

            ElseIf Hairetsu.iDecimal = 1 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 10 - (10 ^ (-7))) / 10 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 10 + (10 ^ (-7))) / 10 '切り捨て

                End If
                '四捨五入
                sLen2 = Format(al, "#,##0.0").ToString

            ElseIf Hairetsu.iDecimal = 2 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 100 - (10 ^ (-7))) / 100 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 100 + (10 ^ (-7))) / 100 '切り捨て

                End If
                '四捨五入
                sLen2 = Format(al, "#,##0.00").ToString

            ElseIf Hairetsu.iDecimal = 3 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                '四捨五入
                sLen2 = Format(al, "#,##0.000").ToString

            ElseIf Hairetsu.iDecimal = 4 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                '四捨五入
                sLen2 = Format(al, "#,##0.000").ToString

            ElseIf Hairetsu.iDecimal = 5 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                '四捨五入
                sLen2 = Format(al, "#,##0.000").ToString

            ElseIf Hairetsu.iDecimal = 6 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sLen2 = Format(al, "#,##0.000").ToString

            Else

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                '四捨五入
                sLen2 = Format(al, "#,##0.000").ToString

            End If

            ' am gets the same stepping for the second DAIKEI height. For other shapes it stays 0.
            If Hairetsu.iDecimal = 0 Then
                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am - (10 ^ (-7))) '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am + (10 ^ (-7))) '切り捨て
                End If

                ' sLen3 appears only in the second DAIKEI formula row.
                sLen3 = Format(am, "#,##0").ToString

            ElseIf Hairetsu.iDecimal = 1 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 10 - (10 ^ (-7))) / 10 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 10 + (10 ^ (-7))) / 10 '切り捨て
                End If
                '四捨五入
                sLen3 = Format(am, "#,##0.0").ToString

            ElseIf Hairetsu.iDecimal = 2 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 100 - (10 ^ (-7))) / 100 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 100 + (10 ^ (-7))) / 100 '切り捨て
                End If
                '四捨五入
                sLen3 = Format(am, "#,##0.00").ToString

            ElseIf Hairetsu.iDecimal = 3 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sLen3 = Format(am, "#,##0.000").ToString

            ElseIf Hairetsu.iDecimal = 4 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sLen3 = Format(am, "#,##0.000").ToString

            ElseIf Hairetsu.iDecimal = 5 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                End If
                sLen3 = Format(am, "#,##0.000").ToString

            ElseIf Hairetsu.iDecimal = 6 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sLen3 = Format(am, "#,##0.000").ToString

            Else

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sLen3 = Format(am, "#,##0.000").ToString

            End If


            '計算式の文字列（１行目）

            '小数点の1位で四捨五入する2011/09/30

            If Hairetsu.iDecimal = 0 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak - (10 ^ (-7))) '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak + (10 ^ (-7))) '切り捨て

                End If

                ' No separator is used here, because Val stops at the first comma. For example,
                ' Val("1,234.5") gives 1, while Val("1234.5") gives 1234.5.
                sVal1 = Format(ak, "###0").ToString

            ElseIf Hairetsu.iDecimal = 1 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 10 - (10 ^ (-7))) / 10 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 10 + (10 ^ (-7))) / 10 '切り捨て

                End If
                ' ak has already been stepped above, and it is stepped again to the same places.
                ' The margin keeps an exact step from moving.
                sVal1 = Format(ak, "###0.0").ToString

            ElseIf Hairetsu.iDecimal = 2 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 100 - (10 ^ (-7))) / 100 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 100 + (10 ^ (-7))) / 100 '切り捨て

                End If
                sVal1 = Format(ak, "###0.00").ToString

            ElseIf Hairetsu.iDecimal = 3 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                End If
                sVal1 = Format(ak, "###0.000").ToString

            ElseIf Hairetsu.iDecimal = 4 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                End If
                sVal1 = Format(ak, "###0.000").ToString

            ElseIf Hairetsu.iDecimal = 5 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If

                sVal1 = Format(ak, "###0.000").ToString

            ElseIf Hairetsu.iDecimal = 6 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If

                sVal1 = Format(ak, "###0.000").ToString

            Else

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    ak = Math.Ceiling(ak * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    ak = Math.Floor(ak * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                End If

                sVal1 = Format(ak, "###0.000").ToString

            End If


            '小数点の1位で四捨五入する2011/09/30

            If Hairetsu.iDecimal = 0 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al - (10 ^ (-7))) '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al + (10 ^ (-7))) '切り捨て

                End If

                ' sVal2 is the height without separators, read back by Val for the area.
                sVal2 = Format(al, "###0").ToString

            ElseIf Hairetsu.iDecimal = 1 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 10 - (10 ^ (-7))) / 10 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 10 + (10 ^ (-7))) / 10 '切り捨て

                End If
                sVal2 = Format(al, "###0.0").ToString

            ElseIf Hairetsu.iDecimal = 2 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 100 - (10 ^ (-7))) / 100 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 100 + (10 ^ (-7))) / 100 '切り捨て

                End If
                sVal2 = Format(al, "###0.00").ToString

            ElseIf Hairetsu.iDecimal = 3 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sVal2 = Format(al, "###0.000").ToString

            ElseIf Hairetsu.iDecimal = 4 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sVal2 = Format(al, "###0.000").ToString

            ElseIf Hairetsu.iDecimal = 5 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sVal2 = Format(al, "###0.000").ToString

            ElseIf Hairetsu.iDecimal = 6 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sVal2 = Format(al, "###0.000").ToString

            Else

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    al = Math.Ceiling(al * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    al = Math.Floor(al * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sVal2 = Format(al, "###0.000").ToString

            End If

            If Hairetsu.iDecimal = 0 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am - (10 ^ (-7))) '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am + (10 ^ (-7))) '切り捨て

                End If

                ' sVal3 is the second DAIKEI height without separators, or 0 for other shapes.
                sVal3 = Format(am, "###0").ToString

            ElseIf Hairetsu.iDecimal = 1 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 10 - (10 ^ (-7))) / 10 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 10 + (10 ^ (-7))) / 10 '切り捨て

                End If
                sVal3 = Format(am, "###0.0").ToString

            ElseIf Hairetsu.iDecimal = 2 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 100 - (10 ^ (-7))) / 100 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 100 + (10 ^ (-7))) / 100 '切り捨て

                End If
                sVal3 = Format(am, "###0.00").ToString

            ElseIf Hairetsu.iDecimal = 3 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sVal3 = Format(am, "###0.000").ToString

            ElseIf Hairetsu.iDecimal = 4 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If

                sVal3 = Format(am, "###0.000").ToString

            ElseIf Hairetsu.iDecimal = 5 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sVal3 = Format(am, "###0.000").ToString

            ElseIf Hairetsu.iDecimal = 6 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If

                sVal3 = Format(am, "###0.000").ToString

            Else

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    am = Math.Ceiling(am * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    am = Math.Floor(am * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If
                sVal3 = Format(am, "###0.000").ToString

            End If

            ' In the table's number column, DAIKEI rows get two circled numbers, one per triangle.
            ' A cumulative row of another shape gets one.
            If Hairetsu.bKyuHyou = True Then

                If ShpNum = SHAPE.DAIKEI Then

                    strY = FrstNum + TtlNum

                    ' Two-digit numbers shift left by an eighth of Len × siTxtTypeW / iScale, so
                    ' their circle stays where a one-digit number's does.
                    If Val(strY) < 10 Then
                        ' For a one-digit number, the text starts at the number cell's template
                        ' position.
                        m = returnPnt(0) + (stTable.CntnsPst(0, 0).ptX / iScale) + aj
                    Else
                        ' For two or more digits, the number moves left by an eighth of Len ×
                        ' siTxtTypeW / iScale. That is 0.75 for two digits at width 3 and scale 1.
                        m = returnPnt(0) + (stTable.CntnsPst(0, 0).ptX / iScale) + aj - strY.Length * siTxtTypeW / iScale / 8
                    End If

                    n = returnPnt(1) + (stTable.CntnsPst(0, 0).ptY / iScale)

                    ang = 0

                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                    ' The circle centre is taken from the shifted start m, so the circle moves
                    ' with the text.
                    pntCircle(0) = m + (strY.Length * siTxtTypeW / iScale / 4)
                    ' The centre sits half a text height above the text base.
                    pntCircle(1) = n + sTextH / iScale / 2

                    pntCircle(2) = 0


                    With AcadApp.ActiveDocument
                        ' The radius 0.6 × siTxtTypeH / iScale matches the marks inside the shape.
                        .ModelSpace.AddCircle(pntCircle, siTxtTypeH / iScale * 1.2 / 2)
                    End With

                    '=====
                    strY = FrstNum + TtlNum + 1

                    ' The second number goes in row 1 of the number column, with the same
                    ' two-digit shift.
                    If Val(strY) < 10 Then
                        m = returnPnt(0) + (stTable.CntnsPst(1, 0).ptX / iScale) + aj
                    Else
                        m = returnPnt(0) + (stTable.CntnsPst(1, 0).ptX / iScale) + aj - strY.Length * siTxtTypeW / iScale / 8
                    End If

                    n = returnPnt(1) + (stTable.CntnsPst(1, 0).ptY / iScale)

                    ang = 0
                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                    pntCircle(0) = m + (strY.Length * siTxtTypeW / iScale / 4)
                    pntCircle(1) = n + sTextH / iScale / 2

                    pntCircle(2) = 0

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddCircle(pntCircle, siTxtTypeH / iScale * 1.2 / 2)
                    End With

                ElseIf bRuikei = True Then

                    ' A cumulative row of a non-DAIKEI shape has one circled number in row 0.
                    strY = FrstNum + TtlNum

                    If Val(strY) < 10 Then
                        m = returnPnt(0) + (stTable.CntnsPst(0, 0).ptX / iScale) + aj
                    Else
                        m = returnPnt(0) + (stTable.CntnsPst(0, 0).ptX / iScale) + aj - strY.Length * siTxtTypeW / iScale / 8
                    End If


                    n = returnPnt(1) + (stTable.CntnsPst(0, 0).ptY / iScale)

                    ang = 0

                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                    pntCircle(0) = m + (strY.Length * siTxtTypeW / iScale / 4)
                    pntCircle(1) = n + sTextH / iScale / 2

                    pntCircle(2) = 0


                    With AcadApp.ActiveDocument
                        .ModelSpace.AddCircle(pntCircle, siTxtTypeH / iScale * 1.2 / 2)
                    End With

                End If

            End If


            ' A triangle row holds one formula, base × height / 2, and its area.
            If ShpNum = SHAPE.SANKAKU Then

                ' bMinus adds a × -1 term, and the area below is negated to match.
                If Hairetsu.bMinus = True Then

                    ' For example, base 5.000 and height 3.000 give "5.000 × 3.000 / 2 × -1 ＝".
                    strY = sLen1 & " × " & sLen2 & " / 2 × -1 ＝" '-1を追加する（地下）

                Else

                    ' Without bMinus, the same values read "5.000 × 3.000 / 2 ＝".
                    strY = sLen1 & " × " & sLen2 & " / 2 ＝"

                End If

                ' The formula goes in row 0, column 1 of the table's content cells.
                m = returnPnt(0) + (stTable.CntnsPst(0, 1).ptX / iScale) + aj
                n = returnPnt(1) + (stTable.CntnsPst(0, 1).ptY / iScale)

                ' The formula is written only with the table on. dAreaCon below is computed
                ' regardless, because the area text inside the shape uses it.
                If bKyuHyou = True Then

                    ang = 0

                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                End If

                ' The area is built from the displayed metre values, not from dLen, so the printed
                ' result matches the printed formula.
                If bMinus = True Then

                    ' For example, sVal1 "5.000" and sVal2 "3.000" give 7.5, which is -7.5 with
                    ' bMinus.
                    dAreaCon = Val(sVal1) * Val(sVal2) / 2 * (-1)

                Else
                    ' Val reads the values without separators, so a base of 1234.500 m is read
                    ' whole.
                    dAreaCon = Val(sVal1) * Val(sVal2) / 2

                End If


                If Hairetsu.iDecimal = 0 Then
                    ' Areas are stepped to iDecimal places with the same margin as lengths, but
                    ' unlike lengths they keep up to six places.
                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon - (10 ^ (-7))) '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon + (10 ^ (-7))) '切り捨て

                    End If


                    ' At zero decimals the area shows as a whole number with separators, for
                    ' example 1,235.
                    strY = Format(dAreaCon, "#,##0").ToString


                ElseIf Hairetsu.iDecimal = 1 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 10 - (10 ^ (-7))) / 10 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 10 + (10 ^ (-7))) / 10 '切り捨て

                    End If

                    strY = Format(dAreaCon, "#,##0.0").ToString

                ElseIf Hairetsu.iDecimal = 2 Then


                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 100 - (10 ^ (-7))) / 100 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 100 + (10 ^ (-7))) / 100 '切り捨て

                    End If

                    strY = Format(dAreaCon, "#,##0.00").ToString

                ElseIf Hairetsu.iDecimal = 3 Then


                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                    End If

                    strY = Format(dAreaCon, "#,##0.000").ToString

                ElseIf Hairetsu.iDecimal = 4 Then


                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 10000 - (10 ^ (-7))) / 10000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 10000 + (10 ^ (-7))) / 10000 '切り捨て

                    End If

                    strY = Format(dAreaCon, "#,##0.0000").ToString

                ElseIf Hairetsu.iDecimal = 5 Then


                    ' At five places, the scaled value is much larger, so the margin grows to
                    ' 1e-6.
                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 100000 - (10 ^ (-6))) / 100000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 100000 + (10 ^ (-6))) / 100000 '切り捨て

                    End If

                    strY = Format(dAreaCon, "#,##0.00000").ToString

                ElseIf Hairetsu.iDecimal = 6 Then

                    ' At six places, the margin is 1e-5 on a value scaled by a million.
                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-5))) / 1000000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-5))) / 1000000 '切り捨て

                    End If
                    strY = Format(dAreaCon, "#,##0.000000").ToString

                Else

                    ' Any iDecimal outside 0 to 6 is treated as six places, with a margin of 1e-4.
                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                    End If
                    strY = Format(dAreaCon, "#,##0.000000").ToString

                End If

                ' This is the integer part as text. Floor makes -7.5 become "-8", so a negative
                ' value's length includes the minus sign.
                dbPoint = (Math.Floor(Val(dAreaCon))).ToString


                ' jj counts the characters before the decimal point. One extra is added where a
                ' thousands separator appears, at 4 to 6 digits, or 5 to 7 characters with the
                ' sign.
                If Val(dAreaCon) < 0 Then

                    If dbPoint.Length = 0 Then
                        jj = 0
                    ElseIf dbPoint.Length = 5 Then
                        ' For example, -1234.5 gives floor "-1235", five characters, so it becomes
                        ' 6 to allow for "-1,235".
                        jj = 6
                    ElseIf dbPoint.Length = 6 Then
                        jj = 7
                    ElseIf dbPoint.Length = 7 Then
                        jj = 8
                    Else
                        jj = dbPoint.Length
                    End If
                Else
                    ' For positive values, four to six digits get one extra character for the
                    ' separator.
                    If dbPoint.Length = 0 Then
                        jj = 0
                    ElseIf dbPoint.Length = 4 Then
                        ' For example, 1234.5 gives "1234", so jj is 5 for "1,234".
                        jj = 5
                    ElseIf dbPoint.Length = 5 Then
                        jj = 6
                    ElseIf dbPoint.Length = 6 Then
                        jj = 7
                    Else
                        jj = dbPoint.Length
                    End If
                End If

                ' This right-aligns the area in a six-character field at half siTxtTypeW per
                ' character. For example, 7.5 gives jj 1 and moves 5 × 3 / 2 = 7.5 right at width
                ' 3 and scale 1.
                m = returnPnt(0) + (stTable.CntnsPst(0, 2).ptX / iScale) + aj + (6 - jj) * siTxtTypeW / iScale / 2
                n = returnPnt(1) + (stTable.CntnsPst(0, 2).ptY / iScale)

                ' The area cell is written only with the table on.
                If bKyuHyou = True Then

                    ang = 0
                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                End If

            ElseIf ShpNum = SHAPE.SIKAKU Then

                ' A rectangle's formula is length × width, with no division by 2.
                If Hairetsu.bMinus = True Then

                    strY = sLen1 & " × " & sLen2 & " × -1 ＝" '-1を追加する（地下）

                Else

                    ' For example, "5.000 × 3.000 ＝", which gives 15 below.
                    strY = sLen1 & " × " & sLen2 & " ＝"

                End If

                m = returnPnt(0) + (stTable.CntnsPst(0, 1).ptX / iScale) + aj
                n = returnPnt(1) + (stTable.CntnsPst(0, 1).ptY / iScale)

                If bKyuHyou = True Then

                    ang = 0

                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                End If

                If Hairetsu.bMinus = True Then

                    ' The rectangle's area comes from the same displayed values, negated for
                    ' bMinus.
                    dAreaCon = Val(sVal1) * Val(sVal2) * (-1)

                Else
                    ' For example, Val("5.000") × Val("3.000") = 15.
                    dAreaCon = Val(sVal1) * Val(sVal2)

                End If


                ' The rectangle's area is stepped exactly as the triangle's.
                If Hairetsu.iDecimal = 0 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon - (10 ^ (-7))) '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon + (10 ^ (-7))) '切り捨て

                    End If

                    strY = Format(dAreaCon, "#,##0").ToString

                ElseIf Hairetsu.iDecimal = 1 Then


                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 10 - (10 ^ (-7))) / 10 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 10 + (10 ^ (-7))) / 10 '切り捨て

                    End If

                    strY = Format(dAreaCon, "#,##0.0").ToString

                ElseIf Hairetsu.iDecimal = 2 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 100 - (10 ^ (-7))) / 100 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 100 + (10 ^ (-7))) / 100 '切り捨て

                    End If

                    strY = Format(dAreaCon, "#,##0.00").ToString

                ElseIf Hairetsu.iDecimal = 3 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                    End If

                    strY = Format(dAreaCon, "#,##0.000").ToString

                ElseIf Hairetsu.iDecimal = 4 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 10000 - (10 ^ (-7))) / 10000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 10000 + (10 ^ (-7))) / 10000 '切り捨て

                    End If

                    strY = Format(dAreaCon, "#,##0.0000").ToString

                ElseIf Hairetsu.iDecimal = 5 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 100000 - (10 ^ (-6))) / 100000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 100000 + (10 ^ (-6))) / 100000 '切り捨て

                    End If

                    strY = Format(dAreaCon, "#,##0.00000").ToString

                ElseIf Hairetsu.iDecimal = 6 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-5))) / 1000000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-5))) / 1000000 '切り捨て

                    End If
                    strY = Format(dAreaCon, "#,##0.000000").ToString

                Else

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                    End If
                    strY = Format(dAreaCon, "#,##0.000000").ToString

                End If


                ' The integer part of the rectangle's area decides its right alignment, as for the
                ' triangle.
                dbPoint = (Math.Floor(Val(dAreaCon))).ToString


                If Val(dAreaCon) < 0 Then

                    If dbPoint.Length = 0 Then
                        jj = 0
                    ElseIf dbPoint.Length = 5 Then
                        jj = 6
                    ElseIf dbPoint.Length = 6 Then
                        jj = 7
                    ElseIf dbPoint.Length = 7 Then
                        jj = 8
                    Else
                        jj = dbPoint.Length
                    End If
                Else
                    If dbPoint.Length = 0 Then
                        jj = 0
                    ElseIf dbPoint.Length = 4 Then
                        jj = 5
                    ElseIf dbPoint.Length = 5 Then
                        jj = 6
                    ElseIf dbPoint.Length = 6 Then
                        jj = 7
                    Else
                        jj = dbPoint.Length
                    End If
                End If

                ' The rectangle's area is right-aligned in the same six-character field.
                m = returnPnt(0) + (stTable.CntnsPst(0, 2).ptX / iScale) + aj + (6 - jj) * siTxtTypeW / iScale / 2
                n = returnPnt(1) + (stTable.CntnsPst(0, 2).ptY / iScale)

                If bKyuHyou = True Then

                    ang = 0

                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                End If


            ElseIf ShpNum = SHAPE.DAIKEI Then

                ' For DAIKEI, triangle A uses base sVal1 and the first height sVal2.
                If Hairetsu.bMinus = True Then
                    ' With bMinus, both triangle areas are negated before stepping.
                    sCal_A = Val(sVal1) * Val(sVal2) / 2 * (-1)

                Else
                    ' For example, base 5.000 and height 3.000 give 7.5.
                    sCal_A = Val(sVal1) * Val(sVal2) / 2

                End If

                ' sCal_A is stepped to iDecimal places. Its margin grows to 1e-6, 1e-5 and 1e-4 at
                ' four, five and six places.
                If Hairetsu.iDecimal = 0 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_A = Math.Ceiling(sCal_A - (10 ^ (-7))) '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_A = Math.Floor(sCal_A + (10 ^ (-7))) '切り捨て

                    End If

                    ' No separators are used, so Val can read strA back below.
                    strY = Format(sCal_A, "###0").ToString

                ElseIf Hairetsu.iDecimal = 1 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_A = Math.Ceiling(sCal_A * 10 - (10 ^ (-7))) / 10 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_A = Math.Floor(sCal_A * 10 + (10 ^ (-7))) / 10 '切り捨て
                    End If

                    strY = Format(sCal_A, "###0.0").ToString

                ElseIf Hairetsu.iDecimal = 2 Then


                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_A = Math.Ceiling(sCal_A * 100 - (10 ^ (-7))) / 100 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_A = Math.Floor(sCal_A * 100 + (10 ^ (-7))) / 100 '切り捨て

                    End If

                    strY = Format(sCal_A, "###0.00").ToString

                ElseIf Hairetsu.iDecimal = 3 Then


                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_A = Math.Ceiling(sCal_A * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_A = Math.Floor(sCal_A * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                    End If

                    strY = Format(sCal_A, "###0.000").ToString

                ElseIf Hairetsu.iDecimal = 4 Then

                    ' At four places the margin is 1e-6, which differs from triangle B's 1e-7 at
                    ' the same place count.
                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_A = Math.Ceiling(sCal_A * 10000 - (10 ^ (-6))) / 10000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_A = Math.Floor(sCal_A * 10000 + (10 ^ (-6))) / 10000 '切り捨て

                    End If

                    strY = Format(sCal_A, "###0.0000").ToString

                ElseIf Hairetsu.iDecimal = 5 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_A = Math.Ceiling(sCal_A * 100000 - (10 ^ (-5))) / 100000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_A = Math.Floor(sCal_A * 100000 + (10 ^ (-5))) / 100000 '切り捨て

                    End If

                    strY = Format(sCal_A, "###0.00000").ToString

                ElseIf Hairetsu.iDecimal = 6 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_A = Math.Ceiling(sCal_A * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_A = Math.Floor(sCal_A * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                    End If

                    strY = Format(sCal_A, "###0.000000").ToString

                Else

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_A = Math.Ceiling(sCal_A * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_A = Math.Floor(sCal_A * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                    End If
                    strY = Format(sCal_A, "###0.000000").ToString

                End If

                ' strA keeps triangle A's stepped area as separator-free text. The sign tests and
                ' the table values read it back with Val.
                strA = strY

                ' Triangle B uses the same base and the second height sVal3.
                If Hairetsu.bMinus = True Then
                    ' For example, base 5.000 and height 2.000 give 5, which is -5 with bMinus.
                    sCal_B = Val(sVal1) * Val(sVal3) / 2 * (-1)

                Else
                    sCal_B = Val(sVal1) * Val(sVal3) / 2

                End If

                If Hairetsu.iDecimal = 0 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_B = Math.Ceiling(sCal_B - (10 ^ (-7))) '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_B = Math.Floor(sCal_B + (10 ^ (-7))) '切り捨て

                    End If

                    strY = Format(sCal_B, "###0").ToString

                ElseIf Hairetsu.iDecimal = 1 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_B = Math.Ceiling(sCal_B * 10 - (10 ^ (-7))) / 10 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_B = Math.Floor(sCal_B * 10 + (10 ^ (-7))) / 10 '切り捨て
                    End If

                    strY = Format(sCal_B, "###0.0").ToString

                ElseIf Hairetsu.iDecimal = 2 Then


                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_B = Math.Ceiling(sCal_B * 100 - (10 ^ (-7))) / 100 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_B = Math.Floor(sCal_B * 100 + (10 ^ (-7))) / 100 '切り捨て

                    End If

                    strY = Format(sCal_B, "###0.00").ToString

                ElseIf Hairetsu.iDecimal = 3 Then


                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_B = Math.Ceiling(sCal_B * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_B = Math.Floor(sCal_B * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                    End If

                    strY = Format(sCal_B, "###0.000").ToString

                ElseIf Hairetsu.iDecimal = 4 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_B = Math.Ceiling(sCal_B * 10000 - (10 ^ (-7))) / 10000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_B = Math.Floor(sCal_B * 10000 + (10 ^ (-7))) / 10000 '切り捨て

                    End If

                    strY = Format(sCal_B, "###0.0000").ToString

                ElseIf Hairetsu.iDecimal = 5 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_B = Math.Ceiling(sCal_B * 100000 - (10 ^ (-6))) / 100000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_B = Math.Floor(sCal_B * 100000 + (10 ^ (-6))) / 100000 '切り捨て

                    End If

                    strY = Format(sCal_B, "###0.00000").ToString

                ElseIf Hairetsu.iDecimal = 6 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_B = Math.Ceiling(sCal_B * 1000000 - (10 ^ (-5))) / 1000000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_B = Math.Floor(sCal_B * 1000000 + (10 ^ (-5))) / 1000000 '切り捨て
                    End If
                    strY = Format(sCal_B, "###0.000000").ToString

                Else

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCal_B = Math.Ceiling(sCal_B * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCal_B = Math.Floor(sCal_B * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                    End If
                    strY = Format(sCal_B, "###0.000000").ToString

                End If

                ' strB keeps triangle B's stepped area as text, like strA.
                strB = strY


                ' For a sum, both rows are plain halves, with a × -1 only for bMinus.
                If JosenCnt = 1 Then

                    If Hairetsu.bMinus = True Then
                        strY = sLen1 & " × " & sLen2 & " / 2 × -1 ＝" '-1を追加する（地下）

                    Else

                        strY = sLen1 & " × " & sLen2 & " / 2 ＝"

                    End If

                ElseIf JosenCnt = 2 Then

                    ' For a difference, the triangle with the smaller absolute area gets the × -1.
                    ' This first row stays plain when A is larger.
                    If Math.Abs(Val(strA)) - Math.Abs(Val(strB)) > 0 Then
                        If Hairetsu.bMinus = True Then
                            strY = sLen1 & " × " & sLen2 & " / 2 × -1 ＝"

                        Else
                            strY = sLen1 & " × " & sLen2 & " / 2 ＝"

                        End If

                    Else
                        If Hairetsu.bMinus = True Then
                            ' With bMinus and A not larger, A's row carries two × -1 terms, one
                            ' for the difference and one for the sign.
                            strY = sLen1 & " × " & sLen2 & " / 2 × -1 × -1 ＝"

                        Else
                            ' For example, A 5 and B 7.5 give "5.000 × 2.000 / 2 × -1 ＝" for A's
                            ' row.
                            strY = sLen1 & " × " & sLen2 & " / 2 × -1 ＝"

                        End If

                    End If

                End If


                ' Triangle A's formula goes in row 0 of the formula column.
                m = returnPnt(0) + (stTable.CntnsPst(0, 1).ptX / iScale) + aj
                n = returnPnt(1) + (stTable.CntnsPst(0, 1).ptY / iScale)

                If bKyuHyou = True Then

                    ang = 0

                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                End If


                ' Triangle B's formula uses the base and the second height.
                If JosenCnt = 1 Then
                    If Hairetsu.bMinus = True Then
                        strY = sLen1 & " × " & sLen3 & " / 2 × -1 ＝" '-1を追加する（地下）

                    Else

                        strY = sLen1 & " × " & sLen3 & " / 2 ＝"

                    End If

                ElseIf JosenCnt = 2 Then

                    ' When A is larger, B is the smaller triangle and its row gets the × -1.
                    If Math.Abs(Val(strA)) - Math.Abs(Val(strB)) > 0 Then
                        If Hairetsu.bMinus = True Then
                            ' With bMinus, B's row gets both the difference and the sign terms.
                            strY = sLen1 & " × " & sLen3 & " / 2 × -1 × -1 ＝"

                        Else

                            strY = sLen1 & " × " & sLen3 & " / 2 × -1 ＝"

                        End If
                    Else

                        If Hairetsu.bMinus = True Then
                            ' When B is larger, its row gets a × -1 only from bMinus.
                            strY = sLen1 & " × " & sLen3 & " / 2 × -1 ＝"

                        Else

                            strY = sLen1 & " × " & sLen3 & " / 2 ＝"

                        End If

                    End If
                End If


                ' Triangle B's formula goes in row 1 of the formula column.
                m = returnPnt(0) + (stTable.CntnsPst(1, 1).ptX / iScale) + aj
                n = returnPnt(1) + (stTable.CntnsPst(1, 1).ptY / iScale)

                '式を記入
                If bKyuHyou = True Then

                    ang = 0

                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY


                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                End If

                ' For the summed case, both triangle areas and a subtotal are written. The
                ' subtotal line sits at stTable.BtmSum1Pst.
                If JosenCnt = 1 Then    '[2014/11/20]改造したところ

                    If bKyuHyou = True Then
                        ' The integer part of A's area decides its right alignment in row 0 of the
                        ' area column.
                        dbPoint = (Math.Floor(Val(strA))).ToString

                        If Val(strA) < 0 Then
                            If dbPoint.Length = 0 Then
                                jj = 0
                            ElseIf dbPoint.Length = 5 Then
                                jj = 6
                            ElseIf dbPoint.Length = 6 Then
                                jj = 7
                            ElseIf dbPoint.Length = 7 Then
                                jj = 8
                            Else
                                jj = dbPoint.Length
                            End If
                        Else
                            If dbPoint.Length = 0 Then
                                jj = 0
                            ElseIf dbPoint.Length = 4 Then
                                jj = 5
                            ElseIf dbPoint.Length = 5 Then
                                jj = 6
                            ElseIf dbPoint.Length = 6 Then
                                jj = 7
                            Else
                                jj = dbPoint.Length
                            End If
                        End If

                        ' For example, strA "7.500" gives "7", so jj is 1 and the value moves 5
                        ' half-characters right.
                        m = returnPnt(0) + (stTable.CntnsPst(0, 2).ptX / iScale) + aj + ((6 - jj) * siTxtTypeW / iScale / 2)
                        n = returnPnt(1) + (stTable.CntnsPst(0, 2).ptY / iScale)

                        ang = 0

                        pntPoint(0) = m
                        pntPoint(1) = n

                        ' "#,##0.######" adds separators and drops trailing zeros. For example,
                        ' "7.500" is written as 7.5.
                        strText = Format(Val(strA), "#,##0.######")


                        With AcadApp.ActiveDocument
                            .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                        End With


                        dbPoint = (Math.Floor(Val(strB))).ToString

                        If Val(strB) < 0 Then
                            If dbPoint.Length = 0 Then
                                jj = 0
                            ElseIf dbPoint.Length = 5 Then
                                jj = 6
                            ElseIf dbPoint.Length = 6 Then
                                jj = 7
                            ElseIf dbPoint.Length = 7 Then
                                jj = 8
                            Else
                                jj = dbPoint.Length
                            End If
                        Else
                            If dbPoint.Length = 0 Then
                                jj = 0
                            ElseIf dbPoint.Length = 4 Then
                                jj = 5
                            ElseIf dbPoint.Length = 5 Then
                                jj = 6
                            ElseIf dbPoint.Length = 6 Then
                                jj = 7
                            Else
                                jj = dbPoint.Length
                            End If
                        End If

                        ' Triangle B's area goes in row 1 of the area column, aligned the same
                        ' way.
                        m = returnPnt(0) + (stTable.CntnsPst(1, 2).ptX / iScale) + aj + ((6 - jj) * siTxtTypeW / iScale / 2)
                        n = returnPnt(1) + (stTable.CntnsPst(1, 2).ptY / iScale)

                        ang = 0

                        pntPoint(0) = m
                        pntPoint(1) = n
                        strText = Format(Val(strB), "#,##0.######")


                        With AcadApp.ActiveDocument
                            .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                        End With


                        ' When iReadNum is -1 and the row is not cumulative, the line reads 合計.
                        ' Otherwise it names both circled numbers as a subtotal.
                        If iReadNum = -1 And bRuikei = False Then

                            '特定メーカーの場合
                            strY = "合計"

                            m = returnPnt(0) + (stTable.BtmSum1Pst(0).ptX / iScale) + aj
                            n = returnPnt(1) + (stTable.BtmSum1Pst(0).ptY / iScale)

                            ang = 0

                            pntPoint(0) = m
                            pntPoint(1) = n

                            strText = strY
                            With AcadApp.ActiveDocument
                                .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                            End With

                        Else
                            ' For example, FrstNum + TtlNum of 3 gives "(小計 3 ＋ 4 )".
                            strY = "(小計 " & (FrstNum + TtlNum) & " ＋ " & (FrstNum + TtlNum + 1) & " )"

                            m = returnPnt(0) + (stTable.BtmSum1Pst(0).ptX / iScale) + aj
                            n = returnPnt(1) + (stTable.BtmSum1Pst(0).ptY / iScale)

                            ang = 0

                            pntPoint(0) = m
                            pntPoint(1) = n

                            strText = strY
                            With AcadApp.ActiveDocument
                                .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                            End With


                            ' The first circle sits 3 × (siTxtTypeW + siTxtTypeD) / iScale into
                            ' the text, plus a quarter of the number's width. For 3, width 3,
                            ' spacing 1 and scale 1, that is 12 + 0.75 = 12.75.
                            pntCircle(0) = (m) + 3 * (siTxtTypeW + siTxtTypeD) / iScale + (FrstNum + TtlNum).ToString.Length * siTxtTypeW / iScale / 4
                            pntCircle(1) = n + sTextH / iScale / 2

                            pntCircle(2) = 0

                            '丸数字を記入する


                            With AcadApp.ActiveDocument
                                .ModelSpace.AddCircle(pntCircle, siTxtTypeH / iScale * 1.2 / 2)
                            End With

                            ' The second circle is (5 + digits / 2) character pitches in. For 3
                            ' and then 4 with the same sizes, that is 5.5 × 4 + 0.75 = 22.75.
                            pntCircle(0) = (m) + (5 + (FrstNum + TtlNum).ToString.Length / 2) * (siTxtTypeW + siTxtTypeD) / iScale + (FrstNum + TtlNum + 1).ToString.Length * siTxtTypeW / iScale / 4
                            pntCircle(1) = n + sTextH / iScale / 2

                            pntCircle(2) = 0
                            With AcadApp.ActiveDocument
                                .ModelSpace.AddCircle(pntCircle, siTxtTypeH / iScale * 1.2 / 2)
                            End With
                        End If

                    End If

                    ' The subtotal adds the two stepped areas. For example, 7.5 + 5 = 12.5, and
                    ' then it is stepped once more.
                    dAreaCon = Val(strA) + Val(strB)

                    If Hairetsu.iDecimal = 0 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon - (10 ^ (-7))) '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon + (10 ^ (-7))) '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0").ToString

                    ElseIf Hairetsu.iDecimal = 1 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 10 - (10 ^ (-7))) / 10 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 10 + (10 ^ (-7))) / 10 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.0").ToString

                    ElseIf Hairetsu.iDecimal = 2 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 100 - (10 ^ (-7))) / 100 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 100 + (10 ^ (-7))) / 100 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.00").ToString

                    ElseIf Hairetsu.iDecimal = 3 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.000").ToString

                    ElseIf Hairetsu.iDecimal = 4 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 10000 - (10 ^ (-7))) / 10000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 10000 + (10 ^ (-7))) / 10000 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.0000").ToString

                    ElseIf Hairetsu.iDecimal = 5 Then


                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 100000 - (10 ^ (-6))) / 100000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 100000 + (10 ^ (-6))) / 100000 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.00000").ToString

                    ElseIf Hairetsu.iDecimal = 6 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-5))) / 1000000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-5))) / 1000000 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.000000").ToString

                    Else

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.000000").ToString

                    End If

                    dbPoint = (Math.Floor(Val(dAreaCon))).ToString


                    If Val(dAreaCon) < 0 Then
                        If dbPoint.Length = 0 Then
                            jj = 0
                        ElseIf dbPoint.Length = 5 Then
                            jj = 6
                        ElseIf dbPoint.Length = 6 Then
                            jj = 7
                        ElseIf dbPoint.Length = 7 Then
                            jj = 8
                        Else
                            jj = dbPoint.Length
                        End If
                    Else
                        If dbPoint.Length = 0 Then
                            jj = 0
                        ElseIf dbPoint.Length = 4 Then
                            jj = 5
                        ElseIf dbPoint.Length = 5 Then
                            jj = 6
                        ElseIf dbPoint.Length = 6 Then
                            jj = 7
                        Else
                            jj = dbPoint.Length
                        End If
                    End If

                    ' The subtotal is aligned with a field two half-characters narrower than the
                    ' triangle areas, using 4 instead of 6.
                    m = returnPnt(0) + (stTable.BtmSum1Pst(1).ptX / iScale) + aj + ((4 - jj) * siTxtTypeW / iScale / 2)
                    n = returnPnt(1) + (stTable.BtmSum1Pst(1).ptY / iScale)

                    ' The bare total appears only when iReadNum is -1 and the row is not
                    ' cumulative. Otherwise it is wrapped in parentheses.
                    If iReadNum = -1 And bRuikei = False Then

                    Else
                        ' For example, 12.5 at one decimal becomes " (12.5)".
                        strY = " (" & strY & ")"
                    End If

                    ' The subtotal is written only with the table on, although dAreaCon is set for
                    ' the area text either way.
                    If bKyuHyou = True Then

                        ang = 0

                        pntPoint(0) = m
                        pntPoint(1) = n
                        strText = strY

                        With AcadApp.ActiveDocument
                            .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                        End With

                    End If

                ElseIf JosenCnt = 2 Then


                    If bKyuHyou = True Then


                        ' This negates the smaller triangle's area to match its formula.
                        ' Example: A 7.5 and B 5 make B -5, so the row total is 2.5. The negation
                        ' runs only with bKyuHyou; without it, the total below adds both areas as
                        ' they stand.
                        If Math.Abs(Val(strA)) - Math.Abs(Val(strB)) > 0 Then

                            '三角形による違い
                            strB = Val(strB) * -1
                        Else

                            ' On a tie, A is the one negated, so equal triangles give a total of
                            ' 0.
                            strA = Val(strA) * -1

                        End If

                        ' After negation, strA may be negative, so its integer text can carry a
                        ' minus sign that counts in jj.
                        dbPoint = (Math.Floor(Val(strA))).ToString

                        If Val(strA) < 0 Then

                            If dbPoint.Length = 0 Then
                                jj = 0
                            ElseIf dbPoint.Length = 5 Then
                                jj = 6
                            ElseIf dbPoint.Length = 6 Then
                                jj = 7
                            ElseIf dbPoint.Length = 7 Then
                                jj = 8
                            Else
                                jj = dbPoint.Length
                            End If
                        Else
                            If dbPoint.Length = 0 Then
                                jj = 0
                            ElseIf dbPoint.Length = 4 Then
                                jj = 5
                            ElseIf dbPoint.Length = 5 Then
                                jj = 6
                            ElseIf dbPoint.Length = 6 Then
                                jj = 7
                            Else
                                jj = dbPoint.Length
                            End If
                        End If

                        ' A's area goes in row 0 of the area column, right-aligned in six
                        ' characters.
                        m = returnPnt(0) + (stTable.CntnsPst(0, 2).ptX / iScale) + aj + ((6 - jj) * siTxtTypeW / iScale / 2)
                        n = returnPnt(1) + (stTable.CntnsPst(0, 2).ptY / iScale)

                        ang = 0

                        pntPoint(0) = m
                        pntPoint(1) = n
                        ' For example, with A 7.5 and B 5, this writes 7.5, and -5 goes in the
                        ' next cell.
                        strText = Format(Val(strA), "#,##0.######")

                        With AcadApp.ActiveDocument
                            .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                        End With

                        dbPoint = (Math.Floor(Val(strB))).ToString

                        If Val(strB) < 0 Then
                            If dbPoint.Length = 0 Then
                                jj = 0
                            ElseIf dbPoint.Length = 5 Then
                                jj = 6
                            ElseIf dbPoint.Length = 6 Then
                                jj = 7
                            ElseIf dbPoint.Length = 7 Then
                                jj = 8
                            Else
                                jj = dbPoint.Length
                            End If
                        Else
                            If dbPoint.Length = 0 Then
                                jj = 0
                            ElseIf dbPoint.Length = 4 Then
                                jj = 5
                            ElseIf dbPoint.Length = 5 Then
                                jj = 6
                            ElseIf dbPoint.Length = 6 Then
                                jj = 7
                            Else
                                jj = dbPoint.Length
                            End If
                        End If

                        m = returnPnt(0) + (stTable.CntnsPst(1, 2).ptX / iScale) + aj + ((6 - jj) * siTxtTypeW / iScale / 2)
                        n = returnPnt(1) + (stTable.CntnsPst(1, 2).ptY / iScale)

                        ang = 0

                        pntPoint(0) = m
                        pntPoint(1) = n
                        strText = Format(Val(strB), "#,##0.######")

                        With AcadApp.ActiveDocument
                            .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                        End With

                        If iReadNum = -1 And bRuikei = False Then

                            '特定メーカーの場合
                            strY = "合計"

                            ' The 合計 label goes at the first bottom position, like the summed
                            ' case.
                            m = returnPnt(0) + (stTable.BtmSum1Pst(0).ptX / iScale)
                            n = returnPnt(1) + (stTable.BtmSum1Pst(0).ptY / iScale)

                            ang = 0

                            pntPoint(0) = m
                            pntPoint(1) = n

                            strText = strY
                            With AcadApp.ActiveDocument
                                .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                            End With

                        Else

                            strY = "(小計 " & (FrstNum + TtlNum) & " ＋ " & (FrstNum + TtlNum + 1) & " )"

                            m = returnPnt(0) + (stTable.BtmSum1Pst(0).ptX / iScale) + aj
                            n = returnPnt(1) + (stTable.BtmSum1Pst(0).ptY / iScale)

                            ang = 0

                            pntPoint(0) = m
                            pntPoint(1) = n

                            strText = strY
                            With AcadApp.ActiveDocument
                                .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                            End With


                            pntCircle(0) = (m) + 3 * (siTxtTypeW + siTxtTypeD) / iScale + (FrstNum + TtlNum).ToString.Length * siTxtTypeW / iScale / 4
                            pntCircle(1) = n + sTextH / iScale / 2

                            pntCircle(2) = 0

                            '丸数字を記入する


                            With AcadApp.ActiveDocument
                                .ModelSpace.AddCircle(pntCircle, siTxtTypeH / iScale * 1.2 / 2)
                            End With

                            pntCircle(0) = (m) + (5 + (FrstNum + TtlNum).ToString.Length / 2) * (siTxtTypeW + siTxtTypeD) / iScale + (FrstNum + TtlNum + 1).ToString.Length * siTxtTypeW / iScale / 4
                            pntCircle(1) = n + sTextH / iScale / 2

                            pntCircle(2) = 0


                            With AcadApp.ActiveDocument
                                .ModelSpace.AddCircle(pntCircle, siTxtTypeH / iScale * 1.2 / 2)
                            End With

                        End If

                    End If

                    ' This adds A and B as they now stand. With the table on, one of them is
                    ' negative, so 7.5 and 5 give 2.5.
                    dAreaCon = Val(strA) + Val(strB)

                    If Hairetsu.iDecimal = 0 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon - (10 ^ (-7))) '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon + (10 ^ (-7))) '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0").ToString

                    ElseIf Hairetsu.iDecimal = 1 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 10 - (10 ^ (-7))) / 10 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 10 + (10 ^ (-7))) / 10 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.0").ToString

                    ElseIf Hairetsu.iDecimal = 2 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 100 - (10 ^ (-7))) / 100 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 100 + (10 ^ (-7))) / 100 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.00").ToString

                    ElseIf Hairetsu.iDecimal = 3 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.000").ToString

                    ElseIf Hairetsu.iDecimal = 4 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 10000 - (10 ^ (-7))) / 10000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 10000 + (10 ^ (-7))) / 10000 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.0000").ToString

                    ElseIf Hairetsu.iDecimal = 5 Then


                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 100000 - (10 ^ (-6))) / 100000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 100000 + (10 ^ (-6))) / 100000 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.00000").ToString

                    ElseIf Hairetsu.iDecimal = 6 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-5))) / 1000000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-5))) / 1000000 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.000000").ToString

                    Else

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                        End If

                        strY = Format(dAreaCon, "#,##0.000000").ToString

                    End If

                    dbPoint = (Math.Floor(Val(dAreaCon))).ToString


                    If Val(dAreaCon) < 0 Then

                        If dbPoint.Length = 0 Then
                            jj = 0
                        ElseIf dbPoint.Length = 5 Then
                            jj = 6
                        ElseIf dbPoint.Length = 6 Then
                            jj = 7
                        ElseIf dbPoint.Length = 7 Then
                            jj = 8
                        Else
                            jj = dbPoint.Length
                        End If
                    Else
                        If dbPoint.Length = 0 Then
                            jj = 0
                        ElseIf dbPoint.Length = 4 Then
                            jj = 5
                        ElseIf dbPoint.Length = 5 Then
                            jj = 6
                        ElseIf dbPoint.Length = 6 Then
                            jj = 7
                        Else
                            jj = dbPoint.Length
                        End If
                    End If

                    ' The difference total is aligned like the summed subtotal, with a
                    ' four-character field.
                    m = returnPnt(0) + (stTable.BtmSum1Pst(1).ptX / iScale) + aj + ((4 - jj) * siTxtTypeW / iScale / 2)
                    n = returnPnt(1) + (stTable.BtmSum1Pst(1).ptY / iScale)


                    If iReadNum = -1 And bRuikei = False Then

                    Else

                        ' The parentheses follow the same rule as the summed subtotal.
                        strY = " (" & strY & ")"

                    End If

                    If bKyuHyou = True Then

                        ang = 0

                        pntPoint(0) = m
                        pntPoint(1) = n

                        strText = strY
                        With AcadApp.ActiveDocument
                            .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                        End With

                    End If

                End If

            Else

                ' A shape that is not SANKAKU, SIKAKU or DAIKEI has no formula. Its table area
                ' comes straight from dArea, negated for bMinus.
                If Hairetsu.bMinus = True Then

                    ' sCalAreaCon is kept apart from dAreaCon, so only the table cell uses it.
                    sCalAreaCon = dArea * (-1)
                Else
                    sCalAreaCon = dArea
                End If

                ' The stepping here uses margins 1e-6, 1e-5 and 1e-4 from four places up.
                If Hairetsu.iDecimal = 0 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCalAreaCon = Math.Ceiling(sCalAreaCon - (10 ^ (-7))) '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCalAreaCon = Math.Floor(sCalAreaCon + (10 ^ (-7))) '切り捨て

                    End If

                    strY = Format(sCalAreaCon, "#,##0").ToString

                ElseIf Hairetsu.iDecimal = 1 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCalAreaCon = Math.Ceiling(sCalAreaCon * 10 - (10 ^ (-7))) / 10 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCalAreaCon = Math.Floor(sCalAreaCon * 10 + (10 ^ (-7))) / 10 '切り捨て

                    End If

                    strY = Format(sCalAreaCon, "#,##0.0").ToString

                ElseIf Hairetsu.iDecimal = 2 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCalAreaCon = Math.Ceiling(sCalAreaCon * 100 - (10 ^ (-7))) / 100 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCalAreaCon = Math.Floor(sCalAreaCon * 100 + (10 ^ (-7))) / 100 '切り捨て

                    End If

                    strY = Format(sCalAreaCon, "#,##0.00").ToString

                ElseIf Hairetsu.iDecimal = 3 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCalAreaCon = Math.Ceiling(sCalAreaCon * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCalAreaCon = Math.Floor(sCalAreaCon * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                    End If

                    strY = Format(sCalAreaCon, "#,##0.000").ToString

                ElseIf Hairetsu.iDecimal = 4 Then
                    ' At four places this uses 1e-6, while the triangle and rectangle blocks use
                    ' 1e-7.
                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCalAreaCon = Math.Ceiling(sCalAreaCon * 10000 - (10 ^ (-6))) / 10000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCalAreaCon = Math.Floor(sCalAreaCon * 10000 + (10 ^ (-6))) / 10000 '切り捨て

                    End If

                    strY = Format(sCalAreaCon, "#,##0.0000").ToString

                ElseIf Hairetsu.iDecimal = 5 Then


                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCalAreaCon = Math.Ceiling(sCalAreaCon * 100000 - (10 ^ (-5))) / 100000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCalAreaCon = Math.Floor(sCalAreaCon * 100000 + (10 ^ (-5))) / 100000 '切り捨て

                    End If

                    strY = Format(sCalAreaCon, "#,##0.00000").ToString

                ElseIf Hairetsu.iDecimal = 6 Then

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCalAreaCon = Math.Ceiling(sCalAreaCon * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCalAreaCon = Math.Floor(sCalAreaCon * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                    End If

                    strY = Format(sCalAreaCon, "#,##0.000000").ToString

                Else

                    If Hairetsu.iRound = 2 Then
                        '切り上げ
                        sCalAreaCon = Math.Ceiling(sCalAreaCon * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                        '切り捨て
                    ElseIf Hairetsu.iRound = 3 Then
                        sCalAreaCon = Math.Floor(sCalAreaCon * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                    End If
                    strY = Format(sCalAreaCon, "#,##0.000000").ToString

                End If

                ' The integer part of this area drives its right alignment in the area column.
                dbPoint = (Math.Floor(Val(sCalAreaCon))).ToString


                If Val(sCalAreaCon) < 0 Then

                    If dbPoint.Length = 0 Then
                        jj = 0
                    ElseIf dbPoint.Length = 5 Then
                        jj = 6
                    ElseIf dbPoint.Length = 6 Then
                        jj = 7
                    ElseIf dbPoint.Length = 7 Then
                        jj = 8
                    Else
                        jj = dbPoint.Length
                    End If
                Else
                    If dbPoint.Length = 0 Then
                        jj = 0
                    ElseIf dbPoint.Length = 4 Then
                        jj = 5
                    ElseIf dbPoint.Length = 5 Then
                        jj = 6
                    ElseIf dbPoint.Length = 6 Then
                        jj = 7
                    Else
                        jj = dbPoint.Length
                    End If
                End If

                ' The single area is written in row 0 of the area column with the usual
                ' six-character alignment.
                m = returnPnt(0) + (stTable.CntnsPst(0, 2).ptX / iScale) + aj + ((6 - jj) * siTxtTypeW / iScale / 2)
                n = returnPnt(1) + (stTable.CntnsPst(0, 2).ptY / iScale)

                If bKyuHyou = True Then

                    ang = 0

                    pntPoint(0) = m
                    pntPoint(1) = n

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                End If


            End If

            ' For ShpNum 3, the area text uses dArea itself, negated for bMinus. A notice appears
            ' unless PolyFlg is set.
            If ShpNum = 3 Then

                ' PolyFlg turns off this notice, as it also turns off the completion messages.
                If Not PolyFlg Then
                    MessageBox.Show("5角形以上は計算式を記載できません。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End If
                ' dAreaCon becomes the area drawn inside the shape for this case.
                If Hairetsu.bMinus = True Then
                    dAreaCon = dArea * (-1)
                Else
                    dAreaCon = dArea
                End If

            End If

            ' dAreaCon now holds the area from whichever branch above set it. It is stepped once
            ' more to iDecimal places.
            If Hairetsu.iDecimal = 0 Then
                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon - (10 ^ (-7))) '切り上げ
                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon + (10 ^ (-7))) '切り捨て
                End If

                ' No separators are used, so the string stored next can be read back by Val and by
                ' conversion to Double.
                strY = Format(dAreaCon, "###0").ToString

            ElseIf Hairetsu.iDecimal = 1 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 10 - (10 ^ (-7))) / 10 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 10 + (10 ^ (-7))) / 10 '切り捨て

                End If

                strY = Format(dAreaCon, "###0.0").ToString

            ElseIf Hairetsu.iDecimal = 2 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 100 - (10 ^ (-7))) / 100 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 100 + (10 ^ (-7))) / 100 '切り捨て

                End If

                strY = Format(dAreaCon, "###0.00").ToString

            ElseIf Hairetsu.iDecimal = 3 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If

                strY = Format(dAreaCon, "###0.000").ToString

            ElseIf Hairetsu.iDecimal = 4 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 10000 - (10 ^ (-7))) / 10000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 10000 + (10 ^ (-7))) / 10000 '切り捨て

                End If

                strY = Format(dAreaCon, "###0.0000").ToString

            ElseIf Hairetsu.iDecimal = 5 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 100000 - (10 ^ (-6))) / 100000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 100000 + (10 ^ (-6))) / 100000 '切り捨て
                End If

                strY = Format(dAreaCon, "###0.00000").ToString

            ElseIf Hairetsu.iDecimal = 6 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-5))) / 1000000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-5))) / 1000000 '切り捨て

                End If

                strY = Format(dAreaCon, "###0.000000").ToString

            Else

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                End If
                strY = Format(dAreaCon, "###0.000000").ToString

            End If

            ' RuikeiSqr keeps the area as separator-free text. The 帖 value below reads it with
            ' Val.
            RuikeiSqr = strY    '求積表小数で何桁の面積かを記録しておく

            ' Assigning the string back to the Double rereads the displayed value, so the label
            ' shows exactly what was stored.
            dAreaCon = strY

            ' The reread value is stepped again. With the margin, an exact step stays where it is.
            If Hairetsu.iDecimal = 0 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon - (10 ^ (-7))) '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon + (10 ^ (-7))) '切り捨て

                End If

                ' This time separators are added for the label, for example 1,234 at zero
                ' decimals.
                strY = Format(dAreaCon, "#,##0").ToString

            ElseIf Hairetsu.iDecimal = 1 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 10 - (10 ^ (-7))) / 10 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 10 + (10 ^ (-7))) / 10 '切り捨て

                End If

                strY = Format(dAreaCon, "#,##0.0").ToString

            ElseIf Hairetsu.iDecimal = 2 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 100 - (10 ^ (-7))) / 100 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 100 + (10 ^ (-7))) / 100 '切り捨て

                End If

                strY = Format(dAreaCon, "#,##0.00").ToString

            ElseIf Hairetsu.iDecimal = 3 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 1000 + (10 ^ (-7))) / 1000 '切り捨て
                End If

                strY = Format(dAreaCon, "#,##0.000").ToString

            ElseIf Hairetsu.iDecimal = 4 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 10000 - (10 ^ (-7))) / 10000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 10000 + (10 ^ (-7))) / 10000 '切り捨て

                End If

                strY = Format(dAreaCon, "#,##0.0000").ToString

            ElseIf Hairetsu.iDecimal = 5 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 100000 - (10 ^ (-6))) / 100000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 100000 + (10 ^ (-6))) / 100000 '切り捨て
                End If

                strY = Format(dAreaCon, "#,##0.00000").ToString

            ElseIf Hairetsu.iDecimal = 6 Then

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-5))) / 1000000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-5))) / 1000000 '切り捨て

                End If

                strY = Format(dAreaCon, "#,##0.000000").ToString

            Else

                If Hairetsu.iRound = 2 Then
                    '切り上げ
                    dAreaCon = Math.Ceiling(dAreaCon * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                    '切り捨て
                ElseIf Hairetsu.iRound = 3 Then
                    dAreaCon = Math.Floor(dAreaCon * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                End If
                strY = Format(dAreaCon, "#,##0.000000").ToString

            End If

            ' The square-metre sign is appended, so the width estimate below includes it.
            strY = strY & "㎡"

            ' k centres the label with an extra half character. For "12.50㎡", Len 6 at width 3 and
            ' scale 1 gives 4.5 + 1.5 = 6.
            k = (Len(strY) * siTxtTypeW / 2) / iScale / 2 + (1 * siTxtTypeW / 2) / iScale
            ' l drops the label half a text height below the placement point, so it sits under the
            ' room name or number.
            l = (siTxtTypeH / iScale / 2)

            strText = strY
            ang = 0

            ' The area is placed relative to the same pnt_hai point as the name and number above
            ' it.
            pntPoint(0) = pnt_hai(0) - k
            pntPoint(1) = pnt_hai(1) - l

            With AcadApp.ActiveDocument
                .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
            End With

            ' With bJhousu on, a 帖 figure is added under the area.
            If Hairetsu.bJhousu = True Then

                ' The 帖 text is written only for shapes with at least three sides.
                If UBound(Hairetsu.iLine) >= 2 Then

                    ' The stored area is divided by 1.65. For example, 16.5 gives 10, written as
                    ' "(10.00帖)" at two decimals.
                    j = Val(Hairetsu.RuikeiSqr) / 1.65

                    If Hairetsu.iDecimal = 0 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            j = Math.Ceiling(j - (10 ^ (-7))) '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            j = Math.Floor(j + (10 ^ (-7))) '切り捨て

                        End If

                        strY = Format(j, "#,##0").ToString

                    ElseIf Hairetsu.iDecimal = 1 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            j = Math.Ceiling(j * 10 - (10 ^ (-7))) / 10 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            j = Math.Floor(j * 10 + (10 ^ (-7))) / 10 '切り捨て

                        End If

                        strY = Format(j, "#,##0.0").ToString

                    ElseIf Hairetsu.iDecimal = 2 Then


                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            j = Math.Ceiling(j * 100 - (10 ^ (-7))) / 100 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            j = Math.Floor(j * 100 + (10 ^ (-7))) / 100 '切り捨て

                        End If

                        strY = Format(j, "#,##0.00").ToString

                    ElseIf Hairetsu.iDecimal = 3 Then


                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            j = Math.Ceiling(j * 1000 - (10 ^ (-7))) / 1000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            j = Math.Floor(j * 1000 + (10 ^ (-7))) / 1000 '切り捨て

                        End If

                        strY = Format(j, "#,##0.000").ToString

                    ElseIf Hairetsu.iDecimal = 4 Then

                        ' From four places up, the margin grows to 1e-6, 1e-5 and 1e-4.
                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            j = Math.Ceiling(j * 10000 - (10 ^ (-6))) / 10000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            j = Math.Floor(j * 10000 + (10 ^ (-6))) / 10000 '切り捨て

                        End If

                        strY = Format(j, "#,##0.0000").ToString

                    ElseIf Hairetsu.iDecimal = 5 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            j = Math.Ceiling(j * 100000 - (10 ^ (-5))) / 100000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            j = Math.Floor(j * 100000 + (10 ^ (-5))) / 100000 '切り捨て

                        End If

                        strY = Format(j, "#,##0.00000").ToString

                    ElseIf Hairetsu.iDecimal = 6 Then

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            j = Math.Ceiling(j * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            j = Math.Floor(j * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                        End If

                        strY = Format(j, "#,##0.000000").ToString

                    Else

                        If Hairetsu.iRound = 2 Then
                            '切り上げ
                            j = Math.Ceiling(j * 1000000 - (10 ^ (-4))) / 1000000 '切り上げ

                            '切り捨て
                        ElseIf Hairetsu.iRound = 3 Then
                            j = Math.Floor(j * 1000000 + (10 ^ (-4))) / 1000000 '切り捨て

                        End If

                        strY = Format(j, "#,##0.000000").ToString

                    End If

                    ' The figure is wrapped as "(n帖)", and the width estimate includes the
                    ' parentheses.
                    strY = "(" & strY & "帖)"
                    ' Centring uses the same half-width-plus-half-character rule as the area
                    ' label.
                    k = (Len(strY) * siTxtTypeW / 2) / iScale / 2 + (1 * siTxtTypeW / 2) / iScale
                    ' This is 3 × siTxtTypeH / iScale / 1.85 below the placement point. For height
                    ' 3 at scale 1, that is about 4.86, under the area text.
                    l = (siTxtTypeH + siTxtTypeH * 2) / iScale / 1.85

                    ang = 0

                    pntPoint(0) = pnt_hai(0) - k
                    pntPoint(1) = pnt_hai(1) - l

                    strText = strY
                    With AcadApp.ActiveDocument
                        .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                    End With

                End If

            End If

        ElseIf DrwFlg = 1 Or DrwFlg = 2 Then

            ' The total row is drawn at LastPnt, the row anchor kept when the placement-point
            ' prompt ran. No error handler is active on this path, so an error here goes to the
            ' caller.
            If bKyuHyou = True Then

                ' The table's bottom line uses the last Rows template entry, shifted down to
                ' LastPnt.
                m = returnPnt(0) + (stTable.Rows(UBound(stTable.Rows)).stPoint.ptX / iScale) + aj
                ' y comes from LastPnt instead of returnPnt(1), which has already moved below the
                ' last row.
                n = LastPnt + (stTable.Rows(UBound(stTable.Rows)).stPoint.ptY / iScale)

                o = returnPnt(0) + (stTable.Rows(UBound(stTable.Rows)).enPoint.ptX / iScale) + aj
                p = LastPnt + (stTable.Rows(UBound(stTable.Rows)).enPoint.ptY / iScale)

                pntStart(0) = m
                pntStart(1) = n
                pntStart(2) = 0
                pntEnd(0) = o
                pntEnd(1) = p
                pntEnd(2) = 0

                With AcadApp.ActiveDocument
                    .ModelSpace.AddLine(pntStart, pntEnd)
                End With


                '番号を除く
                For c = 4 To 6
                    ' Only Columns 4 to 6 are drawn for the total row, so stTable.Columns needs at
                    ' least seven entries.
                    m = returnPnt(0) + (stTable.Columns(c).stPoint.ptX / iScale) + aj
                    n = LastPnt + (stTable.Columns(c).stPoint.ptY / iScale)

                    o = returnPnt(0) + (stTable.Columns(c).enPoint.ptX / iScale) + aj
                    p = LastPnt + (stTable.Columns(c).enPoint.ptY / iScale)

                    pntStart(0) = m
                    pntStart(1) = n
                    pntStart(2) = 0
                    pntEnd(0) = o
                    pntEnd(1) = p
                    pntEnd(2) = 0

                    With AcadApp.ActiveDocument
                        .ModelSpace.AddLine(pntStart, pntEnd)

                    End With

                Next

                '合計
                strY = "合計"
                ' 合計 goes at the third bottom position, BtmSum1Pst(2).
                m = returnPnt(0) + (stTable.BtmSum1Pst(2).ptX / iScale) + aj
                n = LastPnt + (stTable.BtmSum1Pst(2).ptY / iScale)

                strText = strY
                ang = 0

                pntPoint(0) = m
                pntPoint(1) = n

                With AcadApp.ActiveDocument
                    .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                End With


                strY = dAreaSum.ToString

                ' dAreaSum is formatted here but not stepped. An iDecimal outside 0 to 6 shows it
                ' as a whole number.
                If Hairetsu.iDecimal = 0 Then
                    strY = Format(dAreaSum, "#,##0").ToString

                ElseIf Hairetsu.iDecimal = 1 Then
                    strY = Format(dAreaSum, "#,##0.0").ToString

                ElseIf Hairetsu.iDecimal = 2 Then
                    strY = Format(dAreaSum, "#,##0.00").ToString

                ElseIf Hairetsu.iDecimal = 3 Then
                    strY = Format(dAreaSum, "#,##0.000").ToString

                ElseIf Hairetsu.iDecimal = 4 Then
                    strY = Format(dAreaSum, "#,##0.0000").ToString

                ElseIf Hairetsu.iDecimal = 5 Then
                    strY = Format(dAreaSum, "#,##0.00000").ToString

                ElseIf Hairetsu.iDecimal = 6 Then
                    strY = Format(dAreaSum, "#,##0.000000").ToString

                Else
                    ' Any other iDecimal falls back to whole numbers with separators.
                    strY = Format(dAreaSum, "#,##0").ToString

                End If


                ' The total's integer part drives its right alignment, as in the rows above.
                dbPoint = (Math.Floor(Val(dAreaSum))).ToString


                If Val(dAreaSum) < 0 Then
                    If dbPoint.Length = 0 Then
                        jj = 0
                    ElseIf dbPoint.Length = 5 Then
                        jj = 6
                    ElseIf dbPoint.Length = 6 Then
                        jj = 7
                    ElseIf dbPoint.Length = 7 Then
                        jj = 8
                    Else
                        jj = dbPoint.Length
                    End If
                Else
                    If dbPoint.Length = 0 Then
                        jj = 0
                    ElseIf dbPoint.Length = 4 Then
                        jj = 5
                    ElseIf dbPoint.Length = 5 Then
                        jj = 6
                    ElseIf dbPoint.Length = 6 Then
                        jj = 7
                    Else
                        jj = dbPoint.Length
                    End If
                End If

                ' The total is right-aligned in the six-character field at BtmSum1Pst(3).
                m = returnPnt(0) + (stTable.BtmSum1Pst(3).ptX / iScale) + aj + ((6 - jj) * siTxtTypeW / iScale / 2)
                n = LastPnt + (stTable.BtmSum1Pst(3).ptY / iScale)

                strText = strY
                ang = 0

                pntPoint(0) = m
                pntPoint(1) = n

                With AcadApp.ActiveDocument
                    .ModelSpace.AddText(strText, pntPoint, sTextH).Rotate(pntPoint, ang)
                End With

            End If

            ' PolyFlg silences the completion notice, and the table is still closed.
            If Not PolyFlg Then
                If Hairetsu.bRuikei = True Then
                    If Hairetsu.bKyuHyou = True Then
                        ' The wording depends on whether a table or only a drawing was produced,
                        ' and whether running totals were on.
                        MessageBox.Show("求積表が完成しました。" & vbCrLf & "面積の累計は初期化されます。", "完了通知")
                    Else
                        MessageBox.Show("求積図が完成しました。" & vbCrLf & "面積の累計は初期化されます。", "完了通知")
                    End If
                Else
                    If Hairetsu.bKyuHyou = True Then
                        MessageBox.Show("求積表が完成しました。", "完了通知")
                    Else
                        MessageBox.Show("求積図が完成しました。", "完了通知")
                    End If
                End If
            End If

        End If

        ' returnPnt(1) moves down by whole stTable.Pitch steps, so the next row starts below this
        ' one.
        If iReadNum = -1 Then  '特定メーカーの場合2017/02/09

            ' When iReadNum is -1, a room-name line adds one pitch to the row's height.
            If bSitsu = True Then
                If ShpNum = SHAPE.DAIKEI Then
                    ' DAIKEI takes five pitches with a name. For example, a Pitch of 8 moves the
                    ' anchor down by 40.
                    returnPnt(1) = returnPnt(1) - stTable.Pitch * 5
                Else
                    ' Other shapes take three pitches with a name.
                    returnPnt(1) = returnPnt(1) - stTable.Pitch * 3
                End If
            Else

                If ShpNum = SHAPE.DAIKEI Then
                    ' Without a name, DAIKEI takes four pitches.
                    returnPnt(1) = returnPnt(1) - stTable.Pitch * 4
                Else
                    ' Without a name, other shapes take two pitches.
                    returnPnt(1) = returnPnt(1) - stTable.Pitch * 2
                End If


            End If
        Else    '他メーカーの場合
            ' For any other iReadNum, headings are not repeated, so rows are shorter.
            If ShpNum = SHAPE.DAIKEI Then
                ' DAIKEI takes three pitches, for its two triangle rows and the subtotal.
                returnPnt(1) = returnPnt(1) - stTable.Pitch * 3

            Else
                ' Other shapes take one pitch per row.
                returnPnt(1) = returnPnt(1) - stTable.Pitch

            End If

        End If

        ' This releases this call's COM reference to AutoCAD. The application itself keeps
        ' running.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(AcadApp)
        ' Exit Sub keeps the normal path from falling into the error handler below.
        Exit Sub


' Errors raised after On Error GoTo L1 land here. Whatever was drawn before the error stays in the
' drawing.
L1:
        ' The message is shown with an error icon and an OK button only.
        MessageBox.Show("出力エラーです。画面は度１度のみクリックして下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ' Keizoku is set to 0 before the debug files are cleared.
        Keizoku = 0

        'デバッグファイルを空にする
        File.WriteAllText(sFilePathD2, String.Empty)
        ' File.WriteAllText with an empty string creates the file or cuts it to zero length. A bad
        ' path raises an error from inside the handler to the caller.
        File.WriteAllText(sFilePathD3, String.Empty)

    End Sub


End Class
End Namespace
