''' <summary>
''' A straight segment between two settable points; Desplazar and Girar give both ends new Punto
''' objects, and Integrales gives the exact segment form of Linea's three line integrals, which
''' summed round a closed outline give its area and moments.
''' </summary>
Public Class Recta
    Inherits Linea

    Public Overrides Property A As Punto = New Punto
    Public Overrides Property B As Punto = New Punto

    Public Sub New()
    End Sub

    Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        A = New Punto With {.X = x1, .Y = y1}
        B = New Punto With {.X = x2, .Y = y2}
    End Sub

    ' The lower end; either end of a horizontal segment.
    Public Overrides Function SacarXPuntoInferior(ByVal y As Double) As Double
        Return If(A.Y <= B.Y, A.X, B.X)
    End Function

    Friend Overrides Function Caja() As Double()
        Return {Math.Min(A.X, B.X), Math.Max(A.X, B.X), Math.Min(A.Y, B.Y), Math.Max(A.Y, B.Y)}
    End Function

    Friend Overrides Sub Desplazar(ByVal dx As Double, ByVal dy As Double)
        A = A.Desplazado(dx, dy)
        B = B.Desplazado(dx, dy)
    End Sub

    Friend Overrides Sub Girar(ByVal p As Punto, ByVal ang As Double)
        A = A.Girado(p, ang)
        B = B.Girado(p, ang)
    End Sub

    Friend Overrides Function Integrales() As Double()
        ' For the side (80, 0) to (80, 80) of a square these are 3200, 256000 and 0.
        Return {(A.X * B.Y - B.X * A.Y) / 2,
                (B.Y - A.Y) * (A.X * A.X + A.X * B.X + B.X * B.X) / 6,
                -(B.X - A.X) * (A.Y * A.Y + A.Y * B.Y + B.Y * B.Y) / 6}
    End Function

End Class
