' The library works on the module state of TiposVblesCtes, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Builds parts and fills TiposVblesCtes as a caller does.</summary>
Module Piezas

    Function Pto(ByVal x As Double, ByVal y As Double) As Punto
        Return New Punto With {.X = x, .Y = y}
    End Function

    ' A counter-clockwise closed outline through the given corners.
    Function Contorno(ParamArray xy() As Double) As Polilinea
        Dim n As Integer = xy.Length \ 2
        Dim p As New Polilinea
        ReDim p.Lineas(n - 1)
        For k As Integer = 0 To n - 1
            Dim s As Integer = (k + 1) Mod n
            p.Lineas(k) = New Recta(xy(2 * k), xy(2 * k + 1), xy(2 * s), xy(2 * s + 1))
        Next
        Return p
    End Function

    Function Pieza(ByVal exterior As Polilinea, Optional ByVal cantidad As Integer = 1, Optional ByVal giro As Integer = 3) As Figura
        Dim f As New Figura With {.Exterior = exterior, .Cantidad = cantidad, .KindOfRotation = giro}
        f.ObtenerCoordenadasMaxMin()
        Return f
    End Function

    Function Rectangulo(ByVal ancho As Double, ByVal alto As Double, Optional ByVal cantidad As Integer = 1, Optional ByVal giro As Integer = 3) As Figura
        Return Pieza(Contorno(0, 0, ancho, 0, ancho, alto, 0, alto), cantidad, giro)
    End Function

    ''' <summary>Sets the caller's state for a run over figuras; INIpath is a new temporary file.</summary>
    Sub Preparar(ParamArray figuras() As Figura)
        TiposVblesCtes.Figuras = figuras
        sim = False
        orden = True
        FiguraRemanente = Nothing
        desplx = 5
        desply = 0.5
        currentBW = New BackgroundWorker With {.WorkerSupportsCancellation = True}
        INIpath = IO.Path.GetTempFileName()
        InicializarShapes()
    End Sub

    Function LeerIni(ByVal clave As String) As String
        Return IO.File.ReadAllLines(INIpath).Single(Function(l) l.StartsWith(clave & "=")).Substring(clave.Length + 1)
    End Function

    ' Boxes may touch but not overlap by more than the tolerance.
    Function Solapan(ByVal a As Figura, ByVal b As Figura) As Boolean
        Return a.xMin < b.xMax - mTolerance3 AndAlso b.xMin < a.xMax - mTolerance3 AndAlso
               a.yMin < b.yMax - mTolerance3 AndAlso b.yMin < a.yMax - mTolerance3
    End Function

    Sub DentroYSinSolapes(ByVal sol() As Figura, ByVal xMin As Double, ByVal xMax As Double, ByVal yMin As Double, ByVal yMax As Double)
        For i As Integer = 0 To sol.Length - 1
            Assert.InRange(sol(i).xMin, xMin, xMax)
            Assert.InRange(sol(i).xMax, xMin, xMax)
            Assert.InRange(sol(i).yMin, yMin, yMax)
            Assert.InRange(sol(i).yMax, yMin, yMax)
            For j As Integer = i + 1 To sol.Length - 1
                Assert.False(Solapan(sol(i), sol(j)), $"parts {i} and {j} overlap")
            Next
        Next
    End Sub

End Module
