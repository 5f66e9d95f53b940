''' <summary>
''' These tests check how InicializarShapes turns Figuras into Shapes, with one column per copy,
''' sorted by decreasing area, with one rotated figure per orientation, each moved so its box corner
''' is at the origin. They also check how KindOfRotation and sim set the orientations, that
''' GenerarVecinos reorders fresh copies of the columns, and that SelectOperator yields 1 to 5. Each
''' test calls Preparar first, and calls InicializarShapes again after changing sim.
''' </summary>
Public Class ShapesTests

    Private Shared Sub EnElOrigen(ByVal f As Figura)
        Assert.Equal(0, f.xMin, 6)
        Assert.Equal(0, f.yMin, 6)
    End Sub

    <Fact>
    Sub InicializarShapesGivesARowPerCopySortedByAreaWithEveryRotationAtTheOrigin()
        Dim conHueco As Figura = Rectangulo(30, 30, 1, 5)
        conHueco.Interior = {New Polilinea With {.Lineas = {New Circulo With {.Centro = Pto(15, 15), .Radio = 10}}}}
        ' 20 x 15 under a half circle of radius 10: 300 + 157.08.
        Dim semicirculo As New Arco With {.Centro = Pto(10, 15), .Radio = 10, .AnguloInicio = 0, .AnguloFin = Math.PI}
        Dim conArco As Figura = Pieza(New Polilinea With {.Lineas = {New Recta(0, 0, 20, 0), New Recta(20, 0, 20, 15), semicirculo, New Recta(0, 15, 0, 0)}}, 1, 4)

        ' The areas are 400 each for the two 10 × 40 copies (kind 0, 72 rotations), 457.08 for the
        ' arched part (kind 4, 2), 900 − 100π ≈ 585.84 for the part with the hole (kind 5, 1) and
        ' 600 for 30 × 20 (kind 3, 4). Tipo is each figure's 1-based place in the list given.
        Preparar(Rectangulo(10, 40, 2, 0), conArco, conHueco, Rectangulo(30, 20))

        Assert.Equal(5, NShapes)
        Assert.Equal({4, 3, 2, 1, 1}, Shapes.Select(Function(fila) fila(0).Tipo))
        Assert.Equal({600, 585.84, 457.08, 400, 400}, Shapes.Select(Function(fila) Math.Round(fila(0).Area, 2)))
        Assert.Equal({4, 1, 2, 72, 72}, Shapes.Select(Function(fila) fila.Length))
        Assert.Equal({0.0, -90, -180, -270}, Shapes(0).Select(Function(f) f.Rotacion))
        ' Rotated by −90, the 30 × 20 box becomes 20 wide and 30 high.
        Assert.Equal(20, Shapes(0)(1).xMax, 6)
        Assert.Equal(30, Shapes(0)(1).yMax, 6)
        ' The arched part's second orientation keeps a box 15 + 10 = 25 high.
        Assert.Equal(25, Shapes(2)(1).yMax, 6)
        Assert.All(Shapes.SelectMany(Function(fila) fila), AddressOf EnElOrigen)
    End Sub

    <Fact>
    Sub KindOfRotationAndSimSetTheRotations()
        ' The number of orientations for each KindOfRotation from 0 to 8; sim doubles it.
        Dim giros() As Integer = {72, 16, 8, 4, 2, 1, 1, 1, 1}
        ' The fixed angles for kinds 5 to 8. A kind uses the first one or both, as many as it has
        ' orientations.
        Dim fijos()() As Double = {New Double() {0, -180}, New Double() {-90, -270}, New Double() {-180, 0}, New Double() {-270, -90}}
        For Each conSim As Boolean In {False, True}
            For kind As Integer = 0 To 8
                Preparar(Rectangulo(30, 20, 1, kind))
                sim = conSim
                InicializarShapes()

                Assert.Equal(If(conSim, 2, 1) * giros(kind), Shapes(0).Length)
                Assert.All(Shapes(0), AddressOf EnElOrigen)
                If kind >= 5 Then
                    Assert.Equal(fijos(kind - 5).Take(Shapes(0).Length), Shapes(0).Select(Function(f) f.Rotacion))
                    ' Kinds 6 and 8 start at −90 or −270, which turns the 30 × 20 box 20 wide;
                    ' kinds 5 and 7 keep it 30 wide.
                    Assert.Equal(If(kind Mod 2 = 0, 20, 30), Shapes(0)(0).xMax, 6)
                End If
            Next
        Next
    End Sub

    <Fact>
    Sub GenerarVecinosPermutesFreshCopiesOfTheColumns()
        Preparar(Rectangulo(50, 10), Rectangulo(40, 10), Rectangulo(30, 10), Rectangulo(20, 10))
        For opt As Integer = 0 To 5
            Dim vecino()() As Figura = GenerarVecinos(Shapes, opt)

            Assert.Equal(Shapes.Select(Function(c) c(0).Tipo).OrderBy(Function(t) t), vecino.Select(Function(c) c(0).Tipo).OrderBy(Function(t) t))
            For Each columna As Figura() In vecino
                Assert.Equal(4, columna.Length)
                Assert.All(columna, Sub(f) Assert.Equal(columna(0).Tipo, f.Tipo))
                ' No figure in the neighbour is the same object as one in Shapes.
                Assert.All(columna, Sub(f) Assert.DoesNotContain(Shapes.SelectMany(Function(c) c), Function(o) o Is f))
            Next
            If opt = 0 Then
                ' The areas 500, 400, 300 and 200 already sort Tipo 1 to 4, and option 0 keeps
                ' that order.
                Assert.Equal({1, 2, 3, 4}, vecino.Select(Function(c) c(0).Tipo))
            End If
        Next
    End Sub

    ' Column lengths 1 and 4: a moved or swapped column keeps all its rotations.
    <Fact>
    Sub GenerarVecinosMovesColumnsOfDifferentLengths()
        ' Kind 5 gives the 50 × 10 part one orientation, and the 40 × 10 part keeps four. Options
        ' 1 and 2 swap the two columns together with their lengths.
        Preparar(Rectangulo(50, 10, 1, 5), Rectangulo(40, 10))
        For opt As Integer = 1 To 2
            Dim vecino()() As Figura = GenerarVecinos(Shapes, opt)

            Assert.Equal({2, 1}, vecino.Select(Function(c) c(0).Tipo))
            Assert.Equal({4, 1}, vecino.Select(Function(c) c.Length))
        Next
    End Sub

    <Fact>
    Sub SelectOperatorGivesOneToFive()
        Dim vistos As New HashSet(Of Integer)
        ' 300 draws are used to see every value, and the set must be exactly 1 to 5.
        For k As Integer = 1 To 300
            vistos.Add(SelectOperator())
        Next
        Assert.Equal({1, 2, 3, 4, 5}, vistos.OrderBy(Function(v) v))
    End Sub

End Class
