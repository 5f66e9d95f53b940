' Intersects a full circle with an arc and appends to ptos each crossing of their circles that
' lies on the arc. Centres farther apart than the sum of radii, nested circles and tangency return
' False. Otherwise both crossings come from the law of cosines about the arc centre when the
' centres share y to two decimals, or from the quadratic on the radical line. Each is kept only if
' its angle about the arc centre falls in the arc's range.
Imports BasicEntities
Partial Module mObtenerPuntosInterseccion
    ''' <summary>
    ''' ptos must be an existing array, even an empty one, since it grows with ReDim Preserve from
    ''' its upper bound; h is appended before v, and True means at least one was.
    ''' </summary>
    Public Function ObtenerPuntosInterseccion(ByRef cir As Circulo, ByRef arc As Arco, _
                                               ByRef ptos() As Punto) As Boolean
        '-------pregunto mirando los centros que radios

        Dim xc1 As Double = cir.Centro.X
        Dim yc1 As Double = cir.Centro.Y
        Dim xc2 As Double
        Dim yc2 As Double
        xc2 = arc.Centro.X
        yc2 = arc.Centro.Y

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


        dis2 = Math.Sqrt(((xc2 - xc1) ^ 2) + ((yc2 - yc1) ^ 2))

        If dis2 > arc.Radio + cir.Radio Then
            Return False
        End If

        If Math.Round(yc1, 2) = Math.Round(yc2, 2) Then

            r1 = cir.Radio
            r2 = arc.Radio
            dd = dis2
            ' Law of cosines at the arc centre with sides arc.Radio, dd and cir.Radio; NaN means
            ' nested or concentric circles. E.g. circle (0,0) r 5 and arc centre (6,0) r 5: cos =
            ' 0.6, A becomes 2.2143 after mirroring, h = (3,-4), v = (3,4).
            AngAux1 = Math.Acos((r2 ^ 2 + dd ^ 2 - r1 ^ 2) / (2 * r2 * dd))
            ' A circle inside the other or concentric gives no angle, and circles that touch give 0
            ' or pi: no crossing, as the discriminant test of the other branch finds.
            If Double.IsNaN(AngAux1) OrElse IsEqual(Math.Sin(AngAux1), 0) Then
                Return False
            End If

            If xc2 > xc1 Then
                AngAux1 = Math.PI - AngAux1
            End If

            h_x = xc2 + Math.Cos(AngAux1) * arc.Radio
            h_y = yc2 - Math.Sin(AngAux1) * arc.Radio

            AngAux1 = (Math.PI * 2) - AngAux1

            v_x = xc2 + Math.Cos(AngAux1) * arc.Radio
            v_y = yc2 - Math.Sin(AngAux1) * arc.Radio


        Else
            ' The line through both crossings is y = m*x + n. Putting it into the circle's
            ' equation gives a*x^2 + b*x + c = 0.
            m = (xc1 - xc2) / (yc2 - yc1)
            n1 = (cir.Radio ^ 2) - (arc.Radio ^ 2)
            n2 = (yc2 ^ 2) - (yc1 ^ 2)
            n3 = (xc2 ^ 2) - (xc1 ^ 2)

            n = (n1 + n2 + n3) / ((2 * yc2) - (2 * yc1))
            a = (m ^ 2) + 1
            b = (2 * m * n) - (2 * xc1) - (2 * yc1 * m)
            c = (-n * 2 * yc1) + (n ^ 2) + (xc1 ^ 2) + (yc1 ^ 2) - (cir.Radio ^ 2)

            ' A zero or negative discriminant within mTolerance covers tangency and nested circles
            ' alike.
            If IsLessEqual((b ^ 2) - (4 * a * c), 0, mTolerance) Then
                Return False
            End If

            dd = Math.Sqrt((b ^ 2) - (4 * a * c))

            h_x = (-b + dd) / (2 * a)
            v_x = (-b - dd) / (2 * a)

            h_y = (m * h_x) + n
            v_y = (m * v_x) + n
        End If


        'Comprueba que el punto se encuentra dentro del arco ,sino no se mete en el vector de puntos
        'para el angulo mayor
        AngAux1 = Math.Acos((h_x - xc2) / arc.Radio)
        AngAux1 = Cuadrantes(AngAux1, h_x - xc2, h_y - yc2)

        ' The ordinary range uses the ToleranceSmall helpers. The wrapped case instead compares
        ' angles rounded to 8 decimals with plain < and >, rejecting only angles strictly between
        ' AnguloFin and AnguloInicio after rounding; equal limits leave no gap and accept every
        ' angle.
        If arc.AnguloInicio < arc.AnguloFin Then
            If IsLessEqual(AngAux1, arc.AnguloFin, ToleranceSmall) AndAlso
                    IsGreaterEqual(AngAux1, arc.AnguloInicio, ToleranceSmall) Then
                Cumple1 = True
            End If
        ElseIf Not (Math.Round(AngAux1, 8) < Math.Round(arc.AnguloInicio, 8) AndAlso
                    (Math.Round(AngAux1, 8) > Math.Round(arc.AnguloFin, 8))) Then
            Cumple1 = True
        End If

        ' Only arc membership matters, since both crossings lie on the full circle.
        If Cumple1 Then
            ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
            ptos(ptos.GetUpperBound(0)) = New Punto
            ptos(ptos.GetUpperBound(0)).X = h_x
            ptos(ptos.GetUpperBound(0)).Y = h_y
            solutions = True
        End If

        'Para el Angulo menor
        Cumple1 = False

        ' Cumple1 is cleared first because the tests only ever set it True; v goes through the
        ' same check as h.
        AngAux1 = Math.Acos((v_x - xc2) / arc.Radio)
        AngAux1 = Cuadrantes(AngAux1, v_x - xc2, v_y - yc2)

        If arc.AnguloInicio < arc.AnguloFin Then
            If IsLessEqual(AngAux1, arc.AnguloFin, ToleranceSmall) AndAlso
                    IsGreaterEqual(AngAux1, arc.AnguloInicio, ToleranceSmall) Then
                Cumple1 = True
            End If
        ElseIf Not (Math.Round(AngAux1, 8) < Math.Round(arc.AnguloInicio, 8) AndAlso
                    (Math.Round(AngAux1, 8) > Math.Round(arc.AnguloFin, 8))) Then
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
