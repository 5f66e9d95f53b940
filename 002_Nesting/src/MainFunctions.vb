Option Explicit On

Imports System
Imports BasicEntities

Public Module MainFunctions

    ' devuelve al azar 1 (45 grados) , 2 (90 grados) , 3 (180 grados)
    '                  4 (bloqueo) ,5(mejor angulo) , 2
    Public Function SelectOperator() As Integer

        Dim x As Integer
        Dim y As Integer

        ' x is 1 to 15 with equal chance, so operator 1 comes out 5 times in 15, 2 four times, 3
        ' three times, 4 twice and 5 once.
        x = Int(Rnd() * 15 + 1)

        'caso 1 , 45 grados
        If x <= 5 Then
            y = 1
            'caso 2 90 grados
        ElseIf x <= 9 Then
            y = 2
            'caso 3 180 grados
        ElseIf x <= 12 Then
            y = 3
            'caso 4 bloqueo
        ElseIf x <= 14 Then
            y = 4
            'caso 5 mejor angulo
        ElseIf x = 15 Then
            y = 5
        Else
            y = 2
        End If

        Return y
    End Function


    ''' <summary>
    ''' Expands Figuras into Shapes with one row per copy, sorted by area from largest. Each row
    ''' holds that part in every allowed rotation, with bounds recomputed and its corner at the
    ''' origin.
    ''' </summary>
    Public Sub InicializarShapes()

        Dim i As Integer
        Dim j As Integer
        Dim numShapes As Integer
        Dim max As Integer
        Dim array As Integer()
        Dim areas As Double()
        Dim area As Double
        Dim pt As Integer
        Dim aux As Double
        Dim aux2 As Integer
        Dim p1 As Punto

        max = Figuras.GetUpperBound(0)
        For i = 0 To max Step 1
            ' NShapes counts copies over all part types, so each copy gets its own row in Shapes.
            numShapes = numShapes + Figuras(i).Cantidad
        Next

        If Figuras.Length = 1 Then
            ' UNICO flags a job with a single part type, whatever its Cantidad.
            UNICO = True
        Else
            UNICO = False
        End If

        NShapes = numShapes
        'Inicializo el array(jagged) que van a ir almacenando cada uno de los giros
        'que se van a poder realizar con la figura
        ReDim Shapes(NShapes - 1)
        ReDim array(NShapes - 1)
        ReDim areas(NShapes - 1)

        pt = 0
        ' Each part is moved so its bounding box corner sits at (0,0), the point the rotations
        ' below turn about.
        For i = 0 To max Step 1

            'Coloco la figura de tal forma que la esquina inferior izquierda de su Bounding Box
            '(es decir de su caja contenedora = (xmin,ymin) quede en el punto (0,0) del chapa
            PlaceShape(Figuras(i), 0, 0)

            Figuras(i).Area = Figuras(i).CalcularArea()

        Next

        'Genero la secuencia de pares ordenados (tipo de figura , área correspondiente a dicha figura)

        For i = 0 To max Step 1

            area = Figuras(i).Area
            ' Tipo is the one-based position in Figuras, so an equal Tipo means copies of the same
            ' input part.
            Figuras(i).Tipo = i + 1

            For j = 0 To Figuras(i).Cantidad - 1 Step 1

                If j <= NShapes - 1 Then
                    areas(pt) = area
                    array(pt) = i
                    pt = pt + 1
                End If

            Next
        Next

        ' clasifico las areas de mayor a menor manteniendo el orden entre areas y tipo de figuras
        For i = 0 To NShapes - 1 Step 1
            For j = i To NShapes - 1 Step 1
                ' This is an exchange sort on area, largest first. Every swap also moves the
                ' matching entry of array, so each area stays paired with its part index.
                If (areas(j) > areas(i)) Then
                    aux = areas(i)
                    areas(i) = areas(j)
                    areas(j) = aux
                    aux2 = array(i)
                    array(i) = array(j)
                    array(j) = aux2

                End If
            Next
        Next

        'almaceno en p1 el punto (0,0), para utilizarlo en el posterior giro de las figuras
        p1 = New Punto
        p1.X = 0
        p1.Y = 0

        ' Reallocating here drops the rows created above. Each row is sized and filled again in
        ' the loop below.
        ReDim Shapes(NShapes - 1)

        'almaceno cada tipo de giro en la variable NGiros
        'en Shapes almaceno cada uno de los giros posibles para las figuras
        'El numero total de figuras (Nshapes) está ordenado según su área (de mayor a menor)

        For i = 0 To NShapes - 1 Step 1

            If Figuras(array(i)).KindOfRotation = 0 Then
                ' Equally spaced rotations per KindOfRotation: 72 gives 5 degree steps, 16 gives
                ' 22.5, 8 gives 45, 4 gives 90 and 2 gives 180. Kinds 5 to 8 allow one fixed
                ' angle. A value outside 0 to 8 leaves NGiros as last assigned.
                NGiros = 72
            ElseIf Figuras(array(i)).KindOfRotation = 1 Then
                NGiros = 16
            ElseIf Figuras(array(i)).KindOfRotation = 2 Then
                NGiros = 8
            ElseIf Figuras(array(i)).KindOfRotation = 3 Then
                NGiros = 4
            ElseIf Figuras(array(i)).KindOfRotation = 4 Then
                NGiros = 2
            ElseIf Figuras(array(i)).KindOfRotation = 5 Then
                NGiros = 1
            ElseIf Figuras(array(i)).KindOfRotation = 6 Then
                NGiros = 1
            ElseIf Figuras(array(i)).KindOfRotation = 7 Then
                NGiros = 1
            ElseIf Figuras(array(i)).KindOfRotation = 8 Then
                NGiros = 1
            End If

            If sim Then

                ' With sim each row holds 2 * NGiros entries. Indexes below NGiros are the plain
                ' rotations and the rest are the second set filled further down. Example: NGiros 8
                ' gives indexes 0 to 15.
                ReDim Shapes(i)(2 * (NGiros - 1) + 1)
            Else
                ReDim Shapes(i)(NGiros - 1)
            End If

            'Para cada tipo de figura calculo sus posibles giros de EQUIDISTANCIA ANGULAR, teniendo
            'en cuenta que 360/NGiros grados es la separacion angular entre dos
            'giros consecutivos de la figura
            For j = 0 To NGiros - 1 Step 1

                'almaceno la figura original sobre la que voy a ir haciendo los distintos giros
                'del mismo tipo de figura
                Shapes(i)(j) = Figuras(array(i)).Copiar()


                If Figuras(array(i)).KindOfRotation = 5 Then

                    'Las figuras con giro fijo (tipos 5 a 8) solo admiten un giro:
                    '0, 90, 180 o 270 grados respectivamente

                    Shapes(i)(j).Rotacion = 0
                    Shapes(i)(j).RotarRespectoA(p1, 0)

                ElseIf Figuras(array(i)).KindOfRotation = 6 Then

                    Shapes(i)(j).Rotacion = -90
                    Shapes(i)(j).RotarRespectoA(p1, 90)

                ElseIf Figuras(array(i)).KindOfRotation = 7 Then

                    Shapes(i)(j).Rotacion = -180
                    Shapes(i)(j).RotarRespectoA(p1, 180)

                ElseIf Figuras(array(i)).KindOfRotation = 8 Then

                    Shapes(i)(j).Rotacion = -270
                    Shapes(i)(j).RotarRespectoA(p1, 270)

                Else

                    ' Rotacion records the negative of the angle applied. Example: NGiros 16 and j
                    ' 3 rotate by 67.5 degrees and store -67.5. The division is floating point, so
                    ' fractional steps are kept.
                    Shapes(i)(j).Rotacion = (-360 * j) / NGiros
                    Shapes(i)(j).RotarRespectoA(p1, (360 * j) / NGiros)

                End If

                Shapes(i)(j).KindOfRotation = Figuras(array(i)).KindOfRotation

            Next

            'Si existe simetria llego hasta el doble de giros
            'ahora con las figuras simetricas
            If sim Then
                For j = NGiros To 2 * (NGiros - 1) + 1 Step 1
                    Shapes(i)(j) = Figuras(array(i)).Copiar()

                    If Figuras(array(i)).KindOfRotation = 5 Then

                        ' For the fixed kinds the second entry is the first one turned by 180
                        ' degrees: 5 pairs 0 with 180, 6 pairs 90 with 270, 7 pairs 180 with 0 and
                        ' 8 pairs 270 with 90.
                        Shapes(i)(j).Rotacion = -180
                        Shapes(i)(j).RotarRespectoA(p1, 180)

                    ElseIf Figuras(array(i)).KindOfRotation = 6 Then

                        Shapes(i)(j).Rotacion = -270
                        Shapes(i)(j).RotarRespectoA(p1, 270)

                    ElseIf Figuras(array(i)).KindOfRotation = 7 Then

                        Shapes(i)(j).Rotacion = 0
                        Shapes(i)(j).RotarRespectoA(p1, 0)

                    ElseIf Figuras(array(i)).KindOfRotation = 8 Then

                        Shapes(i)(j).Rotacion = -90
                        Shapes(i)(j).RotarRespectoA(p1, 90)

                    Else
                        ' The second set repeats the first one turned a further 180 degrees.
                        ' Example: NGiros 8 and j 11 rotate by 495 - 180 = 315 degrees, which is
                        ' 135 + 180, and store -315.
                        Shapes(i)(j).Rotacion = ((-360 * j) / NGiros) + 180
                        Shapes(i)(j).RotarRespectoA(p1, ((360 * j) / NGiros) - 180)
                    End If

                    Shapes(i)(j).KindOfRotation = Figuras(array(i)).KindOfRotation
                Next
            End If

        Next

        'Recalculo y almaceno las coordenadas máximas y mínimas de cada figura girada
        'antes de empezar con el algoritmo en sí

        For i = 0 To NShapes - 1 Step 1
            ' Bounds must be recomputed after rotating and before PlaceShape below, because
            ' PlaceShape shifts by the cached xMin and yMin; stale bounds would leave the rotated
            ' copies away from the origin.
            For j = 0 To Shapes(i).GetUpperBound(0) Step 1
                Shapes(i)(j).ObtenerCoordenadasMaxMin()
            Next
        Next

        'Coloco cada figura girada en la posición (0,0)
        For i = 0 To NShapes - 1 Step 1
            For j = 0 To Shapes(i).GetUpperBound(0) Step 1
                PlaceShape(Shapes(i)(j), 0, 0)
            Next
        Next

    End Sub


    ''' <summary>
    ''' Picks one alternative per column of fig, in column order. A column holds the rotations of
    ''' one part copy. Positions are written into fig itself, and sol receives the chosen objects,
    ''' not copies. On cancellation the result is 0 and sol is left unchanged.
    ''' </summary>
    Public Function BottomLeftFillCol(ByRef fig()() As Figura, ByVal chapa As Chapa, ByRef sol() As Figura,
                                      ByVal bMultiTorch As Boolean) As Double

        'fig() es el conjunto de figuras candidatas ordenadas en columnas
        'chapa el rectangulo donde se van a ir colocando la figuras candidatas
        'sol() es el conjunto de figuras que se han seleccionado para colocar en el pliego

        Dim sheet() As Figura = Nothing
        Dim maxAreaNorm As Double
        Dim minAreaSheet As Double
        Dim areaSum As Double
        Dim sizeSheet As Integer
        Dim nSheet As Integer
        Dim out As Boolean
        ' bandera goes False when a column places nothing. Later columns of the same Tipo are then
        ' skipped until the Tipo changes.
        Dim bandera As Boolean

        maxAreaNorm = 0
        areaSum = 0

        bandera = True

        'Recorro por columnas el array
        For i As Integer = 0 To fig.GetUpperBound(0) Step 1

            Dim desplx As Double = 0
            Dim desply As Double = 0

            'Miro si el que voy a analizar es del mismo tipo que el último que he colocado
            'Si en una columna anterior no se pudo colocar ninguna figura (bandera = False),
            'se saltan las columnas de ese mismo tipo
            If sheet IsNot Nothing Then

                If (TiposVblesCtes.currentBW.CancellationPending) Then
                    BottomLeftFillCol = 0
                    Exit Function
                End If

                If fig(i)(0).Tipo = sheet(sheet.GetUpperBound(0)).Tipo Then
                    ' A part of the same Tipo as the last placed one starts at that part's left
                    ' edge and at the bottom, so copies are searched from where the previous copy
                    ' stands.
                    desplx = sheet(sheet.GetUpperBound(0)).Exterior.xMin
                    desply = 0
                    If Not bandera Then
                        Continue For
                    End If
                ElseIf (i > 0 AndAlso (fig(i - 1)(0).Tipo = fig(i)(0).Tipo)) And Not bandera Then
                    Continue For
                ElseIf (i > 0 AndAlso Not (fig(i - 1)(0).Tipo = fig(i)(0).Tipo)) And Not bandera Then
                    'Cambia el tipo de figura: se vuelve a permitir la colocación
                    bandera = True
                End If
            End If

            ' Both trackers start at Double.MinValue, so the first accepted alternative always
            ' wins through the greater-than branch below.
            minAreaSheet = Double.MinValue
            maxAreaNorm = Double.MinValue
            sizeSheet = -1

            Dim xs1 As Double
            Dim Xs As Double = Double.MaxValue
            Dim Ys As Double = Double.MaxValue

            For j As Integer = 0 To fig(i).GetUpperBound(0) Step 1

                Dim bandOut As Boolean
                Dim fig_c As Figura

                'Creamos una copia de la figura para no perderla aunque estemos
                'desplazando constantemente las distintas figuras a lo largo del
                'chapa
                fig_c = fig(i)(j).Copiar()

                If (TiposVblesCtes.currentBW.CancellationPending) Then
                    BottomLeftFillCol = 0
                    Exit Function
                End If

                'Desplazo la figura a su posición inicial y una vez allí la deslizo
                'hasta que deje de solaparse con las demás figuras
                xs1 = desplx

                PlaceShape(fig(i)(j), xs1, desply)

                bandOut = False

                ' ResolveOverlap moves the part and returns True while it still moves. sizeSheet
                ' goes in as bo, so -1 tells the remnant test that no alternative of this column
                ' has been accepted yet.
                While ResolveOverlap(fig(i)(j), sheet, bMultiTorch, sizeSheet)
                    If (TiposVblesCtes.currentBW.CancellationPending) Then
                        Exit Function
                    End If

                    bandOut = False

                    ' If FueraSheet sets out, the part has left the sheet for good. Otherwise it
                    ' gets another try one step further right.
                    If fig(i)(j).FueraSheet(chapa, out, orden) Then
                        'Si la figura ha salido del chapa
                        If out Then
                            bandOut = True
                            Exit While
                        End If

                        xs1 = xs1 + TiposVblesCtes.desplx
                        ' Restoring from fig_c undoes the upward sliding before the part steps
                        ' right by desplx. The retry starts at y = 0, not at desply.
                        fig(i)(j) = fig_c.Copiar()

                        PlaceShape(fig(i)(j), xs1, 0)
                    End If
                End While

                'Comprobamos si la figura esta dentro del pliego
                'la columna en este caso es la i
                If (fig(i)(j).xMax < chapa.Largo) AndAlso (fig(i)(j).yMax < chapa.Ancho) AndAlso (Not bandOut) Then

                    Dim areaSheetFig As Double = AreaSheet(sheet, fig(i)(j))
                    ' The score is placed area per unit of sheet length used, since AreaSheet with
                    ' an array returns a width. Example: 500 already placed, a candidate of area
                    ' 100 and a combined span of 60 give 10. The higher score wins; ties go to the
                    ' narrower span and then to position.
                    Dim areaNorm As Double = (areaSum + fig(i)(j).Area) / areaSheetFig

                    If IsEqual3(areaNorm, maxAreaNorm) Then

                        If IsEqual3(areaSheetFig, minAreaSheet) Then

                            If orden Then

                                If IsLess3(fig(i)(j).xMax, Xs) Then
                                    Xs = fig(i)(j).xMax
                                    sizeSheet = j
                                    minAreaSheet = areaSheetFig
                                    maxAreaNorm = areaNorm
                                End If

                            Else

                                If IsGreater3(fig(i)(j).yMax, Ys) Then
                                    Ys = fig(i)(j).yMax
                                    sizeSheet = j
                                    minAreaSheet = areaSheetFig
                                    maxAreaNorm = areaNorm
                                End If

                            End If


                            ' When right edges match, the lower top edge wins. With matching
                            ' boxes, the centroid further left wins, then the lower one.
                            If IsEqual3(fig(i)(sizeSheet).xMax, fig(i)(j).xMax) Then

                                If IsEqual3(fig(i)(sizeSheet).yMax, fig(i)(j).yMax) Then

                                    Dim centro_s As Punto = fig(i)(sizeSheet).Centroide
                                    Dim Xc As Double = centro_s.X
                                    Dim Yc As Double = centro_s.Y

                                    Dim centro_f As Punto = fig(i)(j).Centroide

                                    Dim Xf As Double = centro_f.X
                                    Dim Yf As Double = centro_f.Y

                                    If IsEqual3(Xf, Xc) Then

                                        If IsLess3(Yf, Yc) Then
                                            sizeSheet = j
                                            minAreaSheet = areaSheetFig
                                            maxAreaNorm = areaNorm
                                        End If

                                    ElseIf IsLess3(Xf, Xc) Then

                                        sizeSheet = j
                                        minAreaSheet = areaSheetFig
                                        maxAreaNorm = areaNorm

                                    End If

                                ElseIf IsGreater3(fig(i)(sizeSheet).yMax, fig(i)(j).yMax) Then

                                    sizeSheet = j
                                    minAreaSheet = areaSheetFig
                                    maxAreaNorm = areaNorm

                                End If

                            ElseIf IsGreater3(fig(i)(sizeSheet).xMax, fig(i)(j).xMax) Then

                                sizeSheet = j
                                minAreaSheet = areaSheetFig
                                maxAreaNorm = areaNorm

                            End If

                        ElseIf IsLess3(areaSheetFig, minAreaSheet) Then
                            sizeSheet = j
                            minAreaSheet = areaSheetFig
                            maxAreaNorm = areaNorm
                        End If


                    ElseIf IsGreater3(areaNorm, maxAreaNorm) Then
                        sizeSheet = j
                        minAreaSheet = areaSheetFig
                        maxAreaNorm = areaNorm

                        If orden Then
                            If (IsLess3(fig(i)(j).xMax, Xs)) Then
                                'almacenamos la posición del eje Xs en el que se ha
                                'parado la figura
                                Xs = fig(i)(j).xMax
                            End If
                        Else

                            If (IsGreater3(fig(i)(j).yMax, Ys)) Then
                                'almacenamos la posición del eje Ys en el que se ha
                                'parado la figura
                                Ys = fig(i)(j).yMax
                            End If
                        End If

                    End If

                End If

                'Si existe remanente y ninguna de las dos primeras figuras de la columna
                'se ha podido colocar, se deja de recorrer la columna
                If sizeSheet = -1 And j = 1 And Not FiguraRemanente Is Nothing Then
                    Exit For
                End If

            Next


            'Si no se ha colocado ninguna figura de la columna se activa el salto de columnas
            If (sizeSheet = -1) Then
                bandera = False
            End If

            'Añadimos la figura seleccionada en su posición definitiva
            'dentro del pliego

            If (sizeSheet <> -1) Then
                ' sheet holds the same object as fig(i)(sizeSheet), not a copy.
                ReDim Preserve sheet(nSheet)
                sheet(nSheet) = fig(i)(sizeSheet)
                nSheet = nSheet + 1
                bandera = True
                areaSum = areaSum + fig(i)(sizeSheet).Area

                ' Reports the count of parts placed so far under Nesting, ActualPart.
                TiposVblesCtes.EscribirIni("Nesting", "ActualPart", CStr(UBound(sheet) + 1))
            End If
        Next

        sol = sheet
        ' The score of the whole layout: placed area per unit of the width it spans. With nothing
        ' placed it is the last column's maxAreaNorm: Double.MinValue, or 0 when fig has no
        ' columns.
        BottomLeftFillCol = If(nSheet = 0, maxAreaNorm, areaSum / AreaSheet(sheet, Nothing))

        Exit Function

    End Function

    ''' <summary>
    ''' Row variant: the part's right edge starts at desplx and x runs negative, so a part counts
    ''' only while xMin stays above -Largo. Scoring matches BottomLeftFillCol apart from the tie
    ''' rules.
    ''' </summary>
    Public Function BottomLeftFillRow(ByRef fig()() As Figura, ByVal chapa As Chapa,
                                      ByRef sol() As Figura, ByVal bMultiTorch As Boolean) As Double

        'fig() es el conjunto de figuras candidatas ordenadas en filas
        'chapa el rectangulo donde se van a ir colocando la figuras candidatas
        'sol() es el conjunto de figuras que se han seleccionado para colocar en el pliego

        Dim sheet() As Figura = Nothing
        Dim maxAreaNorm As Double
        Dim minAreaSheet As Double
        Dim areaSum As Double
        Dim sizeSheet As Integer
        Dim nSheet As Integer
        Dim out As Boolean

        maxAreaNorm = 0
        areaSum = 0

        'Recorro por filas el array


        For i As Integer = 0 To fig.GetUpperBound(0) Step 1

            Dim desplx As Double = 0
            Dim desply As Double = 0

            'Busco la posición de la última figura colocada del mismo tipo

            If Not (sheet Is Nothing) Then

                For j As Integer = 0 To sheet.GetUpperBound(0) Step 1

                    If (fig(i)(0).Tipo = sheet(j).Tipo) Then
                        ' The last placed part of the same Tipo wins, since the loop keeps
                        ' overwriting. The new part starts with its right edge at that part's
                        ' right edge and one desply step above its bottom.
                        desplx = sheet(j).Exterior.xMax
                        desply = sheet(j).Exterior.yMin + TiposVblesCtes.desply
                    End If

                Next

            End If

            minAreaSheet = Double.MinValue
            maxAreaNorm = Double.MinValue
            sizeSheet = -1

            Dim xs1 As Double

            For j As Integer = 0 To fig(i).GetUpperBound(0) Step 1

                Dim bandOut As Boolean

                If (TiposVblesCtes.currentBW.CancellationPending) Then
                    BottomLeftFillRow = 0
                    Exit Function
                End If

                'Desplazo la figura a su posición inicial y una vez allí la deslizo
                'hasta que deje de solaparse con las demás figuras
                xs1 = desplx - (Math.Abs(fig(i)(j).xMax - fig(i)(j).xMin))


                ' Unlike the column variant, no copy is kept: each retry after a step right starts
                ' from the slid position and drops to y = 0.
                PlaceShape(fig(i)(j), xs1, desply)

                bandOut = False

                While ResolveOverlap(fig(i)(j), sheet, bMultiTorch, sizeSheet)
                    If (TiposVblesCtes.currentBW.CancellationPending) Then
                        Exit Function
                    End If

                    bandOut = False

                    If fig(i)(j).FueraSheet(chapa, out, orden) Then
                        'Si la figura ha salido del chapa
                        If out Then
                            bandOut = True
                            Exit While
                        End If

                        xs1 = xs1 + TiposVblesCtes.desplx
                        PlaceShape(fig(i)(j), xs1, 0)

                    End If
                End While

                'Comprobamos si la figura esta dentro del pliego
                If (fig(i)(j).xMin > -chapa.Largo) AndAlso (fig(i)(j).yMax < chapa.Ancho) AndAlso (Not bandOut) Then

                    Dim areaSheetFig As Double = AreaSheet(sheet, fig(i)(j))
                    Dim areaNorm As Double = (areaSum + fig(i)(j).Area) / areaSheetFig


                    If (IsEqual3(areaNorm, maxAreaNorm)) Then

                        If (IsEqual3(areaSheetFig, minAreaSheet)) Then

                            Dim centro_s As Punto = fig(i)(sizeSheet).Centroide
                            Dim Xc As Double = centro_s.X
                            Dim Yc As Double = centro_s.Y

                            Dim centro_f As Punto = fig(i)(j).Centroide
                            Dim Xf As Double = centro_f.X
                            Dim Yf As Double = centro_f.Y

                            ' Ties here prefer the centroid further right, then the lower one.
                            If IsEqual3(Xf, Xc) Then
                                If (Yf < Yc) Then
                                    sizeSheet = j
                                    minAreaSheet = areaSheetFig
                                    maxAreaNorm = areaNorm
                                End If
                            ElseIf (Xf > Xc) Then
                                sizeSheet = j
                                minAreaSheet = areaSheetFig
                                maxAreaNorm = areaNorm
                            End If

                        ElseIf areaSheetFig < minAreaSheet Then
                            sizeSheet = j
                            minAreaSheet = areaSheetFig
                            maxAreaNorm = areaNorm
                        End If

                    ElseIf (areaNorm > maxAreaNorm) Then
                        sizeSheet = j
                        minAreaSheet = areaSheetFig
                        maxAreaNorm = areaNorm
                    End If

                End If


            Next


            If (sizeSheet <> -1) Then
                ReDim Preserve sheet(nSheet)
                sheet(nSheet) = fig(i)(sizeSheet)
                nSheet = nSheet + 1
                areaSum = areaSum + fig(i)(sizeSheet).Area
            End If

        Next

        sol = sheet
        BottomLeftFillRow = If(nSheet = 0, maxAreaNorm, areaSum / AreaSheet(sheet, Nothing))

        Exit Function

    End Function


    Public Function BottomLeftFill(ByRef fig()() As Figura, ByVal chapa As Chapa, ByRef sol() As Figura,
                                   ByVal bMultiTorch As Boolean) As Double

        BottomLeftFill = BottomLeftFillCol(fig, chapa, sol, bMultiTorch)
        Exit Function

    End Function


    Public Function AreaSheet(ByRef sheet() As Figura, ByRef fig As Figura) As Double

        Dim xMin As Double = Double.MaxValue
        Dim yMin As Double = Double.MaxValue

        Dim xMax As Double = Double.MinValue
        Dim yMax As Double = Double.MinValue

        If (sheet IsNot Nothing) Then
            For i As Integer = 0 To sheet.GetUpperBound(0) Step 1
                xMin = Math.Min(sheet(i).xMin, xMin)
                yMin = Math.Min(sheet(i).yMin, yMin)

                xMax = Math.Max(sheet(i).xMax, xMax)
                yMax = Math.Max(sheet(i).yMax, yMax)
            Next
        End If

        If (fig IsNot Nothing) Then
            xMin = Math.Min(fig.xMin, xMin)
            yMin = Math.Min(fig.yMin, yMin)

            xMax = Math.Max(fig.xMax, xMax)
            yMax = Math.Max(fig.yMax, yMax)
        End If

        ' The value is the horizontal span of the combined bounding boxes, not an area. Example:
        ' placed parts spanning x 0..40 and a candidate spanning 30..70 give 70. With both
        ' arguments Nothing the result is negative infinity.
        Return (xMax - xMin)

    End Function


    Public Function AreaSheet(ByRef fig1 As Figura, ByRef fig2 As Figura) As Double

        Dim xMin As Double = Double.MaxValue
        Dim yMin As Double = Double.MaxValue

        Dim xMax As Double = Double.MinValue
        Dim yMax As Double = Double.MinValue

        If (fig1 IsNot Nothing) Then
            xMin = Math.Min(fig1.xMin, xMin)
            yMin = Math.Min(fig1.yMin, yMin)

            xMax = Math.Max(fig1.xMax, xMax)
            yMax = Math.Max(fig1.yMax, yMax)
        End If

        If (fig2 IsNot Nothing) Then
            xMin = Math.Min(fig2.xMin, xMin)
            yMin = Math.Min(fig2.yMin, yMin)

            xMax = Math.Max(fig2.xMax, xMax)
            yMax = Math.Max(fig2.yMax, yMax)
        End If

        Return (xMax - xMin) * (yMax - yMin)

    End Function


    ''' <summary>
    ''' Moves the shape so the lower left corner of its cached bounding box lands on (px, py).
    ''' Example: xMin 3 and yMin -2 placed at (10, 0) shift by (7, 2). Bounds must be current before
    ''' the call.
    ''' </summary>
    Public Sub PlaceShape(ByRef shape As Figura, ByVal px As Double, ByVal py As Double)

        ' Desplazamos la figura al punto (px,py) --> esquina inferior izquierda del bbox

        shape.Desplazar((px - shape.xMin), (py - shape.yMin))

    End Sub


    ''' <summary>
    ''' Returns True while f1 moved or still conflicts, so callers loop until it is False. bo is the
    ''' caller's sizeSheet and only reaches the remnant test.
    ''' </summary>
    Public Function ResolveOverlap(ByRef f1 As Figura, ByRef sheet() As Figura,
                                   ByVal bMultiTorch As Boolean, ByVal bo As Integer) As Boolean

        'La funcion devuelve TRUE para continuar en el bucle del
        'que es llamada y FALSE en caso contrario

        'Si no tenemos ninguna figura dentro del pliego ni remanente
        'debemos de salir de la funcion y devolver FALSE

        ' f1 --> Figura a resolver si solapa
        ' sheet --> Conjunto de figuras ya colocadas en el pliego


        Dim bFueraSheet As Boolean
        Dim bSinOverLap As Boolean
        Dim f2 As New Figura


        ' Nothing is placed and there is no remnant, so there is nothing to avoid.
        If sheet Is Nothing And FiguraRemanente Is Nothing Then
            ResolveOverlap = False
            Exit Function

        ElseIf sheet Is Nothing And FiguraRemanente IsNot Nothing Then
            ' With only a remnant, the pairwise pass gets Nothing and cannot move f1, so the
            ' remnant test alone decides.
            f2 = Nothing

            bFueraSheet = ResolveOverlap(f1, f2, bMultiTorch)

        Else

            For i As Integer = 0 To sheet.GetUpperBound(0) Step 1

                If TiposVblesCtes.currentBW.CancellationPending Then
                    ResolveOverlap = False
                    Exit Function
                End If

                'Antes de pasar a resolver el solapamiento, es necesario
                'saber si las bounding boxes solapan
                If (sheet(i).xMax < f1.xMin OrElse sheet(i).xMin > f1.xMax OrElse
                    (sheet(i).yMax < f1.yMin OrElse sheet(i).yMin > f1.yMax)) And
                    FiguraRemanente Is Nothing Then

                    ' The box test skips a part only when no remnant exists. With a remnant every
                    ' placed part gets the detailed test.
                    bFueraSheet = bFueraSheet Or False

                Else

                    bSinOverLap = ResolveOverlap(f1, sheet(i), bMultiTorch)
                    bFueraSheet = bFueraSheet Or bSinOverLap

                End If

            Next

        End If

        If (FiguraRemanente IsNot Nothing) Then

            'Si no hay solapamiento con las figuras colocadas
            'se comprueba el solapamiento con el remanente
            If Not bFueraSheet Then
                ' The remnant is tested only after a pass in which no placed part moved f1, so
                ' overlaps between parts are settled first.
                bSinOverLap = ResolveIntersectingPrimitivesRemnant(f1, bFueraSheet, bo)

                If (Not bSinOverLap) Then
                    bFueraSheet = bSinOverLap
                Else
                    bFueraSheet = bFueraSheet Or bSinOverLap
                End If
            End If

        End If

        ResolveOverlap = bFueraSheet

        Exit Function

    End Function


    ''' <summary>
    ''' Tests f1 against the remnant outline. True keeps the caller looping; False accepts the
    ''' position or ends the search. Returns False when there is no remnant.
    ''' </summary>
    Public Function ResolveIntersectingPrimitivesRemnant(ByRef f1 As Figura, ByVal b As Boolean, ByVal bo As Integer) As Boolean

        'f1 es la figura en proceso que hay que valorar si se ajusta al remanente

        'TRUE hay interseccion
        'FALSE no hay interseccion

        'Si existe remanente miramos si solapa con sus primitivas

        Dim mayor_yMin As Double = Double.MaxValue
        Dim itr_existe As Boolean
        Dim no_itr As Boolean
        Dim r As Linea
        Dim x As Integer = 0
        Dim par As Boolean = False
        Dim Xs As Double
        Dim i As Integer = 0
        Dim s As New Figura
        Dim p_s As New Polilinea
        Dim nLineasS As Integer = 0
        Dim p As New Polilinea

        Dim Line1 As Integer = -1
        Dim Line2 As Integer = -1
        Dim p_r As New Recta
        Dim p_pto As New Punto


        If FiguraRemanente IsNot Nothing Then
            ' Only a part whose exterior top and right edges stay within the remnant's is tested
            ' further.
            If (FiguraRemanente.yMax >= f1.Exterior.yMax) AndAlso
                (FiguraRemanente.xMax >= f1.Exterior.xMax) Then

                'EN PRIMER LUGAR ME HAGO UNA FIGURA QUE INCLUYA EN EL EXTERIOR LAS LINEAS DEL REMANENTE
                'QUE NO ESTAN SOBRE SU CAJA CONTENEDORA

                If (orden) Then

                    'Creo una sombra del remanente con su misma caja contenedora

                    s.xMin = FiguraRemanente.xMin
                    ' The shadow s takes the remnant's bounding box and only the remnant edges
                    ' that do not lie along a side of that box.
                    s.yMin = FiguraRemanente.yMin
                    s.xMax = FiguraRemanente.xMax
                    s.yMax = FiguraRemanente.yMax

                    p_s = New Polilinea


                    s.Exterior = p_s


                    i = 0

                    'Meto en el exterior de la sombra todas las rectas del contorno
                    'del remanente salvo las que estan sobre los lados de su caja contenedora

                    While (i <> FiguraRemanente.Exterior.Lineas.Count)

                        ' Sides are compared with exact equality, so an edge slightly off a box
                        ' side stays in the shadow.
                        If (Not (FiguraRemanente.Exterior.Lineas(i).A.X = FiguraRemanente.Exterior.xMin _
                                And FiguraRemanente.Exterior.Lineas(i).B.X = FiguraRemanente.Exterior.xMin)) AndAlso
                       (Not (FiguraRemanente.Exterior.Lineas(i).A.X = FiguraRemanente.Exterior.xMax _
                            And FiguraRemanente.Exterior.Lineas(i).B.X = FiguraRemanente.Exterior.xMax)) AndAlso
                       (Not (FiguraRemanente.Exterior.Lineas(i).A.Y = FiguraRemanente.Exterior.yMin _
                            And FiguraRemanente.Exterior.Lineas(i).B.Y = FiguraRemanente.Exterior.yMin)) AndAlso
                       (Not (FiguraRemanente.Exterior.Lineas(i).A.Y = FiguraRemanente.Exterior.yMax _
                            And FiguraRemanente.Exterior.Lineas(i).B.Y = FiguraRemanente.Exterior.yMax)) Then

                            ReDim Preserve s.Exterior.Lineas(nLineasS)

                            s.Exterior.Lineas(nLineasS) = FiguraRemanente.Exterior.Lineas(i)
                            nLineasS = nLineasS + 1

                        End If

                        i = i + 1
                    End While


                    'CREAMOS UN CUADRADO CON LOS VERTICES DE LA CAJA CONTENEDORA DEL FIGURAREMANENTE

                    p = New Polilinea
                    ReDim Preserve p.Lineas(3)

                    p_r = New Recta
                    p_pto = New Punto
                    p_pto.X = s.xMin
                    p_pto.Y = s.yMin
                    p_r.A = p_pto

                    p_pto = New Punto
                    p_pto.X = s.xMin
                    p_pto.Y = s.yMax
                    p_r.B = p_pto

                    p.Lineas(0) = p_r

                    p_r = New Recta
                    p_pto = New Punto
                    p_pto.X = s.xMin
                    p_pto.Y = s.yMax
                    p_r.A = p_pto

                    p_pto = New Punto
                    p_pto.X = s.xMax
                    p_pto.Y = s.yMax
                    p_r.B = p_pto
                    p.Lineas(1) = p_r

                    p_r = New Recta
                    p_pto = New Punto
                    p_pto.X = s.xMax
                    p_pto.Y = s.yMax
                    p_r.A = p_pto

                    p_pto = New Punto
                    p_pto.X = s.xMax
                    p_pto.Y = s.yMin
                    p_r.B = p_pto
                    p.Lineas(2) = p_r

                    p_r = New Recta
                    p_pto = New Punto
                    p_pto.X = s.xMax
                    p_pto.Y = s.yMin
                    p_r.A = p_pto

                    p_pto = New Punto
                    p_pto.X = s.xMin
                    p_pto.Y = s.yMin
                    p_r.B = p_pto

                    p.Lineas(3) = p_r


                    'AHORA HAY QUE DETERMINAR CUALES SON LAS LINEAS DEL CUADRADO
                    'QUE CORTAN AL CONTORNO DE LA SOMBRA

                    'REPRESENTA a CADA LINEA DEL CUADRADO
                    For j As Integer = 0 To 3

                        'REPRESENTA a CADA LINEA DE LA SOMBRA
                        For d As Integer = 0 To (s.Exterior.Lineas.Count - 1)

                            ' Line1 becomes the first box side that crosses the shadow and Line2
                            ' the last one. The loop below needs both set, with Line1 not above
                            ' Line2.
                            par = TieneInterseccion(p.Lineas(j), s.Exterior.Lineas(d))

                            If par Then
                                If Line1 = -1 Then
                                    Line1 = j
                                Else
                                    Line2 = j
                                End If
                            End If
                        Next

                    Next


                    ' Closes the shadow. It runs from the end of the last kept edge to the end of
                    ' side Line1, through the box sides in between, then from the start of side
                    ' Line2 back to the start of the first kept edge.
                    For u As Integer = Line1 To Line2

                        ReDim Preserve s.Exterior.Lineas(nLineasS)

                        If u = Line1 Then

                            p_r = New Recta
                            p_pto = New Punto
                            p_pto = s.Exterior.Lineas(nLineasS - 1).B
                            p_r.A = p_pto

                            p_pto = New Punto
                            p_pto = p.Lineas(Line1).B
                            p_r.B = p_pto
                            s.Exterior.Lineas(nLineasS) = p_r

                        ElseIf u = Line2 Then
                            p_r = New Recta
                            p_pto = New Punto
                            p_pto = p.Lineas(Line2).A
                            p_r.A = p_pto

                            p_pto = New Punto
                            p_pto = s.Exterior.Lineas(0).A
                            p_r.B = p_pto
                            s.Exterior.Lineas(nLineasS) = p_r
                        Else
                            p_r = New Recta
                            p_pto = New Punto
                            p_pto = p.Lineas(u).A
                            p_r.A = p_pto

                            p_pto = New Punto
                            p_pto = p.Lineas(u).B
                            p_r.B = p_pto
                            s.Exterior.Lineas(nLineasS) = p_r
                        End If

                        nLineasS = nLineasS + 1

                    Next

                Else
                    ' Without orden the remnant itself is used, shared rather than copied.
                    s = FiguraRemanente
                End If

                'Vamos a ver si la figura solapa con alguna primitiva del remanente
                par = False
                itr_existe = False
                no_itr = True

                For j As Integer = 0 To (f1.Exterior.Lineas.Count - 1)

                    'creo una recta virtual vertical desde cada
                    'punto de la primitiva hacia arriba

                    r = New Recta(f1.Exterior.Lineas(j).A.X, f1.Exterior.Lineas(j).A.Y,
                                  f1.Exterior.Lineas(j).A.X, Double.MaxValue)
                    x = 0

                    For z As Integer = 0 To (s.Exterior.Lineas.Count - 1)

                        par = TieneInterseccion(f1.Exterior.Lineas(j), s.Exterior.Lineas(z))

                        ' Crossings by an f1 edge whose xMin or yMin matches the shadow's left or
                        ' bottom bound are ignored.
                        If par And Not IsEqual(f1.Exterior.Lineas(j).xMin, s.xMin) _
                           And Not IsEqual(f1.Exterior.Lineas(j).yMin, s.yMin) Then

                            itr_existe = par

                        End If

                        'Recta vertical desde el centro de la caja contenedora de la figura
                        'para contar los cortes con el contorno del remanente
                        r = New Recta(f1.xMin + (f1.xMax - f1.xMin) / 2,
                             f1.yMin + (f1.yMax - f1.yMin) / 2, f1.xMin + (f1.xMax - f1.xMin) / 2,
                             Double.MaxValue)

                        ' Counts crossings along an upward ray from the centre of f1's box.
                        ' Example: 1 crossing puts the centre inside the outline, 2 put it
                        ' outside.
                        par = TieneInterseccion(r, s.Exterior.Lineas(z))

                        If par Then
                            x = x + 1

                        End If

                    Next


                    ' With orden, an odd count is a conflict, meaning the centre is inside the
                    ' shadow. Without orden, an even count is, meaning the centre is outside the
                    ' remnant.
                    If (x Mod 2 = 1) And orden Then

                        no_itr = False

                    ElseIf (x Mod 2 = 0) And Not orden Then

                        no_itr = False
                    End If

                Next

                If Not no_itr Or itr_existe Then

                    If Not orden Then
                        ' Only the cached top bound is raised to one unit above the remnant; the
                        ' outline itself is not moved.
                        f1.yMax = s.yMax + 1
                        If bo = -1 Then
                            ResolveIntersectingPrimitivesRemnant = True
                        Else
                            ResolveIntersectingPrimitivesRemnant = False
                        End If

                    Else

                        par = False
                        itr_existe = False

                        For j As Integer = 0 To (s.Exterior.Lineas.Count - 1)

                            ' Upward rays from the four box corners are tried in turn for each
                            ' shadow edge, stopping at the first hit. The smallest
                            ' ResolveIntersect value over all edges is then used to move f1.
                            r = New Recta(f1.Exterior.xMin, f1.Exterior.yMin, f1.Exterior.xMin, Double.MaxValue)

                            par = TieneInterseccion(r, s.Exterior.Lineas(j))

                            If (par) Then

                                itr_existe = par


                                Xs = ResolveIntersect(r, s.Exterior.Lineas(j))

                                If Xs < mayor_yMin Then
                                    mayor_yMin = Xs
                                End If

                            Else

                                r = New Recta(f1.Exterior.xMax, f1.Exterior.yMax, f1.Exterior.xMax, Double.MaxValue)

                                par = TieneInterseccion(r, s.Exterior.Lineas(j))

                                If (par) Then

                                    itr_existe = par

                                    Xs = ResolveIntersect(r, s.Exterior.Lineas(j))

                                    If Xs < mayor_yMin Then
                                        mayor_yMin = Xs
                                    End If

                                Else

                                    r = New Recta(f1.Exterior.xMin, f1.Exterior.yMax, f1.Exterior.xMin, Double.MaxValue)

                                    par = TieneInterseccion(r, s.Exterior.Lineas(j))

                                    If (par) Then

                                        itr_existe = par

                                        Xs = ResolveIntersect(r, s.Exterior.Lineas(j))

                                        If Xs < mayor_yMin Then
                                            mayor_yMin = Xs
                                        End If

                                    Else


                                        r = New Recta(f1.Exterior.xMax, f1.Exterior.yMin, f1.Exterior.xMax, Double.MaxValue)

                                        par = TieneInterseccion(r, s.Exterior.Lineas(j))

                                        If (par) Then

                                            itr_existe = par

                                            Xs = ResolveIntersect(r, s.Exterior.Lineas(j))

                                            If Xs < mayor_yMin Then
                                                mayor_yMin = Xs
                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        Next

                        If (itr_existe) Then

                            ' Bounds are refreshed right after the move so the checks below see
                            ' the new position.
                            f1.Desplazar(0, mayor_yMin)

                            f1.ObtenerCoordenadasMaxMin()

                        End If

                        ' Positions are rounded to 4 decimals before comparing, so differences
                        ' beyond that precision do not count.
                        If Math.Round(f1.xMax, 4) >= Math.Round(s.xMax, 4) Then

                            ResolveIntersectingPrimitivesRemnant = False

                        ElseIf Math.Round(f1.xMin, 4) < 0 Then
                            ResolveIntersectingPrimitivesRemnant = False
                        ElseIf Math.Round(f1.yMax, 4) >= Math.Round(s.yMax, 4) _
                            OrElse Math.Round(f1.yMin, 4) < 0 Then

                            ' With bo = -1, no alternative of this column has been accepted yet,
                            ' so leaving the shadow's vertical range keeps the search going
                            ' (True). Otherwise the position is given up (False).
                            If Not orden Then

                                ResolveIntersectingPrimitivesRemnant = True

                            ElseIf bo = -1 Then

                                ResolveIntersectingPrimitivesRemnant = True
                            Else
                                ResolveIntersectingPrimitivesRemnant = False
                            End If
                        Else

                            If Not itr_existe Then

                                ResolveIntersectingPrimitivesRemnant = False


                            Else
                                ResolveIntersectingPrimitivesRemnant = True

                            End If

                        End If

                        Exit Function
                    End If

                Else

                    ResolveIntersectingPrimitivesRemnant = False
                    Exit Function
                End If

                'Si la figura no cabe en el remanente

            ElseIf (Not orden) And (FiguraRemanente.yMax < f1.Exterior.yMax) Then

                ' Without orden, a part reaching above the remnant keeps the caller looping.
                ResolveIntersectingPrimitivesRemnant = True
                Exit Function
            Else

                ResolveIntersectingPrimitivesRemnant = False
                Exit Function

            End If

        End If

    End Function

    ''' <summary>
    ''' Loops until neither check moves f1. The only other exit is cancellation, which returns False
    ''' even if f1 already moved.
    ''' </summary>
    Public Function ResolveOverlap(ByRef f1 As Figura, ByRef f2 As Figura,
                                   ByVal bMultiTorch As Boolean) As Boolean

        'Resuelve los siguientes casos de solapamiento entre las
        'primitivas de dos figuras :
        '1. Solapamiento entre pares de primitivas
        'pertenecientes a figuras distintas
        '2. Solapamiento entre todas las primitivas de la figura f1 con
        ' los huecos de la figura f2
        'Si se resuelve algún tipo de solapamiento se desplaza la figura f1
        'Devuelve TRUE si la figura f1 ha cambiado de posición, FALSE en caso contrario

        Dim bSolapamiento As Boolean = True
        Dim bCambioPosicion As Boolean = False

        'Repetiremos el bucle hasta que las figuras f1 y f2 no se solapen
        'ninguna de sus primitivas

        While bSolapamiento

            If TiposVblesCtes.currentBW.CancellationPending Then
                ResolveOverlap = False
                Exit Function
            End If

            bSolapamiento = ResolveIntersectingPrimitives(f1, f2)

            bSolapamiento = bSolapamiento OrElse ResolveContainedShapes(f1, f2, bMultiTorch)

            bCambioPosicion = bCambioPosicion Or bSolapamiento

        End While

        ResolveOverlap = bCambioPosicion

        Exit Function

    End Function

    ''' <summary>
    ''' Moves f1 up for each crossing between its exterior edges and the exterior and hole edges of
    ''' f2. f2.Interior must be an array, possibly empty, never Nothing.
    ''' </summary>
    Public Function ResolveIntersectingPrimitives(ByRef f1 As Figura, ByRef f2 As Figura) As Boolean

        Dim bSolapamiento As Boolean = False
        Dim Polilinea1 As Polilinea
        Dim Polilinea2 As Polilinea

        Dim Xs As Double

        'Nos devuelve TRUE si existe solapamiento y
        'FALSE en caso en el que no exista

        If f1 IsNot Nothing Then
            Polilinea1 = f1.Exterior

        End If

        If f2 IsNot Nothing Then
            Polilinea2 = f2.Exterior
        End If


        If f1 IsNot Nothing And f2 IsNot Nothing Then

            'Miramos si existe solapamiento entre la figura f1 y f2

            For x As Integer = 0 To (Polilinea1.NLineas - 1)
                For y As Integer = 0 To (Polilinea2.NLineas - 1)

                    If TiposVblesCtes.currentBW.CancellationPending Then
                        ResolveIntersectingPrimitives = False
                        Exit Function
                    End If

                    '      XMAX1 < XMIN2 OR XMIN1 > XMAX2 OR YMAX1 < YMIN2 OR YMIN1 > YMAX2 THEN sin interseccion
                    If Polilinea1.Lineas(x).xMax < Polilinea2.Lineas(y).xMin - 0.00002 _
                    OrElse Polilinea1.Lineas(x).xMin > Polilinea2.Lineas(y).xMax + 0.00002 _
                    OrElse Polilinea1.Lineas(x).yMax < Polilinea2.Lineas(y).yMin - 0.00002 _
                    OrElse Polilinea1.Lineas(x).yMin > Polilinea2.Lineas(y).yMax + 0.00002 Then

                    Else

                        ' Reached only when the edge boxes come within 0.00002 of each other, so
                        ' touching edges still get the exact crossing test.
                        Dim linea2 As Linea = Polilinea2.Lineas(y)

                        If TieneInterseccion(Polilinea1.Lineas(x), linea2) Then
                            Xs = ResolveIntersect(Polilinea1.Lineas(x), linea2)

                            ' An unbounded result and a negative one both mean no move. A positive
                            ' result is padded by the desply step. Example: 3.5 with desply 0.1
                            ' moves f1 up 3.6.
                            If Xs >= Double.MaxValue Then
                                Xs = 0
                            End If

                            'Si el desplazamiento es negativo no existe solapamiento
                            If Xs >= 0 Then
                                Xs += TiposVblesCtes.desply
                            Else
                                Xs = 0
                            End If

                            ' The flag is set by any pair that moves f1; a zero shift leaves it as
                            ' it is.
                            If Xs <> 0 Then
                                bSolapamiento = True
                                f1.Desplazar(0, Xs)
                            End If
                        End If

                    End If

                Next
                'Nuevo for para chequear el solapamiento entre una primitiva de la figura f1 con los huecos
                'de la figura f2

                For j As Integer = 0 To f2.Interior.GetUpperBound(0) Step 1

                    For q As Integer = 0 To (f2.Interior(j).NLineas - 1)

                        If TiposVblesCtes.currentBW.CancellationPending Then
                            ResolveIntersectingPrimitives = False
                            Exit Function
                        End If

                        '      XMAX1 < XMIN2 OR XMIN1 > XMAX2 OR YMAX1 < YMIN2 OR YMIN1 > YMAX2 THEN sin interseccion
                        If Polilinea1.Lineas(x).xMax < f2.Interior(j).Lineas(q).xMin - 0.00002 _
                        OrElse Polilinea1.Lineas(x).xMin > f2.Interior(j).Lineas(q).xMax + 0.00002 _
                        OrElse Polilinea1.Lineas(x).yMax < f2.Interior(j).Lineas(q).yMin - 0.00002 _
                        OrElse Polilinea1.Lineas(x).yMin > f2.Interior(j).Lineas(q).yMax + 0.00002 Then

                        Else

                            If TieneInterseccion(Polilinea1.Lineas(x), f2.Interior(j).Lineas(q)) Then
                                Xs = ResolveIntersect(Polilinea1.Lineas(x), f2.Interior(j).Lineas(q))


                                If Xs >= Double.MaxValue Then
                                    Xs = 0
                                End If

                                'Si el desplazamiento es negativo no existe solapamiento

                                If Xs >= 0 Then
                                    Xs += TiposVblesCtes.desply
                                Else
                                    Xs = 0
                                End If

                                If Xs <> 0 Then
                                    bSolapamiento = True
                                    f1.Desplazar(0, Xs)
                                End If

                            End If

                        End If

                    Next
                Next



            Next

        End If

        ResolveIntersectingPrimitives = bSolapamiento

        Exit Function

    End Function

    ''' <summary>
    ''' Returns True only when f1 was moved up out of f2. An f1 lying inside a closed hole of f2
    ''' counts as clear.
    ''' </summary>
    Public Function ResolveContainedShapes(ByRef f1 As Figura, ByRef f2 As Figura,
                                           ByVal bMultiTorch As Boolean) As Boolean

        'Miro a ver si la figura f1 esta dentro de la f2 o de alguno de sus huecos.
        'Se traza una recta vertical desde el punto inferior de f1 y se cuentan
        'los cortes con las primitivas de los huecos y del exterior de f2

        Dim p_interiores As List(Of Punto)
        Dim p_exteriores As List(Of Punto)

        Dim Recto As Linea
        Dim numSolape As List(Of Punto)
        Dim p As Polilinea
        Dim desp_vert As Double

        Dim CoordenadaX As Double

        If Not TiposVblesCtes.currentBW.CancellationPending Then

            If (f1 IsNot Nothing) And (f2 IsNot Nothing) Then

                If (EstaDentro(f1, f2, bMultiTorch)) Then

                    p = f2.Exterior

                    'Busco la coordenada X del punto inferior de la figura f1

                    For i As Integer = 0 To f1.Exterior.Lineas.GetUpperBound(0) Step 1
                        If IsEqual3(f1.Exterior.Lineas(i).yMin, f1.yMin) Then
                            ' The last edge touching f1.yMin gives the ray's x, at the lowest
                            ' point of f1.
                            CoordenadaX = f1.Exterior.Lineas(i).SacarXPuntoInferior(f1.yMin)
                        End If
                    Next

                    Recto = New Recta(CoordenadaX, f1.yMin, CoordenadaX, Double.MaxValue)


                    p_interiores = New List(Of Punto)

                    'Rellenamos la variable p_interiores recorriendo los huecos de la figura f2
                    For j As Integer = 0 To f2.Interior.GetUpperBound(0) Step 1

                        'Buscamos las intersecciones de la recta Recto con las primitivas del hueco
                        'de la figura f2
                        numSolape = IntersectionNumber(Recto, f2.Interior(j).Lineas)

                        'Si el numero de cortes es impar y el hueco esta cerrado, f1 cabe en el hueco
                        'cuando su caja contenedora queda dentro de la del hueco
                        If (numSolape.Count Mod 2 = 1) And
                            IsEqual(f2.Interior(j).Lineas(0).A.X, f2.Interior(j).Lineas(f2.Interior(j).Lineas.Count - 1).B.X) And
                            IsEqual(f2.Interior(j).Lineas(0).A.Y, f2.Interior(j).Lineas(f2.Interior(j).Lineas.Count - 1).B.Y) Then

                            ' Odd crossings, a closed hole and f1's box inside the hole's box mean
                            ' f1 sits in the hole and needs no move.
                            If IsGreaterEqual3(f1.xMin, f2.Interior(j).xMin) AndAlso
                               IsLessEqual3(f1.xMax, f2.Interior(j).xMax) AndAlso
                               IsGreaterEqual3(f1.yMin, f2.Interior(j).yMin) AndAlso
                               IsLessEqual3(f1.yMax, f2.Interior(j).yMax) Then

                                ResolveContainedShapes = False
                                Exit Function

                            End If

                        End If

                        'Guardamos las intersecciones con el hueco de la figura f2

                        p_interiores.AddRange(numSolape)

                    Next


                    'variable donde guardamos todos los puntos de intersección con las líneas del
                    'exterior de la figura f2

                    p_exteriores = IntersectionNumber(Recto, p.Lineas)

                    'Si no existen puntos de intersección o el número de cortes es par y no se ha activado
                    'la bandera bMultiTorch, no hay solapamiento

                    If (p_exteriores.Count = 0) Or ((p_exteriores.Count Mod 2 = 0) And Not bMultiTorch) Then
                        'No hay solapamiento
                        desp_vert = 0
                    Else

                        'Buscamos la mínima distancia positiva desde el yMin de la figura f1
                        'hasta el cruce con los huecos o las lineas del exterior de la figura f2.


                        If Math.Round(p_exteriores(0).Y - f1.yMin, 8) > 0 Then
                            ' The shift is the smallest positive gap from f1.yMin to any crossing,
                            ' on the exterior or in a hole. Gaps that round to 0 at 8 decimals are
                            ' skipped. Example: yMin 10 with crossings at 10, 25 and 40 gives 15,
                            ' plus desply. If no gap is positive, f1 moves by desply alone.
                            desp_vert = p_exteriores(0).Y - f1.yMin
                        End If

                        For z As Integer = 0 To p_exteriores.Count - 1 Step 1

                            If IsEqual3(desp_vert, 0) OrElse desp_vert > p_exteriores(z).Y - f1.yMin Then

                                If Math.Round(p_exteriores(z).Y - f1.yMin, 8) > 0 Then
                                    desp_vert = p_exteriores(z).Y - f1.yMin
                                End If

                            End If

                        Next

                        For z As Integer = 0 To p_interiores.Count - 1 Step 1

                            If IsEqual3(desp_vert, 0) OrElse desp_vert > p_interiores(z).Y - f1.yMin Then

                                If Math.Round(p_interiores(z).Y - f1.yMin, 8) > 0 Then
                                    desp_vert = p_interiores(z).Y - f1.yMin
                                End If

                            End If

                        Next

                        'Sumo a desp_vert el valor de desplazamiento mínimo
                        'de TiposVblesCtes


                        f1.Desplazar(0, (desp_vert + TiposVblesCtes.desply))

                        ResolveContainedShapes = True

                    End If

                End If

            End If

        End If


        Exit Function

    End Function

    ''' <summary>
    ''' Returns the crossings of r with lineas, one point per location. lineas must not be empty.
    ''' </summary>
    Private Function IntersectionNumber(ByVal r As Linea, ByVal lineas() As Linea) As List(Of Punto)

        Dim eql As Punto.Point2DEqlComparer

        'Si la polilinea esta cerrada los puntos de corte se comparan con una tolerancia de 0.001
        If IsEqual(lineas(0).A.X, lineas(lineas.GetUpperBound(0)).B.X) And IsEqual(lineas(0).A.Y, lineas(lineas.GetUpperBound(0)).B.Y) Then
            ' On a closed outline, crossings closer than 0.001 count as one.
            eql = Punto.eqlComparer(mTolerance3)
        Else
            eql = Punto.eqlComparer(mTolerance2)
        End If

        Dim p As New List(Of Punto)

        For x As Integer = 0 To lineas.GetUpperBound(0) Step 1

            'Las rectas verticales no se tienen en cuenta

            Dim p2 As Punto()
            p2 = {}
            ' Vertical straight edges run along the ray and give no single crossing, so they are
            ' skipped.
            If Not TypeOf lineas(x) Is Recta OrElse Not IsEqual3(lineas(x).A.X, lineas(x).B.X) Then
                mObtenerPuntosInterseccion.ObtenerPuntosInterseccion(r, lineas(x), p2)

                Dim pt1 As Punto = New Punto()

                If TypeOf lineas(x) Is Circulo Then
                    ' A circle hit 0 or 2 times leaves the parity unchanged and adds nothing; a
                    ' single hit counts.
                    If (p2.GetUpperBound(0) = -1 OrElse p2.GetUpperBound(0) = 1) Then
                        Continue For
                    End If
                Else
                    ' For other edges a hit at the left end point is dropped, so a vertex shared
                    ' by two edges counts once.
                    If (lineas(x).A.X < lineas(x).B.X) Then
                        pt1 = lineas(x).A
                    Else
                        pt1 = lineas(x).B
                    End If
                End If

                For i As Integer = 0 To p2.GetLength(0) - 1 Step 1

                    'Se descartan los cortes en el extremo izquierdo de la primitiva
                    'y los puntos repetidos
                    If TypeOf lineas(x) Is Circulo OrElse Not p2(i).EqualTo(pt1, ToleranceSmall) Then
                        If Not p.Contains(p2(i), eql) Then
                            p.Add(p2(i))
                        End If
                    End If

                Next
            End If
        Next

        Return p

    End Function

    ''' <summary>
    ''' Returns the perpendicular to rec through p. Example: rec from (0,0) to (2,2) has slope 1, so
    ''' q is -1, and p = (1,3) gives y = -x + 4. A horizontal rec gives a vertical line and a
    ''' vertical rec a horizontal one; other lines are cut at x = ±99999.
    ''' </summary>
    Public Function Perpendicular(ByRef rec As Recta, ByVal p As Punto) As Recta

        Dim m As Double
        Dim q As Double
        Dim per As Recta

        ' Rounding the slope to 12 decimals turns a near-horizontal edge into an exact zero and so
        ' into a vertical perpendicular.
        m = Math.Round((rec.B.Y - rec.A.Y) / (rec.B.X - rec.A.X), 12)
        q = -(1 / m)

        Dim n As Double = p.Y - q * p.X

        If Double.IsInfinity(q) Then
            per = New Recta(p.X, Double.MaxValue, p.X, Double.MinValue)
        ElseIf q = 0 Then
            per = New Recta(Double.MinValue, n, Double.MaxValue, n)
        Else
            per = New Recta(-99999, q * -99999 + n, 99999, q * 99999 + n)
        End If
        Perpendicular = per

        Return Perpendicular

    End Function


    Public Function EstaDentro(ByRef f1 As Figura, ByRef f2 As Figura,
                               ByVal bMultiTorch As Boolean) As Boolean

        'Con bMultiTorch devuelve TRUE si las bounding boxes de f1 y f2 solapan
        'Sin bMultiTorch devuelve TRUE si la bounding box de f1 esta dentro de la de f2
        'Debe de devolver FALSE en cualquier otro supuesto

        'Recalculamos las coordenadas máximas y mínimas de la figura tras desplazarla
        f1.ObtenerCoordenadasMaxMin()

        If bMultiTorch Then

            If (IsGreaterEqual3(f2.yMin, f1.yMax) Or IsGreaterEqual3(f2.xMin, f1.xMax)) _
                        Or (IsLessEqual3(f2.yMax, f1.yMin) Or IsLessEqual3(f2.xMax, f1.xMin)) _
                  Or (IsGreaterEqual3(f1.yMin, f2.yMax) And IsGreaterEqual3(f1.xMin, f2.xMax)) _
                        Or (IsLessEqual3(f1.yMax, f2.yMin) And IsLessEqual3(f1.xMax, f2.xMin)) Then

                EstaDentro = False
            Else
                EstaDentro = True
            End If
            'En otro caso nos aseguramos que la figura este dentro del exterior de la otra
        Else

            If (IsGreaterEqual3(f1.xMin, f2.xMin)) _
            AndAlso (IsLessEqual3(f1.xMax, f2.xMax)) _
            AndAlso IsGreaterEqual3(f1.yMin, f2.yMin) _
            AndAlso (IsLessEqual3(f1.yMax, f2.yMax)) Then

                EstaDentro = True
            Else
                EstaDentro = False
            End If
        End If
        Exit Function
    End Function


    ''' <summary>
    ''' Builds a neighbour of order from fresh copies. opt 0 copies as is, 1 moves one column, 2
    ''' swaps two, 3 and 4 rotate that many leading columns cyclically, and 5 picks the count at
    ''' random.
    ''' </summary>
    Public Function GenerarVecinos(ByRef order()() As Figura, ByVal opt As Integer) As Figura()()
        'Genera un vecino con alguna alteración de su array de figuras. Uno de los vecinos se
        'puede quedar igual que la Solucion Seleccionada
        Dim imi As Integer
        Dim ifi As Integer
        Dim VecGen()() As Figura
        Dim aux As Integer()
        Dim aux2 As Integer()
        Dim rec As Integer
        Dim temp As Integer

        ReDim VecGen(order.GetUpperBound(0))

        For y As Integer = 0 To order.GetUpperBound(0)
            ReDim VecGen(y)(order(y).GetUpperBound(0))


        Next


        Select Case opt

            Case 0 ' el mismo vecino

                For n As Integer = 0 To order.GetUpperBound(0) Step 1
                    CopiarFiguraSheet(order, VecGen, n, n)
                Next

            Case 1 ' Vecino intercambiando 2 figuras de la secuencia

                ReDim aux(1)
                ReDim aux2(order.GetUpperBound(0))

                For j As Integer = 0 To order.GetUpperBound(0) Step 1
                    aux2(j) = j
                Next

                For j As Integer = 0 To 1 Step 1

                    ' Two different columns drawn from all of them: imi, then ifi.
                    rec = Aleatorio(aux2.GetUpperBound(0) + 1)

                    aux(j) = aux2(rec - 1)

                    ' Corremos el array aux2
                    For k As Integer = rec - 1 To aux2.GetUpperBound(0) - 1 Step 1
                        aux2(k) = aux2(k + 1)
                    Next

                    ReDim Preserve aux2(aux2.GetUpperBound(0) - 1)

                Next


                imi = aux(0)
                ifi = aux(1)


                temp = 0

                'Se recorren todos los elementos de order; el elemento imi se copia en la posición ifi
                'y el resto se desplaza una posición

                For x As Integer = 0 To order.GetUpperBound(0) Step 1
                    ' Example with imi 0, ifi 1 and four columns: column 0 goes to slot 1, 1 to 0,
                    ' 2 to 2 and 3 to 3.
                    If x = imi Then
                        CopiarFiguraSheet(order, VecGen, x, ifi)
                        temp = temp - 1
                    ElseIf temp = ifi Then
                        temp = temp + 1
                        CopiarFiguraSheet(order, VecGen, x, temp)
                    Else
                        CopiarFiguraSheet(order, VecGen, x, temp)
                    End If
                    temp = temp + 1
                Next

            Case 2 ' 2 opt swap

                ReDim aux(1)
                ReDim aux2(order.GetUpperBound(0))

                For j As Integer = 0 To order.GetUpperBound(0) Step 1
                    aux2(j) = j
                Next

                For j As Integer = 0 To 1 Step 1

                    rec = Aleatorio(aux2.GetUpperBound(0) + 1)

                    aux(j) = aux2(rec - 1)

                    ' Corremos el array aux2
                    For k As Integer = rec - 1 To aux2.GetUpperBound(0) - 1 Step 1
                        aux2(k) = aux2(k + 1)
                    Next

                    ReDim Preserve aux2(aux2.GetUpperBound(0) - 1)

                Next

                imi = aux(0)
                ifi = aux(1)

                ' Every slot is filled first. CopiarFiguraSheet then overwrites only where the
                ' Tipo differs, so swapping two columns of the same Tipo leaves the neighbour as
                ' it was.
                For x As Integer = 0 To order.GetUpperBound(0) Step 1
                    CopiarFiguraSheet(order, VecGen, x, x)
                Next


                CopiarFiguraSheet(order, VecGen, imi, ifi)
                CopiarFiguraSheet(order, VecGen, ifi, imi)


                ' Vecino: rotación de varias posiciones

            Case 3, 4, 5

                If opt = 5 Then
                    ' opt becomes 1 to the upper bound of order. With 1 the cycle maps a column
                    ' onto itself.
                    opt = Aleatorio(order.GetUpperBound(0))
                End If

                Dim ciclo(opt - 1) As Integer
                Dim pos As Integer

                Dim aux3(opt - 1) As Integer

                For j As Integer = 0 To opt - 1
                    aux3(j) = j
                Next

                ' ciclo becomes a random permutation of 0 to opt - 1, drawn from aux3 and closing
                ' the gap after each draw.
                For j As Integer = 0 To opt - 1

                    pos = Aleatorio(aux3.GetUpperBound(0))

                    ciclo(j) = aux3(pos - 1)

                    ' Corremos el array aux3
                    For k As Integer = pos - 1 To aux3.GetUpperBound(0) - 1 Step 1
                        aux3(k) = aux3(k + 1)
                    Next

                    ReDim Preserve aux3(aux3.GetUpperBound(0) - 1)

                Next


                For x As Integer = 0 To order.GetUpperBound(0) Step 1
                    CopiarFiguraSheet(order, VecGen, x, x)
                Next

                ' Cycle: column ciclo(0) goes to ciclo(1), and so on, and ciclo(opt - 1) goes back to
                ' ciclo(0). order needs at least opt columns.
                For x As Integer = 0 To opt - 2 Step 1
                    CopiarFiguraSheet(order, VecGen, ciclo(x), ciclo(x + 1))
                Next

                CopiarFiguraSheet(order, VecGen, ciclo(opt - 1), ciclo(0))

        End Select

        GenerarVecinos = VecGen

        Exit Function

    End Function

    ''' <summary>
    ''' Copies column orig into slot dest only when the slot is empty or the Tipo at orig differs
    ''' from the Tipo order holds at dest. Each Figura is duplicated with Copiar, and the slot takes
    ''' the length of order(orig).
    ''' </summary>
    Private Sub CopiarFiguraSheet(ByRef order()() As Figura, ByRef vec()() As Figura, ByVal orig As Integer, ByVal dest As Integer)

        If vec(dest)(0) Is Nothing OrElse Not (order(orig)(0).Tipo = order(dest)(0).Tipo) Then
            ReDim vec(dest)(order(orig).GetUpperBound(0))
            For z As Integer = 0 To order(orig).GetUpperBound(0) Step 1


                vec(dest)(z) = order(orig)(z).Copiar()

            Next
        End If

    End Sub


    ' Genera un valor aleatorio entre uno y el valor límite
    Public Function Aleatorio(ByVal limite As Integer) As Integer
        ' Rnd lies in [0, 1), so the result is 1 to limite when limite is 1 or more, and 1 when it
        ' is 0.
        Return Int(limite * Rnd() + 1)
    End Function


    ' Expresar el valor de un nº sustituyendo las comas por puntos
    Public Function FormatoNum(ByVal num As Double) As String
        Dim cadena As String
        ' Gives at least one and at most eight decimals, with a point whatever the culture's
        ' separator. Example: 3 gives "3.0" and 2.125 gives "2.125".
        cadena = Replace(Format(num, "0.0#######"), ",", ".")
        Return cadena
    End Function

    ''' <summary>
    ''' Maps |alfa| into the quadrant of (x, y), checking the cases in the order written, so points
    ''' on an axis take the first matching case. Example: alfa π/6 with x &lt; 0 and y &gt; 0 gives
    ''' 5π/6. Magnitudes above π come back unchanged.
    ''' </summary>
    Public Function Cuadrantes(ByVal alfa As Double, ByVal x As Double, ByVal y As Double) As Double

        Dim beta As Double

        beta = Math.Abs(alfa)

        If (IsLessEqual3(beta, Math.PI / 2)) Then

            If (IsLessEqual3(x, 0) AndAlso IsGreaterEqual3(y, 0)) Then
                'Segundo cuadrante
                Cuadrantes = Math.PI - beta
            ElseIf (IsLessEqual3(x, 0) AndAlso IsLessEqual3(y, 0)) Then
                'Tercer cuadrante
                Cuadrantes = Math.PI + beta
            ElseIf (IsGreaterEqual3(x, 0) AndAlso IsLessEqual3(y, 0)) Then
                'Cuarto cuadrante
                Cuadrantes = (2 * Math.PI) - beta
            Else
                Cuadrantes = beta
            End If

        ElseIf (beta > Math.PI / 2) AndAlso (IsLessEqual3(beta, Math.PI)) Then
            If (IsGreaterEqual3(x, 0) AndAlso IsGreaterEqual3(y, 0)) Then
                'Primer cuadrante
                Cuadrantes = Math.PI - beta
            ElseIf (IsLessEqual3(x, 0) AndAlso IsLessEqual3(y, 0)) Then
                'Tercer cuadrante
                Cuadrantes = (2 * Math.PI) - beta
            ElseIf (IsGreaterEqual3(x, 0) AndAlso IsLessEqual3(y, 0)) Then
                'Cuarto Cuadrante
                Cuadrantes = Math.PI + beta
            Else
                Cuadrantes = beta
            End If
        Else
            Cuadrantes = beta
        End If

        Exit Function

    End Function

    ''' <summary>
    ''' Mirrors |alfa| across the vertical axis: π - |alfa| up to π and 3π - |alfa| beyond. Example:
    ''' π/3 gives 2π/3 and 3π/2 gives 3π/2. The sign of alfa is dropped.
    ''' </summary>
    Public Function SimetriaAngulo(ByVal alfa As Double) As Double

        Dim beta As Double


        beta = Math.Abs(alfa)

        If (beta <= Math.PI) Then
            SimetriaAngulo = Math.PI - beta
        Else
            SimetriaAngulo = (3 * Math.PI) - beta
        End If

        Exit Function

    End Function

End Module
