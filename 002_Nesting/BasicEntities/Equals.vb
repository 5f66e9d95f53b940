''' <summary>
''' Comparisons of doubles within a tolerance. The functions without a suffix take mTolerance
''' unless told otherwise; those ending in 3 always take mTolerance3.
''' </summary>
Public Module Equals

    Public Const mTolerance As Double = 0.000001
    Public Const mTolerance2 As Double = 0.01
    Public Const mTolerance3 As Double = 0.001
    ''' <summary>
    ''' The intersection code tests angles against arc limits with this tolerance.
    ''' </summary>
    Public Const ToleranceSmall As Double = 0.0000001

    ' a = b first, so that two equal infinities count as equal.
    Public Function IsEqual(ByVal a As Double, ByVal b As Double, Optional ByVal t As Double = mTolerance) As Boolean
        Return a = b OrElse Math.Abs(a - b) <= t
    End Function

    Public Function IsLess(ByVal a As Double, ByVal b As Double, Optional ByVal t As Double = mTolerance) As Boolean
        ' Values within t of b are neither less nor greater: IsLess(1, 1.0000005) is False.
        Return a < b - t
    End Function

    Public Function IsGreater(ByVal a As Double, ByVal b As Double, Optional ByVal t As Double = mTolerance) As Boolean
        ' IsGreater(1.0000005, 1) is False likewise; the strict tests need a gap larger than t.
        Return a > b + t
    End Function

    Public Function IsLessEqual(ByVal a As Double, ByVal b As Double, Optional ByVal t As Double = mTolerance) As Boolean
        ' For the same t and non-NaN input, IsLessEqual is Not IsGreater, and IsGreaterEqual is
        ' Not IsLess.
        Return a <= b + t
    End Function

    Public Function IsGreaterEqual(ByVal a As Double, ByVal b As Double, Optional ByVal t As Double = mTolerance) As Boolean
        Return a >= b - t
    End Function

    Public Function IsEqual3(ByVal a As Double, ByVal b As Double) As Boolean
        ' IsEqual3(1, 1.0005) is True where IsEqual(1, 1.0005) is False.
        Return IsEqual(a, b, mTolerance3)
    End Function

    Public Function IsLess3(ByVal a As Double, ByVal b As Double) As Boolean
        Return IsLess(a, b, mTolerance3)
    End Function

    Public Function IsGreater3(ByVal a As Double, ByVal b As Double) As Boolean
        Return IsGreater(a, b, mTolerance3)
    End Function

    Public Function IsLessEqual3(ByVal a As Double, ByVal b As Double) As Boolean
        Return IsLessEqual(a, b, mTolerance3)
    End Function

    Public Function IsGreaterEqual3(ByVal a As Double, ByVal b As Double) As Boolean
        Return IsGreaterEqual(a, b, mTolerance3)
    End Function

End Module
