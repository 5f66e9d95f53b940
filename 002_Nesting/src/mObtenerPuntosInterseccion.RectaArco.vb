' Intersects the segment rec.A–rec.B with an arc. The crossings of the segment's line with the
' arc's circle are found by the quadratic, or at x = rec.A.X for a vertical segment. Each crossing
' is appended to ptos only if it lies within the segment's x and y span and its angle about the
' arc centre, from Acos and Cuadrantes, falls in the arc's range. x1 is tested before x2, and True
' means at least one was appended.
Imports BasicEntities
Partial Module mObtenerPuntosInterseccion
    ''' <summary>
    ''' ptos must already be an array; new points go after existing ones through ReDim Preserve from
    ''' its upper bound.
    ''' </summary>
    Public Function ObtenerPuntosInterseccion(ByRef rec As Recta, ByRef arc As Arco, ByRef ptos() As Punto) As Boolean
        Dim a, b, d, e, f As Double
        Dim x1A As Double = rec.A.X
        Dim y1A As Double = rec.A.Y
        Dim x1B As Double = rec.B.X
        Dim y1B As Double = rec.B.Y
        Dim xc As Double = arc.Centro.X
        Dim yc As Double = arc.Centro.Y
        Dim r As Double = arc.Radio

        ' A vertical segment gives an infinite slope, which selects the branch that solves the
        ' circle for y at x = rec.A.X.
        a = (y1B - y1A) / (x1B - x1A)
        b = y1A - a * x1A

        Dim solutions As Boolean = False

        Dim x1, x2, y1, y2, dis As Double


        If Double.IsInfinity(a) Then
            'recta paralela al eje y
            x1 = x1A
            x2 = x1A

            dis = r ^ 2 - ((x1 - xc) ^ 2)
            ' The vertical branch uses mTolerance3 where the sloped branch uses mTolerance; a
            ' value at or under it, tangency included, returns False.
            If IsLessEqual(dis, 0, mTolerance3) Then
                Return False
            End If
            y1 = Math.Sqrt(dis) + yc
            y2 = -Math.Sqrt(dis) + yc
        Else
            d = a ^ 2 + 1
            e = 2 * a * b - 2 * xc - 2 * yc * a
            f = (-b * 2 * yc + b ^ 2 + xc ^ 2 + yc ^ 2 - r ^ 2)

            Dim disc2 As Double
            ' Rounded to 8 decimals for the tests, so negative or zero within mTolerance returns
            ' False, while the root below is taken from the unrounded expression.
            disc2 = Math.Round(e ^ 2 - 4 * d * f, 8)

            If IsLess(disc2, 0, mTolerance) Then
                Return False
            End If

            If IsEqual(disc2, 0, mTolerance) Then
                Return False
            End If

            dis = Math.Sqrt(e ^ 2 - 4 * d * f)

            ' d = a^2 + 1 is positive, so x1 is the larger root.
            x1 = (-e + dis) / (2 * d)
            x2 = (-e - dis) / (2 * d)
            '1(x1,y1) y 2(x2, y2o)
            y1 = a * x1 + b
            y2 = a * x2 + b
        End If
        Dim angulo As Double

        'sabemos que los puntos de corte estan en el rango del segmento
        If IsLessEqual3(x1, x1A) AndAlso IsGreaterEqual3(x1, x1B) OrElse
            IsLessEqual3(x1, x1B) AndAlso IsGreaterEqual3(x1, x1A) Then
            ' Both coordinates must lie between the endpoint values in either order
            ' (IsLessEqual3/IsGreaterEqual3 tolerance), so a point on the line past either end is
            ' dropped.
            If IsLessEqual3(y1, y1A) AndAlso IsGreaterEqual3(y1, y1B) OrElse
                 IsLessEqual3(y1, y1B) AndAlso IsGreaterEqual3(y1, y1A) Then

                'Comprobamos que el punto calculado esta dentro del arco
                angulo = Math.Acos((x1 - xc) / r)
                angulo = Cuadrantes(angulo, x1 - xc, y1 - yc)
                ' When start is below end, this is the ordinary range. Otherwise the arc wraps,
                ' and only angles strictly in the gap between AnguloFin and AnguloInicio, with
                ' ToleranceSmall, are rejected; equal limits accept any angle. E.g. start 5.5 and
                ' end 1.0: 0.5 and 6 pass, 3 fails.
                If arc.AnguloInicio < arc.AnguloFin Then
                    If IsLessEqual(angulo, arc.AnguloFin, ToleranceSmall) AndAlso
                            IsGreaterEqual(angulo, arc.AnguloInicio, ToleranceSmall) Then
                        ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
                        ptos(ptos.GetUpperBound(0)) = New Punto
                        ptos(ptos.GetUpperBound(0)).X = x1
                        ptos(ptos.GetUpperBound(0)).Y = y1
                        solutions = True
                    End If
                ElseIf Not (IsLess(angulo, arc.AnguloInicio, ToleranceSmall) AndAlso IsGreater(angulo, arc.AnguloFin, ToleranceSmall)) Then
                    ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
                    ptos(ptos.GetUpperBound(0)) = New Punto
                    ptos(ptos.GetUpperBound(0)).X = x1
                    ptos(ptos.GetUpperBound(0)).Y = y1
                    solutions = True
                End If
            End If
        End If
        ' x2 goes through the same span and arc tests, so two points can be appended, x1 first.
        If IsLessEqual3(x2, x1A) AndAlso IsGreaterEqual3(x2, x1B) OrElse
          IsLessEqual3(x2, x1B) AndAlso IsGreaterEqual3(x2, x1A) Then
            If IsLessEqual3(y2, y1A) AndAlso IsGreaterEqual3(y2, y1B) OrElse
                 IsLessEqual3(y2, y1B) AndAlso IsGreaterEqual3(y2, y1A) Then

                'Comprobamos que el punto calculado esta dentro del arco
                angulo = Math.Acos((x2 - xc) / r)
                angulo = Cuadrantes(angulo, x2 - xc, y2 - yc)

                If arc.AnguloInicio < arc.AnguloFin Then
                    If IsLessEqual(angulo, arc.AnguloFin, ToleranceSmall) AndAlso
                            IsGreaterEqual(angulo, arc.AnguloInicio, ToleranceSmall) Then
                        ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
                        ptos(ptos.GetUpperBound(0)) = New Punto
                        ptos(ptos.GetUpperBound(0)).X = x2
                        ptos(ptos.GetUpperBound(0)).Y = y2
                        solutions = True
                    End If
                ElseIf Not (IsLess(angulo, arc.AnguloInicio, ToleranceSmall) AndAlso IsGreater(angulo, arc.AnguloFin, ToleranceSmall)) Then
                    ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
                    ptos(ptos.GetUpperBound(0)) = New Punto
                    ptos(ptos.GetUpperBound(0)).X = x2
                    ptos(ptos.GetUpperBound(0)).Y = y2
                    solutions = True
                End If
            End If
        End If
        ' True if either crossing was appended; earlier entries of ptos remain.
        Return solutions
    End Function


End Module
