' Lifts the per-primitive intersection overloads to polylines and figures. A figure is handled as
' its Exterior plus each element of Interior, a polyline pair as every segment pair, and a segment
' pair is dispatched on the runtime types Recta, Arco and Circulo. Each level gathers one call's
' points in a fresh PuntosAux and appends them to the caller's ptos, so results accumulate in call
' order. The flag is True when any inner call reported an intersection.
Imports BasicEntities

Public Partial Module mObtenerPuntosInterseccion

    ''' <summary>
    ''' fig1's Exterior, then each Interior in order, is intersected with the whole of fig2; ptos
    ''' must already be an array, possibly empty.
    ''' </summary>
    Public Function ObtenerPuntosInterseccion(ByRef fig1 As Figura, ByRef fig2 As Figura, _
                                              ByRef ptos() As Punto) As Boolean

        Dim PuntosAux(-1) As Punto
        Dim inter As Boolean = False
        Dim tam As Integer

        inter = ObtenerPuntosInterseccion(fig1.Exterior, fig2, PuntosAux)

        tam = ptos.GetUpperBound(0)
        ' Grows ptos by PuntosAux.Length and copies from tam + 1, the first slot past the old end:
        ' an empty ptos (bound -1) plus two points gives bounds 0..1 with copying from 0.
        ReDim Preserve ptos(tam + PuntosAux.Length)
        PuntosAux.CopyTo(ptos, tam + 1)

        For i As Integer = 0 To fig1.Interior.GetUpperBound(0)
            ReDim PuntosAux(-1)
            ' The call sits before OrElse so it still runs once inter is True, and its points are
            ' still collected.
            inter = ObtenerPuntosInterseccion(fig1.Interior(i), fig2, PuntosAux) OrElse inter

            tam = ptos.GetUpperBound(0)
            ReDim Preserve ptos(tam + PuntosAux.Length)
            PuntosAux.CopyTo(ptos, tam + 1)
        Next

        Return inter
    End Function

    Public Function ObtenerPuntosInterseccion(ByRef pol1 As Polilinea, ByRef fig As Figura, ByRef ptos() As Punto) As Boolean
        Dim PuntosAux(-1) As Punto
        Dim inter As Boolean = False
        Dim tam As Integer

        inter = ObtenerPuntosInterseccion(pol1, fig.Exterior, PuntosAux)

        tam = ptos.GetUpperBound(0)
        ReDim Preserve ptos(tam + PuntosAux.Length)
        PuntosAux.CopyTo(ptos, tam + 1)

        For i As Integer = 0 To fig.Interior.GetUpperBound(0)
            ReDim PuntosAux(-1)
            inter = ObtenerPuntosInterseccion(pol1, fig.Interior(i), PuntosAux) OrElse inter

            tam = ptos.GetUpperBound(0)
            ReDim Preserve ptos(tam + PuntosAux.Length)
            PuntosAux.CopyTo(ptos, tam + 1)
        Next

        Return inter
    End Function

    ''' <summary>
    ''' Tests every segment of pol1 against every segment of pol2.
    ''' </summary>
    Public Function ObtenerPuntosInterseccion(ByRef pol1 As Polilinea, ByRef pol2 As Polilinea, ByRef ptos() As Punto) As Boolean
        Dim PuntosAux() As Punto
        Dim inter As Boolean = False
        Dim tam As Integer
        For i As Integer = 0 To pol1.NLineas - 1
            For j = 0 To pol2.NLineas - 1
                ' Reset before each call: the Recta pair overload replaces its array with a
                ' one-point array instead of appending, so collecting through a fresh PuntosAux
                ' keeps earlier points in ptos.
                ReDim PuntosAux(-1)
                inter = ObtenerPuntosInterseccion(pol1.Lineas(i), pol2.Lineas(j), PuntosAux) OrElse inter

                tam = ptos.GetUpperBound(0)
                ReDim Preserve ptos(tam + PuntosAux.Length)
                PuntosAux.CopyTo(ptos, tam + 1)
            Next
        Next

        Return inter
    End Function


    ''' <summary>
    ''' Dispatches on the runtime types of both Linea values to the matching pair overload; any
    ''' other type on either side returns False and leaves pto untouched.
    ''' </summary>
    Public Function ObtenerPuntosInterseccion(ByRef lin1 As Linea, ByRef lin2 As Linea, ByRef pto() As Punto) As Boolean
        Dim inter As Boolean
        If TypeOf lin1 Is Recta Then
            If TypeOf lin2 Is Recta Then
                inter = ObtenerPuntosInterseccion(DirectCast(lin1, Recta), DirectCast(lin2, Recta), pto)
            ElseIf TypeOf lin2 Is Arco Then
                inter = ObtenerPuntosInterseccion(DirectCast(lin1, Recta), DirectCast(lin2, Arco), pto)
            ElseIf TypeOf lin2 Is Circulo Then
                inter = ObtenerPuntosInterseccion(DirectCast(lin1, Recta), DirectCast(lin2, Circulo), pto)
            Else
                inter = False
            End If

        ElseIf TypeOf lin1 Is Arco Then
            If TypeOf lin2 Is Recta Then
                inter = ObtenerPuntosInterseccion(DirectCast(lin1, Arco), DirectCast(lin2, Recta), pto)
            ElseIf TypeOf lin2 Is Arco Then
                inter = ObtenerPuntosInterseccion(DirectCast(lin1, Arco), DirectCast(lin2, Arco), pto)
            ElseIf TypeOf lin2 Is Circulo Then
                inter = ObtenerPuntosInterseccion(DirectCast(lin1, Arco), DirectCast(lin2, Circulo), pto)
            Else
                inter = False
            End If

        ElseIf TypeOf lin1 Is Circulo Then
            If TypeOf lin2 Is Recta Then
                inter = ObtenerPuntosInterseccion(DirectCast(lin1, Circulo), DirectCast(lin2, Recta), pto)
            ElseIf TypeOf lin2 Is Arco Then
                inter = ObtenerPuntosInterseccion(DirectCast(lin1, Circulo), DirectCast(lin2, Arco), pto)
            ElseIf TypeOf lin2 Is Circulo Then
                inter = ObtenerPuntosInterseccion(DirectCast(lin1, Circulo), DirectCast(lin2, Circulo), pto)
            Else
                inter = False
            End If
        Else
            inter = False
        End If
        Return inter
    End Function


End Module
