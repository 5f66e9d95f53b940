''' <summary>
''' Does the caller's part of a nesting run: part types, sheet, flags, a BackgroundWorker and an INI
''' file for progress, then InicializarShapes and BottomLeftFill, and prints what was placed.
''' </summary>
Module Program

    Function Tramo(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Linea
        ' Returned as Linea so segments can sit in a ParamArray beside arcs and circles.
        Return New Recta(x1, y1, x2, y2)
    End Function

    ' A part whose outline runs counter-clockwise through the given primitives.
    Function Pieza(ByVal cantidad As Integer, ByVal giro As Integer, ParamArray lineas() As Linea) As Figura
        Dim f As New Figura With {.Cantidad = cantidad, .KindOfRotation = giro}
        f.Exterior.Lineas = lineas
        ' ObtenerCoordenadasMaxMin copies the outline's box into the stored fields, so it must
        ' follow the assignment of Lineas.
        f.ObtenerCoordenadasMaxMin()
        Return f
    End Function

    Sub Main()
        Dim placa As Figura = Pieza(1, 3, Tramo(0, 0, 80, 0), Tramo(80, 0, 80, 80), Tramo(80, 80, 0, 80), Tramo(0, 80, 0, 0))
        ' A single Circulo closes on itself as a hole; the plate's area is 6400 - 400π, about
        ' 5143.
        placa.Interior = {New Polilinea With {.Lineas = {New Circulo With {.Centro = New Punto With {.X = 40, .Y = 40}, .Radio = 20}}}}

        ' Runs from (60, 40) over (30, 70) to (0, 40), joining the segments before and after it.
        Dim arcoSuperior As New Arco With {.Centro = New Punto With {.X = 30, .Y = 40}, .Radio = 30, .AnguloInicio = 0, .AnguloFin = Math.PI}

        Figuras = {
            Pieza(2, 3, Tramo(0, 0, 100, 0), Tramo(100, 0, 100, 50), Tramo(100, 50, 0, 50), Tramo(0, 50, 0, 0)),
            placa,
            Pieza(1, 4, Tramo(0, 0, 60, 0), Tramo(60, 0, 60, 40), arcoSuperior, Tramo(0, 40, 0, 0)),
            Pieza(3, 5, Tramo(0, 0, 40, 0), Tramo(40, 0, 40, 20), Tramo(40, 20, 0, 20), Tramo(0, 20, 0, 0))}

        Dim chapa As New Chapa With {.Largo = 300, .Ancho = 150}
        sim = False
        orden = True
        FiguraRemanente = Nothing
        desplx = 5
        desply = 0.5
        currentBW = New BackgroundWorker With {.WorkerSupportsCancellation = True}
        INIpath = IO.Path.Combine(IO.Path.GetTempPath(), "NestingExample.ini")
        ' Removing any earlier file makes the ActualPart line read at the end come from this run;
        ' File.Delete does nothing when the file is absent.
        IO.File.Delete(INIpath)

        InicializarShapes()
        Dim sol() As Figura = Nothing
        Dim score As Double = BottomLeftFill(Shapes, chapa, sol, False)

        ' The Cantidad values above sum to 2 + 1 + 1 + 3 = 7.
        Console.WriteLine("Sheet {0} x {1}; {2} parts asked for, {3} placed", chapa.Largo, chapa.Ancho, NShapes, sol.Length)
        For Each f As Figura In sol
            Console.WriteLine("Tipo {0}  Rotacion {1,6}  x {2,7:0.00} .. {3,7:0.00}  y {4,7:0.00} .. {5,7:0.00}",
                              f.Tipo, f.Rotacion, f.xMin, f.xMax, f.yMin, f.yMax)
        Next
        Console.WriteLine("Score {0:0.000}", score)
        ' First throws if no line of the file starts with ActualPart.
        Console.WriteLine("ActualPart in {0}: {1}", INIpath,
                          IO.File.ReadAllLines(INIpath).First(Function(l) l.StartsWith("ActualPart")))
    End Sub

End Module
