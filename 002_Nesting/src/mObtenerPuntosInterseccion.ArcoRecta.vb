Imports BasicEntities
Partial Module mObtenerPuntosInterseccion
    'Calcula la intersección entre un arco y una recta, para ello se sigue la siguiente formulación:
    'En primer lugar se calcula la ecuación de la recta y la del circulo que forman el arco para obtener
    'un sistema de dos ecuaciones con dos incógnitas. Una vez que se han obtenido los puntos se comprueba
    'que los puntos obtenidos pertenezcan a la recta y al arco
    Public Function ObtenerPuntosInterseccion(ByRef arc As Arco, ByRef rec As Recta, _
                                              ByRef ptos() As Punto) As Boolean
        ' Gives the same points as the Recta-Arco overload with the arguments swapped. The x1 root
        ' is appended before the x2 root.
        Dim a As Double
        Dim b As Double
        Dim d, e, f As Double

        Dim x1A, y1A, x1B, y1B As Double

        x1A = rec.A.X
        y1A = rec.A.Y
        x1B = rec.B.X
        y1B = rec.B.Y
        'circulo
        Dim xc As Double
        Dim yc As Double

        xc = arc.Centro.X
        yc = arc.Centro.Y

        ' A vertical segment gives an infinite slope, which the IsInfinity branch below handles.
        a = (y1B - y1A) / (x1B - x1A)       'pendiente de la recta

        b = y1A - a * x1A

        Dim solutions As Boolean = False

        Dim x1, x2, y1, y2, dis As Double
        'ahora utilizar para el circulo la formula de la interseccion recta circulo

        If Double.IsInfinity(a) Then
            'recta paralela al eje y
            x1 = x1A
            x2 = x1A

            dis = arc.Radio ^ 2 - ((x1 - xc) ^ 2)
            ' The tangent test here uses mTolerance, where the Recta-Arco overload uses
            ' mTolerance3 for the same case.
            If IsLessEqual(dis, 0, mTolerance) Then
                Return False
            End If
            y1 = Math.Sqrt(dis) + yc
            y2 = -Math.Sqrt(dis) + yc
        Else
            ' Quadratic d*x^2 + e*x + f = 0 from putting y = a*x + b into the circle. For the line
            ' y = x and a circle at the origin with r = √2: d = 2, e = 0, f = -2, discriminant 16,
            ' so x = ±1 and y = ±1.
            d = a * a + 1
            e = 2 * a * b - 2 * xc - 2 * yc * a
            f = (-b * 2 * yc + b * b + xc * xc + yc * yc - arc.Radio * arc.Radio)

            Dim disc As Double
            ' Rounded only for the sign tests. Tangency, where the value is near zero, is not
            ' reported as a crossing.
            disc = Math.Round(e * e - 4 * d * f, 8)

            If IsLess(disc, 0, mTolerance) Then
                Return False
            End If

            If IsEqual(disc, 0, mTolerance) Then
                Return False
            End If

            ' The root uses the unrounded discriminant.
            dis = Math.Sqrt(e ^ 2 - 4 * d * f)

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
            If IsLessEqual3(y1, y1A) AndAlso IsGreaterEqual3(y1, y1B) OrElse
                 IsLessEqual3(y1, y1B) AndAlso IsGreaterEqual3(y1, y1A) Then

                'Comprobamos que el punto calculado esta dentro del arco
                angulo = Math.Acos((x1 - xc) / arc.Radio)
                angulo = Cuadrantes(angulo, x1 - xc, y1 - yc)

                ' A non-wrapping arc needs the angle inside [AnguloInicio, AnguloFin]. A wrapping
                ' arc rejects only angles strictly between AnguloFin and AnguloInicio.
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
        ' The second root is checked and appended independently of the first.
        If IsLessEqual3(x2, x1A) AndAlso IsGreaterEqual3(x2, x1B) OrElse
          IsLessEqual3(x2, x1B) AndAlso IsGreaterEqual3(x2, x1A) Then
            If IsLessEqual3(y2, y1A) AndAlso IsGreaterEqual3(y2, y1B) OrElse
                 IsLessEqual3(y2, y1B) AndAlso IsGreaterEqual3(y2, y1A) Then

                'Comprobamos que el punto calculado esta dentro del arco
                angulo = Math.Acos((x2 - xc) / arc.Radio)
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

        Return solutions
    End Function
End Module
