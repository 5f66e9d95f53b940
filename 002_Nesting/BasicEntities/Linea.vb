''' <summary>
''' A primitive of a contour: a segment (Recta), an arc (Arco) or a whole circle (Circulo), run
''' from A to B. Its box is worked out from the geometry whenever it is read.
''' </summary>
Public MustInherit Class Linea

    Public MustOverride Property A As Punto
    Public MustOverride Property B As Punto

    ''' <summary>x of the primitive's point at its lowest height y.</summary>
    Public MustOverride Function SacarXPuntoInferior(ByVal y As Double) As Double

    ''' <summary>The box as {xMin, xMax, yMin, yMax}.</summary>
    Friend MustOverride Function Caja() As Double()

    Friend MustOverride Sub Desplazar(ByVal dx As Double, ByVal dy As Double)

    ''' <summary>Turns the primitive counter-clockwise about p by ang radians.</summary>
    Friend MustOverride Sub Girar(ByVal p As Punto, ByVal ang As Double)

    ''' <summary>
    ''' Line integrals from A to B for Green's theorem: {½∮(x dy - y dx), ½∮x² dy, -½∮y² dx}, which
    ''' over a closed contour give its signed area and its first moments about x = 0 and y = 0.
    ''' </summary>
    Friend MustOverride Function Integrales() As Double()

    Public ReadOnly Property xMin As Double
        Get
            Return Caja()(0)
        End Get
    End Property

    Public ReadOnly Property xMax As Double
        Get
            Return Caja()(1)
        End Get
    End Property

    Public ReadOnly Property yMin As Double
        Get
            Return Caja()(2)
        End Get
    End Property

    Public ReadOnly Property yMax As Double
        Get
            Return Caja()(3)
        End Get
    End Property

    Friend Function Copiar() As Linea
        Dim copia As Linea = CType(MemberwiseClone(), Linea)
        ' A move puts new points in place, so the copy no longer shares any point.
        copia.Desplazar(0, 0)
        Return copia
    End Function

End Class
