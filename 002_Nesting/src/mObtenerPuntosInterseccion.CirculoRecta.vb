' Intersects a circle with the segment from rec.A to rec.B and appends to ptos each crossing that
' lies within the segment's x and y span, x1 before x2. The segment's line y = a*x + b is put into
' the circle's equation to give d*x^2 + e*x + f = 0. A vertical segment instead fixes x at rec.A.X
' and solves the circle for y. Tangency and misses return False.
Imports BasicEntities
Partial Module mObtenerPuntosInterseccion
    Public Function ObtenerPuntosInterseccion(ByRef cir As Circulo, ByRef rec As Recta, ByRef ptos() As Punto) As Boolean
        Dim a As Double
        Dim b As Double
        Dim d, e, f As Double
        Dim solutions As Boolean = False

        Dim x1A, y1A, x1B, y1B As Double

        x1A = rec.A.X
        y1A = rec.A.Y
        x1B = rec.B.X
        y1B = rec.B.Y

        ' A vertical segment divides by zero here, and the infinite slope selects the branch
        ' below.
        a = (y1B - y1A) / (x1B - x1A)
        b = y1A - a * x1A


        Dim x1, x2, y1, y2, dis As Double

        Dim xc As Double = cir.Centro.X
        Dim yc As Double = cir.Centro.Y

        If Double.IsInfinity(a) Then
            'recta paralela al eje y
            x1 = x1A
            x2 = x1A
            'segun formula del circulo
            dis = cir.Radio ^ 2 - ((x1 - xc) ^ 2)


            ' As in the Recta-Circulo overload, a tangent vertical segment, where dis is near
            ' zero, returns False.
            If IsLessEqual(dis, 0, mTolerance) Then
                Return False
            End If

            y1 = Math.Sqrt(dis) + yc
            y2 = -Math.Sqrt(dis) + yc
        Else
            d = a ^ 2 + 1
            e = 2 * a * b - 2 * xc - 2 * yc * a
            f = (-b * 2 * yc + b ^ 2 + xc ^ 2 + yc ^ 2 - cir.Radio ^ 2)

            Dim disc As Double
            ' Rounded to 8 decimals before the sign tests; zero within mTolerance is tangency and
            ' returns False. E.g. segment on y=0 and circle (0,0) r 5: d=1, e=0, f=-25, disc=100,
            ' x1=5, x2=-5.
            disc = Math.Round(e ^ 2 - 4 * d * f, 8)

            If IsLess(disc, 0) Then
                Return False
            End If

            If IsEqual(disc, 0, mTolerance) Then
                Return False
            End If

            dis = Math.Sqrt(e ^ 2 - 4 * d * f)

            x1 = (-e + dis) / (2 * d)
            x2 = (-e - dis) / (2 * d)
            '1(x1,y1) y 2(x2, y2o)
            y1 = a * x1 + b
            y2 = a * x2 + b
        End If

        'sabemos que los puntos de corte estan en el rango del segmento
        If IsLessEqual3(x1, x1A) AndAlso IsGreaterEqual3(x1, x1B) OrElse
            IsLessEqual3(x1, x1B) AndAlso IsGreaterEqual3(x1, x1A) Then
            ' With the x test above, a crossing is kept only when x and y both lie between the
            ' endpoint values in either order; for a segment (0,0)-(10,0), x1=5 is kept and x2=-5
            ' is dropped.
            If IsLessEqual3(y1, y1A) AndAlso IsGreaterEqual3(y1, y1B) OrElse
                 IsLessEqual3(y1, y1B) AndAlso IsGreaterEqual3(y1, y1A) Then
                ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
                ptos(ptos.GetUpperBound(0)) = New Punto
                ptos(ptos.GetUpperBound(0)).X = x1
                ptos(ptos.GetUpperBound(0)).Y = y1
                solutions = True
            End If
        End If
        If IsLessEqual3(x2, x1A) AndAlso IsGreaterEqual3(x2, x1B) OrElse
          IsLessEqual3(x2, x1B) AndAlso IsGreaterEqual3(x2, x1A) Then
            If IsLessEqual3(y2, y1A) AndAlso IsGreaterEqual3(y2, y1B) OrElse
                 IsLessEqual3(y2, y1B) AndAlso IsGreaterEqual3(y2, y1A) Then
                ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
                ptos(ptos.GetUpperBound(0)) = New Punto
                ptos(ptos.GetUpperBound(0)).X = x2
                ptos(ptos.GetUpperBound(0)).Y = y2
                solutions = True
            End If
        End If
        ' True if either crossing was kept; earlier entries of ptos remain.
        Return solutions
    End Function

End Module
