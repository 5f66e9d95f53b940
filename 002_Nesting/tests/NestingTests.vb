''' <summary>
''' Each test sets the caller's module state through Preparar, which fills Figuras and builds
''' Shapes, the desplx/desply steps, the cancellable currentBW and a fresh INIpath. It then runs
''' BottomLeftFill, BottomLeftFillCol or BottomLeftFillRow on a Chapa. The results are checked for
''' the count placed, the score, the sheet bounds and box overlaps, through DentroYSinSolapes.
''' Settings that Preparar resets, such as desply and orden, are changed only after it has run.
''' </summary>
Public Class NestingTests

    <Fact>
    Sub BottomLeftFillNestsTheColumnsItIsGivenAndReturnsTheirScore()
        ' Two 100 × 50 parts and three 40 × 20 parts give the five parts expected below.
        Preparar(Rectangulo(100, 50, 2), Rectangulo(40, 20, 3))
        Dim chapa As New Chapa With {.Largo = 300, .Ancho = 150}
        Dim todas() As Figura = Nothing
        Dim puntuacion As Double = BottomLeftFill(Shapes, chapa, todas, False)

        Assert.Equal(5, todas.Length)
        DentroYSinSolapes(todas, 0, chapa.Largo, 0, chapa.Ancho)
        ' The run writes the number of parts placed to the INI file as ActualPart.
        Assert.Equal("5", LeerIni("ActualPart"))
        Assert.True(puntuacion > 0)

        ' Shapes is rebuilt from Figuras before the second run, which is given only the first two
        ' columns.
        InicializarShapes()
        Dim dos() As Figura = Nothing
        BottomLeftFill({Shapes(0), Shapes(1)}, chapa, dos, False)
        Assert.Equal(2, dos.Length)
    End Sub

    <Fact>
    Sub BottomLeftFillColLeavesOutAPartTooBigForTheSheet()
        ' Rotation kind 5 gives one orientation, so the 150-long strip cannot fit a 100 sheet.
        ' Tipo follows the order the figures are given, so Tipo 2 marks the squares.
        Preparar(Rectangulo(150, 10, 1, 5), Rectangulo(20, 20, 3, 5))
        Dim sol() As Figura = Nothing
        BottomLeftFillCol(Shapes, New Chapa With {.Largo = 100, .Ancho = 100}, sol, False)

        Assert.Equal(3, sol.Length)
        Assert.All(sol, Sub(f) Assert.Equal(2, f.Tipo))
        DentroYSinSolapes(sol, 0, 100, 0, 100)
    End Sub

    ' The strip, last by area, fits in neither direction; the three squares stand in one column.
    <Fact>
    Sub TheScoreIsTheWholeLayoutsWhenTheLastColumnPlacesNothing()
        Dim chapa As New Chapa With {.Largo = 100, .Ancho = 100}
        Dim sol() As Figura = Nothing
        Preparar(Rectangulo(20, 20, 3, 5), Rectangulo(150, 1, 1, 5))
        ' 60 matches three 20-high squares stacked in one column.
        Assert.Equal(60, BottomLeftFillCol(Shapes, chapa, sol, False), 6)
        Assert.Equal(3, sol.Length)

        Preparar(Rectangulo(20, 20, 3, 5), Rectangulo(150, 1, 1, 5))
        Assert.Equal(60, BottomLeftFillRow(Shapes, chapa, sol, False), 6)
        Assert.Equal(3, sol.Length)
    End Sub

    ' Two right triangles against x = 0: with no padding, the pairs met after the first move
    ' need no shift.
    <Fact>
    Sub ResolveIntersectingPrimitivesSaysSoWhenItMovedThePart()
        Preparar()
        ' Set after Preparar, which sets desply to 0.5.
        desply = 0
        Dim f1 As Figura = Pieza(Contorno(0, 2, 7, 2, 0, 8))

        Assert.True(ResolveIntersectingPrimitives(f1, Pieza(Contorno(0, 3, 3, 6, 0, 6))))
        ' A yMin above 2 shows that f1 was moved up.
        Assert.True(f1.yMin > 2)
    End Sub

    <Fact>
    Sub ACancelledWorkerEndsThePlacementWithZero()
        Preparar(Rectangulo(100, 50, 2), Rectangulo(40, 20, 3))
        ' Cancelled before the run, so each call returns 0 and leaves sol as Nothing.
        currentBW.CancelAsync()
        Dim sol() As Figura = Nothing
        Dim chapa As New Chapa With {.Largo = 300, .Ancho = 150}

        Assert.Equal(0, BottomLeftFillCol(Shapes, chapa, sol, False))
        Assert.Equal(0, BottomLeftFillRow(Shapes, chapa, sol, False))
        Assert.Null(sol)
    End Sub

    <Fact>
    Sub BottomLeftFillRowStartsAtTheRightEdgeAndKeepsPartsApart()
        Preparar(Rectangulo(100, 50, 2), Rectangulo(40, 20, 3))
        Dim chapa As New Chapa With {.Largo = 300, .Ancho = 150}
        Dim sol() As Figura = Nothing
        Dim puntuacion As Double = BottomLeftFillRow(Shapes, chapa, sol, False)

        Assert.Equal(5, sol.Length)
        ' The row version lays parts out leftwards from x = 0, so the bounds allow x down to
        ' -Largo.
        Assert.Equal(0, sol(0).xMax, 6)
        DentroYSinSolapes(sol, -chapa.Largo, chapa.Largo, 0, chapa.Ancho)
        Assert.True(puntuacion > 0)
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Sub PartsNestedOntoARemnantStayInsideItsOutline(ByVal conOrden As Boolean)
        ' An L: the strip x 0..200, y 0..60 and the column x 0..80, y 0..120. The sheet is its box.
        Preparar(Rectangulo(150, 40, 1, 5), Rectangulo(60, 40, 3, 5))
        ' Set after Preparar, which resets orden to True.
        orden = conOrden
        FiguraRemanente = Pieza(Contorno(0, 0, 200, 0, 200, 60, 80, 60, 80, 120, 0, 120))
        Dim sol() As Figura = Nothing
        BottomLeftFillCol(Shapes, New Chapa With {.Largo = 200, .Ancho = 120}, sol, False)

        Assert.Equal(2, sol.Length)
        DentroYSinSolapes(sol, 0, 200, 0, 120)
        ' Each part must sit in the strip (yMax ≤ 60) or in the column (xMax ≤ 80).
        Assert.All(sol, Sub(f) Assert.True(f.yMax <= 60 OrElse f.xMax <= 80, "part outside the remnant"))
    End Sub

    <Fact>
    Sub ASmallPartGoesIntoTheHoleOfALargeOne()
        Dim marco As Figura = Rectangulo(100, 100, 1, 5)
        marco.Interior = {Contorno(20, 20, 80, 20, 80, 80, 20, 80)}
        Preparar(marco, Rectangulo(30, 30, 1, 5))
        Dim sol() As Figura = Nothing
        BottomLeftFillCol(Shapes, New Chapa With {.Largo = 110, .Ancho = 110}, sol, False)

        Assert.Equal(2, sol.Length)
        ' sol(1) is the 30 × 30 part, which must lie within the hole x 20..80 by y 20..80.
        DentroYSinSolapes({sol(1)}, 20, 80, 20, 80)
    End Sub

    <Fact>
    Sub MultiTorchKeepsAPartOutOfTheBoxOfAnother()
        ' An arch: a part fits under it, inside the arch's box, unless multi-torch mode is on.
        Dim arco As Figura = Pieza(Contorno(0, 0, 20, 0, 20, 60, 80, 60, 80, 0, 100, 0, 100, 100, 0, 100), 1, 5)
        Dim chapa As New Chapa With {.Largo = 140, .Ancho = 110}
        Dim sol() As Figura = Nothing

        ' Each run gets its own copy of the arch.
        Preparar(arco.Copiar(), Rectangulo(30, 30, 1, 5))
        BottomLeftFillCol(Shapes, chapa, sol, False)
        ' With the flag False the square lies under the arch, inside x 20..80, y 0..60.
        DentroYSinSolapes({sol(1)}, 20, 80, 0, 60)

        Preparar(arco.Copiar(), Rectangulo(30, 30, 1, 5))
        BottomLeftFillCol(Shapes, chapa, sol, True)
        ' With the flag True it is placed right of the arch's box, which ends at x = 100.
        Assert.True(sol(1).xMin >= 100)
    End Sub

End Class
