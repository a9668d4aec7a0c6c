''' <summary>
''' Sorts the records of a one- or two-dimensional array in place, in ascending or descending order,
''' by either a bubble-style exchange sort or a recursive quicksort. BubbleSort and QuickSort check
''' the input, count its dimensions and reject anything that is not an array or has more than two
''' dimensions. They then choose a string or a numeric sorter from the type of the first element.
''' Every private sorter works on a two-dimensional layout: the first index is the field and the
''' second index is the record. Records are compared field by field, and a one-dimensional input is
''' first copied into a single-row array so that the same sorters serve both cases.
''' </summary>
Public Class SortCls

    Public Function BubbleSort(ByVal A As Object, Optional ByVal UpDown As Boolean = True) As Boolean

        ' An array's VarType is vbArray plus its element type, so any value below vbArray is not
        ' an array and is rejected.
        If VarType(A) < vbArray Then
            '配列でない場合はエラー
            BubbleSort = False
            Exit Function
        End If

        Dim TmpA(,) As Object
        Dim L As Integer
        Dim J As Long

        ' Counts dimensions by probing UBound until it raises an error. Resume Next still runs L =
        ' L + 1 after the failing call, so L ends at rank + 1: a 1-D array gives 2 and a 2-D array
        ' gives 3.
        L = 0
        On Error Resume Next
        While Err.Number = 0
            Dim Tmp As Long
            Tmp = UBound(A, L + 1)
            L = L + 1
        End While
        On Error GoTo 0

        ' Anything with more than two dimensions is refused.
        If L > 3 Then
            BubbleSort = False
            Exit Function
        End If
        ' An empty array has nothing to sort.
        If A.Length = 0 Then Return True

        If L = 2 Then
            ' Only the first element decides the type. The other elements are compared as they are.
            If Not IsSortable(A(0)) Then
                '最初のデータが数字でない場合はエラー
                BubbleSort = False
                Exit Function
            End If

            ' Wraps the 1-D array as one field across UBound(A)+1 records. For example, {5, 2, 9}
            ' becomes TmpA(0,0..2) = 5, 2, 9, and the sorters then move whole columns of height
            ' one.
            ReDim TmpA(0, UBound(A))
            For J = 0 To UBound(A)
                TmpA(0, J) = A(J)
            Next
            If VarType(A(0)) = vbString Then
                If UpDown Then
                    StrBubbleSortUp(TmpA)
                Else
                    StrBubbleSortDown(TmpA)
                End If
            Else
                If UpDown Then
                    NumBubbleSortUp(TmpA)
                Else
                    NumBubbleSortDown(TmpA)
                End If
            End If
            If L = 2 Then
                ' Writes the sorted values back into the array object that the caller passed in.
                For J = 0 To UBound(A)
                    A(J) = TmpA(0, J)
                Next
            End If
        Else
            If Not IsSortable(A(0, 0)) Then
                BubbleSort = False
                Exit Function
            End If
            ' A 2-D array is sorted directly. A(0, i) is the first field of record i, and later
            ' fields only break ties.
            If VarType(A(0, 0)) = vbString Then
                If UpDown Then
                    StrBubbleSortUp(A)
                Else
                    StrBubbleSortDown(A)
                End If
            Else
                If UpDown Then
                    NumBubbleSortUp(A)
                Else
                    NumBubbleSortDown(A)
                End If
            End If
        End If

        BubbleSort = True

    End Function

    ''' <summary>
    ''' Applies the same checks and dispatch as BubbleSort but calls the quicksort routines, so its
    ''' inputs, results and False cases match BubbleSort.
    ''' </summary>
    Public Function QuickSort(ByVal A As Object, Optional ByVal UpDown As Boolean = True) As Boolean

        If VarType(A) < vbArray Then
            '配列でない場合はエラー
            QuickSort = False
            Exit Function
        End If

        Dim TmpA(,) As Object
        Dim L As Integer
        Dim J As Long

        ' L again ends at rank + 1, so 2 means a 1-D array and 3 means a 2-D array.
        L = 0
        On Error Resume Next
        While Err.Number = 0
            Dim Tmp As Long
            Tmp = UBound(A, L + 1)
            L = L + 1
        End While
        On Error GoTo 0

        If L > 3 Then
            QuickSort = False
            Exit Function
        End If
        ' An empty array has nothing to sort.
        If A.Length = 0 Then Return True

        If L = 2 Then
            If Not IsSortable(A(0)) Then
                '最初のデータが数字でない場合はエラー
                QuickSort = False
                Exit Function
            End If

            ' Copies into the same single-field layout so the record-based quicksort can handle a
            ' plain list.
            ReDim TmpA(0, UBound(A))
            For J = 0 To UBound(A)
                TmpA(0, J) = A(J)
            Next
            If VarType(A(0)) = vbString Then
                If UpDown Then
                    StrQuickSortUp(TmpA)
                Else
                    StrQuickSortDown(TmpA)
                End If
            Else
                If UpDown Then
                    NumQuickSortUp(TmpA)
                Else
                    NumQuickSortDown(TmpA)
                End If
            End If
            If L = 2 Then
                For J = 0 To UBound(A)
                    A(J) = TmpA(0, J)
                Next
            End If
        Else
            If Not IsSortable(A(0, 0)) Then
                QuickSort = False
                Exit Function
            End If
            If VarType(A(0, 0)) = vbString Then
                If UpDown Then
                    StrQuickSortUp(A)
                Else
                    StrQuickSortDown(A)
                End If
            Else
                If UpDown Then
                    NumQuickSortUp(A)
                Else
                    NumQuickSortDown(A)
                End If
            End If
        End If

        QuickSort = True

    End Function

    ''' <summary>
    ''' True for the element types both sorts accept: a string, or a number from VariantType.Short
    ''' through vbDouble, Long, Byte or Decimal.
    ''' </summary>
    Private Shared Function IsSortable(ByVal V As Object) As Boolean
        ' The VariantType.Short to vbDouble range covers Short, Integer, Single and Double. Long,
        ' Byte and Decimal lie outside it and are tested one by one.
        Return (VarType(V) >= VariantType.Short And VarType(V) <= vbDouble) Or VarType(V) = vbString Or VarType(V) = vbLong Or VarType(V) = vbByte Or VarType(V) = vbDecimal
    End Function

    ''' <summary>
    ''' Compares every pair of records (i, j) with j &gt; i and swaps them when record i orders
    ''' after record j. With records (3,1), (1,5), (3,0), record 0 first swaps with (1,5); later,
    ''' (3,1) and (3,0) tie on field 0 and are swapped on field 1, giving (1,5), (3,0), (3,1).
    ''' </summary>
    Private Sub NumBubbleSortUp(ByVal A As Object)
        'バブルソートによる数字昇順ソート
        Dim i As Long, j As Long
        Dim k As Integer, t As Integer
        Dim Tmp As Object
        For i = 0 To UBound(A, 2)
            For j = (i + 1) To UBound(A, 2)
                For k = 0 To UBound(A)
                    ' The first field that differs decides the order. Equal fields pass on to the
                    ' next field, and records equal in all fields are never swapped.
                    If A(k, i) > A(k, j) Then
                        ' Swaps every field so each record stays whole.
                        For t = 0 To UBound(A)
                            Tmp = A(t, i)
                            A(t, i) = A(t, j)
                            A(t, j) = Tmp
                        Next t
                        Exit For
                    ElseIf A(k, i) < A(k, j) Then
                        Exit For
                    End If
                Next k
            Next j
        Next i
    End Sub

    Private Sub NumBubbleSortDown(ByVal A As Object)
        'バブルソートによる数字降順ソート
        Dim i As Long, j As Long
        Dim k As Integer, t As Integer
        Dim Tmp As Object
        For i = 0 To UBound(A, 2)
            For j = (i + 1) To UBound(A, 2)
                For k = 0 To UBound(A)
                    ' Uses the reversed test, so the larger record moves to the earlier position.
                    If A(k, i) < A(k, j) Then
                        For t = 0 To UBound(A)
                            Tmp = A(t, i)
                            A(t, i) = A(t, j)
                            A(t, j) = Tmp
                        Next t
                        Exit For
                    ElseIf A(k, i) > A(k, j) Then
                        Exit For
                    End If
                Next k
            Next j
        Next i
    End Sub

    Private Sub StrBubbleSortUp(ByVal A As Object)
        'バブルソートによる文字列昇順ソート
        Dim i As Long, j As Long
        Dim k As Integer, t As Integer
        Dim Tmp As Object
        For i = 0 To UBound(A, 2)
            For j = (i + 1) To UBound(A, 2)
                For k = 0 To UBound(A)
                    ' StrComp gives 1 when the first string sorts after the second, -1 when before
                    ' and 0 when equal. A 0 falls through to the next field.
                    If StrComp(A(k, i), A(k, j)) = 1 Then
                        For t = 0 To UBound(A)
                            Tmp = A(t, i)
                            A(t, i) = A(t, j)
                            A(t, j) = Tmp
                        Next t
                        Exit For
                    ElseIf StrComp(A(k, i), A(k, j)) = -1 Then
                        Exit For
                    End If
                Next k
            Next j
        Next i
    End Sub

    Private Sub StrBubbleSortDown(ByVal A As Object)
        'バブルソートによる文字列降順ソート
        Dim i As Long, j As Long
        Dim k As Integer, t As Integer
        Dim Tmp As Object
        For i = 0 To UBound(A, 2)
            For j = (i + 1) To UBound(A, 2)
                For k = 0 To UBound(A)
                    ' Swaps on -1, so later-sorting strings move toward the front for descending
                    ' order.
                    If StrComp(A(k, i), A(k, j)) = -1 Then
                        For t = 0 To UBound(A)
                            Tmp = A(t, i)
                            A(t, i) = A(t, j)
                            A(t, j) = Tmp
                        Next t
                        Exit For
                    ElseIf StrComp(A(k, i), A(k, j)) = 1 Then
                        Exit For
                    End If
                Next k
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Uses record 0 as the pivot. Records that sort before it go to TmpA1, and the others go to
    ''' TmpA2, including records equal to it in every field. Each part is sorted recursively and the
    ''' results are written back in order.
    ''' </summary>
    Private Sub NumQuickSortUp(ByVal A As Object)
        Dim TmpA1(,) As Object
        Dim TmpA2(,) As Object

        Dim A1Index As Long, A2Index As Long
        Dim i As Long, j As Integer, k As Integer
        Dim Big As Boolean

        A1Index = 0
        A2Index = 0

        For i = 1 To UBound(A, 2)
            Big = True
            For j = 0 To UBound(A)
                ' The first differing field decides the side, in the same way as in the bubble
                ' sort.
                If A(j, 0) > A(j, i) Then
                    ' ReDim Preserve can only grow the last dimension, which here is the record
                    ' index, so each part gains one column per record.
                    ReDim Preserve TmpA1(UBound(A, 1), A1Index)
                    For k = 0 To UBound(A, 1)
                        TmpA1(k, A1Index) = A(k, i)
                    Next
                    A1Index = A1Index + 1
                    Big = False
                    Exit For
                ElseIf A(j, 0) < A(j, i) Then
                    ReDim Preserve TmpA2(UBound(A, 1), A2Index)

                    For k = 0 To UBound(A, 1)
                        TmpA2(k, A2Index) = A(k, i)
                    Next
                    A2Index = A2Index + 1
                    Big = False
                    Exit For
                End If
            Next
            ' Big stays True only when every field matched the pivot, and such a record is placed
            ' with the larger ones.
            If Big Then
                ReDim Preserve TmpA2(UBound(A, 1), A2Index)
                For k = 0 To UBound(A, 1)
                    TmpA2(k, A2Index) = A(k, i)
                Next
                A2Index = A2Index + 1
            End If
        Next

        ' Appends the pivot as the last record of TmpA1. Every other record in TmpA1 sorts before
        ' it, so it stays last after the recursion and lands at index A1Index.
        ReDim Preserve TmpA1(UBound(A, 1), A1Index)
        For j = 0 To UBound(A)
            TmpA1(j, A1Index) = A(j, 0)
        Next

        ' TmpA1 needs sorting only when it holds at least one record besides the pivot, and TmpA2
        ' only when it holds two or more. For example, {4,7,1,4} gives TmpA1 = {1,4} and TmpA2 =
        ' {7,4}, which sorts to {4,7}.
        If A1Index > 0 Then NumQuickSortUp(TmpA1)
        If A2Index > 1 Then NumQuickSortUp(TmpA2)

        ' Rebuilds A from TmpA1 in slots 0 to A1Index and then from TmpA2 starting at A1Index + 1.
        ' The counts add up to the original record count, so {4,7,1,4} becomes {1,4,4,7}.
        For i = 0 To A1Index
            For j = 0 To UBound(A)
                A(j, i) = TmpA1(j, i)
            Next
        Next
        For i = 0 To A2Index - 1
            For j = 0 To UBound(A)
                A(j, A1Index + i + 1) = TmpA2(j, i)
            Next j
        Next
    End Sub

    ''' <summary>
    ''' Mirrors NumQuickSortUp, except that records larger than the pivot go to TmpA1 and so come
    ''' first.
    ''' </summary>
    Private Sub NumQuickSortDown(ByVal A As Object)
        Dim TmpA1(,) As Object
        Dim TmpA2(,) As Object

        Dim A1Index As Long, A2Index As Long
        Dim i As Long, j As Integer, k As Integer
        Dim Big As Boolean

        A1Index = 0
        A2Index = 0

        For i = 1 To UBound(A, 2)
            Big = True
            For j = 0 To UBound(A)
                If A(j, 0) < A(j, i) Then
                    ReDim Preserve TmpA1(UBound(A, 1), A1Index)
                    For k = 0 To UBound(A, 1)
                        TmpA1(k, A1Index) = A(k, i)
                    Next
                    A1Index = A1Index + 1
                    Big = False
                    Exit For
                ElseIf A(j, 0) > A(j, i) Then
                    ReDim Preserve TmpA2(UBound(A, 1), A2Index)

                    For k = 0 To UBound(A, 1)
                        TmpA2(k, A2Index) = A(k, i)
                    Next
                    A2Index = A2Index + 1
                    Big = False
                    Exit For
                End If
            Next
            If Big Then
                ReDim Preserve TmpA2(UBound(A, 1), A2Index)
                For k = 0 To UBound(A, 1)
                    TmpA2(k, A2Index) = A(k, i)
                Next
                A2Index = A2Index + 1
            End If
        Next

        ' The pivot goes last in TmpA1, after every record larger than it, which keeps the
        ' descending order.
        ReDim Preserve TmpA1(UBound(A, 1), A1Index)
        For j = 0 To UBound(A)
            TmpA1(j, A1Index) = A(j, 0)
        Next

        If A1Index > 0 Then NumQuickSortDown(TmpA1)
        If A2Index > 1 Then NumQuickSortDown(TmpA2)

        For i = 0 To A1Index
            For j = 0 To UBound(A)
                A(j, i) = TmpA1(j, i)
            Next
        Next
        For i = 0 To A2Index - 1
            For j = 0 To UBound(A)
                A(j, A1Index + i + 1) = TmpA2(j, i)
            Next j
        Next

    End Sub

    ''' <summary>
    ''' Follows NumQuickSortUp but orders fields with StrComp. A result of 1 means the pivot sorts
    ''' after the record, so the record goes to TmpA1.
    ''' </summary>
    Private Sub StrQuickSortUp(ByVal A As Object)
        Dim TmpA1(,) As Object
        Dim TmpA2(,) As Object

        Dim A1Index As Long, A2Index As Long
        Dim i As Long, j As Integer, k As Integer
        Dim Big As Boolean

        A1Index = 0
        A2Index = 0

        For i = 1 To UBound(A, 2)
            Big = True
            For j = 0 To UBound(A)
                If StrComp(A(j, 0), A(j, i)) = 1 Then
                    ReDim Preserve TmpA1(UBound(A, 1), A1Index)
                    For k = 0 To UBound(A, 1)
                        TmpA1(k, A1Index) = A(k, i)
                    Next
                    A1Index = A1Index + 1
                    Big = False
                    Exit For
                ElseIf StrComp(A(j, 0), A(j, i)) = -1 Then
                    ReDim Preserve TmpA2(UBound(A, 1), A2Index)

                    For k = 0 To UBound(A, 1)
                        TmpA2(k, A2Index) = A(k, i)
                    Next
                    A2Index = A2Index + 1
                    Big = False
                    Exit For
                End If
            Next
            If Big Then
                ReDim Preserve TmpA2(UBound(A, 1), A2Index)
                For k = 0 To UBound(A, 1)
                    TmpA2(k, A2Index) = A(k, i)
                Next
                A2Index = A2Index + 1
            End If
        Next

        ' The pivot becomes the last record of TmpA1 and keeps that slot after the recursive sort.
        ReDim Preserve TmpA1(UBound(A, 1), A1Index)
        For j = 0 To UBound(A)
            TmpA1(j, A1Index) = A(j, 0)
        Next

        If A1Index > 0 Then StrQuickSortUp(TmpA1)
        If A2Index > 1 Then StrQuickSortUp(TmpA2)

        For i = 0 To A1Index
            For j = 0 To UBound(A)
                A(j, i) = TmpA1(j, i)
            Next
        Next
        For i = 0 To A2Index - 1
            For j = 0 To UBound(A)
                A(j, A1Index + i + 1) = TmpA2(j, i)
            Next j
        Next
    End Sub

    ''' <summary>
    ''' Follows StrQuickSortUp with the StrComp results swapped, so records that sort after the
    ''' pivot come first.
    ''' </summary>
    Private Sub StrQuickSortDown(ByVal A As Object)
        Dim TmpA1(,) As Object
        Dim TmpA2(,) As Object

        Dim A1Index As Long, A2Index As Long
        Dim i As Long, j As Integer, k As Integer
        Dim Big As Boolean

        A1Index = 0
        A2Index = 0

        For i = 1 To UBound(A, 2)
            Big = True
            For j = 0 To UBound(A)
                If StrComp(A(j, 0), A(j, i)) = -1 Then
                    ReDim Preserve TmpA1(UBound(A, 1), A1Index)
                    For k = 0 To UBound(A, 1)
                        TmpA1(k, A1Index) = A(k, i)
                    Next
                    A1Index = A1Index + 1
                    Big = False
                    Exit For
                ElseIf StrComp(A(j, 0), A(j, i)) = 1 Then
                    ReDim Preserve TmpA2(UBound(A, 1), A2Index)

                    For k = 0 To UBound(A, 1)
                        TmpA2(k, A2Index) = A(k, i)
                    Next
                    A2Index = A2Index + 1
                    Big = False
                    Exit For
                End If
            Next
            If Big Then
                ReDim Preserve TmpA2(UBound(A, 1), A2Index)
                For k = 0 To UBound(A, 1)
                    TmpA2(k, A2Index) = A(k, i)
                Next
                A2Index = A2Index + 1
            End If
        Next

        ReDim Preserve TmpA1(UBound(A, 1), A1Index)
        For j = 0 To UBound(A)
            TmpA1(j, A1Index) = A(j, 0)
        Next

        ' The recursion stops once a part holds only the pivot or a single record.
        If A1Index > 0 Then StrQuickSortDown(TmpA1)
        If A2Index > 1 Then StrQuickSortDown(TmpA2)

        For i = 0 To A1Index
            For j = 0 To UBound(A)
                A(j, i) = TmpA1(j, i)
            Next
        Next
        For i = 0 To A2Index - 1
            For j = 0 To UBound(A)
                A(j, A1Index + i + 1) = TmpA2(j, i)
            Next j
        Next
    End Sub

End Class
