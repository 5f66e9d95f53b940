Public Class NestingTests

    <Fact>
    Sub BottomLeftFillNestsTheColumnsItIsGivenAndReturnsTheirScore()
        Preparar(Rectangulo(100, 50, 2), Rectangulo(40, 20, 3))
        Dim chapa As New Chapa With {.Largo = 300, .Ancho = 150}
        Dim todas() As Figura = Nothing
        Dim puntuacion As Double = BottomLeftFill(Shapes, chapa, todas, False)

        Assert.Equal(5, todas.Length)
        DentroYSinSolapes(todas, 0, chapa.Largo, 0, chapa.Ancho)
        Assert.Equal("5", LeerIni("ActualPart"))
        Assert.True(puntuacion > 0)

        InicializarShapes()
        Dim dos() As Figura = Nothing
        BottomLeftFill({Shapes(0), Shapes(1)}, chapa, dos, False)
        Assert.Equal(2, dos.Length)
    End Sub

End Class
