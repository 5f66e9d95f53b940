Imports BasicEntities
Partial Module mObtenerPuntosInterseccion

    'Para calcular la intersección de rectas y arcos usamos la ecuación de las rectas   y-y0=m(x-x0)
    'y para arcos y circulos la ecuación del circulo (x-Xc)^2+(y-Yc)^2=r^2

    Public Function ObtenerPuntosInterseccion(ByRef rec1 As Recta, ByVal rec2 As Recta, ByRef Ptos() As Punto) As Boolean
        'Funcion para calcular los puntos de intersección entre dos rectas

        Dim m1, m2, n1, n2 As Double
        Dim sc, tc As Double

        Dim X1A As Double = rec1.A.X
        Dim Y1A As Double = rec1.A.Y
        Dim X1B As Double = rec1.B.X
        Dim Y1B As Double = rec1.B.Y
        Dim X2A As Double = rec2.A.X
        Dim Y2A As Double = rec2.A.Y
        Dim X2B As Double = rec2.B.X
        Dim Y2B As Double = rec2.B.Y

        'pendiente y valor de la recta 1
        m1 = (Y1B - Y1A) / (X1B - X1A)
        ' For a vertical segment the slope divides by zero and is infinite, so n1 is not
        ' meaningful. The IsInfinity checks below handle that case.
        n1 = Y1A - m1 * X1A

        'pendiente y valor de la recta 2
        m2 = (Y2B - Y2A) / (X2B - X2A)
        n2 = Y2A - m2 * X2A

        'hallamos valor de la interseccion
        sc = (n2 - n1) / (m1 - m2)
        ' sc is computed before the vertical and parallel checks. Those branches either overwrite
        ' it or return, so a value from m1 = m2 is never used.
        sc = Math.Round(sc, 8)


        ' For a vertical line x is fixed at that line's X, and y is taken from the equation of the
        ' other line.
        If Double.IsInfinity(m1) AndAlso Double.IsInfinity(m2) Then
            ' Both vertical: rec1's A end, or the nearest end of rec2 when A lies off rec2; the
            ' range tests below decide whether that point is on both.
            sc = X1A
            tc = Math.Clamp(Y1A, Math.Min(Y2A, Y2B), Math.Max(Y2A, Y2B))
        ElseIf Double.IsInfinity(m1) Then 'recta 1 paralela al eje y
            sc = X1A
            tc = m2 * X1A + n2
        ElseIf Double.IsInfinity(m2) Then 'recta 2 paralela al eje y
            sc = X2A
            tc = m1 * X2A + n1
        Else
            ' If the slopes are equal within IsEqual3, coincident lines report a single point of the
            ' shared stretch rather than the stretch: the A end of rec1, or the nearest end of rec2
            ' when A lies off rec2. Segments apart along the line and parallel lines that do not
            ' coincide return False.
            If IsEqual3(m1, m2) Then
                If IsEqual3(n1, n2) Then 'las rectas coinciden
                    sc = Math.Clamp(X1A, Math.Min(X2A, X2B), Math.Max(X2A, X2B))
                Else
                    Return False
                End If
            End If
            tc = m1 * sc + n1
        End If


        'miramos si el punto está dentro del segmento para ambos segmentos
        If (IsLessEqual3(sc, X1A) AndAlso IsGreaterEqual3(sc, X1B)) OrElse (IsLessEqual3(sc, X1B) AndAlso IsGreaterEqual3(sc, X1A)) Then
            If (IsLessEqual3(tc, Y1A) AndAlso IsGreaterEqual3(tc, Y1B)) OrElse (IsLessEqual3(tc, Y1B) AndAlso IsGreaterEqual3(tc, Y1A)) Then
                If (IsLessEqual3(sc, X2A) AndAlso IsGreaterEqual3(sc, X2B)) OrElse (IsLessEqual3(sc, X2B) AndAlso IsGreaterEqual3(sc, X2A)) Then
                    If (IsLessEqual3(tc, Y2A) AndAlso IsGreaterEqual3(tc, Y2B)) OrElse (IsLessEqual3(tc, Y2B) AndAlso IsGreaterEqual3(tc, Y2A)) Then

                        ReDim Ptos(0)
                        Dim ptoaux As Punto
                        ptoaux = New Punto
                        ptoaux.X = Math.Round(sc, 8)
                        ptoaux.Y = Math.Round(tc, 8)
                        Ptos(0) = ptoaux

                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function


End Module
