Imports BasicEntities

Public Module mTieneInterseccion

    ''' <summary>
    ''' Picks the overload from the runtime types. Checks run in order Recta, Arco, Circulo, so an
    ''' object passing more than one test takes the first. The Arco overloads rewrite the arc's
    ''' AnguloInicio and AnguloFin.
    ''' </summary>
    Public Function TieneInterseccion(ByRef lin1 As Linea, ByRef lin2 As Linea) As Boolean

        If TypeOf lin1 Is Recta Then

            If TypeOf lin2 Is Recta Then
                ' CType only changes the static type so that the matching typed overload is chosen
                ' at compile time.
                Return TieneInterseccion(CType(lin1, Recta), CType(lin2, Recta))
            ElseIf TypeOf lin2 Is Arco Then
                Return TieneInterseccion(CType(lin1, Recta), CType(lin2, Arco))
            ElseIf TypeOf lin2 Is Circulo Then
                Return TieneInterseccion(CType(lin1, Recta), CType(lin2, Circulo))
            End If

        ElseIf TypeOf lin1 Is Arco Then

            If TypeOf lin2 Is Recta Then
                Return TieneInterseccion(CType(lin1, Arco), CType(lin2, Recta))
            ElseIf TypeOf lin2 Is Arco Then
                Return TieneInterseccion(CType(lin1, Arco), CType(lin2, Arco))
            ElseIf TypeOf lin2 Is Circulo Then
                Return TieneInterseccion(CType(lin1, Arco), CType(lin2, Circulo))
            End If

        ElseIf TypeOf lin1 Is Circulo Then

            If TypeOf lin2 Is Recta Then
                Return TieneInterseccion(CType(lin1, Circulo), CType(lin2, Recta))
            ElseIf TypeOf lin2 Is Arco Then
                Return TieneInterseccion(CType(lin1, Circulo), CType(lin2, Arco))
            ElseIf TypeOf lin2 Is Circulo Then
                Return TieneInterseccion(CType(lin1, Circulo), CType(lin2, Circulo))
            End If

        End If

        ' Reached for any other pair of types, and when either argument is Nothing, since TypeOf
        ' on Nothing is False.
        Return False

    End Function

    Public Function TieneInterseccion(ByRef rec1 As Recta, ByVal rec2 As Recta) As Boolean
        Dim RecA1, RecB1, RecA2, RecB2 As Double
        Dim yRecta1, xRecta1, xRecta2, yRecta2 As Double

        'para poner las dos rectas en función de y = bx + a
        xRecta1 = rec1.A.X
        yRecta1 = rec1.A.Y
        xRecta2 = rec1.B.X
        yRecta2 = rec1.B.Y

        If IsEqual(xRecta2, xRecta1) Then
            RecA1 = Double.PositiveInfinity
        Else
            RecA1 = (yRecta2 - yRecta1) / (xRecta2 - xRecta1)
        End If

        ' For a vertical rec1 RecB1 is infinite, or NaN when its x is 0; its value only matters
        ' when neither segment is vertical, since the vertical branches below rebuild the point
        ' from an endpoint.
        RecB1 = yRecta1 - RecA1 * xRecta1

        ' From here xRecta1 to yRecta2 hold rec2's endpoints; rec1 is read through rec1.A and
        ' rec1.B.
        xRecta1 = rec2.A.X
        yRecta1 = rec2.A.Y
        xRecta2 = rec2.B.X
        yRecta2 = rec2.B.Y

        If IsEqual(xRecta2, xRecta1) Then
            RecA2 = Double.PositiveInfinity
        Else
            RecA2 = (yRecta2 - yRecta1) / (xRecta2 - xRecta1)
        End If
        ' Two horizontal segments are settled before RecB2 is needed: they must share y, and then
        ' True means some endpoint of rec1 lies within rec2's x range, or rec2's A end within
        ' rec1's.
        Dim xInter, yInter As Double

        'Evaluo las dos posibilidades en que no se corten en un punto
        'Si ambas son horizontales verifico si son colineales y si están en el mismo segmento
        If IsEqual3(RecA2, 0.0#) And IsEqual3(RecA1, 0.0#) Then
            'si ambas son horizontales ...
            If Not IsEqual3(rec1.B.Y, yRecta2) Then
                'no son colineales
                Return False
            ElseIf _
                (IsGreaterEqual3(xRecta1, rec1.A.X) And IsLessEqual3(xRecta2, rec1.A.X)) Or
                (IsGreaterEqual3(xRecta2, rec1.A.X) And IsLessEqual3(xRecta1, rec1.A.X)) Or
                (IsGreaterEqual3(xRecta1, rec1.B.X) And IsLessEqual3(xRecta2, rec1.B.X)) Or
                (IsGreaterEqual3(xRecta2, rec1.B.X) And IsLessEqual3(xRecta1, rec1.B.X)) Or
                (IsGreaterEqual3(xRecta1, rec1.A.X) And IsLessEqual3(xRecta1, rec1.B.X)) Or
                (IsGreaterEqual3(xRecta1, rec1.B.X) And IsLessEqual3(xRecta1, rec1.A.X)) Then
                'algún extremo de rec1 está dentro del segmento rec2, o rec2 dentro de rec1
                '2b
                Return True
            Else
                Return False
            End If

        End If
        'Si llegó hasta aca significa que pasó a las demas comparaciones
        'Calculamos la ordenada de rec2
        RecB2 = yRecta1 - RecA2 * xRecta1
        'calculamos la intersección
        xInter = (RecB2 - RecB1) / (RecA1 - RecA2)
        ' Rounding to 8 decimals keeps floating error from pushing a point at a segment end just
        ' outside the range tests; the vertical branches below replace xInter.
        xInter = Math.Round(xInter, 8)

        ' rec1 vertical: x is rec1's, and y comes from rec2's point-slope form so the infinite
        ' RecB1 is not used. Example: rec1 at x = 2, rec2 through (0, 0) with slope 1: point (2,
        ' 2).
        If Double.IsInfinity(RecA1) AndAlso Double.IsInfinity(RecA2) Then
            ' Both vertical: rec1's A end, or the nearest end of rec2 when A lies off rec2; the
            ' range tests below decide whether that point is on both.
            xInter = rec1.A.X
            yInter = Math.Clamp(rec1.A.Y, Math.Min(yRecta1, yRecta2), Math.Max(yRecta1, yRecta2))
        ElseIf Double.IsInfinity(RecA1) Then
            xInter = rec1.A.X
            yInter = RecA2 * (rec1.A.X - xRecta1) + yRecta1
            '3
        ElseIf Double.IsInfinity(RecA2) Then
            xInter = xRecta1
            yInter = RecA1 * (xRecta1 - rec1.A.X) + rec1.A.Y
            '4
        Else
            ' Equal slopes mean parallel lines. Equal intercepts continue to the range tests as
            ' collinear, with rec1's A end or the nearest end of rec2; different intercepts cannot
            ' meet.
            If IsEqual3(RecA1, RecA2) Then
                '2
                If IsEqual3(RecB1, RecB2) Then
                    '2a
                    xInter = Math.Clamp(rec1.A.X, Math.Min(xRecta1, xRecta2), Math.Max(xRecta1, xRecta2))
                    yInter = RecA1 * xInter + RecB1
                    ' continua
                Else
                    '2c
                    Return False
                End If
                '1
            Else
                yInter = RecA1 * xInter + RecB1
                '1
            End If
        End If

        ' The point must fall inside the bounding box of both segments; each test is written for
        ' both endpoint orders so segment direction does not matter. For a point already on both
        ' lines, being in both boxes means lying on both segments.
        If (IsLessEqual3(xInter, rec1.A.X) AndAlso IsGreaterEqual3(xInter, rec1.B.X)) OrElse
            (IsLessEqual3(xInter, rec1.B.X) AndAlso IsGreaterEqual3(xInter, rec1.A.X)) Then
            If (IsLessEqual3(yInter, rec1.A.Y) AndAlso IsGreaterEqual3(yInter, rec1.B.Y)) OrElse
                (IsLessEqual3(yInter, rec1.B.Y) AndAlso IsGreaterEqual3(yInter, rec1.A.Y)) Then
                If (IsLessEqual3(xInter, xRecta1) AndAlso IsGreaterEqual3(xInter, xRecta2)) OrElse
                    (IsLessEqual3(xInter, xRecta2) AndAlso IsGreaterEqual3(xInter, xRecta1)) Then
                    If (IsLessEqual3(yInter, yRecta1) AndAlso IsGreaterEqual3(yInter, yRecta2)) OrElse
                        (IsLessEqual3(yInter, yRecta2) AndAlso IsGreaterEqual3(yInter, yRecta1)) Then
                        '5
                        Return True
                    End If
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Intersects the segment's supporting line with the arc's full circle, keeps the points within
    ''' the segment's box, then accepts the first one whose angle lies in the arc's range.
    ''' </summary>
    Public Function TieneInterseccion(ByRef rec As Recta, ByRef arc As Arco) As Boolean
        Dim RecA, RecB As Double
        Dim xRecta1, yRecta1, xRecta2, yRecta2 As Double
        Dim xCirc, yCirc, Radio As Double

        'para poner la recta en función de y=bx+a
        xRecta1 = rec.A.X
        yRecta1 = rec.A.Y
        xRecta2 = rec.B.X
        yRecta2 = rec.B.Y

        'para poner el circulo en función de (x-xcirc)^2 + (y-ycirc)^2 = radio^2
        xCirc = arc.Centro.X
        yCirc = arc.Centro.Y
        Radio = arc.Radio

        If IsEqual(xRecta2, xRecta1) Then
            RecA = Double.PositiveInfinity
        Else
            RecA = (yRecta2 - yRecta1) / (xRecta2 - xRecta1)
        End If

        RecB = yRecta1 - RecA * xRecta1

        Dim Root As Double
        Dim x1Inter, x2Inter As Double
        Dim y1Inter, y2Inter As Double

        ' A vertical segment fixes x; y = yCirc ± √(Radio² − (x − xCirc)²). Example: radius 5 at
        ' the origin and x = 3: Root = 16, y = ±4.
        If Double.IsInfinity(RecA) Then

            x1Inter = xRecta1
            x2Inter = xRecta1
            Root = Math.Pow(Radio, 2) - Math.Pow((x1Inter - xCirc), 2)

            ' Root within mTolerance of zero is set to 0 so a tangent vertical line is not lost to
            ' a tiny negative value from rounding.
            If IsEqual(Root, 0.0#, mTolerance) Then
                Root = 0
            ElseIf Root < 0 Then
                Return False
            End If

            If Root < 0 Then
                Return False
            End If

            y1Inter = Math.Sqrt(Root) + yCirc
            y2Inter = -Math.Sqrt(Root) + yCirc

        Else
            'Reemplazo en la ecuación de la circunferencia

            Dim A, B, C As Double

            ' Substituting y = RecA·x + RecB into (x − xCirc)² + (y − yCirc)² = Radio² gives A·x²
            ' + B·x + C = 0, with A at least 1. Example: line y = 0 and a circle of radius 5 at
            ' the origin: A = 1, B = 0, C = −25, roots x = ±5.
            A = Math.Pow(RecA, 2) + 1

            B = 2 * RecA * RecB - (2 * xCirc) - (2 * yCirc * RecA)

            C = -RecB * 2 * yCirc + Math.Pow(RecB, 2) + Math.Pow(xCirc, 2) + Math.Pow(yCirc, 2) - Math.Pow(Radio, 2)

            Dim check As Double
            ' The discriminant is rounded to 8 decimals. Values that IsGreaterEqual accepts
            ' against zero with mTolerance go on; of those, ones IsEqual to zero are taken as a
            ' tangent with Root 0, so both roots are the same point.
            check = Math.Round(Math.Pow(B, 2) - 4 * A * C, 8)
            If IsGreaterEqual(check, 0.0#, mTolerance) Then
                If IsEqual(check, 0, mTolerance) Then
                    Root = 0
                Else
                    Root = Math.Sqrt(Math.Pow(B, 2) - 4 * A * C)
                End If
                x1Inter = (-B + Root) / (2 * A)
                x2Inter = (-B - Root) / (2 * A)

                y1Inter = RecA * x1Inter + RecB
                y2Inter = RecA * x2Inter + RecB
            Else
                Return False
            End If

        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''

        If IsGreaterEqual(arc.AnguloInicio, 2 * Math.PI, mTolerance) Then
            ' Each angle is shifted by at most one turn and written back into arc, so the caller
            ' sees the normalized values afterwards. The subtraction runs before the negative
            ' test, so a value just under 2π that IsGreaterEqual accepts and turns slightly
            ' negative is shifted back up.
            arc.AnguloInicio = arc.AnguloInicio - (2 * Math.PI)
        End If

        If IsGreaterEqual(arc.AnguloFin, 2 * Math.PI, mTolerance) Then
            arc.AnguloFin = arc.AnguloFin - (2 * Math.PI)
        End If

        If arc.AnguloInicio < 0 Then
            arc.AnguloInicio = arc.AnguloInicio + (2 * Math.PI)
        End If

        If arc.AnguloFin < 0 Then
            arc.AnguloFin = arc.AnguloFin + (2 * Math.PI)
        End If

        Dim Ang As Double

        If (IsLessEqual3(x1Inter, xRecta1) AndAlso IsGreaterEqual3(x1Inter, xRecta2)) OrElse
            (IsLessEqual3(x1Inter, xRecta2) AndAlso IsGreaterEqual3(x1Inter, xRecta1)) Then
            'cumple si el punto x1int esta dentro los limites de la recta
            If (IsLessEqual3(y1Inter, yRecta1) AndAlso IsGreaterEqual3(y1Inter, yRecta2)) OrElse
                (IsLessEqual3(y1Inter, yRecta2) AndAlso IsGreaterEqual3(y1Inter, yRecta1)) Then
                'y cumple si el punto y 1int esta dentro los limites de la recta
                Ang = Math.Acos((x1Inter - xCirc) / Radio)
                ' Acos only returns 0 to π and cannot tell points above the center from points
                ' below; the signed offsets go to Cuadrantes with it. The division by Radio
                ' assumes a non-zero radius.
                Ang = Cuadrantes(Ang, (x1Inter - xCirc), (y1Inter - yCirc))

                ' Start below end: the point must lie between them, ends included.
                If arc.AnguloInicio < arc.AnguloFin Then

                    If IsLessEqual3(Ang, arc.AnguloFin) AndAlso IsGreaterEqual3(Ang, arc.AnguloInicio) Then
                        Return True
                    End If

                Else

                    ' Otherwise the arc passes through angle 0: the point fails only when strictly
                    ' inside the gap between end and start. Example: start 3π/2, end π/2 rejects π
                    ' and accepts 0. Equal start and end leave no gap, so the whole circle counts.
                    If IsLess3(Ang, arc.AnguloInicio) AndAlso IsGreater3(Ang, arc.AnguloFin) Then
                        'el punto no cumple
                    Else
                        Return True
                    End If

                End If
            End If
        End If

        ' The second root gets the same tests; for a tangent both roots are the same point, so it
        ' repeats the first.
        If (IsLessEqual3(x2Inter, xRecta1) AndAlso IsGreaterEqual3(x2Inter, xRecta2)) OrElse
            (IsLessEqual3(x2Inter, xRecta2) AndAlso IsGreaterEqual3(x2Inter, xRecta1)) Then
            'cumple si el punto x2int esta dentro los limites de la recta
            If (IsLessEqual3(y2Inter, yRecta1) AndAlso IsGreaterEqual3(y2Inter, yRecta2)) OrElse
                (IsLessEqual3(y2Inter, yRecta2) AndAlso IsGreaterEqual3(y2Inter, yRecta1)) Then
                'y cumple si el punto y 2int esta dentro los limites de la recta
                Ang = Math.Acos((x2Inter - xCirc) / Radio)
                Ang = Cuadrantes(Ang, (x2Inter - xCirc), (y2Inter - yCirc))

                If arc.AnguloInicio < arc.AnguloFin Then

                    If IsLessEqual3(Ang, arc.AnguloFin) AndAlso IsGreaterEqual3(Ang, arc.AnguloInicio) Then
                        Return True
                    End If

                Else

                    If IsLess3(Ang, arc.AnguloInicio) AndAlso IsGreater3(Ang, arc.AnguloFin) Then
                        'el punto no cumple
                    Else
                        Return True
                    End If

                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' No angle range here: any root inside the segment's box counts.
    ''' </summary>
    Public Function TieneInterseccion(ByRef rec As Recta, ByRef cir As Circulo) As Boolean
        Dim RecA, RecB As Double
        Dim xRecta1, yRecta1, xRecta2, yRecta2 As Double
        Dim xCirc, yCirc, Radio As Double

        'para poner la recta en función de y=bx+a
        xRecta1 = rec.A.X
        yRecta1 = rec.A.Y
        xRecta2 = rec.B.X
        yRecta2 = rec.B.Y

        'para poner el circulo en función de (x-xcirc)^2 + (y-ycirc)^2 = radio^2
        xCirc = cir.Centro.X
        yCirc = cir.Centro.Y
        Radio = cir.Radio

        If IsEqual3(xRecta2, xRecta1) Then
            RecA = Double.PositiveInfinity
        Else
            RecA = (yRecta2 - yRecta1) / (xRecta2 - xRecta1)
        End If

        RecB = yRecta1 - RecA * xRecta1

        Dim Root As Double
        Dim x1Inter, x2Inter As Double
        Dim y1Inter, y2Inter As Double

        If Double.IsInfinity(RecA) Then

            x1Inter = xRecta1
            x2Inter = xRecta1
            Root = Math.Pow(Radio, 2) - Math.Pow((x1Inter - xCirc), 2)

            ' Only a strictly negative Root rejects; Root 0 (tangent) gives two equal y values.
            If Root < 0 Then
                Return False
            End If

            y1Inter = Math.Sqrt(Root) + yCirc
            y2Inter = -Math.Sqrt(Root) + yCirc

        Else
            'Reemplazo en la ecuación de la circunferencia

            Dim A, B, C As Double

            A = Math.Pow(RecA, 2) + 1

            B = 2 * RecA * RecB - (2 * xCirc) - (2 * yCirc * RecA)

            C = -RecB * 2 * yCirc + Math.Pow(RecB, 2) + Math.Pow(xCirc, 2) + Math.Pow(yCirc, 2) - Math.Pow(Radio, 2)

            ' A discriminant that rounds to exactly zero (tangent) gives the one touching point,
            ' which the segment range tests below must accept.
            If Math.Round(Math.Pow(B, 2) - 4 * A * C, 8) < 0.0# Then
                Return False
            ElseIf Math.Round(Math.Pow(B, 2) - 4 * A * C, 8) = 0.0# Then
                x1Inter = -B / (2 * A)
                x2Inter = x1Inter
                y1Inter = RecA * x1Inter + RecB
                y2Inter = y1Inter
            Else
                Root = Math.Sqrt(Math.Pow(B, 2) - 4 * A * C)
                x1Inter = (-B + Root) / (2 * A)
                x2Inter = (-B - Root) / (2 * A)

                y1Inter = RecA * x1Inter + RecB
                y2Inter = RecA * x2Inter + RecB
            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''

        If (IsLessEqual3(x1Inter, xRecta1) AndAlso IsGreaterEqual3(x1Inter, xRecta2)) OrElse
            (IsLessEqual3(x1Inter, xRecta2) AndAlso IsGreaterEqual3(x1Inter, xRecta1)) Then
            'cumple si el punto x1int esta dentro los limites de la recta
            If (IsLessEqual3(y1Inter, yRecta1) AndAlso IsGreaterEqual3(y1Inter, yRecta2)) OrElse
                (IsLessEqual3(y1Inter, yRecta2) AndAlso IsGreaterEqual3(y1Inter, yRecta1)) Then
                'y cumple si el punto y 1int esta dentro los limites de la recta
                Return True
            End If
        End If
        If (IsLessEqual3(x2Inter, xRecta1) AndAlso IsGreaterEqual3(x2Inter, xRecta2)) OrElse
            (IsLessEqual3(x2Inter, xRecta2) AndAlso IsGreaterEqual3(x2Inter, xRecta1)) Then
            'cumple si el punto x2int esta dentro los limites de la recta
            If (IsLessEqual3(y2Inter, yRecta1) AndAlso IsGreaterEqual3(y2Inter, yRecta2)) OrElse
                (IsLessEqual3(y2Inter, yRecta2) AndAlso IsGreaterEqual3(y2Inter, yRecta1)) Then
                'y cumple si el punto y 2int esta dentro los limites de la recta
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Same steps as the Recta-Arco overload with arguments swapped, including writing the
    ''' normalized angles back into arc.
    ''' </summary>
    Public Function TieneInterseccion(ByRef arc As Arco, ByRef rec As Recta) As Boolean
        Dim RecA, RecB As Double
        Dim xCentro, yCentro As Double
        Dim xp1, yp1, xp2, yp2 As Double

        'Definimos la recta en función de y=ax+b
        xp1 = rec.A.X
        yp1 = rec.A.Y
        xp2 = rec.B.X
        yp2 = rec.B.Y

        'Definimos el circulo en funcion de (x-xcirc)^2+(y-ycirc)^2=radio^2
        xCentro = arc.Centro.X
        yCentro = arc.Centro.Y

        If IsEqual(xp2, xp1) Then
            RecA = Double.PositiveInfinity
        Else
            RecA = (yp2 - yp1) / (xp2 - xp1)
        End If

        RecB = yp1 - RecA * xp1

        Dim Root As Double
        Dim xInter1, xInter2 As Double
        Dim yInter1, yInter2 As Double

        If Double.IsInfinity(RecA) Then
            xInter1 = xp1
            xInter2 = xp1
            Root = Math.Pow(arc.Radio, 2) - Math.Pow((xInter1 - xCentro), 2)

            If IsEqual(Root, 0.0#, mTolerance) Then
                Root = 0

            ElseIf Root < 0 Then
                Return False
            End If

            yInter1 = Math.Sqrt(Root) + yCentro
            yInter2 = -Math.Sqrt(Root) + yCentro
        Else

            'Reemplazo en la ecuación de la circunferencia
            Dim A, B, C As Double
            A = Math.Pow(RecA, 2) + 1

            B = 2 * RecA * RecB - (2 * xCentro) - (2 * yCentro * RecA)

            C = -RecB * 2 * yCentro + Math.Pow(RecB, 2) + Math.Pow(xCentro, 2) + Math.Pow(yCentro, 2) - Math.Pow(arc.Radio, 2)
            Dim check As Double
            check = Math.Round(Math.Pow(B, 2) - 4 * A * C, 8)

            If IsGreaterEqual(check, 0.0#, mTolerance) Then
                If IsEqual(check, 0, mTolerance) Then
                    Root = 0
                Else
                    Root = Math.Sqrt(Math.Pow(B, 2) - 4 * A * C)
                End If

                xInter1 = (-B + Root) / (2 * A)
                xInter2 = (-B - Root) / (2 * A)

                yInter1 = RecA * xInter1 + RecB
                yInter2 = RecA * xInter2 + RecB
            Else
                Return False
            End If
        End If


        If IsGreaterEqual(arc.AnguloInicio, 2 * Math.PI, mTolerance) = True Then
            arc.AnguloInicio = arc.AnguloInicio - (2 * Math.PI)
        End If

        If IsGreaterEqual(arc.AnguloFin, 2 * Math.PI, mTolerance) = True Then
            arc.AnguloFin = arc.AnguloFin - (2 * Math.PI)
        End If

        If arc.AnguloInicio < 0 Then
            arc.AnguloInicio = arc.AnguloInicio + (2 * Math.PI)
        End If

        If arc.AnguloFin < 0 Then
            arc.AnguloFin = arc.AnguloFin + (2 * Math.PI)
        End If

        Dim Ang As Double

        If (IsLessEqual3(xInter1, xp1) AndAlso IsGreaterEqual3(xInter1, xp2)) OrElse
            (IsLessEqual3(xInter1, xp2) AndAlso IsGreaterEqual3(xInter1, xp1)) Then
            'cumple si el punto xInter1 esta dentro los limites de la recta

            If (IsLessEqual3(yInter1, yp1) AndAlso IsGreaterEqual3(yInter1, yp2)) OrElse
                (IsLessEqual3(yInter1, yp2) AndAlso IsGreaterEqual3(yInter1, yp1)) Then
                'y cumple si el punto yInter1 esta dentro los limites de la recta


                Ang = Math.Acos((xInter1 - xCentro) / arc.Radio)

                Ang = Cuadrantes(Ang, (xInter1 - xCentro), (yInter1 - yCentro))

                If arc.AnguloInicio < arc.AnguloFin Then

                    If IsLessEqual3(Ang, arc.AnguloFin) = True AndAlso IsGreaterEqual3(Ang, arc.AnguloInicio) = True Then
                        Return True
                    End If

                Else

                    ' The end-angle side compares values rounded to 8 decimals rather than with
                    ' IsGreater3.
                    If IsLess3(Ang, arc.AnguloInicio) = True AndAlso Math.Round(Ang, 8) > Math.Round(arc.AnguloFin, 8) Then
                        'el punto no cumple
                    Else
                        Return True
                    End If

                End If

            End If
        End If
        If (IsLessEqual3(xInter2, xp1) AndAlso IsGreaterEqual3(xInter2, xp2)) OrElse
            (IsLessEqual3(xInter2, xp2) AndAlso IsGreaterEqual3(xInter2, xp1)) Then
            'cumple si el punto xInt2 esta dentro los limites de la recta

            If (IsLessEqual3(yInter2, yp1) AndAlso IsGreaterEqual3(yInter2, yp2)) OrElse
                (IsLessEqual3(yInter2, yp2) AndAlso IsGreaterEqual3(yInter2, yp1)) Then
                'y cumple si el punto y 2int esta dentro los limites de la recta


                Ang = Math.Acos((xInter2 - xCentro) / arc.Radio)
                Ang = Cuadrantes(Ang, (xInter2 - xCentro), (yInter2 - yCentro))

                If arc.AnguloInicio < arc.AnguloFin Then
                    If IsLessEqual3(Ang, arc.AnguloFin) = True AndAlso IsGreaterEqual3(Ang, arc.AnguloInicio) = True Then
                        Return True
                    End If
                Else
                    If IsLess3(Ang, arc.AnguloInicio) = True AndAlso IsGreater3(Ang, arc.AnguloFin) = True Then
                        'el punto no cumple
                    Else
                        Return True
                    End If

                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Both arcs are treated as full circles to find candidate points; a point counts only when it
    ''' lies in both arcs' angle ranges.
    ''' </summary>
    Public Function TieneInterseccion(ByRef arc1 As Arco, ByRef arc2 As Arco) As Boolean
        Dim xCentro1, yCentro1 As Double
        Dim xCentro2, yCentro2 As Double
        Dim d As Double

        xCentro1 = arc1.Centro.X
        yCentro1 = arc1.Centro.Y
        xCentro2 = arc2.Centro.X
        yCentro2 = arc2.Centro.Y

        d = Math.Sqrt(Math.Pow(xCentro2 - xCentro1, 2) + Math.Pow(yCentro2 - yCentro1, 2))

        ' Centers farther apart than the sum of the radii cannot meet.
        If d > (arc2.Radio + arc1.Radio) Then
            Return False
        End If

        'Sino
        'Cuento con d, r1 , r2
        'planteo las 2 ecuaciones y las solucionamos para que me den dos puntos intersecciones

        Dim DD, RecA, RecB As Double
        Dim xInter1, yInter1 As Double
        Dim xInter2, yInter2 As Double

        ' Same-row centers use the law of cosines at arc2's center: cos α = (r2² + d² − r1²) /
        ' (2·r2·d). When arc2 lies to the right, α becomes π − α so it opens toward arc1. Example:
        ' centers (0,0) and (6,0), both radii 5: cos α = 36/60 = 0.6, α ≈ 0.927, turned to ≈
        ' 2.214, giving the point (3, −4); 2π − α below gives its mirror (3, 4).
        If IsEqual3(yCentro1, yCentro2) Then
            Dim Alfa As Double
            Dim r1, r2 As Double
            r1 = arc1.Radio
            r2 = arc2.Radio
            DD = d

            Alfa = Math.Acos((Math.Pow(r2, 2) + Math.Pow(DD, 2) - Math.Pow(r1, 2)) / (2 * r2 * DD))
            ' A circle inside the other or concentric gives no angle: the circles do not meet.
            If Double.IsNaN(Alfa) Then Return False
            If xCentro2 > xCentro1 Then
                Alfa = Math.PI - Alfa
            End If

            xInter1 = xCentro2 + Math.Cos(Alfa) * arc2.Radio
            yInter1 = yCentro2 - Math.Sin(Alfa) * arc2.Radio

            Alfa = (2 * Math.PI) - Alfa
            xInter2 = xCentro2 + Math.Cos(Alfa) * arc2.Radio
            yInter2 = yCentro2 - Math.Sin(Alfa) * arc2.Radio

        Else

            ' Subtracting the two circle equations leaves the line through both intersection
            ' points, perpendicular to the line between centers: y = RecA·x + RecB. This branch is
            ' only reached when IsEqual3 found the center heights different. Example: centers
            ' (0,0) and (0,6), radii 5: RecA = 0, RecB = 36/12 = 3, so y = 3.
            RecA = (xCentro1 - xCentro2) / (yCentro2 - yCentro1)

            Dim A, B, C As Double
            A = Math.Pow(arc1.Radio, 2) - Math.Pow(arc2.Radio, 2)
            B = Math.Pow(yCentro2, 2) - Math.Pow(yCentro1, 2)
            C = Math.Pow(xCentro2, 2) - Math.Pow(xCentro1, 2)

            RecB = (A + B + C) / (2 * yCentro2 - 2 * yCentro1)

            Dim Root As Double
            Dim A2, B2, C2 As Double
            ' That line is put into arc1's circle, giving the same quadratic as the line-circle
            ' overloads; in the example above, x² − 16 = 0 gives x = ±4, so the points are (4, 3)
            ' and (−4, 3).
            A2 = Math.Pow(RecA, 2) + 1
            B2 = 2 * RecA * RecB - (2 * xCentro1) - (2 * yCentro1 * RecA)
            C2 = -RecB * 2 * yCentro1 + Math.Pow(RecB, 2) + Math.Pow(xCentro1, 2) + Math.Pow(yCentro1, 2) - Math.Pow(arc1.Radio, 2)

            ' No rounding or tolerance here: only a negative discriminant rejects, and zero
            ' (circles that touch) yields two equal points.
            If Math.Pow(B2, 2) - 4 * A2 * C2 < 0.0# Then
                Return False
            End If
            Root = Math.Sqrt(Math.Pow(B2, 2) - 4 * A2 * C2)

            xInter1 = (-B2 + Root) / (2 * A2)
            xInter2 = (-B2 - Root) / (2 * A2)


            yInter1 = RecA * xInter1 + RecB
            yInter2 = RecA * xInter2 + RecB

        End If

        '''''''''''''''''''' Comprobar los puntos ''''''''''''''''
        If IsGreaterEqual(arc1.AnguloInicio, 2 * Math.PI, mTolerance) = True Then
            arc1.AnguloInicio = arc1.AnguloInicio - (2 * Math.PI)
        End If

        If IsGreaterEqual(arc1.AnguloFin, 2 * Math.PI, mTolerance) = True Then
            arc1.AnguloFin = arc1.AnguloFin - (2 * Math.PI)
        End If

        If IsGreaterEqual(arc2.AnguloInicio, 2 * Math.PI, mTolerance) = True Then
            arc2.AnguloInicio = arc2.AnguloInicio - (2 * Math.PI)
        End If

        If IsGreaterEqual(arc2.AnguloFin, 2 * Math.PI, mTolerance) = True Then
            arc2.AnguloFin = arc2.AnguloFin - (2 * Math.PI)
        End If

        If arc1.AnguloInicio < 0 Then
            arc1.AnguloInicio = arc1.AnguloInicio + (2 * Math.PI)
        End If

        If arc1.AnguloFin < 0 Then
            arc1.AnguloFin = arc1.AnguloFin + (2 * Math.PI)
        End If

        If arc2.AnguloInicio < 0 Then
            arc2.AnguloInicio = arc2.AnguloInicio + (2 * Math.PI)
        End If

        If arc2.AnguloFin < 0 Then
            arc2.AnguloFin = arc2.AnguloFin + (2 * Math.PI)
        End If

        Dim Ang As Double
        Dim Cumple1 As Boolean
        Dim Cumple2 As Boolean

        ' The first point is tested against arc1 and arc2, each with its own center; both flags
        ' must be set for it to count.
        Ang = Math.Acos((xInter1 - xCentro1) / arc1.Radio)
        Ang = Cuadrantes(Ang, (xInter1 - xCentro1), (yInter1 - yCentro1))

        If arc1.AnguloInicio < arc1.AnguloFin Then
            'PARA EL ARCO 1 va de Ang1init hasta Ang1fin >> } veo si está dentro
            If IsLessEqual3(Ang, arc1.AnguloFin) AndAlso IsGreaterEqual3(Ang, arc1.AnguloInicio) Then
                Cumple1 = True
            End If
        Else
            'Esta al revez, del Ang1Init y va pasado el 0 hasta Ang1fin          } veo si no está dentro
            If Ang < arc1.AnguloInicio AndAlso Ang > arc1.AnguloFin Then
                'el punto no cumple
            Else
                Cumple1 = True
            End If
        End If

        'ahora para el arco2 exactamente lo mismo
        Ang = Math.Acos((xInter1 - xCentro2) / arc2.Radio)

        Ang = Cuadrantes(Ang, (xInter1 - xCentro2), (yInter1 - yCentro2))
        If arc2.AnguloInicio < arc2.AnguloFin Then
            If IsLessEqual3(Ang, arc2.AnguloFin) AndAlso IsGreaterEqual3(Ang, arc2.AnguloInicio) Then
                Cumple2 = True
            End If
        Else
            'Esta al revez, del Ang1Init y va pasado el 0 hasta Ang1fin          } veo si no está dentro
            If IsLess3(Ang, arc2.AnguloInicio) AndAlso IsGreater3(Ang, arc2.AnguloFin) Then
                'el punto no cumple
            Else
                Cumple2 = True
            End If
        End If

        If Cumple1 = True AndAlso Cumple2 = True Then
            Return True
        End If
        ''' ******************* primer punto de interseccion no sirve voy a utilizar el segundo ******************''''''''''
        Cumple1 = False
        Cumple2 = False
        ' para el arco1
        Ang = Math.Acos((xInter2 - xCentro1) / arc1.Radio)
        Ang = Cuadrantes(Ang, (xInter2 - xCentro1), (yInter2 - yCentro1))

        If arc1.AnguloInicio < arc1.AnguloFin Then
            'PARA EL ARCO 1 va de Ang1init hasta Ang1fin >> } veo si está dentro
            If IsLessEqual3(Ang, arc1.AnguloFin) AndAlso IsGreaterEqual3(Ang, arc1.AnguloInicio) Then
                Cumple1 = True
            End If
        Else
            'Esta al revez, del Ang1Init y va pasado el 0 hasta Ang1fin          } veo si no está dentro
            If IsLess3(Ang, arc1.AnguloInicio) AndAlso IsGreater3(Ang, arc1.AnguloFin) Then
                'el punto no cumple
            Else
                Cumple1 = True
            End If
        End If

        'ahora para el arco2 exactamente lo mismo
        Ang = Math.Acos((xInter2 - xCentro2) / arc2.Radio)
        Ang = Cuadrantes(Ang, (xInter2 - xCentro2), (yInter2 - yCentro2))


        If arc2.AnguloInicio < arc2.AnguloFin Then
            If IsLessEqual3(Ang, arc2.AnguloFin) AndAlso IsGreaterEqual3(Ang, arc2.AnguloInicio) Then
                Cumple2 = True
            End If
        Else
            'Esta al revez, del Ang1Init y va pasado el 0 hasta Ang1fin          } veo si no está dentro
            If IsLess3(Ang, arc2.AnguloInicio) AndAlso IsGreater3(Ang, arc2.AnguloFin) Then
                'el punto no cumple
            Else
                Cumple2 = True
            End If
        End If

        If Cumple1 = True AndAlso Cumple2 = True Then
            Return True
        Else

            Cumple1 = False
            Cumple2 = False

            Return False

        End If

    End Function

    ''' <summary>
    ''' The circle has no angle range, so only the arc's range decides; the first point is tried,
    ''' then the second.
    ''' </summary>
    Public Function TieneInterseccion(ByRef arc As Arco, cir As Circulo) As Boolean
        Dim xCentro1, yCentro1 As Double
        Dim xCentro2, yCentro2 As Double
        Dim d As Double

        xCentro2 = cir.Centro.X
        yCentro2 = cir.Centro.Y
        xCentro1 = arc.Centro.X
        yCentro1 = arc.Centro.Y

        d = Math.Sqrt(Math.Pow(xCentro2 - xCentro1, 2) + Math.Pow(yCentro2 - yCentro1, 2))

        If d > (cir.Radio + arc.Radio) Then
            Return False
        End If

        'Sino
        'Cuento con d, r1 , r2
        'planteo las 2 ecuaciones y las solucionamos para que me den dos puntos intersecciones

        Dim DD As Double
        Dim RecA As Double
        Dim RecB As Double
        Dim xInter1, yInter1 As Double
        Dim xInter2, yInter2 As Double

        ' Same row here means equal after rounding both y to 2 decimals, e.g. 1.004 and 0.996 both
        ' give 1.00.
        If Math.Round(yCentro1, 2) = Math.Round(yCentro2, 2) Then

            Dim Alfa As Double
            Dim r1, r2 As Double
            r1 = arc.Radio
            r2 = cir.Radio
            DD = d
            Alfa = Math.Acos((Math.Pow(r2, 2) + Math.Pow(DD, 2) - Math.Pow(r1, 2)) / (2 * r2 * DD))
            ' A circle inside the other or concentric gives no angle: the circles do not meet.
            If Double.IsNaN(Alfa) Then Return False
            If xCentro2 > xCentro1 Then Alfa = Math.PI - Alfa
            xInter1 = xCentro2 + Math.Cos(Alfa) * cir.Radio
            yInter1 = yCentro2 - Math.Sin(Alfa) * cir.Radio
            Alfa = (2 * Math.PI) - Alfa
            xInter2 = xCentro2 + Math.Cos(Alfa) * cir.Radio
            yInter2 = yCentro2 - Math.Sin(Alfa) * cir.Radio

        Else

            RecA = (xCentro1 - xCentro2) / (yCentro2 - yCentro1)


            Dim A As Double
            Dim B As Double
            Dim C As Double

            A = Math.Pow(arc.Radio, 2) - Math.Pow(cir.Radio, 2)
            B = Math.Pow(yCentro2, 2) - Math.Pow(yCentro1, 2)
            C = Math.Pow(xCentro2, 2) - Math.Pow(xCentro1, 2)

            RecB = (A + B + C) / (2 * yCentro2 - 2 * yCentro1)
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim Root As Double


            Dim A2 As Double
            Dim B2 As Double
            Dim C2 As Double

            A2 = Math.Pow(RecA, 2) + 1
            B2 = 2 * RecA * RecB - (2 * xCentro1) - (2 * yCentro1 * RecA)
            C2 = -RecB * 2 * yCentro1 + Math.Pow(RecB, 2) + Math.Pow(xCentro1, 2) + Math.Pow(yCentro1, 2) - Math.Pow(arc.Radio, 2)

            ' Here a zero discriminant rejects as well, so circles that only touch are not
            ' reported, unlike the Arco-Arco overload, which goes on to the angle tests with one
            ' double point.
            If Math.Pow(B2, 2) - 4 * A2 * C2 <= 0.0#
                Return False
            End If

            Root = Math.Sqrt(Math.Pow(B2, 2) - 4 * A2 * C2)


            xInter1 = (-B2 + Root) / (2 * A2)
            xInter2 = (-B2 - Root) / (2 * A2)


            yInter1 = RecA * xInter1 + RecB
            yInter2 = RecA * xInter2 + RecB


        End If

        '''''''''''''''''''' Comprobar los puntos ''''''''''''''''

        If IsGreaterEqual(arc.AnguloInicio, 2 * Math.PI, mTolerance) = True Then
            arc.AnguloInicio = arc.AnguloInicio - (2 * Math.PI)
        End If

        If IsGreaterEqual(arc.AnguloFin, 2 * Math.PI, mTolerance) = True Then
            arc.AnguloFin = arc.AnguloFin - (2 * Math.PI)
        End If

        If arc.AnguloInicio < 0 Then
            arc.AnguloInicio = arc.AnguloInicio + (2 * Math.PI)
        End If

        If arc.AnguloFin < 0 Then
            arc.AnguloFin = arc.AnguloFin + (2 * Math.PI)
        End If

        Dim Ang As Double
        Dim Cumple1 As Boolean

        Ang = Math.Acos((xInter1 - xCentro1) / arc.Radio)
        Ang = Cuadrantes(Ang, (xInter1 - xCentro1), (yInter1 - yCentro1))

        ' These comparisons use no tolerance or rounding.
        If arc.AnguloInicio < arc.AnguloFin Then
            'PARA EL ARCO 1 va de Ang1init hasta Ang1fin >> } veo si está dentro
            If Ang <= arc.AnguloFin AndAlso Ang >= arc.AnguloInicio Then
                Cumple1 = True
            End If
        Else
            'Esta al revez, del Ang1Init y va pasado el 0 hasta Ang1fin          } veo si no está dentro
            If Ang < arc.AnguloInicio AndAlso Ang > arc.AnguloFin Then
                'El punto no cumple 
            Else
                Cumple1 = True
            End If
        End If

        'ahora para el circulo
        Ang = Math.Acos((xInter1 - xCentro2) / cir.Radio)

        Ang = Cuadrantes(Ang, (xInter1 - xCentro2), (yInter1 - yCentro2))

        If Cumple1 = True Then
            Return True
        Else
            Cumple1 = False
            '' ************* PRIMER PUNTO NO SIRVE VOY CON EL SEGUNDO ******************'


            ' hago lo mismo para el segundo punto de interseccion

            ' para el arco1
            Ang = Math.Acos((xInter2 - xCentro1) / arc.Radio)
            Ang = Cuadrantes(Ang, (xInter2 - xCentro1), (yInter2 - yCentro1))

            If arc.AnguloInicio < arc.AnguloFin Then
                'PARA EL ARCO 1 va de Ang1init hasta Ang1fin >> } veo si está dentro
                If Ang <= arc.AnguloFin AndAlso Ang >= arc.AnguloInicio Then
                    Cumple1 = True
                End If
            Else
                'Esta al revez, del Ang1Init y va pasado el 0 hasta Ang1fin          } veo si no está dentro
                If Ang < arc.AnguloInicio AndAlso Ang > arc.AnguloFin Then
                    'el punto no cumple
                Else
                    Cumple1 = True
                End If
            End If

            If Cumple1 = True Then
                Return True
            Else
                Cumple1 = False

                Return False

            End If
        End If

    End Function

    ''' <summary>
    ''' Same steps as Recta-Circulo, but the range tests below compare without tolerance.
    ''' </summary>
    Public Function TieneInterseccion(ByRef cir As Circulo, ByRef rec As Recta) As Boolean
        Dim RecA, RecB As Double
        Dim xRecta1, yRecta1, xRecta2, yRecta2 As Double
        Dim xCirc, yCirc, Radio As Double

        'para poner la recta en función de y=bx+a
        xRecta1 = rec.A.X
        yRecta1 = rec.A.Y
        xRecta2 = rec.B.X
        yRecta2 = rec.B.Y

        'para poner el circulo en función de (x-xcirc)^2 + (y-ycirc)^2 = radio^2
        xCirc = cir.Centro.X
        yCirc = cir.Centro.Y
        Radio = cir.Radio

        If IsEqual3(xRecta2, xRecta1) Then
            RecA = Double.PositiveInfinity
        Else
            RecA = (yRecta2 - yRecta1) / (xRecta2 - xRecta1)
        End If

        RecB = yRecta1 - RecA * xRecta1


        Dim Root As Double
        Dim x1Inter, x2Inter As Double
        Dim y1Inter, y2Inter As Double

        If Double.IsInfinity(RecA) Then
            'si la recta es vertical
            x1Inter = xRecta1
            x2Inter = xRecta1
            Root = Math.Pow(Radio, 2) - Math.Pow((x1Inter - xCirc), 2)
            If Root < 0 Then
                Return False
            End If
            y1Inter = Math.Sqrt(Root) + yCirc
            y2Inter = -Math.Sqrt(Root) + yCirc
        Else
            'Reemplazo en la ecuación de la circunferencia
            Dim A, B, C As Double
            A = Math.Pow(RecA, 2) + 1
            B = 2 * RecA * RecB - (2 * xCirc) - (2 * yCirc * RecA)
            C = -RecB * 2 * yCirc + Math.Pow(RecB, 2) + Math.Pow(xCirc, 2) + Math.Pow(yCirc, 2) - Math.Pow(Radio, 2)
            If Math.Round(Math.Pow(B, 2) - 4 * A * C, 8) < 0.0# Then
                Return False
            ElseIf Math.Round(Math.Pow(B, 2) - 4 * A * C, 8) = 0.0# Then
                'Existe una sola interseccion... O la recta es tangente al circulo
                x1Inter = -B / (2 * A)
                x2Inter = x1Inter
                y1Inter = RecA * x1Inter + RecB
                y2Inter = y1Inter
            Else

                Root = Math.Sqrt(Math.Pow(B, 2) - 4 * A * C)
                x1Inter = (-B + Root) / (2 * A)
                x2Inter = (-B - Root) / (2 * A)

                y1Inter = RecA * x1Inter + RecB
                y2Inter = RecA * x2Inter + RecB
            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''

        If (x1Inter <= xRecta1 AndAlso x1Inter >= xRecta2) OrElse
            (x1Inter <= xRecta2 AndAlso x1Inter >= xRecta1) Then
            'cumple si el punto x1int esta dentro los limites de la recta
            If (y1Inter <= yRecta1 AndAlso y1Inter >= yRecta2) OrElse
                (y1Inter <= yRecta2 AndAlso y1Inter >= yRecta1) Then
                'y cumple si el punto y 1int esta dentro los limites de la recta
                Return True
            End If
        End If
        If (x2Inter <= xRecta1 AndAlso x2Inter >= xRecta2) OrElse
            (x2Inter <= xRecta2 AndAlso x2Inter >= xRecta1) Then
            'cumple si el punto x2int esta dentro los limites de la recta
            If (y2Inter <= yRecta1 AndAlso y2Inter >= yRecta2) OrElse
                (y2Inter <= yRecta2 AndAlso y2Inter >= yRecta1) Then
                'y cumple si el punto y 2int esta dentro los limites de la recta
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Like Arco-Circulo, but the radical line is put into the circle's equation and the resulting
    ''' points are tested against the arc.
    ''' </summary>
    Public Function TieneInterseccion(ByRef cir As Circulo, ByRef arc As Arco) As Boolean
        Dim xCentro1, yCentro1 As Double
        Dim xCentro2, yCentro2 As Double
        Dim d As Double

        Dim Radio1 As Double = arc.Radio

        xCentro2 = cir.Centro.X
        yCentro2 = cir.Centro.Y
        xCentro1 = arc.Centro.X
        yCentro1 = arc.Centro.Y

        d = Math.Sqrt(Math.Pow(xCentro1 - xCentro2, 2) + Math.Pow(yCentro1 - yCentro2, 2))

        If d > (Radio1 + cir.Radio) Then
            Return False
        End If

        'Sino
        'Cuento con d, r1 , r2
        'planteo las 2 ecuaciones y las solucionamos para que me den dos puntos intersecciones

        Dim DD As Double
        Dim RecA As Double
        Dim RecB As Double
        Dim xInter1, yInter1 As Double
        Dim xInter2, yInter2 As Double

        If Math.Round(yCentro2, 2) = Math.Round(yCentro1, 2) Then
            'Estan sobre la misma fila
            Dim Alfa As Double
            Dim r1, r2 As Double
            r1 = cir.Radio
            r2 = Radio1
            DD = d

            Alfa = Math.Acos((Math.Pow(r2, 2) + Math.Pow(DD, 2) - Math.Pow(r1, 2)) / (2 * r2 * DD))
            ' A circle inside the other or concentric gives no angle: the circles do not meet.
            If Double.IsNaN(Alfa) Then Return False
            If xCentro1 > xCentro2 Then Alfa = Math.PI - Alfa
            xInter1 = xCentro1 + Math.Cos(Alfa) * Radio1
            yInter1 = yCentro1 - Math.Sin(Alfa) * Radio1
            Alfa = (2 * Math.PI) - Alfa
            xInter2 = xCentro1 + Math.Cos(Alfa) * Radio1
            yInter2 = yCentro1 - Math.Sin(Alfa) * Radio1

        Else
            ' No estan sobre la misma fila
            'Solucionamos las ecuaciones circunferencia
            'circ(x-c)^2 + (y-c2)^2 = r^2
            'se llega a obtener una recta(perpendicular a la que une los dos puntos) = Yint
            ' y= Ax + B -> A= (c-c2) / (c2-c)  (del sistema) y reemplazando en la (ecuacion original)

            RecA = (xCentro2 - xCentro1) / (yCentro1 - yCentro2)


            Dim A As Double
            Dim B As Double
            Dim C As Double

            A = Math.Pow(cir.Radio, 2) - Math.Pow(Radio1, 2)
            B = Math.Pow(yCentro1, 2) - Math.Pow(yCentro2, 2)
            C = Math.Pow(xCentro1, 2) - Math.Pow(xCentro2, 2)

            ' RecB is the intercept of the line through both intersection points; the denominator
            ' is non-zero because center heights that round to the same 2 decimals took the other
            ' branch.
            RecB = (A + B + C) / (2 * yCentro1 - 2 * yCentro2)
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim Root As Double


            Dim A2 As Double
            Dim B2 As Double
            Dim C2 As Double

            A2 = Math.Pow(RecA, 2) + 1
            B2 = 2 * RecA * RecB - (2 * xCentro2) - (2 * yCentro2 * RecA)
            C2 = -RecB * 2 * yCentro2 + Math.Pow(RecB, 2) + Math.Pow(xCentro2, 2) + Math.Pow(yCentro2, 2) - Math.Pow(cir.Radio, 2)

            If Math.Pow(B2, 2) - 4 * A2 * C2 <= 0.0#
                Return False
            End If

            Root = Math.Sqrt(Math.Pow(B2, 2) - 4 * A2 * C2)


            xInter1 = (-B2 + Root) / (2 * A2)
            xInter2 = (-B2 - Root) / (2 * A2)


            yInter1 = RecA * xInter1 + RecB
            yInter2 = RecA * xInter2 + RecB


        End If

        '''''''''''''''''''' Comprobar los puntos ''''''''''''''''

        If IsGreaterEqual(arc.AnguloInicio, 2 * Math.PI, mTolerance) = True Then
            arc.AnguloInicio = arc.AnguloInicio - (2 * Math.PI)
        End If

        If IsGreaterEqual(arc.AnguloFin, 2 * Math.PI, mTolerance) = True Then
            arc.AnguloFin = arc.AnguloFin - (2 * Math.PI)
        End If

        If arc.AnguloInicio < 0 Then
            arc.AnguloInicio = arc.AnguloInicio + (2 * Math.PI)
        End If

        If arc.AnguloFin < 0 Then
            arc.AnguloFin = arc.AnguloFin + (2 * Math.PI)
        End If

        Dim Ang As Double
        Dim Cumple1 As Boolean

        Ang = Math.Acos((xInter1 - xCentro1) / Radio1)
        Ang = Cuadrantes(Ang, (xInter1 - xCentro1), (yInter1 - yCentro1))

        ' Angles are compared after rounding both sides to 8 decimals.
        If arc.AnguloInicio < arc.AnguloFin Then
            'PARA EL ARCO 1 va de Ang1init hasta Ang1fin >> } veo si está dentro
            If Math.Round(Ang, 8) <= Math.Round(arc.AnguloFin, 8) AndAlso Math.Round(Ang, 8) >= Math.Round(arc.AnguloInicio, 8) Then
                Cumple1 = True
            End If
        Else
            'Esta al revez, del Ang1Init y va pasado el 0 hasta Ang1fin          } veo si no está dentro
            If Math.Round(Ang, 8) < Math.Round(arc.AnguloInicio, 8) AndAlso Math.Round(Ang, 8) > Math.Round(arc.AnguloFin, 8) Then
                'El punto no cumple 
            Else
                Cumple1 = True
            End If
        End If

        If Cumple1 Then
            Return True
        Else
            Cumple1 = False
            '' ************* PRIMER PUNTO NO SIRVE VOY CON EL SEGUNDO ******************'
            ' hago lo mismo para el segundo punto de interseccion

            ' para el arco1
            Ang = Math.Acos((xInter2 - xCentro1) / Radio1)
            Ang = Cuadrantes(Ang, (xInter2 - xCentro1), (yInter2 - yCentro1))

            If arc.AnguloInicio < arc.AnguloFin Then
                'PARA EL ARCO 1 va de Ang1init hasta Ang1fin >> } veo si está dentro
                If Math.Round(Ang, 8) <= Math.Round(arc.AnguloFin, 8) AndAlso Math.Round(Ang, 8) >= Math.Round(arc.AnguloInicio, 8) Then
                    Cumple1 = True
                End If
            Else
                'Esta al revez, del Ang1Init y va pasado el 0 hasta Ang1fin          } veo si no está dentro
                If Math.Round(Ang, 8) < Math.Round(arc.AnguloInicio, 8) AndAlso Math.Round(Ang, 8) > Math.Round(arc.AnguloFin, 8) Then
                    'el punto no cumple
                Else
                    Cumple1 = True
                End If
            End If

            If Cumple1 Then

                Return True
            Else
                Cumple1 = False

                Return False

            End If
        End If

    End Function

    ''' <summary>
    ''' Whole circles meet when |r1 − r2| ≤ d ≤ r1 + r2, tangency included. Example: radii 5 and 2:
    ''' d = 2 gives 2 + 2 = 4 &lt; 5 and False (small circle strictly inside); d = 3 gives 5 and
    ''' True (inner tangency).
    ''' </summary>
    Public Function TieneInterseccion(ByVal cir1 As Circulo, cir2 As Circulo) As Boolean
        Dim d As Double

        d = Math.Sqrt(Math.Pow(cir2.Centro.X - cir1.Centro.X, 2) + Math.Pow(cir2.Centro.Y - cir1.Centro.Y, 2))

        If d > (cir1.Radio + cir2.Radio) Then
            Return False
        ElseIf cir2.Radio < cir1.Radio Then
            If d + cir2.Radio < cir1.Radio Then
                Return False
            End If
            Return True
        ElseIf d + cir1.Radio < cir2.Radio Then
            Return False

        Else
            Return True
        End If

    End Function

End Module
