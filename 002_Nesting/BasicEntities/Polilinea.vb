''' <summary>A contour: primitives chained end to start, Lineas(k).B = Lineas(k + 1).A.</summary>
Public Class Polilinea

    Public Lineas() As Linea = {}

    Public ReadOnly Property NLineas As Integer
        Get
            Return Lineas.Length
        End Get
    End Property

    Public ReadOnly Property xMin As Double
        Get
            ' Rebuilt from every primitive's Caja on each read; Min and Max throw on an empty
            ' Lineas, so a contour needs at least one primitive first.
            Return Lineas.Min(Function(l) l.xMin)
        End Get
    End Property

    Public ReadOnly Property xMax As Double
        Get
            Return Lineas.Max(Function(l) l.xMax)
        End Get
    End Property

    Public ReadOnly Property yMin As Double
        Get
            Return Lineas.Min(Function(l) l.yMin)
        End Get
    End Property

    Public ReadOnly Property yMax As Double
        Get
            Return Lineas.Max(Function(l) l.yMax)
        End Get
    End Property

    Friend Function Copiar() As Polilinea
        ' Each primitive is copied with new points, so moving the copy leaves this contour as it
        ' was.
        Return New Polilinea With {.Lineas = Lineas.Select(Function(l) l.Copiar()).ToArray()}
    End Function

    ''' <summary>The sums of Linea.Integrales, taken positive for either direction of the contour.</summary>
    Friend Function Integrales() As Double()
        Dim suma(2) As Double
        For Each l As Linea In Lineas
            Dim i() As Double = l.Integrales()
            For k As Integer = 0 To 2
                suma(k) += i(k)
            Next
        Next
        ' Multiplying all three sums by the sign of the area turns a clockwise contour's values
        ' positive: a square 0..80 run either way gives 6400 and 256000 twice; zero area gives all
        ' zeros.
        Dim signo As Integer = Math.Sign(suma(0))
        Return {signo * suma(0), signo * suma(1), signo * suma(2)}
    End Function

End Class
