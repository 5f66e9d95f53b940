''' <summary>
''' A part: its outline (Exterior) and its holes (Interior). The box fields are kept as stored
''' values: ObtenerCoordenadasMaxMin sets them from the outline and Desplazar moves them along.
''' </summary>
Public Class Figura

    Public Exterior As New Polilinea
    Public Interior() As Polilinea = {}

    Public xMin As Double
    Public xMax As Double
    Public yMin As Double
    Public yMax As Double

    Public Tipo As Integer
    Public Area As Double
    Public Cantidad As Integer
    ''' <summary>0 to 8: which rotations the part allows (see InicializarShapes).</summary>
    Public KindOfRotation As Integer
    Public Rotacion As Double

    Private Function Contornos() As IEnumerable(Of Polilinea)
        Return {Exterior}.Concat(Interior)
    End Function

    Public Sub Desplazar(ByVal dx As Double, ByVal dy As Double)
        For Each l As Linea In Contornos().SelectMany(Function(c) c.Lineas)
            l.Desplazar(dx, dy)
        Next
        xMin += dx
        xMax += dx
        yMin += dy
        yMax += dy
    End Sub

    ''' <summary>Turns the part counter-clockwise about p; the caller refreshes the box.</summary>
    Public Sub RotarRespectoA(ByVal p As Punto, ByVal grados As Double)
        For Each l As Linea In Contornos().SelectMany(Function(c) c.Lineas)
            l.Girar(p, grados * Math.PI / 180)
        Next
    End Sub

    Public Sub ObtenerCoordenadasMaxMin()
        xMin = Exterior.xMin
        xMax = Exterior.xMax
        yMin = Exterior.yMin
        yMax = Exterior.yMax
    End Sub

    ''' <summary>The area inside the outline less the holes.</summary>
    Public Function CalcularArea() As Double
        Return Momentos()(0)
    End Function

    ''' <summary>The centre of the area where the part stands now.</summary>
    Public Function Centroide() As Punto
        Dim m() As Double = Momentos()
        Return New Punto With {.X = m(1) / m(0), .Y = m(2) / m(0)}
    End Function

    Private Function Momentos() As Double()
        Dim m() As Double = Exterior.Integrales()
        For Each hueco As Polilinea In Interior
            Dim h() As Double = hueco.Integrales()
            For k As Integer = 0 To 2
                m(k) -= h(k)
            Next
        Next
        Return m
    End Function

    Public Function Copiar() As Figura
        Dim copia As Figura = CType(MemberwiseClone(), Figura)
        copia.Exterior = Exterior.Copiar()
        copia.Interior = Interior.Select(Function(h) h.Copiar()).ToArray()
        Return copia
    End Function

    ''' <summary>
    ''' out tells whether the part has left the sheet along x, either way; the result is True also
    ''' when it reaches the top. Read from the stored box.
    ''' </summary>
    Public Function FueraSheet(ByVal chapa As Chapa, ByRef out As Boolean, ByVal orden As Boolean) As Boolean
        out = xMax >= chapa.Largo OrElse xMin <= -chapa.Largo
        Return out OrElse yMax >= chapa.Ancho
    End Function

End Class
