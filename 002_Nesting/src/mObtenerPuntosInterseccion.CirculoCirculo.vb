Imports BasicEntities
Partial Module mObtenerPuntosInterseccion

    ''' <summary>
    ''' Every call that passes the distance, angle and discriminant checks appends exactly two
    ''' points, v first and then h, and returns True.
    ''' </summary>
    Public Function ObtenerPuntosInterseccion(ByVal cir1 As Circulo, ByVal cir2 As Circulo, _
                                              ByRef ptos() As Punto) As Boolean
        '-------pregunto mirando los centros que radios

        Dim xc1 As Double = cir1.Centro.X
        Dim yc1 As Double = cir1.Centro.Y
        Dim xc2 As Double = cir2.Centro.X
        Dim yc2 As Double = cir2.Centro.Y

        'en primer lugar comprobamos si los circulos se cortan
        Dim dis2 As Double
        ' Distance between the two centres.
        dis2 = Math.Sqrt((xc2 - xc1) ^ 2 + (yc2 - yc1) ^ 2)
        If dis2 > cir1.Radio + cir2.Radio Then
            'no se cortan los circulos
            Return False
        End If

        Dim m, n1, n2 As Double
        Dim a, b, c As Double
        Dim n3 As Double
        Dim n As Double
        Dim h_x, v_x As Double
        Dim h_y, v_y As Double
        Dim r1, r2, dd As Double
        Dim AngAux1 As Double

        'Si tienen la misma coordenada y, evitamos que la a=0 en la ec. de segundo grado
        If Math.Round(yc1, 2) = Math.Round(yc2, 2) Then
            ' Example: r1 = r2 = 5, centres (0, 0) and (6, 0). cos = 36/60 = 0.6, the angle
            ' becomes π - 0.927, and the points are (3, -4) and (3, 4).
            r1 = cir1.Radio
            r2 = cir2.Radio
            dd = dis2
            'se calcula el angulo del triangulo
            AngAux1 = Math.Acos((r2 ^ 2 + dd ^ 2 - r1 ^ 2) / (2 * r2 * dd))
            ' A circle inside the other or concentric gives no angle, and circles that touch give 0
            ' or pi: no crossing, as the discriminant test of the other branch finds.
            If Double.IsNaN(AngAux1) OrElse IsEqual(Math.Sin(AngAux1), 0) Then
                Return False
            End If
            'si xc2 es mayor que xc1 se obtiene supl del angulo
            If xc2 > xc1 Then
                AngAux1 = Math.PI - AngAux1
            End If
            'calculo de cordenadas de intersecion
            h_x = xc2 + Math.Cos(AngAux1) * cir2.Radio
            h_y = yc2 - Math.Sin(AngAux1) * cir2.Radio
            'se obtiene el angulo suplementario  con respecto a pi*2
            AngAux1 = (Math.PI * 2) - AngAux1
            'mismo calculo
            v_x = xc2 + Math.Cos(AngAux1) * cir2.Radio
            v_y = yc2 - Math.Sin(AngAux1) * cir2.Radio
        Else

            'calculo de m y n formulas vistas en presentacion del curso
            m = (xc1 - xc2) / (yc2 - yc1)
            n1 = (cir1.Radio ^ 2) - (cir2.Radio ^ 2)
            n2 = (yc2 ^ 2) - (yc1 ^ 2)
            n3 = (xc2 ^ 2) - (xc1 ^ 2)
            n = (n1 + n2 + n3) / ((2 * yc2) - (2 * yc1))
            'se calcula tambien a b c que son las constates de la ecuacion de segundo grado a*r^2+b*r+c
            a = (m ^ 2) + 1
            b = (2 * m * n) - (2 * xc1) - (2 * yc1 * m)
            c = (-n * 2 * yc1) + (n ^ 2) + (xc1 ^ 2) + (yc1 ^ 2) - (cir1.Radio ^ 2)

            ' A discriminant at or below zero within mTolerance means tangency or no crossing, so
            ' nothing is appended.
            If IsLessEqual(b ^ 2 - (4 * a * c), 0, mTolerance) Then
                Return False
            End If

            dd = Math.Sqrt((b ^ 2) - (4 * a * c))
            'se calcula las raizes llamadas h_x y v_x
            h_x = (-b + dd) / (2 * a)
            v_x = (-b - dd) / (2 * a)
            'Se calcula la ordenada
            h_y = (m * h_x) + n
            v_y = (m * v_x) + n
        End If
        ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
        ptos(ptos.GetUpperBound(0)) = New Punto
        ptos(ptos.GetUpperBound(0)).X = v_x
        ptos(ptos.GetUpperBound(0)).Y = v_y
        ReDim Preserve ptos(ptos.GetUpperBound(0) + 1)
        ptos(ptos.GetUpperBound(0)) = New Punto
        ptos(ptos.GetUpperBound(0)).X = h_x
        ptos(ptos.GetUpperBound(0)).Y = h_y
        Return True
    End Function
End Module
