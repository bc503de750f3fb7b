Imports System.Globalization
Imports System.Math

Namespace WindowsAppJwwMenseki
Module MyCal
    ''' <summary>
    ''' Distance within which JdgLineSegPoint still counts a point as on the segment. It is the
    ''' same 10^-7 that the callers use to keep floating-point noise out of their rounding, so a
    ''' perpendicular foot that lands on an end point, as at a right angle, counts as on the side.
    ''' </summary>
    Private Const EPS As Double = 0.0000001

    ''' <summary>
    ''' Unit vector pointing from point 1 (x1, y1) to point 2 (x2, y2). (0,0) to (3000,4000) gives
    ''' (0.6, 0.8). When the two points coincide there is no direction, and (0, 0) is returned, so a
    ''' label on a zero-length side gets no shift.
    ''' </summary>
    Public Function AxisToUnitC(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Hairetsu.Vector
        Dim vec As Hairetsu.Vector
        Dim dx As Double = x2 - x1
        Dim dy As Double = y2 - y1
        Dim dLen As Double = Sqrt(dx * dx + dy * dy)

        If dLen = 0 Then
            vec.amtX = 0
            vec.amtY = 0
        Else
            vec.amtX = dx / dLen
            vec.amtY = dy / dLen
        End If

        Return vec
    End Function

    ''' <summary>
    ''' The vector turned 90° counter-clockwise: (amtX, amtY) becomes (-amtY, amtX). A side drawn
    ''' to the right, (1, 0), gives (0, 1), which points up, to the left of the side.
    ''' </summary>
    Public Function NormalVectorLC(ByVal vec As Hairetsu.Vector) As Hairetsu.Vector
        Dim nrm As Hairetsu.Vector

        nrm.amtX = -vec.amtY
        nrm.amtY = vec.amtX

        Return nrm
    End Function

    ''' <summary>
    ''' Foot of the perpendicular from (px, py) to the infinite line through (x1, y1) and (x2, y2).
    ''' The foot may lie beyond either end; JdgLineSegPoint tells whether it falls on the segment.
    ''' (1000, 2000) onto the line (0,0)-(3000,0) gives (1000, 0), and (-1000, 2000) gives
    ''' (-1000, 0). If the two line points coincide, that point is returned.
    ''' </summary>
    Public Function NormalPntToSegLineC(ByVal px As Double, ByVal py As Double,
                                        ByVal x1 As Double, ByVal y1 As Double,
                                        ByVal x2 As Double, ByVal y2 As Double) As Hairetsu.Point
        Dim pnt As Hairetsu.Point
        Dim dx As Double = x2 - x1
        Dim dy As Double = y2 - y1
        Dim dLen2 As Double = dx * dx + dy * dy
        Dim t As Double

        If dLen2 = 0 Then
            pnt.ptX = x1
            pnt.ptY = y1
            Return pnt
        End If

        ' t is the position of the foot along the line: 0 at point 1 and 1 at point 2.
        t = ((px - x1) * dx + (py - y1) * dy) / dLen2
        pnt.ptX = x1 + t * dx
        pnt.ptY = y1 + t * dy

        Return pnt
    End Function

    ''' <summary>
    ''' True when (px, py) lies on the segment from (x1, y1) to (x2, y2), end points included, within
    ''' EPS. The callers pass a foot from NormalPntToSegLineC, which is already on the line, so in
    ''' practice this tells whether the foot falls between the two ends or on an extension.
    ''' </summary>
    Public Function JdgLineSegPoint(ByVal px As Double, ByVal py As Double,
                                    ByVal x1 As Double, ByVal y1 As Double,
                                    ByVal x2 As Double, ByVal y2 As Double) As Boolean
        Dim dx As Double = x2 - x1
        Dim dy As Double = y2 - y1
        Dim dLen2 As Double = dx * dx + dy * dy
        Dim t As Double
        Dim qx As Double
        Dim qy As Double

        ' The nearest point of the segment is found by clamping t to 0..1, then its distance to p
        ' is compared with EPS.
        If dLen2 = 0 Then
            t = 0
        Else
            t = ((px - x1) * dx + (py - y1) * dy) / dLen2
            If t < 0 Then
                t = 0
            ElseIf t > 1 Then
                t = 1
            End If
        End If
        qx = x1 + t * dx
        qy = y1 + t * dy

        Return Sqrt((px - qx) ^ 2 + (py - qy) ^ 2) <= EPS
    End Function

    ''' <summary>
    ''' Crossing point of the line through (x1, y1) and (x2, y2) with the line through (x3, y3) and
    ''' (x4, y4), returned as two strings, X then Y. The callers walk the result with For Each and
    ''' read each element with Val, so the numbers are written in invariant form ("." decimal
    ''' point), which Val reads in any culture. The diagonals (0,0)-(4000,2000) and
    ''' (4000,0)-(0,2000) give {"2000", "1000"}.
    ''' The callers pass the two diagonals of a quadrilateral, which are parallel only for a
    ''' degenerate shape. Then the division by zero gives "NaN" or "Infinity", which Val reads as 0,
    ''' so the label point falls back to the origin.
    ''' </summary>
    Public Function LineIntSec(ByVal x1 As Double, ByVal y1 As Double,
                               ByVal x2 As Double, ByVal y2 As Double,
                               ByVal x3 As Double, ByVal y3 As Double,
                               ByVal x4 As Double, ByVal y4 As Double) As String()
        Dim dDet As Double
        Dim t As Double
        Dim dX As Double
        Dim dY As Double

        ' Point = P1 + t·(P2 − P1), with t from Cramer's rule on the two direction vectors.
        dDet = (x2 - x1) * (y4 - y3) - (y2 - y1) * (x4 - x3)
        t = ((x3 - x1) * (y4 - y3) - (y3 - y1) * (x4 - x3)) / dDet
        dX = x1 + t * (x2 - x1)
        dY = y1 + t * (y2 - y1)

        Return New String() {dX.ToString("R", CultureInfo.InvariantCulture),
                             dY.ToString("R", CultureInfo.InvariantCulture)}
    End Function
End Module
End Namespace
