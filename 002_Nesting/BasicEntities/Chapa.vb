''' <summary>The sheet the parts are nested on: Largo along x, Ancho along y.</summary>
Public Class Chapa

    Public Largo As Double
    Public Ancho As Double

End Class
