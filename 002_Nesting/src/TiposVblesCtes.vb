''' <summary>
''' The state a caller fills before nesting: the part types, the flags, the steps, the
''' BackgroundWorker that can cancel the work and the INI file that receives the progress.
''' </summary>
Public Module TiposVblesCtes

    ''' <summary>The part types to nest; InicializarShapes expands them into Shapes.</summary>
    Public Figuras() As Figura
    Public Shapes()() As Figura
    Public NShapes As Integer
    Public NGiros As Integer
    Public UNICO As Boolean
    Public sim As Boolean
    Public orden As Boolean
    ''' <summary>The remnant to nest onto; Nothing nests onto the whole sheet.</summary>
    Public FiguraRemanente As Figura
    ''' <summary>The step right on a retry.</summary>
    Public desplx As Double
    ''' <summary>The padding added on each upward push.</summary>
    Public desply As Double
    Public currentBW As BackgroundWorker
    Public INIpath As String

    <Runtime.InteropServices.DllImport("kernel32", EntryPoint:="WritePrivateProfileString")>
    Private Function WritePrivateProfileString(ByVal section As String, ByVal key As String, ByVal val As String, ByVal filePath As String) As Long
    End Function

    ''' <summary>Writes Key = Value under Section of INIpath, commas in Value becoming dots.</summary>
    Public Sub EscribirIni(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        Value = Replace(Value, ",", ".")
        WritePrivateProfileString(Section, Key, Value, INIpath)
    End Sub

End Module
