' Computes a vertical overlap distance between two plane shapes: segments (Recta), arcs (Arco) and
' circles (Circulo), passed as Linea. The public Linea overload checks both runtime types and
' forwards to one of nine typed overloads. Each overload finds which endpoints of one shape fall
' inside the other's X range. It then measures the Y gap there, either by line equation or by
' intersecting a vertical probe line with the curve. For curves it adds a perpendicular probe or a
' closed-form circle term. In the endpoint probes a positive value means the second shape lies
' above the first, and all but the segment-segment overload return 0 when no candidate is
' positive.
Imports BasicEntities
Imports System.Linq

''' <summary>
''' Holds no fields, so every overload works only from its two arguments and the shared geometry
''' helpers.
''' </summary>
Public Module mResolveIntersect
    ''' <summary>
    ''' Chooses the typed overload from the runtime types of both arguments. Argument order matters:
    ''' swapping them selects the overload that measures in the other direction. Any other Linea
    ''' subtype, or Nothing (for which TypeOf is False), falls through to 0.
    ''' </summary>
    Public Function ResolveIntersect(ByRef lin1 As Linea, ByRef lin2 As Linea) As Double

        If TypeOf lin1 Is Recta Then
            If TypeOf lin2 Is Recta Then
                Return ResolveIntersect(CType(lin1, Recta), CType(lin2, Recta))
            ElseIf TypeOf lin2 Is Arco Then
                Return ResolveIntersect(CType(lin1, Recta), CType(lin2, Arco))
            ElseIf TypeOf lin2 Is Circulo Then
                Return ResolveIntersect(CType(lin1, Recta), CType(lin2, Circulo))
            End If
        ElseIf TypeOf lin1 Is Arco Then
            If TypeOf lin2 Is Recta Then
                Return ResolveIntersect(CType(lin1, Arco), CType(lin2, Recta))
            ElseIf TypeOf lin2 Is Arco Then
                Return ResolveIntersect(CType(lin1, Arco), CType(lin2, Arco))
            ElseIf TypeOf lin2 Is Circulo Then
                Return ResolveIntersect(CType(lin1, Arco), CType(lin2, Circulo))
            End If
        ElseIf TypeOf lin1 Is Circulo Then
            If TypeOf lin2 Is Recta Then
                Return ResolveIntersect(CType(lin1, Circulo), CType(lin2, Recta))
            ElseIf TypeOf lin2 Is Arco Then
                Return ResolveIntersect(CType(lin1, Circulo), CType(lin2, Arco))
            ElseIf TypeOf lin2 Is Circulo Then
                Return ResolveIntersect(CType(lin1, Circulo), CType(lin2, Circulo))
            End If
        End If
        ' Reached only when a type pair is not one of the nine handled ones.
        Return 0
    End Function
    ''' <summary>
    ''' Measures how far segment rB lies above segment rA where their X ranges share, sampling at
    ''' the four endpoints: rA's endpoints against rB's line and rB's endpoints against rA's line.
    ''' Example: with rA (0,0)-(10,0) and rB (2,3)-(8,5), only rB's endpoints lie inside [0,10] and
    ''' rA's line is y = 0, so overlap3 = 3, overlap4 = 5 and the result is 5.
    ''' </summary>
    Private Function ResolveIntersect(ByRef rA As Recta, ByRef rB As Recta) As Double
        ' Each puntoR stays Nothing unless that endpoint's X falls inside the other segment's X
        ' range, and Nothing later means that candidate is skipped.
        Dim puntoR1 As Punto = Nothing
        Dim puntoR2 As Punto = Nothing
        Dim puntoR3 As Punto = Nothing
        Dim puntoR4 As Punto = Nothing
        '//comprueba cual de los extremos de la recta 1 cruza la recta 2
        If IsLessEqual3(rA.A.X, rB.B.X) AndAlso IsGreaterEqual3(rA.A.X, rB.A.X) Then
            puntoR1 = rA.A
        ElseIf IsGreaterEqual3(rA.A.X, rB.B.X) AndAlso IsLessEqual3(rA.A.X, rB.A.X) Then
            puntoR1 = rA.A
        End If
        If IsLessEqual3(rA.B.X, rB.B.X) AndAlso IsGreaterEqual3(rA.B.X, rB.A.X) Then
            puntoR2 = rA.B
        ElseIf IsGreaterEqual3(rA.B.X, rB.B.X) AndAlso IsLessEqual3(rA.B.X, rB.A.X) Then
            puntoR2 = rA.B
        End If
        If IsLessEqual3(rB.A.X, rA.B.X) AndAlso IsGreaterEqual3(rB.A.X, rA.A.X) Then
            puntoR3 = rB.A
        ElseIf IsGreaterEqual3(rB.A.X, rA.B.X) AndAlso IsLessEqual3(rB.A.X, rA.A.X) Then
            puntoR3 = rB.A
        End If
        If IsLessEqual3(rB.B.X, rA.B.X) AndAlso IsGreaterEqual3(rB.B.X, rA.A.X) Then
            puntoR4 = rB.B
        ElseIf IsGreaterEqual3(rB.B.X, rA.B.X) AndAlso IsLessEqual3(rB.B.X, rA.A.X) Then
            puntoR4 = rB.B
        End If
        ' Double.MinValue marks a candidate that was never measured, so it loses the final
        ' Math.Max against any real measurement.
        Dim overlap1 As Double = Double.MinValue
        Dim overlap2 As Double = Double.MinValue
        Dim overlap3 As Double = Double.MinValue
        Dim overlap4 As Double = Double.MinValue
        ' Slope and intercept of rB's supporting line; a vertical rB with distinct Y values yields
        ' an infinite slope, which the next check catches.
        Dim m As Double = (rB.B.Y - rB.A.Y) / (rB.B.X - rB.A.X)
        Dim b As Double = rB.A.Y - m * rB.A.X
        ' A vertical rB has no usable line equation, so m and b are replaced with rA's line before
        ' the rA endpoint checks below read them.
        If Double.IsInfinity(m) Then
            m = (rA.B.Y - rA.A.Y) / (rA.B.X - rA.A.X)
            b = rA.A.Y - m * rA.A.X
            ' Both segments are vertical, so the answer comes from their Y extents alone.
            If Double.IsInfinity(m) Then
                'si son paralelas y no coinciden no se intersecan
                If puntoR1 Is Nothing AndAlso puntoR2 Is Nothing AndAlso puntoR3 Is Nothing AndAlso puntoR4 Is Nothing Then
                    Return 0
                End If
                ' maxY is rB's top, while mayor and menor are rA's top and bottom. Both branches
                ' evaluate to maxY - menor; for rB spanning Y 0..10 and rA spanning 2..5 that is
                ' 10 - 2 = 8.
                Dim maxY As Double = Math.Max(rB.A.Y, rB.B.Y)
                Dim mayor As Double = Math.Max(rA.A.Y, rA.B.Y)
                Dim menor As Double = Math.Min(rA.A.Y, rA.B.Y)
                If mayor > maxY Then
                    Return maxY - menor
                Else
                    Return maxY - mayor + (mayor - menor)
                End If

            End If
        End If

        ' Positive when rB's line passes above this rA endpoint. A value that rounds to 0 at four
        ' decimals is replaced with 0.1, so touching counts as a small positive overlap instead of
        ' none.
        If puntoR1 IsNot Nothing Then
            overlap1 = m * puntoR1.X + b - puntoR1.Y
            If Math.Round(overlap1, 4) = 0.0 Then
                overlap1 = 0.1
            End If
        End If
        If puntoR2 IsNot Nothing Then
            overlap2 = m * puntoR2.X + b - puntoR2.Y
            If Math.Round(overlap2, 4) = 0.0 Then
                overlap2 = 0.1
            End If
        End If

        ' Switch to rA's line for rB's endpoints. The subtraction is now endpoint minus line, so
        ' positive still means rB is above rA.
        m = (rA.B.Y - rA.A.Y) / (rA.B.X - rA.A.X)
        b = rA.A.Y - m * rA.A.X

        If puntoR3 IsNot Nothing Then
            ' A vertical rA has no usable line, so the gap is measured from rA's top Y instead.
            If Double.IsInfinity(m) Then
                overlap3 = puntoR3.Y - Math.Max(rA.B.Y, rA.A.Y)

            Else
                overlap3 = puntoR3.Y - (m * puntoR3.X + b)
            End If
            If Math.Round(overlap3, 4) = 0.0 Then
                overlap3 = 0.1
            End If
        End If
        If puntoR4 IsNot Nothing Then
            If Double.IsInfinity(m) Then
                overlap4 = puntoR4.Y - Math.Max(rA.B.Y, rA.A.Y)
            Else
                overlap4 = puntoR4.Y - (m * puntoR4.X + b)
                ' Here the 0.1 substitution sits inside the sloped branch only, so a vertical-rA
                ' result of exactly 0 stays 0.
                If Math.Round(overlap4, 4) = 0.0 Then
                    overlap4 = 0.1
                End If
            End If
        End If


        ' The largest candidate wins. When nothing was measured the maximum is Double.MinValue,
        ' and a negative result is returned as is rather than turned into 0.
        Return Math.Round(Math.Max(overlap1, Math.Max(overlap2, Math.Max(overlap3, overlap4))), 8)

    End Function
    ''' <summary>
    ''' Measures how far arc cB lies above segment rA by combining two estimates: endpoint probes
    ''' (resovl) and a probe built from rA and the arc centre (solape). The final value is the
    ''' smaller of whichever estimates are positive.
    ''' </summary>
    Private Function ResolveIntersect(ByRef rA As Recta, ByRef cB As Arco) As Double
        Dim puntoR1 As Punto = Nothing
        Dim puntoR2 As Punto = Nothing
        Dim puntoC1 As Punto = Nothing
        Dim puntoC2 As Punto = Nothing
        Dim perpe As Recta = Nothing
        Dim puntosint(-1) As Punto
        '//comprueba cuales de los extremos de la recta 1 y los del circulo caen en el area del otro
        If IsGreaterEqual3(rA.A.X, cB.xMin) AndAlso IsLessEqual3(rA.A.X, cB.xMax) Then
            puntoR1 = rA.A
        End If
        If IsGreaterEqual3(rA.B.X, cB.xMin) AndAlso IsLessEqual3(rA.B.X, cB.xMax) Then
            puntoR2 = rA.B
        End If
        If IsGreaterEqual3(cB.A.X, rA.xMin) AndAlso IsLessEqual3(cB.A.X, rA.xMax) Then
            puntoC1 = cB.A
        End If
        If IsGreaterEqual3(cB.B.X, rA.xMin) AndAlso IsLessEqual3(cB.B.X, rA.xMax) Then
            puntoC2 = cB.B
        End If
        Dim overlap3 As Double = Double.MinValue
        Dim overlap4 As Double = Double.MinValue

        Dim overlap1 As Double = Double.MinValue
        Dim overlap2 As Double = Double.MinValue
        Dim maxy As Double
        ' A vertical probe from this endpoint up to Double.MaxValue is intersected with the arc,
        ' and the largest crossing Y above the endpoint becomes overlap3. If the intersection call
        ' returns False, maxy stays Double.MinValue and the candidate loses.
        If Not puntoR1 Is Nothing Then
            maxy = Double.MinValue

            perpe = New Recta(puntoR1.X, puntoR1.Y, puntoR1.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, cB, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntosint(i).Y - puntoR1.Y Then
                        maxy = puntosint(i).Y - puntoR1.Y
                    End If
                Next
            End If
            overlap3 = maxy

        End If
        If Not puntoR2 Is Nothing Then
            ' Reset to empty so this probe reads only its own crossings, not those left from the
            ' puntoR1 probe.
            ReDim puntosint(-1)
            maxy = Double.MinValue

            perpe = New Recta(puntoR2.X, puntoR2.Y, puntoR2.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, cB, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntosint(i).Y - puntoR2.Y Then
                        maxy = puntosint(i).Y - puntoR2.Y
                    End If
                Next
            End If
            overlap4 = maxy

        End If

        ' rA's line equation for the arc endpoints; each result is positive when that arc endpoint
        ' lies above the line.
        Dim m As Double = (rA.B.Y - rA.A.Y) / (rA.B.X - rA.A.X)
        Dim b As Double = rA.A.Y - m * rA.A.X
        If Not puntoC1 Is Nothing Then

            overlap1 = puntoC1.Y - (m * puntoC1.X + b)

        End If
        If Not puntoC2 Is Nothing Then

            overlap2 = puntoC2.Y - (m * puntoC2.X + b)

        End If
        ' resovl is the best endpoint estimate and stays Double.MinValue when nothing was probed.
        Dim resovl As Double = Math.Max(overlap3, Math.Max(overlap4, Math.Max(overlap1, overlap2)))
        Dim overlap5 As Double
        Dim overlap6 As Double
        Dim solape1 As Double
        Dim solape2 As Double
        Dim solape As Double
        Dim puntosint2() As Punto

        ' The line Perpendicular builds from rA and the arc centre is intersected with the arc.
        ' Each crossing's height over rA's line becomes solape1 or solape2, and these stay 0 when
        ' there is no crossing.
        perpe = Perpendicular(rA, cB.Centro)
        ReDim puntosint2(-1)
        ObtenerPuntosInterseccion(perpe, cB, puntosint2)
        If Not puntosint2 Is Nothing Then
            ' With a single crossing only solape1 is set, so solape2 keeps its default of 0 and is
            ' ignored by the positive-only selection below.
            If puntosint2.Length = 1 Then
                If Not puntosint2(0) Is Nothing Then
                    overlap5 = puntosint2(0).X * m + b
                End If
                solape1 = puntosint2(0).Y - overlap5
            ElseIf puntosint2.Length = 2 Then
                If Not puntosint2(0) Is Nothing Then
                    overlap5 = puntosint2(0).X * m + b
                End If
                If Not puntosint2(1) Is Nothing Then
                    overlap6 = puntosint2(1).X * m + b
                End If
                solape1 = puntosint2(0).Y - overlap5
                solape2 = puntosint2(1).Y - overlap6

            End If
        End If


        ' Keep the smaller of the positive perpendicular gaps; if neither is positive, solape
        ' stays 0. Example: solape1 = 2 and solape2 = -1 gives 2.
        If solape1 > 0 AndAlso solape2 > 0 Then
            solape = Math.Min(solape1, solape2)
        ElseIf solape1 > 0 AndAlso solape2 <= 0 Then
            solape = solape1
        ElseIf solape2 > 0 AndAlso solape1 <= 0 Then
            solape = solape2
        End If
        ' Combine the two estimates the same way. With solape = 2 and resovl = 3 the result is 2;
        ' with resovl at Double.MinValue it is solape alone; with neither positive it is 0.
        If solape > 0 AndAlso resovl > 0 Then
            Return Math.Round(Math.Min(solape, resovl), 8)
        ElseIf solape <= 0 AndAlso resovl > 0 Then
            Return Math.Round(resovl, 8)
        ElseIf resovl <= 0 AndAlso solape > 0 Then
            Return Math.Round(solape, 8)
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Same scheme as the segment-arc case, but a circle has no endpoints, so only rA's endpoints
    ''' are probed upward into the circle before the perpendicular check.
    ''' </summary>
    Private Function ResolveIntersect(ByRef rA As Recta, ByRef cB As Circulo) As Double
        Dim puntoR1 As Punto = Nothing
        Dim puntoR2 As Punto = Nothing

        '//comprueba cuales de los extremos de la recta 1 y los del circulo caen en el area del otro
        If IsGreaterEqual3(rA.A.X, cB.xMin) AndAlso IsLessEqual3(rA.A.X, cB.xMax) Then
            puntoR1 = rA.A
        End If
        If IsGreaterEqual3(rA.B.X, cB.xMin) AndAlso IsLessEqual3(rA.B.X, cB.xMax) Then
            puntoR2 = rA.B
        End If


        Dim perpe As Recta
        Dim overlap1 As Double = Double.MinValue
        Dim overlap2 As Double = Double.MinValue
        Dim maxy As Double
        Dim puntosint(-1) As Punto
        ' An upward probe from the endpoint; the highest circle crossing minus the endpoint's Y
        ' gives overlap1. For an endpoint at (0,0) under a circle centred at (0,3) with radius 1,
        ' crossings at Y 2 and 4 give overlap1 = 4.
        If Not puntoR1 Is Nothing Then
            maxy = Double.MinValue

            perpe = New Recta(puntoR1.X, puntoR1.Y, puntoR1.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, cB, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntosint(i).Y - puntoR1.Y Then
                        maxy = puntosint(i).Y - puntoR1.Y
                    End If
                Next
            End If
            overlap1 = maxy

        End If
        If Not puntoR2 Is Nothing Then
            ReDim puntosint(-1)
            maxy = Double.MinValue

            perpe = New Recta(puntoR2.X, puntoR2.Y, puntoR2.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, cB, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntosint(i).Y - puntoR2.Y Then
                        maxy = puntosint(i).Y - puntoR2.Y
                    End If
                Next
            End If
            overlap2 = maxy

        End If

        ' Unprobed candidates remain Double.MinValue, so resovl is negative when neither endpoint
        ' lies in the circle's X range.
        Dim resovl As Double = Math.Max(overlap1, overlap2)

        Dim m As Double
        Dim b As Double
        Dim overlap3 As Double
        Dim overlap4 As Double
        Dim solape1 As Double
        Dim solape2 As Double
        Dim solape As Double
        Dim puntosint2() As Punto
        perpe = Perpendicular(rA, cB.Centro)
        ReDim puntosint2(-1)
        ObtenerPuntosInterseccion(perpe, cB, puntosint2)
        If Not puntosint2 Is Nothing Then
            ' rA's line is computed only inside this Nothing check because only the perpendicular
            ' crossings use it.
            m = (rA.B.Y - rA.A.Y) / (rA.B.X - rA.A.X)
            b = rA.A.Y - m * rA.A.X
            If puntosint2.Length = 1 Then
                If Not puntosint2(0) Is Nothing Then
                    overlap3 = puntosint2(0).X * m + b
                End If
                ' The crossing's height above rA's line at the same X; positive means the circle
                ' reaches above the segment there.
                solape1 = puntosint2(0).Y - overlap3
            ElseIf puntosint2.Length = 2 Then
                If Not puntosint2(0) Is Nothing Then
                    overlap3 = puntosint2(0).X * m + b
                End If
                If Not puntosint2(1) Is Nothing Then
                    overlap4 = puntosint2(1).X * m + b
                End If
                solape1 = puntosint2(0).Y - overlap3
                solape2 = puntosint2(1).Y - overlap4

            End If
        End If


        If solape1 > 0 AndAlso solape2 > 0 Then
            solape = Math.Min(solape1, solape2)
        ElseIf solape1 > 0 AndAlso solape2 <= 0 Then
            solape = solape1
        ElseIf solape2 > 0 AndAlso solape1 <= 0 Then
            solape = solape2
        End If
        If solape > 0 AndAlso resovl > 0 Then
            Return Math.Round(Math.Min(solape, resovl), 8)
        ElseIf solape <= 0 AndAlso resovl > 0 Then
            Return Math.Round(resovl, 8)
        ElseIf resovl <= 0 AndAlso solape > 0 Then
            Return Math.Round(solape, 8)
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Mirror of the segment-arc case with the arc first, so each candidate is positive when
    ''' segment rB lies above arc arc. Arc endpoints are compared with rB's line, and rB's endpoints
    ''' are probed with a full-height vertical line through the arc. The line Perpendicular builds
    ''' from rB and the arc centre adds a second estimate.
    ''' </summary>
    Private Function ResolveIntersect(ByRef arc As Arco, ByRef rB As Recta) As Double
        Dim puntoR1 As Punto = Nothing
        Dim puntoR2 As Punto = Nothing
        Dim puntoC1 As Punto = Nothing
        Dim puntoC2 As Punto = Nothing
        '//comprueba cuales de los extremos de la recta 1 y los del circulo caen en el area del otro
        If IsGreaterEqual3(arc.A.X, rB.xMin) AndAlso IsLessEqual3(arc.A.X, rB.xMax) Then
            puntoR1 = arc.A
        End If
        If IsGreaterEqual3(arc.B.X, rB.xMin) AndAlso IsLessEqual3(arc.B.X, rB.xMax) Then
            puntoR2 = arc.B
        End If
        If IsGreaterEqual3(rB.A.X, arc.xMin) AndAlso IsLessEqual3(rB.A.X, arc.xMax) Then
            puntoC1 = rB.A
        End If
        If IsGreaterEqual3(rB.B.X, arc.xMin) AndAlso IsLessEqual3(rB.B.X, arc.xMax) Then
            puntoC2 = rB.B
        End If


        Dim overlap1 As Double = Double.MinValue
        Dim overlap2 As Double = Double.MinValue
        Dim overlap3 As Double = Double.MinValue
        Dim overlap4 As Double = Double.MinValue
        Dim perpe As Recta
        Dim maxy As Double
        Dim m As Double = (rB.B.Y - rB.A.Y) / (rB.B.X - rB.A.X)
        Dim b As Double = rB.A.Y - m * rB.A.X
        If Not puntoR1 Is Nothing Then

            ' rB's line height at the arc endpoint minus the endpoint's Y; with rB at y = 5 over
            ' an arc endpoint at Y 2, this is 3.
            overlap1 = m * puntoR1.X + b - puntoR1.Y

        End If
        If Not puntoR2 Is Nothing Then

            overlap2 = m * puntoR2.X + b - puntoR2.Y

        End If
        Dim puntosint(-1) As Punto, puntosint2() As Punto

        If Not puntoC1 Is Nothing Then
            'perpendicular
            maxy = Double.MinValue

            ' The probe runs from Double.MinValue to Double.MaxValue, so arc crossings both below
            ' and above the segment endpoint are considered, and the largest
            ' endpoint-minus-crossing gap is kept.
            perpe = New Recta(puntoC1.X, Double.MinValue, puntoC1.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, arc, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntoC1.Y - puntosint(i).Y Then
                        maxy = puntoC1.Y - puntosint(i).Y
                    End If
                Next
            End If
            overlap3 = maxy

        End If
        If Not puntoC2 Is Nothing Then
            ReDim puntosint(-1)
            maxy = Double.MinValue

            perpe = New Recta(puntoC2.X, Double.MinValue, puntoC2.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, arc, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntoC2.Y - puntosint(i).Y Then
                        maxy = puntoC2.Y - puntosint(i).Y
                    End If
                Next
            End If
            overlap4 = maxy

        End If

        ' Rounding to 8 decimals here keeps tiny floating residues from passing the > 0 tests
        ' below.
        Dim resovl As Double = Math.Round(Math.Max(overlap1, Math.Max(overlap2, Math.Max(overlap3, overlap4))), 8)
        Dim overlap5 As Double
        Dim overlap6 As Double
        Dim solape As Double


        ReDim puntosint2(-1)
        'perpendicular

        perpe = Perpendicular(rB, arc.Centro)
        ObtenerPuntosInterseccion(perpe, arc, puntosint2)
        ' An empty or missing crossing result leaves overlap5 and overlap6 at 0, which the
        ' selection treats as no overlap.
        If Not puntosint2 Is Nothing AndAlso puntosint2.Length <> 0 Then
            If puntosint2.Length = 1 Then
                If Not puntosint2(0) Is Nothing Then
                    ' rB's line height minus the crossing's Y; positive when the segment passes
                    ' above the arc at that crossing.
                    overlap5 = Math.Round(puntosint2(0).X * m + b - puntosint2(0).Y, 8)
                End If
            ElseIf puntosint2.Length = 2 Then
                If Not puntosint2(0) Is Nothing Then
                    overlap5 = Math.Round(puntosint2(0).X * m + b - puntosint2(0).Y, 8)
                End If
                If Not puntosint2(1) Is Nothing Then
                    overlap6 = Math.Round(puntosint2(1).X * m + b - puntosint2(1).Y, 8)
                End If
            End If
        End If

        If overlap5 > 0 AndAlso overlap6 > 0 Then
            solape = Math.Min(overlap5, overlap6)
        ElseIf overlap5 > 0 AndAlso overlap6 <= 0 Then
            solape = overlap5
        ElseIf overlap6 > 0 AndAlso overlap5 <= 0 Then
            solape = overlap6
        End If

        If solape > 0 AndAlso resovl > 0 Then
            Return Math.Round(Math.Min(solape, resovl), 8)
        ElseIf solape <= 0 AndAlso resovl > 0 Then
            Return Math.Round(resovl, 8)
        ElseIf resovl <= 0 AndAlso solape > 0 Then
            Return Math.Round(solape, 8)
        Else
            Return 0
        End If


    End Function
    ''' <summary>
    ''' Measures how far arc cB lies above arc arc. Vertical probes at each arc's endpoints through
    ''' the other arc give resovl, and a closed-form term on the two supporting circles gives
    ''' overlap5. The result is the smaller of the positive ones.
    ''' </summary>
    Public Function ResolveIntersect(ByRef arc As Arco, ByRef cB As Arco) As Double
        Dim puntoA1 As Punto = Nothing
        Dim puntoA2 As Punto = Nothing
        Dim puntoC1 As Punto = Nothing
        Dim puntoC2 As Punto = Nothing
        '//comprueba cuales de los extremos de la recta 1 y los del circulo caen en el area del otro
        If IsGreaterEqual3(arc.A.X, cB.xMin) AndAlso IsLessEqual3(arc.A.X, cB.xMax) Then
            puntoA1 = arc.A
        End If
        If IsGreaterEqual3(arc.B.X, cB.xMin) AndAlso IsLessEqual3(arc.B.X, cB.xMax) Then
            puntoA2 = arc.B
        End If
        If IsGreaterEqual3(cB.A.X, arc.xMin) AndAlso IsLessEqual3(cB.A.X, arc.xMax) Then
            puntoC1 = cB.A
        End If
        If IsGreaterEqual3(cB.B.X, arc.xMin) AndAlso IsLessEqual3(cB.B.X, arc.xMax) Then
            puntoC2 = cB.B
        End If

        Dim perpe As Recta
        Dim overlap1 As Double = Double.MinValue
        Dim overlap2 As Double = Double.MinValue
        Dim overlap3 As Double = Double.MinValue
        Dim overlap4 As Double = Double.MinValue
        Dim maxy As Double
        Dim puntosint(-1) As Punto
        ' Probe at an endpoint of arc: cB's crossing Y minus the endpoint's Y, so positive when cB
        ' is above it.
        If Not puntoA1 Is Nothing Then
            maxy = Double.MinValue

            ReDim puntosint(-1)
            perpe = New Recta(puntoA1.X, Double.MinValue, puntoA1.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, cB, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntosint(i).Y - puntoA1.Y Then
                        maxy = puntosint(i).Y - puntoA1.Y
                    End If
                Next
            End If
            overlap1 = maxy

        End If
        If Not puntoA2 Is Nothing Then
            maxy = Double.MinValue

            ReDim puntosint(-1)
            perpe = New Recta(puntoA2.X, Double.MinValue, puntoA2.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, cB, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntosint(i).Y - puntoA2.Y Then
                        maxy = puntosint(i).Y - puntoA2.Y
                    End If
                Next
            End If
            overlap2 = maxy

        End If

        ' Probe at an endpoint of cB: the endpoint's Y minus arc's crossing Y, again positive when
        ' cB is above.
        If Not puntoC1 Is Nothing Then
            maxy = Double.MinValue
            ReDim puntosint(-1)
            perpe = New Recta(puntoC1.X, Double.MinValue, puntoC1.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, arc, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntoC1.Y - puntosint(i).Y Then
                        maxy = puntoC1.Y - puntosint(i).Y
                    End If
                Next
            End If
            overlap3 = maxy

        End If
        If Not puntoC2 Is Nothing Then
            maxy = Double.MinValue
            ReDim puntosint(-1)
            perpe = New Recta(puntoC2.X, Double.MinValue, puntoC2.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, arc, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntoC2.Y - puntosint(i).Y Then
                        maxy = puntoC2.Y - puntosint(i).Y
                    End If
                Next
            End If
            overlap4 = maxy

        End If
        Dim resovl As Double = Math.Round(Math.Max(overlap1, Math.Max(overlap2, Math.Max(overlap3, overlap4))), 8)
        Dim overlap5 As Double
        ' With T = sqrt((r1 + r2)^2 - dx^2), sqd1 = T + (cB centre Y - arc centre Y). Example:
        ' both radii 1, dx = 0 and centres at Y 0 and -1 give T = 2 and sqd1 = 1; with cB's centre
        ' at Y -2, sqd1 = 0.
        Dim sqd1 As Double = Math.Sqrt((arc.Radio + cB.Radio) ^ 2 - (arc.Centro.X - cB.Centro.X) ^ 2)
        sqd1 = Math.Round(sqd1 - (arc.Centro.Y - cB.Centro.Y), 8)
        ' sqd2 = (cB centre Y - arc centre Y) - sqrt((rB - rA)^2 - dx^2). With equal radii and dx
        ' = 0 it is just the centre Y difference, -1 in the example above, so only sqd1 passes the
        ' positive test.
        Dim sqd2 As Double = Math.Sqrt((cB.Radio - arc.Radio) ^ 2 - (arc.Centro.X - cB.Centro.X) ^ 2)
        sqd2 = Math.Round(cB.Centro.Y - arc.Centro.Y - sqd2, 8)
        ' A negative square-root argument yields NaN, and Math.Round keeps NaN. These checks turn
        ' it into 0, so that term contributes nothing.
        If Double.IsNaN(sqd1) Then
            sqd1 = 0
        End If
        If Double.IsNaN(sqd2) Then
            sqd2 = 0
        End If
        If sqd1 > 0 AndAlso sqd2 > 0 Then
            overlap5 = Math.Min(sqd1, sqd2)
        ElseIf sqd1 > 0 AndAlso sqd2 <= 0 Then
            overlap5 = sqd1
        ElseIf sqd2 > 0 AndAlso sqd1 <= 0 Then
            overlap5 = sqd2
        End If
        ' Same final combination as the other overloads: the smaller of the positive estimates,
        ' else whichever one is positive, else 0.
        If overlap5 > 0 AndAlso resovl > 0 Then
            Return Math.Round(Math.Min(overlap5, resovl), 8)
        ElseIf overlap5 <= 0 AndAlso resovl > 0 Then
            Return Math.Round(resovl, 8)
        ElseIf resovl <= 0 AndAlso overlap5 > 0 Then
            Return Math.Round(overlap5, 8)
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Same as the arc-arc case, but a full circle has no endpoints, so only arc's endpoints are
    ''' probed into the circle before the closed-form circle term is applied.
    ''' </summary>
    Public Function ResolveIntersect(ByRef arc As Arco, ByRef cB As Circulo) As Double
        Dim puntoA1 As Punto = Nothing
        Dim puntoA2 As Punto = Nothing
        '//comprueba cuales de los extremos de la recta 1 y los del circulo caen en el area del otro
        If IsGreaterEqual3(arc.A.X, cB.xMin) AndAlso IsLessEqual3(arc.A.X, cB.xMax) Then
            puntoA1 = arc.A
        End If
        If IsGreaterEqual3(arc.B.X, cB.xMin) AndAlso IsLessEqual3(arc.B.X, cB.xMax) Then
            puntoA2 = arc.B
        End If


        Dim overlap1 As Double = Double.MinValue
        Dim overlap2 As Double = Double.MinValue
        Dim perpe As Recta
        Dim maxy As Double
        Dim puntosint(-1) As Punto
        ' Circle crossing Y minus the arc endpoint's Y; positive when the circle is above that
        ' endpoint.
        If Not puntoA1 Is Nothing Then
            maxy = Double.MinValue

            ReDim puntosint(-1)
            perpe = New Recta(puntoA1.X, Double.MinValue, puntoA1.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, cB, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntosint(i).Y - puntoA1.Y Then
                        maxy = puntosint(i).Y - puntoA1.Y
                    End If
                Next
            End If
            overlap1 = maxy

        End If
        If Not puntoA2 Is Nothing Then
            maxy = Double.MinValue
            ReDim puntosint(-1)
            perpe = New Recta(puntoA2.X, Double.MinValue, puntoA2.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, cB, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntosint(i).Y - puntoA2.Y Then
                        maxy = puntosint(i).Y - puntoA2.Y
                    End If
                Next
            End If
            overlap2 = maxy

        End If
        Dim resovl As Double = Math.Round(Math.Max(overlap1, overlap2), 8)

        'se asumio que los circulos no se cruzan e intersecan porque las no comparten area

        Dim overlap5 As Double
        ' Same closed-form terms as the arc-arc overload, with arc as the first circle and cB as
        ' the second.
        Dim sqd1 As Double = Math.Sqrt((arc.Radio + cB.Radio) ^ 2 - (arc.Centro.X - cB.Centro.X) ^ 2)
        sqd1 = Math.Round(sqd1 - (arc.Centro.Y - cB.Centro.Y), 8)
        Dim sqd2 As Double = Math.Sqrt((cB.Radio - arc.Radio) ^ 2 - (arc.Centro.X - cB.Centro.X) ^ 2)
        sqd2 = Math.Round(cB.Centro.Y - arc.Centro.Y - sqd2, 8)
        If Double.IsNaN(sqd1) Then
            sqd1 = 0
        End If
        If Double.IsNaN(sqd2) Then
            sqd2 = 0
        End If
        If sqd1 > 0 AndAlso sqd2 > 0 Then
            overlap5 = Math.Min(sqd1, sqd2)
        ElseIf sqd1 > 0 AndAlso sqd2 <= 0 Then
            overlap5 = sqd1
        ElseIf sqd2 > 0 AndAlso sqd1 <= 0 Then
            overlap5 = sqd2
        End If
        If overlap5 > 0 AndAlso resovl > 0 Then
            Return Math.Round(Math.Min(overlap5, resovl), 8)
        ElseIf overlap5 <= 0 AndAlso resovl > 0 Then
            Return Math.Round(resovl, 8)
        ElseIf resovl <= 0 AndAlso overlap5 > 0 Then
            Return Math.Round(overlap5, 8)
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Measures how far segment rB sits above circle cA. rB's endpoints inside the circle's X range
    ''' are probed through the circle, and the line Perpendicular builds from rB and the circle
    ''' centre gives a second estimate. rB is passed ByVal and its endpoints are taken with Copiar,
    ''' so the probes read copies.
    ''' </summary>
    Private Function ResolveIntersect(ByRef cA As Circulo, ByVal rB As Recta) As Double
        Dim puntoC1 As Punto = Nothing
        Dim puntoC2 As Punto = Nothing

        '//comprueba cuales de los extremos de la recta 1 y los del circulo caen en el area del otro
        If IsGreaterEqual3(rB.A.X, cA.xMin) AndAlso IsLessEqual3(rB.A.X, cA.xMax) Then
            puntoC1 = rB.A.Copiar
        End If
        If IsGreaterEqual3(rB.B.X, cA.xMin) AndAlso IsLessEqual3(rB.B.X, cA.xMax) Then
            puntoC2 = rB.B.Copiar
        End If

        ' rB's line equation, which the perpendicular crossings below read.
        Dim m As Double = (rB.B.Y - rB.A.Y) / (rB.B.X - rB.A.X)
        Dim b As Double = rB.A.Y - m * rB.A.X

        Dim perpe As Recta
        Dim overlap1 As Double = Double.MinValue
        Dim overlap2 As Double = Double.MinValue
        Dim maxy As Double
        Dim puntosint(-1) As Punto
        ' Endpoint Y minus circle crossing Y. An endpoint at (0,5) over a circle centred at (0,3)
        ' with radius 1 meets crossings at Y 2 and 4, giving 3 as the largest gap.
        If Not puntoC1 Is Nothing Then
            maxy = Double.MinValue

            perpe = New Recta(puntoC1.X, Double.MinValue, puntoC1.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, cA, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntoC1.Y - puntosint(i).Y Then
                        maxy = puntoC1.Y - puntosint(i).Y
                    End If
                Next
            End If
            overlap1 = maxy

        End If
        If Not puntoC2 Is Nothing Then
            ReDim puntosint(-1)
            maxy = Double.MinValue

            perpe = New Recta(puntoC2.X, Double.MinValue, puntoC2.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, cA, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntoC2.Y - puntosint(i).Y Then
                        maxy = puntoC2.Y - puntosint(i).Y
                    End If
                Next
            End If
            overlap2 = maxy

        End If
        Dim resovl As Double = Math.Round(Math.Max(overlap1, overlap2), 8)

        'se asumio que los circulos no se cruzan e intersecan porque las no comparten area

        Dim overlap3 As Double
        Dim overlap4 As Double
        Dim solape As Double
        Dim puntosint2() As Punto
        ReDim puntosint2(-1)

        perpe = Perpendicular(rB, cA.Centro)
        ObtenerPuntosInterseccion(perpe, cA, puntosint2)
        If Not puntosint2 Is Nothing AndAlso puntosint2.Length <> 0 Then
            If puntosint2.Length = 1 Then
                If Not puntosint2(0) Is Nothing Then
                    ' Line height minus crossing Y; positive where rB passes above the circle.
                    overlap3 = Math.Round(puntosint2(0).X * m + b - puntosint2(0).Y, 8)
                End If
            ElseIf puntosint2.Length = 2 Then
                If Not puntosint2(0) Is Nothing Then
                    overlap3 = Math.Round(puntosint2(0).X * m + b - puntosint2(0).Y, 8)
                End If
                If Not puntosint2(1) Is Nothing Then
                    overlap4 = Math.Round(puntosint2(1).X * m + b - puntosint2(1).Y, 8)
                End If
            End If
        End If

        If overlap3 > 0 AndAlso overlap4 > 0 Then
            solape = Math.Min(overlap3, overlap4)
        ElseIf overlap3 > 0 AndAlso overlap4 <= 0 Then
            solape = overlap3
        ElseIf overlap4 > 0 AndAlso overlap3 <= 0 Then
            solape = overlap4
        End If
        If solape > 0 AndAlso resovl > 0 Then
            Return Math.Round(Math.Min(solape, resovl), 8)
        ElseIf solape <= 0 AndAlso resovl > 0 Then
            Return Math.Round(resovl, 8)
        ElseIf resovl <= 0 AndAlso solape > 0 Then
            Return Math.Round(solape, 8)
        Else
            Return 0
        End If


    End Function
    ''' <summary>
    ''' Measures how far arc cB lies above circle cA. cB's endpoints within the circle's X range are
    ''' probed through the circle, then the closed-form term on the two centres and radii is applied
    ''' with cA first.
    ''' </summary>
    Public Function ResolveIntersect(ByRef cA As Circulo, ByVal cB As Arco) As Double
        Dim puntoC1 As Punto = Nothing
        Dim puntoC2 As Punto = Nothing

        '//comprueba cuales de los extremos de la recta 1 y los del circulo caen en el area del otro
        If IsGreaterEqual3(cB.A.X, cA.xMin) AndAlso IsLessEqual3(cB.A.X, cA.xMax) Then
            puntoC1 = cB.A.Copiar
        End If
        If IsGreaterEqual3(cB.B.X, cA.xMin) AndAlso IsLessEqual3(cB.B.X, cA.xMax) Then
            puntoC2 = cB.B.Copiar
        End If

        Dim perpe As Recta
        Dim overlap1 As Double = Double.MinValue
        Dim overlap2 As Double = Double.MinValue
        Dim maxy As Double
        Dim puntosint(-1) As Punto
        If Not puntoC1 Is Nothing Then
            maxy = Double.MinValue

            ReDim puntosint(-1)
            perpe = New Recta(puntoC1.X, Double.MinValue, puntoC1.X, Double.MaxValue)

            ' Arc endpoint Y minus circle crossing Y; positive when the arc endpoint is above the
            ' circle.
            If ObtenerPuntosInterseccion(perpe, cA, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntoC1.Y - puntosint(i).Y Then
                        maxy = puntoC1.Y - puntosint(i).Y
                    End If
                Next
            End If
            overlap1 = maxy

        End If
        If Not puntoC2 Is Nothing Then
            maxy = Double.MinValue

            ReDim puntosint(-1)
            perpe = New Recta(puntoC2.X, Double.MinValue, puntoC2.X, Double.MaxValue)

            If ObtenerPuntosInterseccion(perpe, cA, puntosint) Then
                For i As Int32 = 0 To puntosint.GetUpperBound(0)
                    If maxy < puntoC2.Y - puntosint(i).Y Then
                        maxy = puntoC2.Y - puntosint(i).Y
                    End If
                Next
            End If
            overlap2 = maxy

        End If
        Dim resovl As Double = Math.Round(Math.Max(overlap1, overlap2), 8)

        'se asumio que los circulos no se cruzan e intersecan porque las no comparten area

        Dim overlap5 As Double
        ' Same terms as in the arc overloads, with cA as the first circle and cB as the second.
        Dim sqd1 As Double = Math.Sqrt((cA.Radio + cB.Radio) ^ 2 - (cA.Centro.X - cB.Centro.X) ^ 2)
        sqd1 = Math.Round(sqd1 - (cA.Centro.Y - cB.Centro.Y), 8)
        Dim sqd2 As Double = Math.Sqrt((cB.Radio - cA.Radio) ^ 2 - (cA.Centro.X - cB.Centro.X) ^ 2)
        sqd2 = Math.Round(cB.Centro.Y - cA.Centro.Y - sqd2, 8)
        If Double.IsNaN(sqd1) Then
            sqd1 = 0
        End If
        If Double.IsNaN(sqd2) Then
            sqd2 = 0
        End If
        If sqd1 > 0 AndAlso sqd2 > 0 Then
            overlap5 = Math.Min(sqd1, sqd2)
        ElseIf sqd1 > 0 AndAlso sqd2 <= 0 Then
            overlap5 = sqd1
        ElseIf sqd2 > 0 AndAlso sqd1 <= 0 Then
            overlap5 = sqd2
        End If
        If overlap5 > 0 AndAlso resovl > 0 Then
            Return Math.Round(Math.Min(overlap5, resovl), 8)
        ElseIf overlap5 <= 0 AndAlso resovl > 0 Then
            Return Math.Round(resovl, 8)
        ElseIf resovl <= 0 AndAlso overlap5 > 0 Then
            Return Math.Round(overlap5, 8)
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Uses only the closed-form terms on the two centres and radii, since circles have no
    ''' endpoints to probe. Example: radii 1 and 1, same X, cA centre at Y 0 and cB centre at Y -1
    ''' give overlap3 = 2 - (0 - (-1)) = 1 and overlap4 = -1 - 0 - 0 = -1, so 1 is returned.
    ''' </summary>
    Public Function ResolveIntersect(ByRef cA As Circulo, ByRef cB As Circulo) As Double

        Dim overlap3 As Double = Math.Sqrt((cA.Radio + cB.Radio) ^ 2 - (cA.Centro.X - cB.Centro.X) ^ 2)
        overlap3 = Math.Round(overlap3 - (cA.Centro.Y - cB.Centro.Y), 8)
        Dim overlap4 As Double = Math.Sqrt((cB.Radio - cA.Radio) ^ 2 - (cA.Centro.X - cB.Centro.X) ^ 2)
        overlap4 = Math.Round(cB.Centro.Y - cA.Centro.Y - overlap4, 8)
        If Double.IsNaN(overlap3) Then
            overlap3 = 0
        End If
        If Double.IsNaN(overlap4) Then
            overlap4 = 0
        End If

        ' When neither term is positive no Return runs, and the function ends with the Double
        ' default of 0.
        If overlap3 > 0 AndAlso overlap4 > 0 Then
            Return Math.Min(overlap3, overlap4)
        ElseIf overlap3 > 0 AndAlso overlap4 <= 0 Then
            Return overlap3
        ElseIf overlap4 > 0 AndAlso overlap3 <= 0 Then
            Return overlap4
        End If


    End Function

End Module
