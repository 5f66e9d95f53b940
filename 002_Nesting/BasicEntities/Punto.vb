Public Class Punto

    Public X As Double
    Public Y As Double

    Public Function Copiar() As Punto
        Return New Punto With {.X = X, .Y = Y}
    End Function

    ''' <summary>True when both coordinates differ by tol at most.</summary>
    Public Function EqualTo(ByVal p As Punto, ByVal tol As Double) As Boolean
        Return Math.Abs(X - p.X) <= tol AndAlso Math.Abs(Y - p.Y) <= tol
    End Function

    Public Shared Function eqlComparer(ByVal tol As Double) As Point2DEqlComparer
        Return New Point2DEqlComparer(tol)
    End Function

    ' Moves and turns give new points, so points shared by two primitives are never moved twice.
    Friend Function Desplazado(ByVal dx As Double, ByVal dy As Double) As Punto
        Return New Punto With {.X = X + dx, .Y = Y + dy}
    End Function

    ''' <summary>The point turned counter-clockwise about c by ang radians.</summary>
    Friend Function Girado(ByVal c As Punto, ByVal ang As Double) As Punto
        Dim cos As Double = Math.Cos(ang)
        Dim sin As Double = Math.Sin(ang)
        Return New Punto With {.X = c.X + (X - c.X) * cos - (Y - c.Y) * sin,
                               .Y = c.Y + (X - c.X) * sin + (Y - c.Y) * cos}
    End Function

    ''' <summary>
    ''' Points are equal when EqualTo holds with the given tolerance. All points share one hash
    ''' code, since near points may fall either side of any grid.
    ''' </summary>
    Public Class Point2DEqlComparer
        Implements IEqualityComparer(Of Punto)

        Private ReadOnly tol As Double

        Public Sub New(ByVal tol As Double)
            Me.tol = tol
        End Sub

        Public Overloads Function Equals(ByVal p1 As Punto, ByVal p2 As Punto) As Boolean Implements IEqualityComparer(Of Punto).Equals
            Return p1.EqualTo(p2, tol)
        End Function

        Public Overloads Function GetHashCode(ByVal p As Punto) As Integer Implements IEqualityComparer(Of Punto).GetHashCode
            Return 0
        End Function

    End Class

End Class
