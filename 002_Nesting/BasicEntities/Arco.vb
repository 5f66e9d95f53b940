''' <summary>
''' An arc run counter-clockwise from AnguloInicio to AnguloFin (radians, in [0, 2π)), passing
''' angle 0 when AnguloInicio is greater than AnguloFin; equal angles make a whole turn.
''' </summary>
Public Class Arco
    Inherits Linea

    Public Centro As New Punto
    Public Radio As Double
    Public AnguloInicio As Double
    Public AnguloFin As Double

    ' The ends follow from the centre, the radius and the angles, so they cannot be set.
    Public Overrides Property A As Punto
        Get
            ' Built afresh on each read, so the ends follow every move or turn with nothing stored
            ' to keep in step.
            Return PuntoEn(AnguloInicio)
        End Get
        Set(value As Punto)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Overrides Property B As Punto
        Get
            Return PuntoEn(AnguloFin)
        End Get
        Set(value As Punto)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Overrides Function SacarXPuntoInferior(ByVal y As Double) As Double
        ' A circle is lowest at 3π/2; an arc not covering it is lowest at an end, as sine has no
        ' other minimum.
        If Contiene(3 * Math.PI / 2) Then
            Return Centro.X
        End If
        Return If(A.Y <= B.Y, A.X, B.X)
    End Function

    Friend Overrides Function Caja() As Double()
        ' Extremes lie at the ends or at axis angles the arc covers: centre (30, 40), radius 30, 0
        ' to π adds (30, 70) and gives {0, 60, 40, 70}.
        Dim puntos As New List(Of Punto) From {A, B}
        For k As Integer = 0 To 3
            If Contiene(k * Math.PI / 2) Then
                puntos.Add(PuntoEn(k * Math.PI / 2))
            End If
        Next
        Return {puntos.Min(Function(p) p.X), puntos.Max(Function(p) p.X),
                puntos.Min(Function(p) p.Y), puntos.Max(Function(p) p.Y)}
    End Function

    Friend Overrides Sub Desplazar(ByVal dx As Double, ByVal dy As Double)
        Centro = Centro.Desplazado(dx, dy)
    End Sub

    Friend Overrides Sub Girar(ByVal p As Punto, ByVal ang As Double)
        Centro = Centro.Girado(p, ang)
        ' Normalizar keeps angles in [0, 2π) for Contiene: 0 to π turned by 3π/2 becomes 3π/2 to
        ' π/2, wrapping through 0.
        AnguloInicio = Normalizar(AnguloInicio + ang)
        AnguloFin = Normalizar(AnguloFin + ang)
    End Sub

    Friend Overrides Function Integrales() As Double()
        Dim barrido As Double = AnguloFin - AnguloInicio
        ' Wrapped arcs add a whole turn: 3π/2 to π/2 sweeps π; equal angles sweep 2π.
        If barrido <= 0 Then
            barrido += 2 * Math.PI
        End If
        Return IntegralesArco(Centro, Radio, AnguloInicio, AnguloInicio + barrido)
    End Function

    Private Function PuntoEn(ByVal ang As Double) As Punto
        Return New Punto With {.X = Centro.X + Radio * Math.Cos(ang), .Y = Centro.Y + Radio * Math.Sin(ang)}
    End Function

    Private Function Contiene(ByVal ang As Double) As Boolean
        If AnguloInicio < AnguloFin Then
            Return ang >= AnguloInicio AndAlso ang <= AnguloFin
        End If
        ' Ends count as inside; with equal angles this holds for every angle.
        Return ang >= AnguloInicio OrElse ang <= AnguloFin
    End Function

    Private Shared Function Normalizar(ByVal ang As Double) As Double
        ' Mod keeps the sign of ang, so -π/2 is lifted to 3π/2.
        ang = ang Mod (2 * Math.PI)
        Return If(ang < 0, ang + 2 * Math.PI, ang)
    End Function

    ''' <summary>Linea.Integrales along the circle of centre c and radius r from angle t0 to t1.</summary>
    Friend Shared Function IntegralesArco(ByVal c As Punto, ByVal r As Double, ByVal t0 As Double, ByVal t1 As Double) As Double()
        Dim s0 As Double = Math.Sin(t0), s1 As Double = Math.Sin(t1)
        Dim c0 As Double = Math.Cos(t0), c1 As Double = Math.Cos(t1)
        ' Closed forms over x = c.X + r cos t, y = c.Y + r sin t: d2 is the sin 2t term of ∫cos² t
        ' and ∫sin² t, and the cubes integrate as sin t - sin³ t/3 and cos³ t/3 - cos t.
        Dim d2 As Double = (Math.Sin(2 * t1) - Math.Sin(2 * t0)) / 4
        Dim area As Double = (c.X * r * (s1 - s0) - c.Y * r * (c1 - c0) + r * r * (t1 - t0)) / 2
        Dim momentoX As Double = (c.X * c.X * r * (s1 - s0) + 2 * c.X * r * r * ((t1 - t0) / 2 + d2) +
                                  r ^ 3 * ((s1 - s1 ^ 3 / 3) - (s0 - s0 ^ 3 / 3))) / 2
        Dim momentoY As Double = (c.Y * c.Y * r * (c0 - c1) + 2 * c.Y * r * r * ((t1 - t0) / 2 - d2) +
                                  r ^ 3 * ((c0 - c0 ^ 3 / 3) - (c1 - c1 ^ 3 / 3))) / 2
        Return {area, momentoX, momentoY}
    End Function

End Class
