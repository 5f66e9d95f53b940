''' <summary>
''' Geometria holds short builders for segments, arcs, circles and polylines, plus two checks:
''' Cortes runs ObtenerPuntosInterseccion from an empty array and returns the points it ends with,
''' and Son compares such a point set with expected x, y pairs in any order, to within 1e-6. The
''' test classes below use these, with the Piezas builders Pto, Contorno and Pieza, to check
''' crossing points, the yes/no answer of TieneInterseccion, the rise that ResolveIntersect reports,
''' and small helpers for angles, boxes and number text. Arc angles are in radians and run
''' counter-clockwise from AnguloInicio to AnguloFin, wrapping past 0 when the start is the larger.
''' </summary>
Module Geometria

    Function Seg(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Linea
        Return New Recta(x1, y1, x2, y2)
    End Function

    Function Arc(ByVal cx As Double, ByVal cy As Double, ByVal r As Double, ByVal ini As Double, ByVal fin As Double) As Linea
        Return New Arco With {.Centro = Pto(cx, cy), .Radio = r, .AnguloInicio = ini, .AnguloFin = fin}
    End Function

    Function Cir(ByVal cx As Double, ByVal cy As Double, ByVal r As Double) As Linea
        Return New Circulo With {.Centro = Pto(cx, cy), .Radio = r}
    End Function

    Function Pol(ParamArray lineas() As Linea) As Polilinea
        Return New Polilinea With {.Lineas = lineas}
    End Function

    ' The 10 x 10 square with a square hole from 3 to 7.
    Function ConHueco() As Figura
        Dim f As Figura = Pieza(Contorno(0, 0, 10, 0, 10, 10, 0, 10))
        f.Interior = {Contorno(3, 3, 7, 3, 7, 7, 3, 7)}
        Return f
    End Function

    Function Cortes(ByVal l1 As Linea, ByVal l2 As Linea) As Punto()
        ' The array is zero-length rather than Nothing, so Son can read Length even when no point
        ' is found.
        Dim p(-1) As Punto
        ObtenerPuntosInterseccion(l1, l2, p)
        Return p
    End Function

    ' ptos holds exactly the points given as x, y pairs, in any order.
    Sub Son(ByVal ptos() As Punto, ParamArray xy() As Double)
        ' The count is checked first, so an extra or repeated point fails even when every expected
        ' point is also present.
        Assert.Equal(xy.Length \ 2, ptos.Length)
        For k As Integer = 0 To xy.Length - 1 Step 2
            Dim x As Double = xy(k), y As Double = xy(k + 1)
            ' Each expected pair must match some returned point to within 1e-6 on both axes.
            Assert.Contains(ptos, Function(p) Math.Abs(p.X - x) < 0.000001 AndAlso Math.Abs(p.Y - y) < 0.000001)
        Next
    End Sub

End Module

Public Class ObtenerPuntosInterseccionTests

    <Fact>
    Sub SegmentsCrossAtOnePoint()
        ' The two diagonals of the 10 x 10 square cross at its centre, (5, 5).
        Son(Cortes(Seg(0, 0, 10, 10), Seg(0, 10, 10, 0)), 5, 5)
    End Sub

    ' On one line: a point of the shared stretch, none when they lie apart along it.
    <Fact>
    Sub CollinearSegments()
        ' The segments share the stretch (5, 5) to (6, 6), and exactly one point is expected: (5,
        ' 5), where the second segment starts.
        Son(Cortes(Seg(0, 0, 6, 6), Seg(5, 5, 8, 8)), 5, 5)
        ' No pairs are given, so Son expects an empty result.
        Son(Cortes(Seg(0, 0, 2, 2), Seg(5, 5, 8, 8)))
    End Sub

    <Fact>
    Sub SegmentArcKeepsOnlyTheRootOnTheArc()
        ' The line y = 3 meets the circle of radius 5 at x = ±4, since 16 + 9 = 25. (4, 3) sits at
        ' angle 0.64, outside π/2..3π/2, and (-4, 3) sits at 2.50, inside, so only (-4, 3) is
        ' kept.
        Son(Cortes(Seg(-10, 3, 10, 3), Arc(0, 0, 5, Math.PI / 2, 3 * Math.PI / 2)), -4, 3)
    End Sub

    <Fact>
    Sub VerticalSegmentCircle()
        ' x = 3 on radius 5 gives y = ±4, and both points lie within y -10..10.
        Son(Cortes(Seg(3, -10, 3, 10), Cir(0, 0, 5)), 3, 4, 3, -4)
    End Sub

    <Fact>
    Sub ArcWrappingPastZeroSegment()
        ' From 3π/2 past 0 to π/2 the arc covers the right half, so it keeps (4, 3) at angle 0.64
        ' and drops (-4, 3).
        Son(Cortes(Arc(0, 0, 5, 3 * Math.PI / 2, Math.PI / 2), Seg(-10, 3, 10, 3)), 4, 3)
    End Sub

    <Fact>
    Sub ArcArcOnTheSameRow()
        ' The circles about (0, 0) and (6, 0) with radius 5 meet at (3, ±4). (3, 4) sits at 0.93
        ' on the first arc and at 2.21 about (6, 0) on the second, so both ranges hold it, while
        ' (3, -4) is below the first arc's range.
        Son(Cortes(Arc(0, 0, 5, 0, Math.PI / 2), Arc(6, 0, 5, Math.PI / 2, Math.PI)), 3, 4)
    End Sub

    <Fact>
    Sub ArcWrappingPastZeroCircle()
        ' The range 5.5 to 1 wraps past 2π ≈ 6.28. It holds (3, 4) at 0.93, but (3, -4) sits at
        ' 5.36, just under 5.5.
        Son(Cortes(Arc(0, 0, 5, 5.5, 1), Cir(6, 0, 5)), 3, 4)
    End Sub

    <Fact>
    Sub CircleSegmentKeepsTheRootInsideTheSegment()
        ' The segment's line meets the circle at x = ±5, but only (5, 0) lies on the segment,
        ' which starts at the centre.
        Son(Cortes(Cir(0, 0, 5), Seg(0, 0, 10, 0)), 5, 0)
    End Sub

    <Fact>
    Sub CircleArcOnDifferentRows()
        ' The circles about (0, 0) and (0, 6) meet at y = 3, x = ±4. About (0, 6) those points sit
        ' at 3.79 for (-4, 3) and 5.64 for (4, 3), and only 3.79 falls in 3..4.
        Son(Cortes(Cir(0, 0, 5), Arc(0, 6, 5, 3, 4)), -4, 3)
    End Sub

    <Fact>
    Sub CircleCircle()
        Son(Cortes(Cir(0, 0, 5), Cir(6, 0, 5)), 3, 4, 3, -4)
    End Sub

    ' Centres on one row, one circle inside the other or both concentric: no crossing.
    <Fact>
    Sub NestedCirclesOnTheSameRowGiveNoPoint()
        ' The first pair is concentric, with radii 10 and 2, and the other pairs have a radius-2
        ' circle 1 from the centre, so 1 + 2 < 10 keeps it inside.
        Son(Cortes(Arc(0, 0, 10, 5, 1), Arc(0, 0, 2, 5, 1)))
        Son(Cortes(Arc(0, 0, 10, 5, 1), Cir(1, 0, 2)))
        Son(Cortes(Cir(1, 0, 2), Arc(0, 0, 10, 5, 1)))
        Son(Cortes(Cir(0, 0, 10), Cir(1, 0, 2)))
    End Sub

    ' As on different rows, arcs that only touch give no crossing.
    <Fact>
    Sub ArcsTouchingOnTheSameRowGiveNoPoint()
        ' Radii 5 with centres 10 apart touch only at (5, 0). Both arcs hold that point, at angle
        ' 0 in 5.5..1 and at π in 2..4, yet no point is expected.
        Son(Cortes(Arc(0, 0, 5, 5.5, 1), Arc(10, 0, 5, 2, 4)))
    End Sub

    <Fact>
    Sub PolylinesGiveEveryCrossing()
        Dim p(-1) As Punto
        ' The line y = 5 crosses the two verticals at x = 2 and x = 8, and the call returns True
        ' once points are found.
        Assert.True(ObtenerPuntosInterseccion(Pol(Seg(0, 5, 10, 5)), Pol(Seg(2, 0, 2, 10), Seg(8, 0, 8, 10)), p))
        Son(p, 2, 5, 8, 5)
    End Sub

    <Fact>
    Sub PolylineFigureGivesTheCrossingsWithTheHoleToo()
        Dim p(-1) As Punto
        Assert.True(ObtenerPuntosInterseccion(Pol(Seg(-1, 5, 11, 5)), ConHueco(), p))
        ' y = 5 crosses the outer square at x = 0 and x = 10 and the hole at x = 3 and x = 7, so
        ' the Interior outlines are searched as well.
        Son(p, 0, 5, 10, 5, 3, 5, 7, 5)
    End Sub

    <Fact>
    Sub FiguresGiveTheCrossingsOfTheHoleToo()
        Dim p(-1) As Punto
        Dim banda As Figura = Pieza(Contorno(-1, 4, 11, 4, 11, 6, -1, 6))
        Assert.True(ObtenerPuntosInterseccion(ConHueco(), banda, p))
        ' The band's edges at y = 4 and y = 6 each cross the verticals x = 0, 10, 3 and 7 of the
        ' square and its hole, which gives 8 points. The band's own ends at x = -1 and x = 11 miss
        ' the square.
        Son(p, 0, 4, 0, 6, 10, 4, 10, 6, 3, 4, 3, 6, 7, 4, 7, 6)
    End Sub

End Class

Public Class TieneInterseccionTests

    <Fact>
    Sub SegmentsCrossOrNot()
        Assert.True(TieneInterseccion(Seg(0, 0, 10, 10), Seg(0, 10, 10, 0)))
        ' The second segment spans x 20..30, wholly right of the first one.
        Assert.False(TieneInterseccion(Seg(0, 0, 10, 10), Seg(20, 0, 30, 5)))
    End Sub

    <Fact>
    Sub CollinearSegmentsMeetWhereTheyOverlap()
        Assert.True(TieneInterseccion(Seg(0, 0, 10, 0), Seg(2, 0, 5, 0)))
        Assert.True(TieneInterseccion(Seg(0, 0, 6, 6), Seg(5, 5, 8, 8)))
        ' These are vertical and collinear: y 0..5 and y 3..8 share 3..5, while y 0..5 and y 6..8
        ' leave a gap from 5 to 6.
        Assert.True(TieneInterseccion(Seg(2, 0, 2, 5), Seg(2, 3, 2, 8)))
        Assert.False(TieneInterseccion(Seg(2, 0, 2, 5), Seg(2, 6, 2, 8)))
    End Sub

    <Fact>
    Sub SegmentArcNeedsTheCrossingInTheArcsRange()
        Assert.True(TieneInterseccion(Seg(-10, 3, 10, 3), Arc(0, 0, 5, Math.PI / 2, 3 * Math.PI / 2)))
        ' The same crossing (-4, 3) sits at 2.50, outside π..3π/2, so the shorter arc gives False.
        Assert.False(TieneInterseccion(Seg(-10, 3, 10, 3), Arc(0, 0, 5, Math.PI, 3 * Math.PI / 2)))
    End Sub

    <Fact>
    Sub SegmentCircleNeedsTheCrossingInTheSegment()
        Assert.True(TieneInterseccion(Seg(0, 0, 10, 0), Cir(0, 0, 5)))
        ' The segment from (0, 0) to (1, 1) stays within √2 of the centre, wholly inside the
        ' circle, so it has no crossing.
        Assert.False(TieneInterseccion(Seg(0, 0, 1, 1), Cir(0, 0, 5)))
        ' On the tangent at (0, 5): only a segment through that point touches.
        Assert.True(TieneInterseccion(Seg(-3, 5, 3, 5), Cir(0, 0, 5)))
        Assert.False(TieneInterseccion(Seg(10, 5, 20, 5), Cir(0, 0, 5)))
    End Sub

    <Fact>
    Sub ArcWrappingPastZeroSegment()
        Assert.True(TieneInterseccion(Arc(0, 0, 5, 3 * Math.PI / 2, Math.PI / 2), Seg(-10, 3, 10, 3)))
        ' On y = -3 the circle is met at x = ±4, and only (-4, -3) lies on this segment. That
        ' point sits at 3.79, outside the right-half arc.
        Assert.False(TieneInterseccion(Arc(0, 0, 5, 3 * Math.PI / 2, Math.PI / 2), Seg(-10, -3, 0, -3)))
    End Sub

    <Fact>
    Sub ArcsOneWrappingPastZero()
        Assert.True(TieneInterseccion(Arc(0, 0, 5, 5.5, 1), Arc(6, 0, 5, Math.PI / 2, Math.PI)))
        ' Ending at 0.5 drops (3, 4) at 0.93, and (3, -4) at 5.36 is still under 5.5, so no
        ' crossing is left on the first arc.
        Assert.False(TieneInterseccion(Arc(0, 0, 5, 5.5, 0.5), Arc(6, 0, 5, Math.PI / 2, Math.PI)))
    End Sub

    ' The arc's centre and the circle's on one row: crossings (3, 4) and (3, -4).
    <Fact>
    Sub ArcCircleSameRowFindsTheSecondCrossing()
        ' About (6, 0), (3, 4) sits at 2.21 and (3, -4) sits at 4.07, so only the second crossing
        ' falls in 3.5..4.5.
        Assert.True(TieneInterseccion(Arc(6, 0, 5, 3.5, 4.5), Cir(0, 0, 5)))
    End Sub

    <Fact>
    Sub ArcCircleSameRowWithTheCircleOnTheRight()
        ' (3, 4) sits at 0.93 about (0, 0), inside 0.8..1.
        Assert.True(TieneInterseccion(Arc(0, 0, 5, 0.8, 1), Cir(6, 0, 5)))
    End Sub

    <Fact>
    Sub CircleArcSameRowFindsTheSecondCrossing()
        ' (3, -4) sits at 5.36 about (0, 0), inside 5..5.5.
        Assert.True(TieneInterseccion(Cir(6, 0, 5), Arc(0, 0, 5, 5, 5.5)))
    End Sub

    <Fact>
    Sub CircleArcSameRowWithTheArcOnTheRight()
        Assert.True(TieneInterseccion(Cir(0, 0, 5), Arc(6, 0, 5, 3.5, 4.5)))
    End Sub

    <Fact>
    Sub CircleSegment()
        Assert.True(TieneInterseccion(Cir(0, 0, 5), Seg(0, 0, 10, 0)))
        ' The segment from (0, 0) to (1, 0) lies inside the circle, and the one from (10, 5) to
        ' (20, 5) lies on the tangent away from (0, 5).
        Assert.False(TieneInterseccion(Cir(0, 0, 5), Seg(0, 0, 1, 0)))
        Assert.False(TieneInterseccion(Cir(0, 0, 5), Seg(10, 5, 20, 5)))
    End Sub

    <Fact>
    Sub NestedCirclesOnTheSameRowDoNotMeet()
        Assert.False(TieneInterseccion(Arc(0, 0, 10, 5, 1), Arc(0, 0, 2, 5, 1)))
        Assert.False(TieneInterseccion(Arc(0, 0, 10, 5, 1), Cir(1, 0, 2)))
        Assert.False(TieneInterseccion(Cir(1, 0, 2), Arc(0, 0, 10, 5, 1)))
    End Sub

    <Fact>
    Sub CirclesMeetWhenNeitherLiesInsideTheOther()
        Assert.False(TieneInterseccion(Cir(0, 0, 5), Cir(2, 0, 2)))
        ' Here the distance plus the radius, 3 + 2, equals 5, so the small circle touches the big
        ' one from inside at (5, 0), and that counts as meeting. At distance 2 the small circle is
        ' wholly inside, and at distance 8 it is past 5 + 2 = 7.
        Assert.True(TieneInterseccion(Cir(0, 0, 5), Cir(3, 0, 2)))
        Assert.False(TieneInterseccion(Cir(0, 0, 5), Cir(8, 0, 2)))
    End Sub

End Class

' ResolveIntersect(a, b): how far a must rise to clear b.
Public Class ResolveIntersectTests

    <Fact>
    Sub SegmentUnderSegment()
        ' Rising 3 puts a on y = 3, along b's stretch x 2..8.
        Assert.Equal(3, ResolveIntersect(Seg(0, 0, 10, 0), Seg(2, 3, 8, 3)), 6)
    End Sub

    ' The arc runs from (4, -3) over the top to (-4, -3), passing angle 0.
    <Fact>
    Sub SegmentUnderArcWrappingPastZero()
        ' t is the angle of (4, 3). The arc's ends at 2π - t and π + t are therefore (4, -3) and
        ' (-4, -3), and its top is (0, 5), where the rise of 5 lands the segment.
        Dim t As Double = Math.Atan(0.75)
        Assert.Equal(5, ResolveIntersect(Seg(-10, 0, 10, 0), Arc(0, 0, 5, 2 * Math.PI - t, Math.PI + t)), 6)
    End Sub

    <Fact>
    Sub SegmentUnderCircle()
        ' The circle about (0, 2) with radius 3 tops out at y = 5.
        Assert.Equal(5, ResolveIntersect(Seg(-10, 0, 10, 0), Cir(0, 2, 3)), 6)
    End Sub

    <Fact>
    Sub ArcWrappingPastZeroUnderSegment()
        ' The arc from π past 0 is the lower half about (0, 5), with its bottom at (0, 0). Rising
        ' 2 sets that bottom on y = 2.
        Assert.Equal(2, ResolveIntersect(Arc(0, 5, 5, Math.PI, 0), Seg(-10, 2, 10, 2)), 6)
    End Sub

    <Fact>
    Sub ArcUnderArc()
        ' Rising 3 moves a's centre onto b's, (0, 3), so a's upper half and b's lower half then
        ' share only the ends (±5, 3).
        Assert.Equal(3, ResolveIntersect(Arc(0, 0, 5, 0, Math.PI), Arc(0, 3, 5, Math.PI, 0)), 6)
    End Sub

    <Fact>
    Sub ArcAroundCircle()
        ' Rising 4 takes the lower half's bottom from (0, -5) to (0, -1), the top of the circle
        ' about (0, -3).
        Assert.Equal(4, ResolveIntersect(Arc(0, 0, 5, Math.PI, 0), Cir(0, -3, 2)), 6)
    End Sub

    <Fact>
    Sub CircleUnderSegment()
        ' The circle's bottom, (0, -5), must rise 7 to reach y = 2.
        Assert.Equal(7, ResolveIntersect(Cir(0, 0, 5), Seg(-10, 2, 10, 2)), 6)
    End Sub

    <Fact>
    Sub CircleUnderArc()
        ' The circle's bottom, (0, -2), rises 8 to the arc's top, (0, 6).
        Assert.Equal(8, ResolveIntersect(Cir(0, 0, 2), Arc(0, 1, 5, 0, Math.PI)), 6)
    End Sub

    <Fact>
    Sub CircleUnderCircle()
        ' The circles touch once their centres are 10 apart. With dx = 6 that needs dy = 8, so a's
        ' centre moves to y = 3 + 8 = 11.
        Assert.Equal(11, ResolveIntersect(Cir(0, 0, 5), Cir(6, 3, 5)), 6)
    End Sub

End Class

Public Class HelperTests

    <Fact>
    Sub PerpendicularPassesThroughThePoint()
        Dim p As Recta = Perpendicular(New Recta(0, 0, 2, 2), Pto(1, 3))
        ' The perpendicular to y = x through (1, 3) is y = -x + 4. The result spans x = ±99999,
        ' with y = 4 ∓ 99999 at those ends.
        Assert.Equal(-99999, p.A.X, 6)
        Assert.Equal(99999 + 4, p.A.Y, 6)
        Assert.Equal(99999, p.B.X, 6)
        Assert.Equal(-99999 + 4, p.B.Y, 6)
    End Sub

    <Fact>
    Sub EstaDentroWithoutMultiTorchAsksForTheBoxInside()
        Dim grande As Figura = Rectangulo(10, 10)
        Assert.True(EstaDentro(Pieza(Contorno(2, 2, 5, 2, 5, 5, 2, 5)), grande, False))
        ' With the flag False the box x 8..12 sticks out of the 10 x 10 box, so the test expects
        ' False.
        Assert.False(EstaDentro(Pieza(Contorno(8, 2, 12, 2, 12, 5, 8, 5)), grande, False))
    End Sub

    <Fact>
    Sub EstaDentroWithMultiTorchAsksForOverlappingBoxes()
        Dim a As Figura = Rectangulo(10, 10)
        Assert.True(EstaDentro(Pieza(Contorno(5, 5, 15, 5, 15, 15, 5, 15)), a, True))
        ' With the flag True, only box overlap is asked for: x 5..15 overlaps 0..10, while the
        ' boxes from 20 to 30 in y or in x do not.
        Assert.False(EstaDentro(Pieza(Contorno(0, 20, 10, 20, 10, 30, 0, 30)), a, True))
        Assert.False(EstaDentro(Pieza(Contorno(20, 0, 30, 0, 30, 10, 20, 10)), a, True))
    End Sub

    <Fact>
    Sub AreaSheetOfPlacedPartsIsTheirWidth()
        Dim colocadas() As Figura = {Rectangulo(40, 10)}
        ' The expected 70 is the width of the common box x 0..70, with no height factor; the
        ' two-figure form below returns an area instead.
        Assert.Equal(70, AreaSheet(colocadas, Pieza(Contorno(30, 0, 70, 0, 70, 5, 30, 5))), 6)
    End Sub

    <Fact>
    Sub AreaSheetOfTwoPartsIsTheirCommonBox()
        ' The common box is x 0..30 by y 0..25, and 30 × 25 = 750.
        Assert.Equal(750, AreaSheet(Rectangulo(10, 10), Pieza(Contorno(20, 5, 30, 5, 30, 25, 20, 25))), 6)
    End Sub

    <Fact>
    Sub PlaceShapePutsTheBoxCornerOnThePoint()
        Dim f As Figura = Pieza(Contorno(3, -2, 6, -2, 6, 1, 3, 1))
        ' The box starts at x 3..6 by y -2..1, and both the figure's bounds and its Exterior's are
        ' expected to follow the move.
        PlaceShape(f, 10, 0)
        Assert.Equal(10, f.xMin, 6)
        Assert.Equal(0, f.yMin, 6)
        Assert.Equal(10, f.Exterior.xMin, 6)
        Assert.Equal(0, f.Exterior.yMin, 6)
    End Sub

    <Fact>
    Sub CuadrantesPutsTheAngleInThePointsQuadrant()
        ' π/6 is placed by the signs of x and y: π − π/6 in the second quadrant, π + π/6 in the
        ' third and 2π − π/6 in the fourth.
        Assert.Equal(5 * Math.PI / 6, Cuadrantes(Math.PI / 6, -1, 1), 9)
        Assert.Equal(7 * Math.PI / 6, Cuadrantes(Math.PI / 6, -1, -1), 9)
        Assert.Equal(11 * Math.PI / 6, Cuadrantes(Math.PI / 6, 1, -1), 9)
        Assert.Equal(4 * Math.PI / 3, Cuadrantes(2 * Math.PI / 3, -1, -1), 9)
    End Sub

    ' A point just left of the top of a circle of radius 0.5, within the tolerance of x = 0.
    <Fact>
    Sub CuadrantesNearTheTopOfASmallCircle()
        ' Acos(-0.0016) is about 1.5724, so the check is to 2 decimals only.
        Assert.Equal(Math.PI / 2, Cuadrantes(Math.Acos(-0.0016), -0.0008, 0.5), 2)
    End Sub

    <Fact>
    Sub SimetriaAnguloMirrorsAcrossTheVerticalAxis()
        ' The mirror is π − a, wrapped into 0..2π: π − 5π/4 = −π/4, which becomes 7π/4.
        Assert.Equal(2 * Math.PI / 3, SimetriaAngulo(Math.PI / 3), 9)
        Assert.Equal(7 * Math.PI / 4, SimetriaAngulo(5 * Math.PI / 4), 9)
    End Sub

    <Fact>
    Sub FormatoNumWritesAPoint()
        Assert.Equal("3.0", FormatoNum(3))
        Assert.Equal("-2.125", FormatoNum(-2.125))
        ' The separator is always a point, 3 gets one decimal, and 1/3 is cut to eight decimals.
        Assert.Equal("0.33333333", FormatoNum(1 / 3))
    End Sub

End Class
