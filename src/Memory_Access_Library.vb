Public Class Memory_Access_Library
    Public Const M_FOUND As Byte = 0
    Public Const M_NOT_FOUND As Byte = 1
    Public Const M_END_OF_MEMORY As Byte = 2

    Public Shared Function M_tab_space_omit(ByRef DataBlock() As Byte, ByRef DataPointer As Long) As Boolean
        Dim startDP As Long
        Dim i As Boolean
        startDP = DataPointer
        i = True
        While i = True
            If DataBlock(DataPointer) <> Asc(vbTab) And DataBlock(DataPointer) <> Asc(" ") Then
                i = False
            ElseIf DataPointer = UBound(DataBlock) Then
                i = False
            Else
                DataPointer = DataPointer + 1
            End If
        End While
        If startDP = DataPointer Then M_tab_space_omit = False Else M_tab_space_omit = True
    End Function
    
    Public Shared Function M_tab_space_comma_return_omit(ByRef DataBlock() As Byte, ByRef DataPointer As Long) As Boolean
        Dim startDP As Long
        Dim i As Boolean
        startDP = DataPointer
        i = True
        While i = True
            If DataBlock(DataPointer) <> Asc(vbTab) And DataBlock(DataPointer) <> Asc(vbLf) And DataBlock(DataPointer) <> Asc(vbCr) And DataBlock(DataPointer) <> Asc(" ") And DataBlock(DataPointer) <> Asc(",") Then
                i = False
            ElseIf DataPointer = UBound(DataBlock) Then
                i = False
            Else
                DataPointer = DataPointer + 1
            End If
        End While
        If startDP = DataPointer Then M_tab_space_comma_return_omit = False Else M_tab_space_comma_return_omit = True
    End Function

    Public Shared Function M_read_character(ByRef DataBlock() As Byte, ByRef DataPointer As Long) As String
        M_read_character = Chr(DataBlock(DataPointer))
        If DataPointer < UBound(DataBlock) Then
            DataPointer = DataPointer + 1
        End If
    End Function


    Public Shared Sub M_next_line(ByRef DataBlock() As Byte, ByRef DataPointer As Long)
        Dim i As Boolean
        i = True
        While i = True
            If DataBlock(DataPointer) = Asc(vbLf) Then
                i = False
            End If
            If DataPointer = UBound(DataBlock) Then
                i = False
            Else
                 DataPointer = DataPointer + 1
            End If
        End While
    End Sub

    Public Shared Function M_not_numericalcode_omit(ByRef DataBlock() As Byte, ByRef DataPointer As Long)

        Dim startDP As Long
        Dim i As Boolean
        startDP = DataPointer
        i = True
        While i = True

            If DataBlock(DataPointer) >= Asc("0") And DataBlock(DataPointer) <= Asc("9") Then
                i = False
            ElseIf (DataBlock(DataPointer) = Asc("+") Or DataBlock(DataPointer) = Asc("-") Or DataBlock(DataPointer) = Asc(".")) And DataPointer < UBound(DataBlock) Then
                If DataBlock(DataPointer + 1) >= Asc("0") And DataBlock(DataPointer + 1) <= Asc("9") Then
                    i = False
                Else
                    DataPointer = DataPointer + 1
                End If
            ElseIf DataPointer = UBound(DataBlock) Then
                i = False
            Else
                DataPointer = DataPointer + 1
            End If
        End While
        If startDP = DataPointer Then M_not_numericalcode_omit = False Else M_not_numericalcode_omit = True
    End Function

    Public Shared Function M_not_numericalcode_omit2(ByRef commentstr As String, ByRef DataBlock() As Byte, ByRef DataPointer As Long) As Byte

        Dim startDP As Long
        Dim pointer1 As Long
        Dim i As Boolean
        startDP = DataPointer
        i = True
        While i = True

            If DataBlock(DataPointer) >= Asc("0") And DataBlock(DataPointer) <= Asc("9") Then
                i = False
            ElseIf (DataBlock(DataPointer) = Asc("+") Or DataBlock(DataPointer) = Asc("-") Or DataBlock(DataPointer) = Asc(".")) And DataPointer < UBound(DataBlock) Then
                If DataBlock(DataPointer + 1) >= Asc("0") And DataBlock(DataPointer + 1) <= Asc("9") Then
                    i = False
                Else
                    DataPointer = DataPointer + 1
                End If
            ElseIf DataBlock(DataPointer) = Asc(vbLf) Then
                i = False
            ElseIf DataPointer = UBound(DataBlock) Then
                i = False
            Else
                DataPointer = DataPointer + 1
            End If
        End While
        If DataBlock(DataPointer) = Asc(vbLf) Then
            DataPointer = DataPointer + 1
            M_not_numericalcode_omit2 = M_NOT_FOUND
        ElseIf DataPointer = UBound(DataBlock) Then
            M_not_numericalcode_omit2 = M_END_OF_MEMORY
        Else
            pointer1 = DataPointer
            DataPointer = startDP
            M_string_seek_in_line(commentstr, DataBlock, DataPointer)
            If pointer1 > DataPointer Then
                M_next_line(DataBlock, DataPointer)
                M_not_numericalcode_omit2 = M_NOT_FOUND
            Else
                DataPointer = pointer1
                M_not_numericalcode_omit2 = M_FOUND
            End If
        End If

    End Function


    Public Shared Function M_character_seek(ByRef DataBlock() As Byte, ByRef DataPointer As Long, ByRef charcode1 As Byte, Optional ByRef charcode2 As Byte = 0, Optional ByRef charcode3 As Byte = 0, Optional ByRef charcode4 As Byte = 0, Optional ByRef charcode5 As Byte = 0) As Byte
        While (Not DataBlock(DataPointer) = charcode1) And
                  (Not DataBlock(DataPointer) = charcode2) And
                  (Not DataBlock(DataPointer) = charcode3) And
                  (Not DataBlock(DataPointer) = charcode4) And
                  (Not DataBlock(DataPointer) = charcode5) And
                  (DataPointer < UBound(DataBlock))
            DataPointer += 1
        End While
        If DataBlock(DataPointer) = charcode1 Or
           DataBlock(DataPointer) = charcode2 Or
           DataBlock(DataPointer) = charcode3 Or
           DataBlock(DataPointer) = charcode4 Or
           DataBlock(DataPointer) = charcode5 Then
            M_character_seek = DataBlock(DataPointer)
        Else
            M_character_seek = 0
        End If
    End Function


    Public Function M_string_seek_in_memory(ByRef seekstr As String, ByRef DataBlock() As Byte, ByRef DataPointer As Long) As Boolean
        Dim i As Integer
        Dim checkstr As String
        While checkstr <> seekstr And UBound(DataBlock) > DataPointer + Len(seekstr) - 2
            checkstr = ""
            i = 0
            While (i < Len(seekstr))
                checkstr = checkstr + Chr(DataBlock(DataPointer))
                i = i + 1
                DataPointer = DataPointer + 1
            End While
            If checkstr <> seekstr Then
                DataPointer = DataPointer - i + 1
            End If
        End While
        If checkstr = seekstr Then
            DataPointer = DataPointer - Len(seekstr)
            M_string_seek_in_memory = True
        Else
            M_string_seek_in_memory = False
        End If
    End Function
    Public Shared Function M_string_seek_in_memory2(ByRef seekstr As String, ByRef DataBlock() As Byte, ByRef DataPointer As Long) As Boolean
        Dim i As Integer
        Dim char1chr As String
        Dim checkstr As String
        While checkstr <> seekstr And UBound(DataBlock) > DataPointer + Len(seekstr) - 2
            checkstr = ""
            i = 0
            While (i < Len(seekstr))
                char1chr = Chr(DataBlock(DataPointer))
                If Asc(char1chr) >= Asc("A") And Asc(char1chr) <= Asc("Z") Then
                    If Asc(char1chr) + Asc("a") - Asc("A") = Asc(Mid(seekstr, i + 1, 1)) Then char1chr = Mid(seekstr, i + 1, 1)
                End If
                If Asc(char1chr) >= Asc("a") And Asc(char1chr) <= Asc("z") Then
                    If Asc(char1chr) + Asc("A") - Asc("a") = Asc(Mid(seekstr, i + 1, 1)) Then char1chr = Mid(seekstr, i + 1, 1)
                End If
                checkstr = checkstr + char1chr
                i = i + 1
                DataPointer = DataPointer + 1
            End While
            If checkstr <> seekstr Then
                DataPointer = DataPointer - i + 1
            End If
        End While
        If checkstr = seekstr Then
            DataPointer = DataPointer - Len(seekstr)
            M_string_seek_in_memory2 = True
        Else
            M_string_seek_in_memory2 = False
        End If
    End Function

    Public Shared Function M_string_seek_in_line(ByRef seekstr As String, ByRef DataBlock() As Byte, ByRef DataPointer As Long) As Boolean
        Dim i As Integer
        Dim checkstr As String
        Dim k As Boolean
        Dim TF As Boolean
        k = True
        While k = True
            checkstr = ""
            i = 0
            TF = True
            While TF = True
                If i < Len(seekstr) And DataBlock(DataPointer) <> Asc(vbLf) And DataPointer <= UBound(DataBlock) Then
                    checkstr += Chr(DataBlock(DataPointer))
                    i += 1
                    DataPointer += 1
                    If DataPointer > UBound(DataBlock) Then TF = False
                Else
                    TF = False
                End If
            End While
            If checkstr <> seekstr And i >= Len(seekstr) And DataPointer <= UBound(DataBlock) Then
                DataPointer -= i - 1
            Else
                k = False
            End If
        End While
        If checkstr = seekstr Then
            DataPointer -= Len(seekstr)
            M_string_seek_in_line = True
        Else
            If DataPointer > UBound(DataBlock) Then
                DataPointer = UBound(DataBlock)
            End If
            M_next_line(DataBlock, DataPointer)
            M_string_seek_in_line = False
        End If
    End Function
    Public Shared Function M_string_seek_in_line2(ByRef seekstr As String, ByRef DataBlock() As Byte, ByRef DataPointer As Long) As Boolean
        Dim i As Integer
        Dim char1chr As String
        Dim checkstr As String
        Dim k As Boolean
        Dim TF As Boolean
        k = True
        While k = True
            checkstr = ""
            i = 0
            TF = True
            While TF = True
                If i < Len(seekstr) And DataBlock(DataPointer) <> Asc(vbLf) And DataPointer <= UBound(DataBlock) Then
                    char1chr = Chr(DataBlock(DataPointer))
                    If Asc(char1chr) >= Asc("A") And Asc(char1chr) <= Asc("Z") Then
                        If Asc(char1chr) + Asc("a") - Asc("A") = Asc(Mid(seekstr, i + 1, 1)) Then char1chr = Mid(seekstr, i + 1, 1)
                    End If
                    If Asc(char1chr) >= Asc("a") And Asc(char1chr) <= Asc("z") Then
                        If Asc(char1chr) + Asc("A") - Asc("a") = Asc(Mid(seekstr, i + 1, 1)) Then char1chr = Mid(seekstr, i + 1, 1)
                    End If
                    checkstr = checkstr + char1chr
                    i += 1
                    DataPointer += 1
                    If DataPointer > UBound(DataBlock) Then TF = False
                Else
                    TF = False
                End If
            End While
            If checkstr <> seekstr And i >= Len(seekstr) And DataPointer <= UBound(DataBlock) Then
                DataPointer -= i - 1
            Else
                k = False
            End If
        End While
        If checkstr = seekstr Then
            DataPointer -= Len(seekstr)
            M_string_seek_in_line2 = True
        Else
            If DataPointer > UBound(DataBlock) Then
                DataPointer = UBound(DataBlock)
            End If
            M_next_line(DataBlock, DataPointer)
            M_string_seek_in_line2 = False
        End If
    End Function
    Public Shared Function M_string_seek_comment_omit(ByRef seekstr As String, ByRef commentstr As String, ByRef DataBlock() As Byte, ByRef DataPointer As Long) As Boolean
        Dim addrDP As Long
        Dim addrDP2 As Long
        Dim savedDP As Long
        Dim check As Boolean
        Dim i As Boolean

        savedDP = DataPointer
        i = False
        While (i = False) And (DataPointer < UBound(DataBlock))
            i = M_string_seek_in_line(seekstr, DataBlock, DataPointer)
            If i = True Then
                addrDP = DataPointer
                DataPointer = savedDP
                check = M_string_seek_in_line(commentstr, DataBlock, DataPointer)
                If check = True Then
                    addrDP2 = DataPointer
                    If addrDP > addrDP2 Then
                        i = False
                        M_next_line(DataBlock, DataPointer)
                    Else
                        DataPointer = addrDP
                    End If
                Else
                    DataPointer = addrDP
                End If
            End If
            savedDP = DataPointer
        End While
        M_string_seek_comment_omit = i
    End Function
    Public Shared Function M_string_seek_comment_omit2(ByRef seekstr As String, ByRef commentstr As String, ByRef DataBlock() As Byte, ByRef DataPointer As Long) As Boolean
        Dim addrDP As Long
        Dim addrDP2 As Long
        Dim savedDP As Long
        Dim check As Boolean
        Dim i As Boolean

        savedDP = DataPointer
        i = False
        While (i = False) And (DataPointer < UBound(DataBlock))
            i = M_string_seek_in_line2(seekstr, DataBlock, DataPointer)
            If i = True Then
                addrDP = DataPointer
                DataPointer = savedDP
                check = M_string_seek_in_line2(commentstr, DataBlock, DataPointer)
                If check = True Then
                    addrDP2 = DataPointer
                    If addrDP > addrDP2 Then
                        i = False
                        M_next_line(DataBlock, DataPointer)
                    Else
                        DataPointer = addrDP
                    End If
                Else
                    DataPointer = addrDP
                End If
            End If
            savedDP = DataPointer
        End While
        M_string_seek_comment_omit2 = i
    End Function

    Public Shared Function M_read_text_until_tabspace(ByRef DataBlock() As Byte, ByRef DataPointer As Long) As String
        Dim j As Boolean
        Dim getstr As String
        getstr = ""
        j = True
        While j = True
            If DataBlock(DataPointer) <> Asc(vbTab) And DataBlock(DataPointer) <> Asc(" ") And DataBlock(DataPointer) <> Asc(vbCr) And DataBlock(DataPointer) <> Asc(vbLf) Then
                getstr = getstr + Chr(DataBlock(DataPointer))
                DataPointer = DataPointer + 1
                If DataPointer > UBound(DataBlock) Then
                    DataPointer = UBound(DataBlock)
                    j = False
                End If
            Else
                j = False
            End If
        End While
        M_read_text_until_tabspace = getstr
    End Function
    Public Shared Function M_read_text_until_tabspace2(ByRef DataBlock() As Byte, ByRef DataPointer As Long) As String
        Dim j As Boolean
        Dim getstr As String
        getstr = ""
        j = True
        While j = True
            If DataBlock(DataPointer) <> Asc(vbTab) And DataBlock(DataPointer) <> Asc(" ") And DataBlock(DataPointer) <> Asc(vbCr) And DataBlock(DataPointer) <> Asc(vbLf) Then
                If DataBlock(DataPointer) >= Asc("a") And DataBlock(DataPointer) <= Asc("z") Then
                    getstr = getstr + Chr(DataBlock(DataPointer) - 32)
                Else
                    getstr = getstr + Chr(DataBlock(DataPointer))
                End If
                DataPointer = DataPointer + 1
                If DataPointer > UBound(DataBlock) Then
                    DataPointer = UBound(DataBlock)
                    j = False
                End If
            Else
                j = False
            End If
        End While
        M_read_text_until_tabspace2 = getstr
    End Function

    Public Shared Function M_read_text_until_LF_or_CR(ByRef DataBlock() As Byte, ByRef DataPointer As Long) As String
        Dim j As Boolean
        Dim getstr As String
        getstr = ""
        j = True
        While j = True
            If DataBlock(DataPointer) <> Asc(vbCr) And DataBlock(DataPointer) <> Asc(vbLf) Then
                getstr = getstr + Chr(DataBlock(DataPointer))
                DataPointer = DataPointer + 1
                If DataPointer > UBound(DataBlock) Then
                    DataPointer = UBound(DataBlock)
                    j = False
                End If
            Else
                j = False
            End If
        End While
        M_read_text_until_LF_or_CR = getstr
    End Function

    Public Shared Function M_read_text_until_SPChr(ByRef SPChr As String, ByRef DataBlock() As Byte, ByRef DataPointer As Long) As String
        Dim j As Boolean
        Dim getstr As String
        getstr = ""
        j = True
        While j = True
            If DataBlock(DataPointer) <> Asc(SPChr) Then
                getstr = getstr + Chr(DataBlock(DataPointer))
                DataPointer = DataPointer + 1
                If DataPointer > UBound(DataBlock) Then
                    DataPointer = UBound(DataBlock)
                    j = False
                End If
            Else
                j = False
            End If
        End While
        M_read_text_until_SPChr = getstr
    End Function

    Public Shared Function M_getnumericaldata(ByRef numdat As Double, ByRef DataBlock() As Byte, ByRef DataPointer As Long) As Boolean
        Dim i As Long
        Dim j As Boolean
        Dim doPC_E_PM As Boolean
        Dim doPC_PM As Boolean
        Dim doPC_E As Boolean
        Dim tempstr As String
        Dim startDP As Long
        j = True
        doPC_E_PM = False
        doPC_PM = False
        doPC_E = False
        startDP = DataPointer
        While j = True
            Select Case DataBlock(DataPointer)
                Case Asc("+"), Asc("-")
                    If DataPointer = startDP Then
                        DataPointer += 1
                    Else
                        If doPC_E_PM Then
                            numdat = 0.0
                            M_getnumericaldata = False
                            DataPointer = startDP
                            Exit Function
                        ElseIf (DataBlock(DataPointer - 1) <> Asc("E")) And (DataBlock(DataPointer - 1) <> Asc("e")) Then
                            numdat = 0.0
                            M_getnumericaldata = False
                            DataPointer = startDP
                            Exit Function
                        Else
                            DataPointer += 1
                            doPC_E_PM = True
                        End If
                    End If
                Case Asc(".")
                    If DataPointer = startDP Then
                        If DataPointer < UBound(DataBlock) Then
                            If DataBlock(DataPointer + 1) >= Asc("0") And DataBlock(DataPointer + 1) <= Asc("9") Then
                                DataPointer += 1
                                doPC_PM = True
                            Else
                                numdat = 0.0
                                M_getnumericaldata = False
                                DataPointer = startDP
                                Exit Function
                            End If
                        Else
                            numdat = 0.0
                            M_getnumericaldata = False
                            DataPointer = startDP
                            Exit Function
                        End If
                    ElseIf doPC_PM Then
                        numdat = 0.0
                        M_getnumericaldata = False
                        DataPointer = startDP
                        Exit Function
                    Else
                        If DataBlock(DataPointer - 1) >= Asc("0") And DataBlock(DataPointer - 1) <= Asc("9") Then
                            DataPointer += 1
                            doPC_PM = True
                        ElseIf (DataBlock(DataPointer - 1) = Asc("+") Or DataBlock(DataPointer - 1) = Asc("-")) And Not doPC_E_PM Then
                            If DataPointer < UBound(DataBlock) Then
                                If DataBlock(DataPointer + 1) >= Asc("0") And DataBlock(DataPointer + 1) <= Asc("9") Then
                                    DataPointer += 1
                                    doPC_PM = True
                                Else
                                    numdat = 0.0
                                    M_getnumericaldata = False
                                    DataPointer = startDP
                                    Exit Function
                                End If
                            Else
                                numdat = 0.0
                                M_getnumericaldata = False
                                DataPointer = startDP
                                Exit Function
                            End If
                        Else
                            numdat = 0.0
                            M_getnumericaldata = False
                            DataPointer = startDP
                            Exit Function
                        End If
                    End If
                Case Asc("E"), Asc("e")
                    If (DataPointer = startDP) Or doPC_E Then
                        numdat = 0.0
                        M_getnumericaldata = False
                        DataPointer = startDP
                        Exit Function
                    ElseIf DataBlock(DataPointer - 1) >= Asc("0") And DataBlock(DataPointer - 1) <= Asc("9") Then
                        DataPointer += 1
                        doPC_E = True
                    Else
                        If (DataPointer - startDP) > 1 Then
                            If DataBlock(DataPointer - 1) = Asc(".") Then
                                If DataBlock(DataPointer - 2) >= Asc("0") And DataBlock(DataPointer - 2) <= Asc("9") Then
                                    DataPointer += 1
                                    doPC_E = True
                                    Exit Select
                                End If
                            End If
                            numdat = 0.0
                            M_getnumericaldata = False
                            DataPointer = startDP
                            Exit Function
                        Else
                            numdat = 0.0
                            M_getnumericaldata = False
                            DataPointer = startDP
                            Exit Function
                        End If
                    End If
                Case Else
                    If (DataBlock(DataPointer) >= Asc("0")) And (DataBlock(DataPointer) <= Asc("9")) Then
                        DataPointer += 1
                    Else
                        j = False
                    End If
            End Select
            If ((DataPointer - startDP) > 100) Or (DataPointer > UBound(DataBlock)) Then j = False
        End While

        If DataPointer <= UBound(DataBlock) Then
            If ((DataBlock(DataPointer) <> Asc(vbTab)) And (DataBlock(DataPointer) <> Asc(vbLf)) And (DataBlock(DataPointer) <> Asc(vbCr)) And (DataBlock(DataPointer) <> Asc(" ")) And DataBlock(DataPointer) <> Asc(",")) Or (DataPointer - startDP = 0) Then
                numdat = 0.0
                M_getnumericaldata = False
                DataPointer = startDP
                Exit Function
            End If
        End If
        If Not (DataBlock(DataPointer - 1) >= Asc("0") And DataBlock(DataPointer - 1) <= Asc("9")) Then
            If ((DataPointer - startDP > 1) And DataBlock(DataPointer - 1) = Asc(".")) Then
                If Not (DataBlock(DataPointer - 2) >= Asc("0") And DataBlock(DataPointer - 2) <= Asc("9")) Then
                    numdat = 0.0
                    M_getnumericaldata = False
                    DataPointer = startDP
                    Exit Function
                End If
            Else
                numdat = 0.0
                M_getnumericaldata = False
                DataPointer = startDP
                Exit Function
            End If
        End If


        tempstr = ""
        For i = startDP To DataPointer - 1
            tempstr = tempstr + Chr(DataBlock(i))
        Next
        If DataPointer > UBound(DataBlock) Then DataPointer = UBound(DataBlock)
        numdat = Val(tempstr)
        M_getnumericaldata = True
    End Function
    Public Shared Function M_getnumericaldata2(ByRef numdat As Double, ByRef DataBlock() As Byte, ByRef DataPointer As Long) As Boolean
        Dim i As Long
        Dim j As Boolean
        Dim doPC_E_PM As Boolean
        Dim doPC_PM As Boolean
        Dim doPC_E As Boolean
        Dim tempstr As String
        Dim startDP As Long
        j = True
        doPC_E_PM = False
        doPC_PM = False
        doPC_E = False
        startDP = DataPointer
        While j = True
            Select Case DataBlock(DataPointer)
                Case Asc("+"), Asc("-")
                    If DataPointer = startDP Then
                        DataPointer += 1
                    Else
                        If doPC_E_PM Then
                            numdat = 0.0
                            M_getnumericaldata2 = False
                            DataPointer = startDP
                            Exit Function
                        ElseIf (DataBlock(DataPointer - 1) <> Asc("E")) And (DataBlock(DataPointer - 1) <> Asc("e")) Then
                            numdat = 0.0
                            M_getnumericaldata2 = False
                            DataPointer = startDP
                            Exit Function
                        Else
                            DataPointer += 1
                            doPC_E_PM = True
                        End If
                    End If
                Case Asc(".")
                    If DataPointer = startDP Then
                        If DataPointer < UBound(DataBlock) Then
                            If DataBlock(DataPointer + 1) >= Asc("0") And DataBlock(DataPointer + 1) <= Asc("9") Then
                                DataPointer += 1
                                doPC_PM = True
                            Else
                                numdat = 0.0
                                M_getnumericaldata2 = False
                                DataPointer = startDP
                                Exit Function
                            End If
                        Else
                            numdat = 0.0
                            M_getnumericaldata2 = False
                            DataPointer = startDP
                            Exit Function
                        End If
                    ElseIf doPC_PM Then
                        numdat = 0.0
                        M_getnumericaldata2 = False
                        DataPointer = startDP
                        Exit Function
                    Else
                        If DataBlock(DataPointer - 1) >= Asc("0") And DataBlock(DataPointer - 1) <= Asc("9") Then
                            DataPointer += 1
                            doPC_PM = True
                        ElseIf (DataBlock(DataPointer - 1) = Asc("+") Or DataBlock(DataPointer - 1) = Asc("-")) And Not doPC_E_PM Then
                            If DataPointer < UBound(DataBlock) Then
                                If DataBlock(DataPointer + 1) >= Asc("0") And DataBlock(DataPointer + 1) <= Asc("9") Then
                                    DataPointer += 1
                                    doPC_PM = True
                                Else
                                    numdat = 0.0
                                    M_getnumericaldata2 = False
                                    DataPointer = startDP
                                    Exit Function
                                End If
                            Else
                                numdat = 0.0
                                M_getnumericaldata2 = False
                                DataPointer = startDP
                                Exit Function
                            End If
                        Else
                            numdat = 0.0
                            M_getnumericaldata2 = False
                            DataPointer = startDP
                            Exit Function
                        End If
                    End If
                Case Asc("E"), Asc("e")
                    If (DataPointer = startDP) Or doPC_E Then
                        numdat = 0.0
                        M_getnumericaldata2 = False
                        DataPointer = startDP
                        Exit Function
                    ElseIf DataBlock(DataPointer - 1) >= Asc("0") And DataBlock(DataPointer - 1) <= Asc("9") Then
                        DataPointer += 1
                        doPC_E = True
                    Else
                        If (DataPointer - startDP) > 1 Then
                            If DataBlock(DataPointer - 1) = Asc(".") Then
                                If DataBlock(DataPointer - 2) >= Asc("0") And DataBlock(DataPointer - 2) <= Asc("9") Then
                                    DataPointer += 1
                                    doPC_E = True
                                    Exit Select
                                End If
                            End If
                            numdat = 0.0
                            M_getnumericaldata2 = False
                            DataPointer = startDP
                            Exit Function
                        Else
                            numdat = 0.0
                            M_getnumericaldata2 = False
                            DataPointer = startDP
                            Exit Function
                        End If
                    End If
                Case Else
                    If (DataBlock(DataPointer) >= Asc("0")) And (DataBlock(DataPointer) <= Asc("9")) Then
                        DataPointer += 1
                    Else
                        j = False
                    End If
            End Select
            If ((DataPointer - startDP) > 100) Or (DataPointer > UBound(DataBlock)) Then j = False
        End While

        If DataPointer = startDP OrElse Not (DataBlock(DataPointer - 1) >= Asc("0") And DataBlock(DataPointer - 1) <= Asc("9")) Then
            If ((DataPointer - startDP > 1) AndAlso DataBlock(DataPointer - 1) = Asc(".")) Then
                If Not (DataBlock(DataPointer - 2) >= Asc("0") And DataBlock(DataPointer - 2) <= Asc("9")) Then
                    numdat = 0.0
                    M_getnumericaldata2 = False
                    DataPointer = startDP
                    Exit Function
                End If
            Else
                numdat = 0.0
                M_getnumericaldata2 = False
                DataPointer = startDP
                Exit Function
            End If
        End If

        tempstr = ""
        For i = startDP To DataPointer - 1
            tempstr = tempstr + Chr(DataBlock(i))
        Next
        If DataPointer > UBound(DataBlock) Then DataPointer = UBound(DataBlock)
        numdat = Val(tempstr)
        M_getnumericaldata2 = True
    End Function

End Class
