''' <summary>A whole circle. A and B are the same point on it, so a circle alone is a closed contour.</summary>
Public Class Circulo
    Inherits Linea

    Public Centro As New Punto
    Public Radio As Double

    Public Overrides Property A As Punto
        Get
            ' The rightmost point, rebuilt from Centro on each read; B returns it too, closing the
            ' contour.
            Return New Punto With {.X = Centro.X + Radio, .Y = Centro.Y}
        End Get
        Set(value As Punto)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Overrides Property B As Punto
        Get
            Return A
        End Get
        Set(value As Punto)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Overrides Function SacarXPuntoInferior(ByVal y As Double) As Double
        ' A whole circle is lowest straight below its centre.
        Return Centro.X
    End Function

    Friend Overrides Function Caja() As Double()
        Return {Centro.X - Radio, Centro.X + Radio, Centro.Y - Radio, Centro.Y + Radio}
    End Function

    Friend Overrides Sub Desplazar(ByVal dx As Double, ByVal dy As Double)
        Centro = Centro.Desplazado(dx, dy)
    End Sub

    Friend Overrides Sub Girar(ByVal p As Punto, ByVal ang As Double)
        Centro = Centro.Girado(p, ang)
    End Sub

    Friend Overrides Function Integrales() As Double()
        ' One counter-clockwise turn: centre (40, 40), radius 20 gives area 400π and both moments
        ' 16000π, so the centroid is the centre.
        Return Arco.IntegralesArco(Centro, Radio, 0, 2 * Math.PI)
    End Function

End Class
