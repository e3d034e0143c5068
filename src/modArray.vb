' Numeric helpers that clone, average, smooth, stretch, shrink, rescale, sort and summarise Double
' arrays, plus window ("candle") bucketing and ranking of local peaks. Most array-returning
' functions build a new result and, when their length check fails or any step raises, drop to an
' Err_Clean label that returns a byte copy of the input (a one-element zero array when the input
' is empty) instead of raising. fnNum_ArrayResizeX chains fnNum_Interpolate, which itself runs
' fnNum_ArraySmoothY, with fnNum_ArrayShrink. Several routines pair fnNum_MaxMinGet with
' fnNum_ArrayResizeY to stretch results back to the input's original extremes. No module-level
' state is kept, though the shuffle reseeds the shared Rnd generator.
Option Explicit On

Imports System.Buffer

Module modArray

#Region "ID;ARRAY;0.0.0"



    ' GENERAL ARRAY FUNCTIONS AND SUBROUTINES. VERSION 0.0.0


    ' ##################################################################################################
    ' #####                                MAKE AN EXACT CLONE OF AN ARRAY                         #####
    ' ##################################################################################################
    Public Function fnNum_ArrayClone(ByRef SourceData() As Double) As Double()
        ' Copies by bytes rather than by element: ByteLength gives the whole array's size (8 bytes
        ' per Double, so 40 for five items) and BlockCopy moves that many bytes into a new array
        ' of the same bounds. An empty input (UBound -1) skips the copy and returns the
        ' one-element zero array declared next, so callers get at least one element.
        On Error GoTo Err_Clean
        Dim DataOut(0) As Double
        If (UBound(SourceData) >= 0) Then
            ReDim DataOut(UBound(SourceData))
            BlockCopy(SourceData, 0, DataOut, 0, ByteLength(SourceData))
        End If
        fnNum_ArrayClone = DataOut
        Exit Function

' Reached only when the copy above raises; the same copy is retried under Resume Next so the
' function hands back an array instead of passing the error on.
Err_Clean:
        On Error Resume Next
        Dim DataBack(0) As Double
        If (UBound(SourceData) >= 0) Then
            ReDim DataBack(UBound(SourceData))
            BlockCopy(SourceData, 0, DataBack, 0, ByteLength(SourceData))
        End If
        fnNum_ArrayClone = DataBack
        Exit Function
    End Function 'End fnNum_ArrayClone()



    ' ##################################################################################################
    ' #####                   FIND THE AVERAGE OF ALL VALUES IN A DOUBLE ARRAY                         #####
    ' ##################################################################################################
    Public Enum averageStyle
        ''' <summary>
        ''' a_Mean has value 0, the default for AverageMethod, and the mean is computed in the Case
        ''' Else, so any value not named in the Select also gets the mean.
        ''' </summary>
        a_Mean
        b_MedianAscending
        c_MedianDescending
        d_Mode ' List the most common value
    End Enum
    ''' <summary>
    ''' Needs at least two items to run a branch; a single item skips to Err_Clean, which returns
    ''' that item, and an empty array returns 0. The median and mode branches work on a sorted copy
    ''' from fnNum_ArraySort, so SourceData itself is not reordered.
    ''' </summary>
    Public Function fnNum_ArrayAverage(ByRef SourceData() As Double, Optional ByVal AverageMethod As averageStyle = 0) As Double
        On Error GoTo Err_Clean
        If (UBound(SourceData) >= 1) Then
            Dim result As Double = 0.0R
            Dim Total As Double = 0.0R
            Dim i As Double = 0.0R
            Dim X As Integer = 0
            Dim y As Integer = 0
            Dim tempArray(0) As Double : tempArray(0) = 0.0R
            Select Case AverageMethod
                Case averageStyle.b_MedianAscending
                    tempArray = fnNum_ArraySort(SourceData, sortingStyle.a_Ascending)
                    ' Picks index count\2 of the sorted copy: for five items that is index 2, the
                    ' true middle; for four items [1,2,3,4] it is index 2, value 3, the upper of
                    ' the two middles, with no averaging of the pair.
                    y = (UBound(tempArray) + 1) \ 2.0R
                    result = tempArray(y)
                Case averageStyle.c_MedianDescending
                    tempArray = fnNum_ArraySort(SourceData, sortingStyle.b_Descending)
                    ' Same index on a descending copy, so for an even count it lands on the lower
                    ' middle instead: [4,3,2,1] gives index 2, value 2.
                    y = (UBound(tempArray) + 1) \ 2.0R
                    result = tempArray(y)
                Case averageStyle.d_Mode ' List the most common value
                    ' The most-common sort puts the highest-count values first and keeps ties in
                    ' ascending order, so element 0 is the smallest of the most frequent values:
                    ' [3,1,3,1,2] sorts to [1,1,3,3,2] and the result is 1.
                    tempArray = fnNum_ArraySort(SourceData, sortingStyle.c_MostCommon)
                    result = tempArray(0)
                Case Else
                    Total = 0
                    X = 0
                    ' Plain arithmetic mean: sums every item and divides by the count X, e.g.
                    ' [2,4,9] gives 15/3 = 5.
                    For y = 0 To UBound(SourceData)
                        Total += SourceData(y)
                        X += 1
                    Next y
                    If X > 0 Then
                        result = Total / X
                    Else
                        result = 0
                    End If
            End Select
            fnNum_ArrayAverage = result
            Exit Function
        End If

' Entered both after errors and by falling through when there are fewer than two items, which is
' how the one-item and empty cases are answered.
Err_Clean:
        On Error Resume Next
        If UBound(SourceData) = 0 Then
            fnNum_ArrayAverage = SourceData(0)
        Else
            fnNum_ArrayAverage = 0
        End If
    End Function 'End fnNum_ArrayAverage



    ' ##################################################################################################
    ' #####                  SMOOTH VALUES IN A DOUBLE ARRAY USING A SMOOTHING KERNEL                  #####
    ' #####---------------------------------------------------------------------------------------- #####
    ' #####      Preserve Ymax and Ymin = Use original maximum and minimum Y data value             #####
    ' ##################################################################################################
    Public Function fnNum_ArraySmoothY(ByRef SourceData() As Double, Optional ByVal RetainYmaxMin As Boolean = False) As Double()
        ' Needs at least three items; shorter arrays fall to Err_Clean and come back unchanged.
        ' Every weighted sum reads SourceData and writes TempData, so each uses the original
        ' neighbours, not values already smoothed in this pass.
        On Error GoTo Err_Clean
        If (UBound(SourceData) >= 2) Then
            Dim X As Integer = 0I
            Dim MaxMin As dataHiLo : MaxMin.a_yValueHi = 0.0R : MaxMin.c_yValueLo = 0.0R
            ' The original extremes are captured before smoothing because the kernel pulls peaks
            ' and dips inward; they are used at the end to stretch the result back out to the same
            ' span.
            If RetainYmaxMin = True Then : MaxMin = fnNum_MaxMinGet(SourceData) : End If
            Dim TempData(UBound(SourceData)) As Double
            X = 0
            ' End items are copied as they are; the next-to-end items use a 1-2-1 weighting over 4
            ' because a five-point window would run off the array. With exactly three items both
            ' of these weighted lines write index 1 with the same value.
            TempData(0) = SourceData(0)
            TempData(1) = (SourceData(0) + 2.0R * SourceData(1) + SourceData(2)) / 4.0R
            TempData(UBound(TempData) - 1) = (SourceData(UBound(TempData) - 2) + 2.0R * SourceData(UBound(TempData) - 1) + SourceData(UBound(TempData))) / 4.0R
            TempData(UBound(TempData)) = SourceData(UBound(SourceData))
            ' The 1-2-3-2-1 window over 9 (the weights sum to 9) needs two neighbours on each
            ' side, so it runs only from index 2 to UBound-2 and only with five or more items.
            ' Example: [0,0,9,0,0] becomes [0,2.25,3,2.25,0].
            If UBound(SourceData) > 3 Then
                For X = 2 To UBound(SourceData) - 2
                    TempData(X) = (SourceData(X - 2) + 2.0R * SourceData(X - 1) + 3.0R * SourceData(X) + 2.0R * SourceData(X + 1) + SourceData(X + 2)) / 9.0R
                Next X
            End If
            ' fnNum_ArrayResizeY maps the smoothed minimum and maximum linearly onto the original
            ' ones, so the output spans the same range as the input.
            If RetainYmaxMin = True Then
                fnNum_ArraySmoothY = fnNum_ArrayResizeY(TempData, MaxMin.a_yValueHi, MaxMin.c_yValueLo) 'Preserve maximum Y data value
            Else
                fnNum_ArraySmoothY = TempData
            End If
            Exit Function
        End If

' Inputs shorter than three items and any raised error both return a byte copy of the input.
Err_Clean:
        On Error Resume Next
        Dim DataBack(0) As Double
        If (UBound(SourceData) >= 0) Then
            ReDim DataBack(UBound(SourceData))
            BlockCopy(SourceData, 0, DataBack, 0, ByteLength(SourceData))
        End If
        fnNum_ArraySmoothY = DataBack
        Exit Function
    End Function 'End fnNum_ArraySmoothY()



    ' ##################################################################################################
    ' #####                   RESIZE A DOUBLE ARRAY USING INTERPOLATION OR REMOVAL                    #####
    ' #####---------------------------------------------------------------------------------------- #####
    ' #####  * ItemsInArray: New length of array                                                   #####
    ' #####  * UseHiLoPoints: Keeps Hi and Low peaks and dips when removing data                   #####
    ' #####  * Preserve Max: Use original maximum data value                                       #####
    ' ##################################################################################################
    Public Function fnNum_ArrayResizeX(ByRef SourceData() As Double, ByVal ItemsInArray As Integer, ByVal UseHiLoPoints As Boolean, ByVal RetainYmaxMin As Boolean) As Double()
        ' Changes the item count: shrinks directly when the target is well under a third of the
        ' current length, otherwise interpolates until that holds and then shrinks, so each output
        ' group averages several samples. Needs two or more items and a target of at least 1;
        ' otherwise a copy comes back.
        On Error GoTo Err_Clean
        If (UBound(SourceData) >= 1) And (ItemsInArray >= 1) Then
            Dim MaxMin As dataHiLo : MaxMin.a_yValueHi = 0.0R : MaxMin.c_yValueLo = 0.0R
            If RetainYmaxMin = True Then : MaxMin = fnNum_MaxMinGet(SourceData) : End If
            Dim Expanded(0) As Double
            Dim ExpandedCopy(0) As Double
            Dim Shrunk(0) As Double
            ' The limit is length\3 - 1: for 30 items that is 9, so a target of 5 shrinks straight
            ' away while a target of 20 goes through interpolation.
            If ItemsInArray < (UBound(SourceData) + 1) \ 3 - 1 Then
                Shrunk = fnNum_ArrayShrink(SourceData, ItemsInArray, UseHiLoPoints, False)
            Else
                Expanded = fnNum_Interpolate(SourceData, False)
                ' Each pass turns n items into 2n-1 (seven when n is four or less). For 30 items
                ' and a target of 20: 59 items give a limit of 18, still below 20, so a second
                ' pass gives 117 items and a limit of 38, and the loop stops.
                While ItemsInArray > (UBound(Expanded) + 1) \ 3 - 1
                    ExpandedCopy = fnNum_ArrayClone(Expanded)
                    Expanded = fnNum_Interpolate(ExpandedCopy, False)
                End While
                ' Shrink is called with its own extreme-restoring off, so the original range,
                ' captured before any interpolation, is applied only once below.
                Shrunk = fnNum_ArrayShrink(Expanded, ItemsInArray, UseHiLoPoints, False)
            End If
            If ItemsInArray <> UBound(Shrunk) + 1 Then
            End If
            If RetainYmaxMin = True Then
                fnNum_ArrayResizeX = fnNum_ArrayResizeY(Shrunk, MaxMin.a_yValueHi, MaxMin.c_yValueLo) 'Preserve maximum Y data value
            Else
                fnNum_ArrayResizeX = Shrunk
            End If
            Exit Function
        End If

' Fewer than two items, a target below 1, or a raised error all return a byte copy of the input.
Err_Clean:
        On Error Resume Next
        Dim DataBack(0) As Double
        If (UBound(SourceData) >= 0) Then
            ReDim DataBack(UBound(SourceData))
            BlockCopy(SourceData, 0, DataBack, 0, ByteLength(SourceData))
        End If
        fnNum_ArrayResizeX = DataBack
        Exit Function
    End Function 'End fnNum_ArrayResizeX()
    ' ##################################################################################################
    ' #####                              REMOVE VALUES IN A DOUBLE ARRAY                              #####
    ' #####---------------------------------------------------------------------------------------- #####
    ' #####  * ItemsInArray: New length of array                                                   #####
    ' #####  * UseHiLoPoints: Keeps Hi and Low peaks and dips when removing data                   #####
    ' #####  * Preserve Max: Use original maximum data value                                       #####
    ' ##################################################################################################
    Public Function fnNum_ArrayShrink(ByRef SourceData() As Double, ByVal ItemsInArray As Integer, ByVal UseHiLoPoints As Boolean, ByVal RetainYmaxMin As Boolean) As Double()
        ' Splits the input into ItemsInArray consecutive groups, keeping each group's high, low,
        ' running sum and count, then emits one value per group chosen from its average, high or
        ' low. Needs three or more items; a target at or above the length, or below 1, ends in
        ' Err_Clean and returns a copy.
        On Error GoTo Err_Clean
        If (UBound(SourceData) >= 2) Then
            If ItemsInArray > UBound(SourceData) + 1 Then
                ItemsInArray = UBound(SourceData) + 1 'Same array
            End If
            If ItemsInArray <> UBound(SourceData) + 1 Then
                Dim MaxMin As dataHiLo : MaxMin.a_yValueHi = 0.0R : MaxMin.c_yValueLo = 0.0R
                If RetainYmaxMin = True Then : MaxMin = fnNum_MaxMinGet(SourceData) : End If
                Dim Candles(ItemsInArray - 1) As dataHiLo
                Dim Wicks() As Double
                Dim RunningTotal As Double = 0.0R
                Dim ThisStep As Integer
                Dim LastStep As Integer = 0I
                ThisStep = 0
                Dim X As Integer = 0I
                Dim Y As Integer = 0I
                Dim X2 As Integer = 0I
                ' Ratio is the number of outputs per input item; item X falls in group CInt(X *
                ' Ratio), and a new group starts whenever that rounded step changes.
                Dim Ratio As Double = CDbl(ItemsInArray) / CDbl(UBound(SourceData) + 1I)
                X = 0
                Y = 0
                With Candles(Y)
                    .a_yValueHi = SourceData(X)
                    .c_yValueLo = SourceData(X)
                    .d_yAverage = SourceData(X)
                    .e_xItems = 1
                End With
                LastStep = 0
                ThisStep = LastStep
                RunningTotal += Ratio
                ' Trace for 10 items into 4: Ratio 0.4, the rounded steps for items 0 to 9 are
                ' 0,0,1,1,2,2,2,3,3,4, so the groups hold 2, 2, 3 and 2 items; at item 9 the step
                ' changes while the last group is already in use, so the loop exits and item 9
                ' joins no group.
                For X = 1 To UBound(SourceData)
                    ' CInt rounds to nearest with halves going to the even integer, so a running
                    ' total of 2.5 gives step 2, not 3.
                    ThisStep = CInt(RunningTotal)
                    If LastStep <> ThisStep Then 'reset Hi / Low data
                        If Y < UBound(Candles) Then
                            Y += 1
                            With Candles(Y)
                                .a_yValueHi = SourceData(X)
                                .c_yValueLo = SourceData(X)
                                .d_yAverage = SourceData(X)
                                .e_xItems = 1
                            End With
                        Else
                            Exit For 'Dump out when candle list is filled
                        End If
                    Else 'compare Hi / Low data
                        With Candles(Y)
                            .d_yAverage += SourceData(X)
                            .e_xItems += 1
                            If SourceData(X) > .a_yValueHi Then
                                .a_yValueHi = SourceData(X)
                            ElseIf SourceData(X) < .c_yValueLo Then
                                .c_yValueLo = SourceData(X)
                            End If
                        End With
                    End If
                    LastStep = ThisStep
                    RunningTotal += Ratio
                Next X
                If Y >= 0 Then
                    Dim i As Double = 0.0R
                    Dim X1 As Integer = 0
                    '1. Calculate Hi, Mid, Low values and averages for each candle
                    For X1 = 0 To UBound(Candles)
                        ' The stored median is the midpoint of high and low, not the middle item:
                        ' a group holding 1, 2 and 9 gets 5.
                        Candles(X1).b_yValueMedian = (Candles(X1).a_yValueHi + Candles(X1).c_yValueLo) / 2.0R
                        ' The running sum becomes the mean here; a group with no items is given
                        ' average 0 instead of dividing by zero.
                        If Candles(X1).e_xItems > 0 Then
                            Candles(X1).d_yAverage /= Candles(X1).e_xItems
                        Else
                            Candles(X1).d_yAverage = 0.0R
                            Candles(X1).e_xItems = 0
                        End If
                    Next X1
                    'Populate the Y candle data into an array of Double
                    If UBound(Candles) = 0 Then : fnNum_ArrayShrink = New Double() {Candles(0).d_yAverage} : Exit Function : End If
                    ' A one-group target has already returned its single average; from here there
                    ' are at least two groups, so Wicks(1) and the end comparisons stay in range.
                    If UBound(Candles) >= 1 Then
                        ReDim Wicks(UBound(Candles))
                        X2 = 0
                        ' Interior groups whose average is above both neighbours' averages count
                        ' as peaks and those below both as dips; all others keep their average.
                        ' With UseHiLoPoints a peak takes its group high and a dip its group low:
                        ' averages [1,5,2] with a middle high of 8 give 8. The other branch takes
                        ' the halfway point, 6.5 there.
                        If UseHiLoPoints = True Then
                            '2. Using high low points
                            Wicks(0) = Candles(0).d_yAverage
                            Wicks(UBound(Wicks)) = Candles(UBound(Candles)).d_yAverage
                            For X2 = 1 To UBound(Candles) - 1
                                Wicks(X2) = Candles(X2).d_yAverage
                                If Candles(X2 - 1).d_yAverage < Candles(X2).d_yAverage Then
                                    If Candles(X2).d_yAverage > Candles(X2 + 1).d_yAverage Then
                                        Wicks(X2) = Candles(X2).a_yValueHi
                                    End If
                                ElseIf Candles(X2 - 1).d_yAverage > Candles(X2).d_yAverage Then
                                    If Candles(X2).d_yAverage < Candles(X2 + 1).d_yAverage Then
                                        Wicks(X2) = Candles(X2).c_yValueLo
                                    End If
                                End If
                            Next X2
                            ' End groups have one neighbour: the first moves to its low when the
                            ' next value is higher and to its high when it is lower; the last
                            ' moves to its high when the one before is lower and to its low when
                            ' it is higher. The neighbour compared is the already adjusted Wicks
                            ' value, and equal values leave the average.
                            If Wicks(0) < Wicks(1) Then
                                Wicks(0) = Candles(0).c_yValueLo
                            ElseIf Wicks(0) > Wicks(1) Then
                                Wicks(0) = Candles(0).a_yValueHi
                            End If
                            If Wicks(UBound(Wicks) - 1) < Wicks(UBound(Wicks)) Then
                                Wicks(UBound(Wicks)) = Candles(UBound(Wicks)).a_yValueHi
                            ElseIf Wicks(UBound(Wicks) - 1) > Wicks(UBound(Wicks)) Then
                                Wicks(UBound(Wicks)) = Candles(UBound(Wicks)).c_yValueLo
                            End If
                        Else
                            '2. Not using high low points
                            Wicks(0) = Candles(0).d_yAverage
                            Wicks(UBound(Wicks)) = Candles(UBound(Candles)).d_yAverage
                            For X2 = 1 To UBound(Candles) - 1
                                Wicks(X2) = Candles(X2).d_yAverage
                                If Candles(X2 - 1).d_yAverage < Candles(X2).d_yAverage Then
                                    If Candles(X2).d_yAverage > Candles(X2 + 1).d_yAverage Then
                                        Wicks(X2) = (Wicks(X2) + Candles(X2).a_yValueHi) / 2.0R
                                    End If
                                ElseIf Candles(X2 - 1).d_yAverage > Candles(X2).d_yAverage Then
                                    If Candles(X2).d_yAverage < Candles(X2 + 1).d_yAverage Then
                                        Wicks(X2) = (Wicks(X2) + Candles(X2).c_yValueLo) / 2.0R
                                    End If
                                End If
                            Next X2
                            ' Same end rules as the branch above, but each end moves only halfway
                            ' from its average toward the low or high.
                            If Wicks(0) < Wicks(1) Then
                                Wicks(0) = (Wicks(0) + Candles(0).c_yValueLo) / 2.0R
                            ElseIf Wicks(0) > Wicks(1) Then
                                Wicks(0) = (Wicks(0) + Candles(0).a_yValueHi) / 2.0R
                            End If
                            If Wicks(UBound(Wicks) - 1) < Wicks(UBound(Wicks)) Then
                                Wicks(UBound(Wicks)) = (Wicks(UBound(Wicks)) + Candles(UBound(Wicks)).a_yValueHi) / 2.0R
                            ElseIf Wicks(UBound(Wicks) - 1) > Wicks(UBound(Wicks)) Then
                                Wicks(UBound(Wicks)) = (Wicks(UBound(Wicks)) + Candles(UBound(Wicks)).c_yValueLo) / 2.0R
                            End If
                        End If
                        ' Restores the input's overall maximum and minimum when asked;
                        ' fnNum_ArrayResizeX passes False and does this once itself.
                        If RetainYmaxMin = True Then
                            fnNum_ArrayShrink = fnNum_ArrayResizeY(Wicks, MaxMin.a_yValueHi, MaxMin.c_yValueLo)
                        Else
                            fnNum_ArrayShrink = Wicks
                        End If
                        Exit Function
                    End If
                End If
            End If
        End If

' Reached by errors and by each early fall-through (too short, or a target equal to the length
' after clamping), returning a byte copy.
Err_Clean:
        On Error Resume Next
        Dim DataBack(0) As Double
        If (UBound(SourceData) >= 0) Then
            ReDim DataBack(UBound(SourceData))
            BlockCopy(SourceData, 0, DataBack, 0, ByteLength(SourceData))
        End If
        fnNum_ArrayShrink = DataBack
        Exit Function
    End Function 'End fnNum_ArrayShrink()



    ' ##################################################################################################
    ' #####                        ADD VALUES BETWEEN VALUES IN A DOUBLE ARRAY                        #####
    ' #####---------------------------------------------------------------------------------------- #####
    ' #####      Preserve Ymax = Use original maximum Y data value                                  #####
    ' ##################################################################################################
    Public Function fnNum_Interpolate(ByRef SourceData() As Double, Optional ByVal RetainYmaxMin As Boolean = False) As Double()
        ' Roughly doubles the resolution: originals go to the even slots of a 2n-1 array, the odd
        ' slots are filled, and the whole array is then smoothed. Inputs of one to four items are
        ' first made into exactly four points, so they come out with seven. An empty input goes
        ' straight to Err_Clean.
        On Error GoTo Err_Clean
        If (UBound(SourceData) >= 0) Then
            Dim MaxMin As dataHiLo : MaxMin.a_yValueHi = 0.0R : MaxMin.c_yValueLo = 0.0R
            If RetainYmaxMin = True Then : MaxMin = fnNum_MaxMinGet(SourceData) : End If
            Dim X1 As Integer = 0I
            Dim X2 As Integer = 0I
            Dim NewItemCount As Integer = 0I
            Dim i As Integer = 0I
            Dim y1 As Double = 0.0R
            Dim y2 As Double = 0.0R
            Dim y3 As Double = 0.0R
            Dim y4 As Double = 0.0R
            Dim Expanded(0) As Double
            NewItemCount = UBound(SourceData) + 1I
            i = 0I
            Dim Padded(0) As Double
            Select Case UBound(SourceData)
                ' One item becomes four copies of itself, so the output is flat.
                Case 0
                    ReDim Padded(3)
                    Padded(0) = SourceData(0)
                    Padded(1) = Padded(0)
                    Padded(2) = Padded(0)
                    Padded(3) = Padded(0)
                    NewItemCount = UBound(Padded) + 1I
                    ' i becomes 2*4-1 = 7, and ReDim to i-1 gives upper bound 6, that is seven
                    ' slots.
                    i = (NewItemCount - 1I) * 2I + 1I
                    ReDim Expanded(i - 1.0R)
                    ' X1 starts at -2 so the first += 2 places Padded(0) in slot 0, then 2, 4 and
                    ' 6.
                    X1 = -2
                    For X2 = 0 To UBound(Padded)
                        X1 += 2
                        Expanded(X1) = Padded(X2)
                    Next X2
                ' Two items are each repeated twice, giving a step shape [a,a,b,b] before the gaps
                ' are filled.
                Case 1
                    ReDim Padded(3)
                    Padded(0) = SourceData(0)
                    Padded(1) = Padded(0)
                    Padded(2) = SourceData(1)
                    Padded(3) = Padded(2)
                    NewItemCount = UBound(Padded) + 1I
                    i = (NewItemCount - 1I) * 2I + 1I
                    ReDim Expanded(i - 1.0R)
                    X1 = -2
                    For X2 = 0 To UBound(Padded)
                        X1 += 2
                        Expanded(X1) = Padded(X2)
                    Next X2
                ' Three items become four: the ends stay and the inner two are (a+2b)/3 and
                ' (2b+c)/3, both pulled toward the middle item, so [0,3,0] gives [0,2,2,0].
                Case 2
                    ReDim Padded(3)
                    Padded(0) = SourceData(0)
                    Padded(1) = (SourceData(0) + 2.0R * SourceData(1)) / 3.0R
                    Padded(2) = (2.0R * SourceData(1) + SourceData(2)) / 3.0R
                    Padded(3) = SourceData(2)
                    NewItemCount = UBound(Padded) + 1I
                    i = (NewItemCount - 1I) * 2I + 1I
                    ReDim Expanded(i - 1.0R)
                    X1 = -2
                    For X2 = 0 To UBound(Padded)
                        X1 += 2
                        Expanded(X1) = Padded(X2)
                    Next X2
                Case 3
                    ReDim Padded(3)
                    Padded(0) = SourceData(0)
                    Padded(1) = SourceData(1)
                    Padded(2) = SourceData(2)
                    Padded(3) = SourceData(3)
                    NewItemCount = UBound(Padded) + 1I
                    i = (NewItemCount - 1I) * 2I + 1I
                    ReDim Expanded(i - 1.0R)
                    X1 = -2
                    For X2 = 0 To UBound(Padded)
                        X1 += 2
                        Expanded(X1) = Padded(X2)
                    Next X2
                Case Else
                    ' For n items, i is 2n-1; e.g. 10 items give 19 slots with the originals at 0,
                    ' 2, up to 18.
                    i = (NewItemCount - 1I) * 2I + 1I
                    ReDim Expanded(i - 1.0R)
                    X1 = -2
                    For X2 = 0 To UBound(SourceData)
                        X1 += 2
                        Expanded(X1) = SourceData(X2)
                    Next X2
            End Select
            Dim PlusTotal As Double = 0.0R
            Dim TimesTotal As Double = 0.0R
            Dim MinusTotal As Double = 0.0R
            ' Slots 1 and next-to-last have too few neighbours for the four-point rule, so they
            ' take the plain average of the two originals beside them.
            If UBound(Expanded) >= 3 Then
                'Find each of 0, 2 special cases before rest
                Expanded(1) = (Expanded(0) + Expanded(2)) / 2.0R  'P[0]
                Expanded(UBound(Expanded) - 1.0R) = (Expanded(UBound(Expanded) - 2.0R) + Expanded(UBound(Expanded))) / 2.0R 'P[last - 2]
                If UBound(Expanded) >= 6 Then
                    ' Each other odd slot uses weights -1,5,5,-1 over 8 (they sum to 8) on the two
                    ' originals each side. Straight-line data stays straight: originals 0,1,2,3
                    ' give 1.5 between 1 and 2. The loop needs UBound 6 or more, which the
                    ' seven-slot minimum meets.
                    For i = 3 To UBound(Expanded) - 3 Step 2.0R
                        y1 = Expanded(i - 3.0R)
                        y2 = Expanded(i - 1.0R)
                        y3 = Expanded(i + 1.0R)
                        y4 = Expanded(i + 3.0R)
                        'P2[i] = (-1 * P1[i - 3] + 5 * P1[i - 1] + 5 * P1[i + 1] - P1[i + 3]) / 8
                        Expanded(i) = (5.0R * y2 + 5.0R * y3 - y1 - y4) / 8.0R
                    Next i
                    Dim Smoothed(0) As Double
                    ' The filled array then goes through the five-point smoothing, which also
                    ' evens out values such as the -1.25 the four-point rule gives between two
                    ' zeros that sit next to a 10.
                    Smoothed = fnNum_ArraySmoothY(Expanded)
                    If RetainYmaxMin = True Then
                        fnNum_Interpolate = fnNum_ArrayResizeY(Smoothed, MaxMin.a_yValueHi, MaxMin.c_yValueLo) 'Preserve maximum Y data value
                    Else
                        fnNum_Interpolate = Smoothed
                    End If
                    Exit Function
                End If
            End If
        End If

Err_Clean:
        ' Shows a message box before returning a byte copy; an empty input reaches this label too,
        ' so it also produces the message.
        MsgBox("Error in interpolation function!")
        On Error Resume Next
        Dim DataBack(0) As Double
        If (UBound(SourceData) >= 0) Then
            ReDim DataBack(UBound(SourceData))
            BlockCopy(SourceData, 0, DataBack, 0, ByteLength(SourceData))
        End If
        fnNum_Interpolate = DataBack
        Exit Function
    End Function 'End fnNum_Interpolate()



    ' ##################################################################################################
    ' #####                       RESIZE A DOUBLE ARRAY TO FIT INTO A GIVEN RANGE                     #####
    ' #####---------------------------------------------------------------------------------------- #####
    ' #####  * yMaximum - New highest value an item in the array can be                            #####
    ' #####  * yMinimum - New lowest value an item in the array can be                             #####
    ' #####----------------------------------------------------------------------------------------#####
    ' ##################################################################################################
    Public Function fnNum_ArrayResizeY(ByRef SourceData() As Double, Optional ByVal yMaximum As Double = 1.0R, Optional ByVal yMinimum As Double = 0.0R) As Double()
        ' Maps values linearly so the current minimum lands on yMinimum and the current maximum on
        ' yMaximum, each result being yMinimum + Ratio*(x - low). Example: [2,4,6] into 0..1 gives
        ' Ratio 0.25, offset -2, result [0,0.5,1]. A copy comes back when yMaximum is not above
        ' yMinimum, the range already matches, or all items are equal, since a zero spread cannot
        ' be scaled.
        On Error GoTo Err_Clean
        If Not IsNothing(SourceData) Then
            Dim Range As dataHiLo : Range = fnNum_MaxMinGet(SourceData)
            ' fnNum_MaxMinGet reports zero items for an empty or missing array, which sends it to
            ' the copy path.
            If Range.e_xItems > 0 Then
                If yMaximum > yMinimum Then
                    If (Not Range.c_yValueLo = yMinimum) Or (Not Range.a_yValueHi = yMaximum) Then
                        If (Range.a_yValueHi - Range.c_yValueLo) > 0.0R Then
                            Dim Ratio As Double = (yMaximum - yMinimum) / (Range.a_yValueHi - Range.c_yValueLo)
                            Dim AxisOffset As Double = yMinimum - Range.c_yValueLo
                            If (Not Ratio = 1.0R) Or (Not AxisOffset = 0.0R) Then
                                Dim X As Integer = 0
                                Dim Rescaled(UBound(SourceData)) As Double

                                ' Three loops for three cases: scale and shift, scale only when
                                ' the low already equals yMinimum, and shift only when the spread
                                ' already matches. All three give yMinimum + Ratio*(x - low).
                                If Not Ratio = 1.0R And Not AxisOffset = 0.0R Then
                                    For X = 0 To UBound(SourceData)
                                        Rescaled(X) = AxisOffset + (Range.c_yValueLo + Ratio * (SourceData(X) - Range.c_yValueLo))
                                    Next X
                                ElseIf Not Ratio = 1.0R Then
                                    For X = 0 To UBound(SourceData)
                                        Rescaled(X) = Range.c_yValueLo + Ratio * (SourceData(X) - Range.c_yValueLo)
                                    Next X
                                Else
                                    For X = 0 To UBound(SourceData)
                                        Rescaled(X) = AxisOffset + SourceData(X)
                                    Next X
                                End If
                                fnNum_ArrayResizeY = Rescaled
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If
        End If

Err_Clean:
        On Error Resume Next
        Dim DataBack(0) As Double
        If (UBound(SourceData) >= 0) Then
            ReDim DataBack(UBound(SourceData))
            BlockCopy(SourceData, 0, DataBack, 0, ByteLength(SourceData))
        End If
        fnNum_ArrayResizeY = DataBack
        Exit Function
    End Function 'End fnNum_ArrayResizeY()



    ' ##################################################################################################
    ' #####                    SORT A DOUBLE ARRAY IN VARIOUS FASHIONS                                #####
    ' ##################################################################################################
    Public Enum sortingStyle
        a_Ascending
        b_Descending
        c_MostCommon
        d_LeastCommon
        e_RandomJumble
    End Enum
    Public Function fnNum_ArraySort(ByRef SourceData() As Double, Optional ByVal SortingMethod As sortingStyle = 0) As Double()
        ' Sorts a byte copy, so the caller's array keeps its order. Needs two or more items; one
        ' item comes back as a copy and an empty array as a single zero. e_RandomJumble and any
        ' value not named in sortingStyle shuffle.
        On Error GoTo Err_Clean
        If Not IsNothing(SourceData) Then
            If (UBound(SourceData) >= 1) Then
                Dim Sorted(UBound(SourceData)) As Double
                BlockCopy(SourceData, 0, Sorted, 0, ByteLength(SourceData))
                Select Case SortingMethod
                    Case sortingStyle.a_Ascending
                        fnNum_SortAscending(Sorted)
                    Case sortingStyle.b_Descending
                        fnNum_SortDescending(Sorted)
                    Case sortingStyle.c_MostCommon
                        fnNum_SortMostCommon(Sorted)
                    Case sortingStyle.d_LeastCommon
                        fnNum_SortLeastCommon(Sorted)
                    Case Else
                        fnNum_SortJumble(Sorted)
                End Select
                fnNum_ArraySort = Sorted
                Exit Function
            End If
        End If

Err_Clean:
        On Error Resume Next
        Dim DataBack(0) As Double
        If (UBound(SourceData) >= 0) Then
            ReDim DataBack(UBound(SourceData))
            BlockCopy(SourceData, 0, DataBack, 0, ByteLength(SourceData))
        End If
        fnNum_ArraySort = DataBack
        Exit Function
    End Function 'End fnNum_ArraySort()

    'Sort a double array with lowest values first
    Private Sub fnNum_SortAscending(ByRef SourceData() As Double)
        On Error GoTo Cleanup
        If IsNothing(SourceData) Then Exit Sub
        If (UBound(SourceData) >= 1) Then
            Dim X As Integer = 0I
            Dim Y As Integer = 0I
            Dim TempD As Double = 0.0R
            ' Each outer pass carries the item at X rightward through the already sorted tail
            ' until it meets a value not smaller, so after the pass X to the end is sorted.
            ' Swapping only on strictly greater keeps equal values in their order. [3,1,2]: the
            ' X=1 pass does nothing and the X=0 pass swaps twice to give [1,2,3]. Time grows with
            ' the square of the length.
            For X = UBound(SourceData) - 1 To 0 Step -1
                For Y = X To UBound(SourceData) - 1
                    If (SourceData(Y) > SourceData(Y + 1)) Then
                        TempD = SourceData(Y + 1)
                        SourceData(Y + 1) = SourceData(Y)
                        SourceData(Y) = TempD
                    End If
                Next Y
            Next X
            Exit Sub
        End If

' Errors end the sub quietly, leaving the array as far as it had been sorted.
Cleanup:
        On Error Resume Next
    End Sub 'End fnNum_SortAscending()
    'Sort a double array with highest values first
    Private Sub fnNum_SortDescending(ByRef SourceData() As Double)
        On Error GoTo Cleanup
        If IsNothing(SourceData) Then Exit Sub
        If (UBound(SourceData) >= 1) Then
            Dim X As Integer = 0I
            Dim Y As Integer = 0I
            Dim TempD As Double = 0.0R
            ' Same insertion pass as the ascending sort with the comparison reversed; ties keep
            ' their order.
            For X = UBound(SourceData) - 1 To 0 Step -1
                For Y = X To UBound(SourceData) - 1
                    If SourceData(Y) < SourceData(Y + 1) Then
                        TempD = SourceData(Y + 1)
                        SourceData(Y + 1) = SourceData(Y)
                        SourceData(Y) = TempD
                    End If
                Next Y
            Next X
            Exit Sub
        End If

Cleanup:
        On Error Resume Next
    End Sub 'End fnNum_SortDescending()
    'Sort a double array with most common values first
    Private Sub fnNum_SortMostCommon(ByRef SourceData() As Double)
        On Error GoTo Cleanup
        If IsNothing(SourceData) Then Exit Sub
        If (UBound(SourceData) >= 1) Then
            ' Sorting ascending first puts equal values side by side and makes ties in frequency
            ' come out in ascending value order, since the count sort below never swaps equal
            ' counts.
            fnNum_SortAscending(SourceData)
            Dim X As Integer = 0
            Dim Y As Integer = 0
            Dim z As Integer = 0
            Dim Zz As Integer = 0
            Dim Commonality(UBound(SourceData)) As Integer
            Dim tempd As Double = 0.0
            Dim TempI As Integer = 0
            ' Counts how often each item's value appears by comparing it with every item, so each
            ' copy of a value carries the same count; time grows with the square of the length.
            For Y = 0 To UBound(SourceData)
                Commonality(Y) = 0
                For X = 0 To UBound(SourceData)
                    If SourceData(X) = SourceData(Y) Then
                        Commonality(Y) += 1
                    End If
                Next X
            Next Y
            z = 0
            Zz = 0
            tempd = 0.0
            TempI = 0
            ' Stable insertion pass on the counts, highest first, moving each value together with
            ' its count.
            For z = UBound(Commonality) - 1 To 0 Step -1
                For Zz = z To UBound(Commonality) - 1
                    If (Commonality(Zz) < Commonality(Zz + 1)) Then
                        TempI = Commonality(Zz + 1)
                        tempd = SourceData(Zz + 1)
                        Commonality(Zz + 1) = Commonality(Zz)
                        SourceData(Zz + 1) = SourceData(Zz)
                        Commonality(Zz) = TempI
                        SourceData(Zz) = tempd
                    End If
                Next Zz
            Next z
            Exit Sub
        End If

Cleanup:
        On Error Resume Next
    End Sub 'End fnNum_SortMostCommon()
    'Sort a double array with least common values first
    Private Sub fnNum_SortLeastCommon(ByRef SourceData() As Double)
        On Error GoTo Cleanup
        If IsNothing(SourceData) Then Exit Sub
        If (UBound(SourceData) >= 1) Then
            ' Same steps as the most-common sort with the count order reversed: [1,1,2,3,3] has
            ' counts [2,2,1,2,2] and becomes [2,1,1,3,3].
            fnNum_SortAscending(SourceData)
            Dim X As Integer = 0
            Dim Y As Integer = 0
            Dim z As Integer = 0
            Dim Zz As Integer = 0
            Dim Commonality(UBound(SourceData)) As Integer
            Dim tempd As Double = 0.0
            Dim TempI As Integer = 0
            For Y = 0 To UBound(SourceData)
                Commonality(Y) = 0
                For X = 0 To UBound(SourceData)
                    If SourceData(X) = SourceData(Y) Then
                        Commonality(Y) += 1
                    End If
                Next X
            Next Y
            z = 0
            Zz = 0
            tempd = 0.0
            TempI = 0
            For z = UBound(Commonality) - 1 To 0 Step -1
                For Zz = z To UBound(Commonality) - 1
                    If (Commonality(Zz) > Commonality(Zz + 1)) Then
                        TempI = Commonality(Zz + 1)
                        tempd = SourceData(Zz + 1)
                        Commonality(Zz + 1) = Commonality(Zz)
                        SourceData(Zz + 1) = SourceData(Zz)
                        Commonality(Zz) = TempI
                        SourceData(Zz) = tempd
                    End If
                Next Zz
            Next z
            Exit Sub
        End If

Cleanup:
        On Error Resume Next
    End Sub 'End fnNum_SortLeastCommon()
    'Sort a double array randomly
    Private Sub fnNum_SortJumble(ByRef SourceData() As Double)
        On Error GoTo Cleanup
        If IsNothing(SourceData) Then Exit Sub
        If (UBound(SourceData) >= 1) Then
            Dim X As Integer = 0
            Dim Ub As Double = UBound(SourceData)
            Dim Random As Integer = 0
            Dim Temp As Double = 0.0
            ' Randomize reseeds the shared VB random generator from the system timer, so each call
            ' gives a different order and other Rnd users in the program see the new seed.
            Randomize()
            For X = 0 To UBound(SourceData)
                ' Each place takes an item picked evenly from itself to the end (Rnd is below 1,
                ' so Int keeps the index within X to UBound).
                Random = X + Int(Rnd(1) * (Ub - X + 1))
                Temp = SourceData(X)
                SourceData(X) = SourceData(Random)
                SourceData(Random) = Temp
            Next X
            Exit Sub
        End If

Cleanup:
        On Error Resume Next
    End Sub 'End fnNum_SortJumble()
    ' ##################################################################################################
    ' #####                    FINDS SOME BASIC INFORMATION ON A DOUBLE ARRAY                        #####
    ' #####---------------------------------------------------------------------------------------- #####
    ' #####  * Maximum, Minimum, Median and Average of values in array                             #####
    ' ##################################################################################################
    Public Structure dataHiLo ' public to make other software more legible
        Public a_yValueHi As Double
        ''' <summary>
        ''' Midpoint of high and low as filled by fnNum_MaxMinGet and fnNum_ArrayShrink, not the
        ''' middle item.
        ''' </summary>
        Public b_yValueMedian As Double
        Public c_yValueLo As Double
        ''' <summary>
        ''' Mean of the items; fnNum_ArrayShrink keeps the running sum here until it divides by the
        ''' count.
        ''' </summary>
        Public d_yAverage As Double
        ''' <summary>
        ''' Number of items counted; zero is how fnNum_MaxMinGet signals an empty or missing array.
        ''' </summary>
        Public e_xItems As Integer
    End Structure
    Public Function fnNum_MaxMinGet(ByRef SourceData() As Double) As dataHiLo
        ' One pass: high and low start at the first item, each later item may raise the high or
        ' lower the low, and every item adds to the sum and count. For [2,5,1] it returns high 5,
        ' low 1, midpoint 3, average 8/3, count 3. A missing array skips the work and an empty one
        ' raises on the first read; both end in Cleanup with every field zero.
        On Error GoTo Cleanup
        If IsNothing(SourceData) Then
        Else
            fnNum_MaxMinGet.a_yValueHi = SourceData(0)
            fnNum_MaxMinGet.c_yValueLo = fnNum_MaxMinGet.a_yValueHi
            fnNum_MaxMinGet.d_yAverage = 0.0R
            fnNum_MaxMinGet.e_xItems = 0
            For X As Integer = 0 To UBound(SourceData)
                If SourceData(X) > fnNum_MaxMinGet.a_yValueHi Then
                    fnNum_MaxMinGet.a_yValueHi = SourceData(X)
                ElseIf SourceData(X) < fnNum_MaxMinGet.c_yValueLo Then
                    fnNum_MaxMinGet.c_yValueLo = SourceData(X)
                End If
                fnNum_MaxMinGet.e_xItems += 1
                fnNum_MaxMinGet.d_yAverage += SourceData(X)
            Next X
            fnNum_MaxMinGet.b_yValueMedian = (fnNum_MaxMinGet.a_yValueHi + fnNum_MaxMinGet.c_yValueLo) / 2.0R
            If fnNum_MaxMinGet.e_xItems > 0 Then : fnNum_MaxMinGet.d_yAverage /= fnNum_MaxMinGet.e_xItems : End If
            Exit Function
        End If

Cleanup:
        On Error Resume Next
        fnNum_MaxMinGet.a_yValueHi = 0.0R
        fnNum_MaxMinGet.b_yValueMedian = 0.0R
        fnNum_MaxMinGet.c_yValueLo = 0.0R
        fnNum_MaxMinGet.d_yAverage = 0.0R
        fnNum_MaxMinGet.e_xItems = 0
    End Function 'End fnNum_MaxMinGet()

    ' ##################################################################################################
    ' #####                   BREAK A DOUBLE ARRAY INTO Ohlc CANDLES IN A LINE CHART                   #####
    ' ##################################################################################################
    Private Structure OHMLC 'Names are for Open, High, Medium, Low, Close
        ''' <summary>
        ''' X fields hold item indices (as Double) and Y fields the values at those indices.
        ''' </summary>
        Public a_OpenX As Double
        Public b_OpenY As Double
        Public c_HighX As Double
        Public d_HighY As Double
        Public e_MediumX As Double
        Public f_MediumY As Double
        Public g_LowX As Double
        Public h_LowY As Double
        Public i_CloseX As Double
        Public j_CloseY As Double
    End Structure
    Private Function fnNum_Candles(ByRef SourceData() As Double, ByVal NumberOfCandles As Integer, Optional ByVal DataIsContinuous As Boolean = False) As OHMLC()
        ' Cuts the array into consecutive windows and records each window's first item (open),
        ' last item (close) and the positions and values of its highest and lowest items. Needs at
        ' least 25 items, so a fifth of the count reaches 5, and a window width of at least 5;
        ' otherwise, and on any error, a single candle with every field zero is returned.
        On Error GoTo Err_Clean
        If IsNothing(SourceData) Then GoTo Err_Clean
        If (UBound(SourceData) > 0) Then
            If NumberOfCandles < 1 Then
                NumberOfCandles = 1
            End If
            Dim Divider As Double = 0.0R
            Dim BarWidth As Double = 0.0R
            Dim divpool As Double = 0.0R
            Dim ItemCount As Double = UBound(SourceData) + 1.0R
            divpool = ItemCount / 5.0R
            If divpool < 5.0R Then : GoTo Err_Clean : End If
            Dim MinCandles As Double = 1.0R
            Dim MaxCandles As Double = divpool
            If NumberOfCandles < MinCandles Then : NumberOfCandles = CInt(MinCandles) : End If
            If NumberOfCandles < 1 Then : GoTo Err_Clean : End If
            If NumberOfCandles > MaxCandles Then : NumberOfCandles = CInt(MaxCandles) : End If
            If NumberOfCandles < 1 Then : GoTo Err_Clean : End If
            ' The width is a fifth of the item count divided by NumberOfCandles, so the number of
            ' windows is about five times NumberOfCandles: 100 items with NumberOfCandles 2 give
            ' width 10 and 10 windows, while NumberOfCandles 5 gives width 4, below 5, and returns
            ' the zero candle.
            BarWidth = divpool / NumberOfCandles
            If BarWidth < 5.0R Then : GoTo Err_Clean : End If
            Dim CandleCount As Integer = CInt(ItemCount / BarWidth)
            ' Adds windows until they cover every item: 101 items at width 10 give CInt 10, whose
            ' 100 slots fall short, so 11.
            While (CandleCount * BarWidth) < ItemCount
                CandleCount += 1
            End While
            Dim Candles(CandleCount - 1) As OHMLC
            Dim X As Integer = 0
            Dim StartArea As Integer = 0
            Dim StopArea As Integer = 0
            Dim Y As Integer = 0
            Dim ValueBox As Double = 0.0R
            Dim CandlesGot As Integer = -1
            ' ValueBox accumulates widths and CInt rounds it to the window's last index; each
            ' window spans StartArea to StopArea inclusive. Without DataIsContinuous the next
            ' window starts one past that end, with it the end item is shared. For 100 items at
            ' width 10 the windows are 0..10, 11..20 and so on; the tenth would end at 100, past
            ' index 99, so the loop stops with nine.
            For X = 0 To UBound(Candles)
                ValueBox += BarWidth
                StopArea = CInt(ValueBox)
                With Candles(X)
                    If (StartArea <= UBound(SourceData)) And (StopArea <= UBound(SourceData)) Then
                        For Y = StartArea To StopArea
                            If Y = StartArea Then
                                .a_OpenX = StartArea
                                .b_OpenY = SourceData(.a_OpenX)
                                .c_HighX = .a_OpenX
                                .d_HighY = .b_OpenY
                                .g_LowX = .a_OpenX
                                .h_LowY = .b_OpenY
                                .i_CloseX = StopArea
                                .j_CloseY = SourceData(.i_CloseX)
                            Else
                                If SourceData(Y) > .d_HighY Then
                                    .c_HighX = Y
                                    .d_HighY = SourceData(.c_HighX)
                                ElseIf SourceData(Y) < .h_LowY Then
                                    .g_LowX = Y
                                    .h_LowY = SourceData(.g_LowX)
                                End If
                            End If
                        Next Y
                        CandlesGot += 1
                    Else
                        Exit For
                    End If
                    StartArea = StopArea
                    If DataIsContinuous = False Then : StartArea += 1 : End If
                End With
            Next X
            ' CandlesGot counts completed windows from -1, so ReDim Preserve trims the array to
            ' exactly those; if none completed the zero candle is returned.
            If CandlesGot >= 0 Then
                ReDim Preserve Candles(CandlesGot)
                fnNum_Candles = Candles
                Exit Function
            End If
        End If

Err_Clean:
        On Error Resume Next
        Dim BackData(0) As OHMLC
        With BackData(0)
            .a_OpenX = 0.0R : .b_OpenY = 0.0R
            .c_HighX = 0.0R : .d_HighY = 0.0R
            .e_MediumX = 0.0R : .f_MediumY = 0.0R
            .g_LowX = 0.0R : .h_LowY = 0.0R
            .i_CloseX = 0.0R : .j_CloseY = 0.0R
        End With
        fnNum_Candles = BackData
        Exit Function
    End Function 'End fnNum_Candles()

    ' ##################################################################################################
    ' #####                   FIND FRACTALS WITHIN A DOUBLE ARRAY AND RANK THEM                        #####
    ' ##################################################################################################
    'http://www.forexfactory.com/showthread.php?t=70658
    Private Structure udtFractalLevel
        Public a_FractalIndex As Integer
        Public b_FractalLevel As Integer
    End Structure
    Public Function fnNum_FractalIndexes(ByRef SourceData() As Double) As Integer()
        ' Ranks strict local peaks by how many rounds of peak-finding they survive: each round
        ' keeps only items higher than both surviving neighbours, by value, and raises each
        ' survivor's level by one. Indices whose level is above a rounded third of the deepest
        ' level are returned in ascending order. Fewer than three items, or no peak at all, return
        ' a single 0.
        On Error GoTo Err_Clean
        If (UBound(SourceData) >= 2) Then
            Dim Z As Integer = 0
            Dim X As Integer = 0
            Dim Fractals(UBound(SourceData)) As udtFractalLevel
            For X = 0 To UBound(Fractals)
                Fractals(X).a_FractalIndex = X
                Fractals(X).b_FractalLevel = 0
            Next X
            Dim FractalDepth As Integer = 0
            Dim TempData(UBound(SourceData)) As Integer
            For X = 0 To UBound(TempData)
                TempData(X) = X
            Next X
            Dim CounterRow0 As Integer = -1 'Counter variables can be lower by one
            Dim Y0 As Double = 0.0R
            Dim Y1 As Double = 0.0R
            Dim Y2 As Double = 0.0R
            ' Rounds stop early once a round finds no peak, which also happens when two or fewer
            ' survivors are left, since the inner loop then has no middle item to test.
            For Z = 1 To UBound(SourceData) - 1
                CounterRow0 = -1
                ' Survivors are packed to the front of TempData in place; the write slot
                ' CounterRow0 is at most X-1, behind every slot still to be read, so no unread
                ' index is overwritten.
                For X = 1 To UBound(TempData) - 1
                    Y0 = SourceData(TempData(X - 1))
                    Y1 = SourceData(TempData(X))
                    Y2 = SourceData(TempData(X + 1))
                    If Y0 < Y1 And Y1 > Y2 Then
                        CounterRow0 += 1
                        TempData(CounterRow0) = TempData(X)
                    End If
                Next X
                If CounterRow0 < 0 Then : Exit For : End If
                ReDim Preserve TempData(CounterRow0)
                For X = 0 To UBound(TempData)
                    With Fractals(TempData(X))
                        .b_FractalLevel += 1
                        If .b_FractalLevel > FractalDepth Then : FractalDepth = .b_FractalLevel : End If
                    End With
                Next X
            Next Z
            If FractalDepth > 0 Then
                ' Math.Round rounds halves to even: depth 1 gives threshold 0, depths 2 to 4 give
                ' 1. Example [0,3,1,5,2,4,0]: round one finds peaks at 1, 3 and 5, round two keeps
                ' only index 3 (value 5 between 3 and 4), round three has one survivor and stops;
                ' depth is 2, the threshold 1, so only index 3, at level 2, is returned.
                Dim Threshold As Integer = CInt(Math.Round(FractalDepth / 3.0R, 0))
                CounterRow0 = -1
                For X = 0 To UBound(Fractals)
                    If Fractals(X).b_FractalLevel > Threshold Then
                        CounterRow0 += 1
                    End If
                Next X
                If CounterRow0 >= 0 Then
                    ' TempData is reused for the output, resized to the number of indices above
                    ' the threshold and then refilled from Fractals in index order.
                    ReDim Preserve TempData(CounterRow0)
                    CounterRow0 = -1
                    For X = 0 To UBound(Fractals)
                        If Fractals(X).b_FractalLevel > Threshold Then
                            CounterRow0 += 1
                            TempData(CounterRow0) = Fractals(X).a_FractalIndex
                        End If
                    Next X
                    fnNum_FractalIndexes = TempData
                    Exit Function
                End If
            End If
        End If

Err_Clean:
        On Error Resume Next
        Dim DataBack(0) As Integer : DataBack(0) = 0
        fnNum_FractalIndexes = DataBack
        Exit Function
    End Function 'End fnNum_FractalIndexes()
    Public Function fnNum_FractalsLegacy(ByRef SourceData() As Double, Optional ByVal FractalDepth As Integer = 2, _
                    Optional ByVal MinimumFractals As Integer = 3, Optional ByVal DipsInsteadOfspikes As Boolean = False) As Integer()
        ' Repeats peak-finding, or dip-finding, on the survivors for up to FractalDepth rounds,
        ' clamped to 1 to 5, and returns the indices left after the last round run. Needs at least
        ' FractalDepth squared plus two items, six for the default depth 2; shorter input and
        ' errors return a single 0.
        On Error GoTo Err_Clean
        If FractalDepth < 1 Then : FractalDepth = 1 : End If
        If FractalDepth > 5 Then : FractalDepth = 5 : End If
        If MinimumFractals < 0 Then : MinimumFractals = 0 : End If
        If (UBound(SourceData) >= (FractalDepth * FractalDepth) + 1) Then
            Dim X As Integer = 0
            Dim Y As Integer = -1
            Dim TempData(UBound(SourceData)) As Integer
            For X = 0 To UBound(TempData)
                TempData(X) = X
            Next X
            Dim CounterRow0 As Integer = -1 'Counter variables can be lower by one
            Dim Y0 As Double = 0.0R
            Dim Y1 As Double = 0.0R
            Dim Y2 As Double = 0.0R
            ' Spikes keep items strictly higher than both surviving neighbours; the dip branch
            ' keeps items strictly lower than both.
            If DipsInsteadOfspikes = False Then
                For X = 1 To FractalDepth
                    CounterRow0 = -1
                    ' Survivors are packed to the front of TempData in place, as in
                    ' fnNum_FractalIndexes.
                    For Y = 1 To UBound(TempData) - 1
                        Y0 = SourceData(TempData(Y - 1))
                        Y1 = SourceData(TempData(Y))
                        Y2 = SourceData(TempData(Y + 1))
                        If Y0 < Y1 And Y1 > Y2 Then
                            CounterRow0 += 1
                            TempData(CounterRow0) = TempData(Y)
                        End If
                    Next Y
                    ' CounterRow0 is one less than the number found, so a round must find at least
                    ' MinimumFractals + 2 points to go on; with the default 3 that is five. A
                    ' round with fewer ends the search, keeping only the points it found.
                    ReDim Preserve TempData(CounterRow0)
                    If CounterRow0 <= MinimumFractals Then
                        Exit For
                    End If
                Next X
            Else
                For X = 1 To FractalDepth
                    CounterRow0 = -1
                    For Y = 1 To UBound(TempData) - 1
                        Y0 = SourceData(TempData(Y - 1))
                        Y1 = SourceData(TempData(Y))
                        Y2 = SourceData(TempData(Y + 1))
                        If Y0 > Y1 And Y1 < Y2 Then
                            CounterRow0 += 1
                            TempData(CounterRow0) = TempData(Y)
                        End If
                    Next Y
                    ' In either branch, a round that finds nothing leaves CounterRow0 at -1, so
                    ' ReDim Preserve makes TempData empty and, since -1 is below any
                    ' MinimumFractals, that empty array is what gets returned.
                    ReDim Preserve TempData(CounterRow0)
                    If CounterRow0 <= MinimumFractals Then
                        Exit For
                    End If
                Next X
            End If
            fnNum_FractalsLegacy = TempData
            Exit Function
        End If

' Reached only by errors and by inputs too short for the chosen depth.
Err_Clean:
        On Error Resume Next
        Dim DataBack(0) As Integer
        DataBack(0) = 0
        fnNum_FractalsLegacy = DataBack
        Exit Function
    End Function 'End fnNum_FractalsLegacy()

#End Region 'End ID

End Module
