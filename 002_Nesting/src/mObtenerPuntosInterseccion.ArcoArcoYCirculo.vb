' Intersects two arcs, or an arc with a full circle, and appends to the caller's ptos array each
' crossing that lies on the arc or arcs. Each overload first rejects centres farther apart than
' the sum of the radii. It then finds both crossings of the underlying circles: by the law of
' cosines when the centres share y to two decimals, otherwise by solving the line through both
' crossings against one circle as a quadratic. Each crossing's angle, from Acos and Cuadrantes, is
' checked against the arc limits with ToleranceSmall, and the Boolean says whether anything was
' appended.
Imports BasicEntities
Partial Module mObtenerPuntosInterseccion

    ''' <summary>
    ''' ptos must already be an array, empty as from Dim p(-1) at least, because it grows with ReDim
    ''' Preserve from its upper bound. h is appended before v, each only if it lies on both arcs.
    ''' Returns True when at least one point was appended, and False with ptos unchanged for
    ''' tangent, disjoint or nested circles.
    ''' </summary>
    Public Function ObtenerPuntosInterseccion(ByRef arc1 As Arco, ByRef arc2 As Arco, ByRef ptos() As Punto) As Boolean
        '-------pregunto mirando los centros que radios

        Dim xc1 As Double = arc1.Centro.X
        Dim yc1 As Double = arc1.Centro.Y
        Dim xc2 As Double = arc2.Centro.X
        Dim yc2 As Double = arc2.Centro.Y

        Dim dis2 As Double
        Dim m, n1, n2 As Double
        Dim a, b, c As Double
        Dim n3 As Double
        Dim n As Double
        Dim Cumple1 As Boolean
        Dim Cumple2 As Boolean
        Dim h_x, v_x As Double
        Dim h_y, v_y As Double
        Dim r1, r2, dd As Double
        Dim solutions As Boolean = False

        Dim AngAux1 As Double


        ' Only separation beyond r1 + r2 is rejected here; one circle inside the other passes and
        ' is caught later by the NaN angle or the non-positive discriminant.
        dis2 = Math.Sqrt(((xc2 - xc1) ^ 2) + ((yc2 - yc1) ^ 2))

        If dis2 > arc2.Radio + arc1.Radio Then
            Return False
        End If

        ' The radical-line slope below divides by yc2 - yc1, so centres whose y agree to two
        ' decimals come here instead. Example: centres (0,0) with r1=5 and (6,0) with r2=5, dd=6.
        If Math.Round(yc1, 2) = Math.Round(yc2, 2) Then

            r1 = arc1.Radio
            r2 = arc2.Radio
            dd = dis2
            ' Law of cosines in the triangle centre2, centre1, crossing gives the angle at
            ' centre2; in the example cos = (25+36-25)/(2*5*6) = 0.6, so A = 0.9273.
            AngAux1 = Math.Acos((r2 ^ 2 + dd ^ 2 - r1 ^ 2) / (2 * r2 * dd))
            ' A circle inside the other or concentric gives no angle, and circles that touch give 0
            ' or pi: no crossing, as the discriminant test of the other branch finds.
            If Double.IsNaN(AngAux1) OrElse IsEqual(Math.Sin(AngAux1), 0) Then
                Return False
            End If

            ' When centre1 lies to the left, the centre line points at angle pi from centre2, so A
            ' is mirrored: 2.2143 in the example, giving h = (6-3, 0-4) = (3,-4).
            If xc2 > xc1 Then
                AngAux1 = Math.PI - AngAux1
            End If

            h_x = xc2 + Math.Cos(AngAux1) * arc2.Radio
            h_y = yc2 - Math.Sin(AngAux1) * arc2.Radio

            ' 2*pi - A keeps the cosine and flips the sine, so v is h mirrored across the
            ' horizontal through centre2: (3,4) in the example.
            AngAux1 = (Math.PI * 2) - AngAux1

            v_x = xc2 + Math.Cos(AngAux1) * arc2.Radio
            v_y = yc2 - Math.Sin(AngAux1) * arc2.Radio
        Else
            ' Subtracting the two circle equations gives the line through both crossings, y = m*x + n.
            m = (xc1 - xc2) / (yc2 - yc1)
            n1 = (arc1.Radio ^ 2) - (arc2.Radio ^ 2)
            n2 = (yc2 ^ 2) - (yc1 ^ 2)
            n3 = (xc2 ^ 2) - (xc1 ^ 2)

            ' Substituting y = m*x + n into circle 1 gives a*x^2 + b*x + c = 0. Example: centres
            ' (0,0) and (0,6), both r=5: m=0, n=36/12=3, a=1, b=0, c=9-25=-16.
            n = (n1 + n2 + n3) / ((2 * yc2) - (2 * yc1))
            a = (m ^ 2) + 1
            b = (2 * m * n) - (2 * xc1) - (2 * yc1 * m)
            c = (-n * 2 * yc1) + (n ^ 2) + (xc1 ^ 2) + (yc1 ^ 2) - (arc1.Radio ^ 2)

            ' A discriminant at or below zero within mTolerance returns False with nothing
            ' appended, so tangency counts as no crossing; in the example it is 64.
            If IsLessEqual((b ^ 2) - (4 * a * c), 0, mTolerance) Then
                Return False
            End If

            dd = Math.Sqrt((b ^ 2) - (4 * a * c))


            ' With a > 0, h takes the larger root and v the smaller: dd=8 gives h=(4,3) and
            ' v=(-4,3).
            h_x = (-b + dd) / (2 * a)
            v_x = (-b - dd) / (2 * a)

            h_y = (m * h_x) + n
            v_y = (m * v_x) + n
        End If

        ' Acos alone yields 0..pi; the offsets from centre1 are handed to Cuadrantes with it, and
        ' that result is what gets compared with arc1's limits.
        AngAux1 = Math.Acos((h_x - xc1) / arc1.Radio)
        AngAux1 = Cuadrantes(AngAux1, h_x - xc1, h_y - yc1)

        ' When start is below end, angles inside [AnguloInicio, AnguloFin] widened by
        ' ToleranceSmall are accepted. Otherwise the arc wraps past zero, and only angles strictly
        ' inside the gap from AnguloFin to AnguloInicio are rejected. For example, Inicio 5.5 and
        ' Fin 1.0 reject 3 but accept 6 and 0.5. Equal limits leave no gap, so every angle passes.
        If arc1.AnguloInicio < arc1.AnguloFin Then
            If IsLessEqual(AngAux1, arc1.AnguloFin, ToleranceSmall) AndAlso
                    IsGreaterEqual(AngAux1, arc1.AnguloInicio, ToleranceSmall) Then
                Cumple1 = True
            End If
        ElseIf Not (IsLess(AngAux1, arc1.AnguloInicio, ToleranceSmall) AndAlso IsGreater(AngAux1, arc1.AnguloFin, ToleranceSmall)) Then
            Cumple1 = True
        End If
        ' Here Cumple2 records whether h lies on arc2.
        AngAux1 = Math.Acos((h_x - xc2) / arc2.Radio)
        AngAux1 = Cuadrantes(AngAux1, h_x - xc2, h_y - yc2)

        If arc2.AnguloInicio < arc2.AnguloFin Then
            If IsLessEqual(AngAux1, arc2.AnguloFin, ToleranceSmall) AndAlso
                    IsGreaterEqual(AngAux1, arc2.AnguloInicio, ToleranceSmall) Then
                Cumple2 = True
            End If
        ElseIf Not (IsLess(AngAux1, arc2.AnguloInicio, ToleranceSmall) AndAlso IsGreater(AngAux1, arc2.AnguloFin, ToleranceSmall)) Then
            Cumple2 = True
        End If
        If Cumple1 Then
            If Cumple2 Then
                ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
                ptos(ptos.GetUpperBound(0)) = New Punto
                ptos(ptos.GetUpperBound(0)).X = h_x
                ptos(ptos.GetUpperBound(0)).Y = h_y
                solutions = True
            End If
        End If

        'Para el Angulo menor

        Cumple1 = False

        Cumple2 = False


        ' The tests only ever set the flags True, so both were cleared above before v goes through
        ' the same two checks as h.
        AngAux1 = Math.Acos((v_x - xc1) / arc1.Radio)
        AngAux1 = Cuadrantes(AngAux1, v_x - xc1, v_y - yc1)


        If arc1.AnguloInicio < arc1.AnguloFin Then
            If IsLessEqual(AngAux1, arc1.AnguloFin, ToleranceSmall) AndAlso
                    IsGreaterEqual(AngAux1, arc1.AnguloInicio, ToleranceSmall) Then
                Cumple1 = True
            End If
        ElseIf Not (IsLess(AngAux1, arc1.AnguloInicio, ToleranceSmall) AndAlso IsGreater(AngAux1, arc1.AnguloFin, ToleranceSmall)) Then
            Cumple1 = True
        End If
        AngAux1 = Math.Acos((v_x - xc2) / arc2.Radio)
        AngAux1 = Cuadrantes(AngAux1, v_x - xc2, v_y - yc2)

        If arc2.AnguloInicio < arc2.AnguloFin Then
            If IsLessEqual(AngAux1, arc2.AnguloFin, ToleranceSmall) AndAlso
                    IsGreaterEqual(AngAux1, arc2.AnguloInicio, ToleranceSmall) Then
                Cumple2 = True
            End If
        ElseIf Not (IsLess(AngAux1, arc2.AnguloInicio, ToleranceSmall) AndAlso IsGreater(AngAux1, arc2.AnguloFin, ToleranceSmall)) Then
            Cumple2 = True
        End If
        If Cumple1 Then
            If Cumple2 Then
                ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
                ptos(ptos.GetUpperBound(0)) = New Punto
                ptos(ptos.GetUpperBound(0)).X = v_x
                ptos(ptos.GetUpperBound(0)).Y = v_y
                solutions = True
            End If
        End If

        Cumple1 = False
        Cumple2 = False

        Return solutions
    End Function

    ''' <summary>
    ''' Index 1 is the circle and index 2 the arc. The law-of-cosines branch places the crossings
    ''' around the circle centre, while the quadratic branch solves against the arc's own circle.
    ''' Only arc membership is tested, since every crossing lies on the full circle. The ptos
    ''' precondition and the h-then-v order match the arc pair.
    ''' </summary>
    Public Function ObtenerPuntosInterseccion(ByRef arc As Arco, ByVal cir As Circulo, _
                                              ByRef ptos() As Punto) As Boolean
        '-------pregunto mirando los centros que radios

        Dim xc1 As Double = cir.Centro.X
        Dim yc1 As Double = cir.Centro.Y
        Dim xc2 As Double = arc.Centro.X
        Dim yc2 As Double = arc.Centro.Y

        Dim dis2 As Double
        Dim m, n1, n2 As Double
        Dim a, b, c As Double
        Dim n3 As Double
        Dim n As Double
        Dim Cumple1 As Boolean
        Dim h_x, v_x As Double
        Dim h_y, v_y As Double
        Dim r1, r2, dd As Double
        Dim solutions As Boolean = False

        Dim AngAux1 As Double


        dis2 = Math.Sqrt(((xc1 - xc2) ^ 2) + ((yc1 - yc2) ^ 2))

        If dis2 > cir.Radio + arc.Radio Then
            Return False
        End If

        If Math.Round(yc2, 2) = Math.Round(yc1, 2) Then

            r1 = arc.Radio
            r2 = cir.Radio
            dd = dis2
            ' Angle at the circle centre between the centre line and the crossing; it is mirrored
            ' with pi - A when the circle centre lies right of the arc centre.
            AngAux1 = Math.Acos((r2 ^ 2 + dd ^ 2 - r1 ^ 2) / (2 * r2 * dd))
            ' A circle inside the other or concentric gives no angle, and circles that touch give 0
            ' or pi: no crossing, as the discriminant test of the other branch finds.
            If Double.IsNaN(AngAux1) OrElse IsEqual(Math.Sin(AngAux1), 0) Then
                Return False
            End If

            If xc1 > xc2 Then
                AngAux1 = Math.PI - AngAux1
            End If

            h_x = xc1 + Math.Cos(AngAux1) * cir.Radio
            h_y = yc1 - Math.Sin(AngAux1) * cir.Radio

            AngAux1 = (Math.PI * 2) - AngAux1

            v_x = xc1 + Math.Cos(AngAux1) * cir.Radio
            v_y = yc1 - Math.Sin(AngAux1) * cir.Radio


        Else
            ' Same radical line with the roles swapped, substituted into the arc's circle (centre
            ' xc2, yc2, radius arc.Radio).
            m = (xc2 - xc1) / (yc1 - yc2)
            n1 = (arc.Radio ^ 2) - (cir.Radio ^ 2)
            n2 = (yc1 ^ 2) - (yc2 ^ 2)
            n3 = (xc1 ^ 2) - (xc2 ^ 2)

            n = (n1 + n2 + n3) / ((2 * yc1) - (2 * yc2))
            a = (m ^ 2) + 1
            b = (2 * m * n) - (2 * xc2) - (2 * yc2 * m)
            c = (-n * 2 * yc2) + (n ^ 2) + (xc2 ^ 2) + (yc2 ^ 2) - (arc.Radio ^ 2)

            If IsLessEqual((b ^ 2) - (4 * a * c), 0, mTolerance) Then
                Return False
            End If

            dd = Math.Sqrt((b ^ 2) - (4 * a * c))

            h_x = (-b + dd) / (2 * a)
            v_x = (-b - dd) / (2 * a)

            h_y = (m * h_x) + n
            v_y = (m * v_x) + n
        End If

        AngAux1 = Math.Acos((h_x - xc2) / arc.Radio)
        AngAux1 = Cuadrantes(AngAux1, h_x - xc2, h_y - yc2)

        If arc.AnguloInicio < arc.AnguloFin Then
            If IsLessEqual(AngAux1, arc.AnguloFin, ToleranceSmall) AndAlso
                    IsGreaterEqual(AngAux1, arc.AnguloInicio, ToleranceSmall) Then
                Cumple1 = True
            End If
        ElseIf Not (IsLess(AngAux1, arc.AnguloInicio, ToleranceSmall) AndAlso IsGreater(AngAux1, arc.AnguloFin, ToleranceSmall)) Then
            Cumple1 = True
        End If

        AngAux1 = Math.Acos((h_x - xc1) / cir.Radio)
        AngAux1 = Cuadrantes(AngAux1, h_x - xc1, h_y - yc1)


        ' Cumple1 alone decides, because a crossing of the two circles is on the full circle
        ' already.
        If Cumple1 Then
            ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
            ptos(ptos.GetUpperBound(0)) = New Punto
            ptos(ptos.GetUpperBound(0)).X = h_x
            ptos(ptos.GetUpperBound(0)).Y = h_y
            solutions = True
        End If

        'Para el Angulo menor

        Cumple1 = False


        ' Cumple1 was cleared above because the test only ever sets it True.
        AngAux1 = Math.Acos((v_x - xc2) / arc.Radio)
        AngAux1 = Cuadrantes(AngAux1, v_x - xc2, v_y - yc2)

        If arc.AnguloInicio < arc.AnguloFin Then
            If IsLessEqual(AngAux1, arc.AnguloFin, ToleranceSmall) AndAlso
                    IsGreaterEqual(AngAux1, arc.AnguloInicio, ToleranceSmall) Then
                Cumple1 = True
            End If
        ElseIf Not (IsLess(AngAux1, arc.AnguloInicio, ToleranceSmall) AndAlso IsGreater(AngAux1, arc.AnguloFin, ToleranceSmall)) Then
            Cumple1 = True
        End If


        If Cumple1 Then
            ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
            ptos(ptos.GetUpperBound(0)) = New Punto
            ptos(ptos.GetUpperBound(0)).X = v_x
            ptos(ptos.GetUpperBound(0)).Y = v_y
            solutions = True
        End If

        Cumple1 = False

        Return solutions
    End Function

End Module
