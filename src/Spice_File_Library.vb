' Reads a SPICE-style .subckt block of R, C, L and K (coupling) lines from a text file into an
' EQData record, and from that record computes either the impedance at the first port or a full
' S-parameter matrix at a given frequency. ReadSubCkt must run first and return EQ_No_Error. It
' fills the per-row node table, the part names and value strings, and the deduplicated node list.
' ZCalcSubckt and SCalcSubckt both index these by row. ZCalcSubckt writes branch and node
' equations into one complex matrix and solves it by Gauss-Jordan elimination. SCalcSubckt turns
' each part, each coupled-inductor group and each node used more than twice into its own
' S-parameter block, and CalcSpara then merges those blocks one at a time. NodeCheck, NodeCheck2
' and MutualCheck walk the node table recursively, and GetUnit with UnitTransform turn value
' strings with scale suffixes into numbers.
Imports SelbeLio.Math_Function_Library
Imports SelbeLio.Memory_Access_Library
Imports SelbeLio.ElectricCalc_Library

Public Class Spice_File_Library

    ''' <summary>
    ''' Parse result of ReadSubCkt. Row 0 of Node and NumNode holds the port nodes of the .subckt
    ''' line. Row r from 1 up holds the two entries of part Parts(r); for a K part these are the
    ''' names of the two inductors it couples. Parts(0) and PartsConst(0) are never filled. When Err
    ''' is not EQ_No_Error, the other fields may be incomplete.
    ''' </summary>
    Public Structure EQData
        ''' <summary>
        ''' Whole file contents; DataPointer is the read position that the parsing helpers move
        ''' through this buffer.
        ''' </summary>
        Public DataBlock() As Byte
        Public DataPointer As Long
        Public DataSize As Long

        Public Node(,) As String
        Public NumNode() As Integer

        ''' <summary>
        ''' Each distinct entry name once: the ports first in their .subckt order, then names met in
        ''' part rows in row order. NumNode2 is its length.
        ''' </summary>
        Public Node2() As String
        Public NumNode2 As Integer

        Public Parts() As String
        ''' <summary>
        ''' Value text of each part as written, suffix included (for example 1.5p). Numbers are
        ''' taken from it later with Val and the unit helpers.
        ''' </summary>
        Public PartsConst() As String
        Public NumParts As Integer
        Public Err As Byte
    End Structure

    ''' <summary>
    ''' One S-parameter block per element in SCalcSubckt, indexed from 1. Each block's S matrix is
    ''' used 1-based.
    ''' </summary>
    Private Structure SparaArray
        Public sSpara() As Spara
    End Structure

    ''' <summary>
    ''' Values of EQData.Err. ReadSubCkt stops at the first check that fails and returns that
    ''' check's code.
    ''' </summary>
    Public Const EQ_No_Error As Byte = 0


    Public Const EQ_No_File As Byte = 1
    Public Const EQ_No_SubCkt As Byte = 2
    Public Const EQ_No_Ends_Or_Ends_Before_SubCkt As Integer = 3

    ''' <summary>
    ''' Node_OverLoad reports a repeated port name or a part with both ends on one node.
    ''' Parts_OverLoad reports a repeated part name or a K coupling an inductor to itself.
    ''' </summary>
    Public Const EQ_Node_OverLoad As Byte = 4
    Public Const EQ_Syntax_Error As Byte = 5
    Public Const EQ_Parts_OverLoad As Byte = 6
    Public Const EQ_Parts_Nothing As Byte = 7
    Public Const EQ_Parts_Not_Used As Byte = 8
    ''' <summary>
    ''' Also returned when the rows form more than one separate piece.
    ''' </summary>
    Public Const EQ_Node_Not_Connected As Byte = 9

    '    *	.subckt	SC_Filter_1	7	6
    '    *	C13	3	1	1.5p  
    '    *	L4	5	3	3.5n	//Spice 形式
    Public Shared Function ReadSubCkt(Filename As String) As EQData
        ' Returns with Err set at the first failure. Parsing is bounded by the first .SubCkt and
        ' the .ends line, and text from * to line end is treated as a comment. The .subckt line
        ' must list at least two distinct ports, and each later line must be an R, C, L or K part
        ' with two entries and a numeric value. Afterwards it builds Node, checks that every entry
        ' is used elsewhere and that all rows are linked, then fills Node2.
        Dim EQD As EQData
        Dim fileno As Integer
        Dim LineChar1 As Long
        Dim LineEndChar As Long
        Dim MVal As Double
        Dim i, j, k, n As Integer
        Dim OKFlag As Boolean
        Dim BoxSize As Integer
        Dim TmpChar As Long

        ' Dir returns an empty string when no file matches, so a missing file is reported before
        ' any read.
        If Dir(Filename) = "" Then
            EQD.Err = EQ_No_File
            Return EQD
        End If

        ' The whole file is read into DataBlock at once; all later parsing moves DataPointer
        ' through this buffer.
        fileno = FreeFile()
        FileOpen(fileno, Filename, OpenMode.Binary)
        EQD.DataSize = LOF(fileno)
        ' For an empty file DataSize is 0 and the upper bound is -1, which gives a zero-length
        ' array.
        ReDim EQD.DataBlock(EQD.DataSize - 1)
        FileGet(fileno, EQD.DataBlock)
        FileClose(fileno)

        EQD.DataPointer = 0

        ' The block start is searched with * passed as the comment marker. On success DataPointer
        ' is left at the match, which is saved in LineChar1.
        OKFlag = M_string_seek_comment_omit2(".SubCkt", "*", EQD.DataBlock, EQD.DataPointer)

        ' //回路記述の開始場所がなかったら
        If OKFlag = False Then
            EQD.Err = EQ_No_SubCkt
            Return EQD
        End If

        LineChar1 = EQD.DataPointer


        ' The end marker is searched from the start of the buffer, not from the .SubCkt position.
        ' That is why a .ends placed before .SubCkt is caught by the position comparison below.
        EQD.DataPointer = 0
        OKFlag = M_string_seek_comment_omit2(".ends", "*", EQD.DataBlock, EQD.DataPointer)

        ' //回路記述の終わりがなかったら

        If OKFlag = False Or LineChar1 > EQD.DataPointer Then
            EQD.Err = EQ_No_Ends_Or_Ends_Before_SubCkt
            Return EQD
        End If

        ' LineEndChar becomes the position of a * comment on the .subckt line, or where the
        ' in-line search stops if there is none. Port names are read only up to it.
        EQD.DataPointer = LineChar1
        OKFlag = M_string_seek_in_line("*", EQD.DataBlock, EQD.DataPointer)
        LineEndChar = EQD.DataPointer


        ' The first token is compared with the upper-case .SUBCKT. The subcircuit name after it is
        ' then read and discarded.
        EQD.DataPointer = LineChar1

        '        //*.subckt	SC_Filter_1	7	6'  ノード名の抽出
        If M_read_text_until_tabspace2(EQD.DataBlock, EQD.DataPointer) <> ".SUBCKT" Then
            EQD.Err = EQ_No_SubCkt
            Return EQD
        End If

        OKFlag = M_tab_space_omit(EQD.DataBlock, EQD.DataPointer)
        M_read_text_until_tabspace(EQD.DataBlock, EQD.DataPointer)

        OKFlag = M_tab_space_omit(EQD.DataBlock, EQD.DataPointer)

        ' A .subckt line that ends after its name has no ports and is rejected here.
        If OKFlag = False Or EQD.DataPointer >= LineEndChar Then

            EQD.Err = EQ_Syntax_Error
            Return EQD
        End If
        ' NumNode(0) counts ports while they are read into NN2. NN2 keeps growing later to hold
        ' the two entries of each part after the ports.
        ReDim Preserve EQD.NumNode(0)
        EQD.NumNode(0) = 0
        OKFlag = True

        Dim NN2() As String

        ' Each pass reads one token into NN2 at the current count and increments the count at the
        ' end. An empty token first decrements it, so the net change is zero and the slot is
        ' reused.
        While (OKFlag And EQD.DataPointer <= LineEndChar)
            ReDim Preserve NN2(EQD.NumNode(0))
            NN2(EQD.NumNode(0)) = M_read_text_until_tabspace2(EQD.DataBlock, EQD.DataPointer)
            If NN2(EQD.NumNode(0)) = "" Then
                EQD.NumNode(0) -= 1
            End If

            ' A token that ran past LineEndChar may carry the start of a trailing comment, so the
            ' text from * on is cut off. A token that begins with * is dropped from the count. For
            ' example, 6*x leaves 6, and *x removes the port.
            If EQD.DataPointer > LineEndChar Then

                Dim NLen As Integer = Len(NN2(EQD.NumNode(0)))
                For i = 1 To NLen
                    If Mid(NN2(EQD.NumNode(0)), i, 1) = "*" Then
                        NN2(EQD.NumNode(0)) = Strings.Left(NN2(EQD.NumNode(0)), i - 1)
                        If i = 1 Then
                            EQD.NumNode(0) -= 1
                        End If
                        Exit For
                    End If
                Next


            End If

            OKFlag = M_tab_space_omit(EQD.DataBlock, EQD.DataPointer)

            EQD.NumNode(0) += 1

        End While


        ' At least two ports are required. This also guarantees that Node has at least two
        ' columns, which every part row uses.
        If EQD.NumNode(0) < 2 Then
            EQD.Err = EQ_Syntax_Error
            Return EQD
        End If



        ' Duplicate port names are rejected with EQ_Node_OverLoad.
        For i = 0 To EQD.NumNode(0) - 2
            For j = i + 1 To EQD.NumNode(0) - 1
                If NN2(i) = NN2(j) Then

                    EQD.Err = EQ_Node_OverLoad
                    Return EQD

                End If

            Next j

        Next i
        ' Parsing continues on the line after .subckt.
        M_next_line(EQD.DataBlock, EQD.DataPointer)


        '    //部品の抽出とノードの抽出

        EQD.NumParts = 1

        ' NumParts starts at 1 because row 0 is the port row. During the loop it is the row the
        ' next part goes into, and it is reduced by one before returning.
        OKFlag = True
        While (OKFlag = True)

            ' LineEndChar is reused here for the start of the current line. LineChar1 becomes the
            ' end of the usable text (a * comment or the line end), and the pointer is put back to
            ' the line start.
            LineEndChar = EQD.DataPointer
            M_string_seek_in_line("*", EQD.DataBlock, EQD.DataPointer)
            LineChar1 = EQD.DataPointer
            EQD.DataPointer = LineEndChar

            ' The loop stops only at a .ends found before any comment on the line, so a .ends
            ' inside a comment does not end it.
            If M_string_seek_in_line2(".ends", EQD.DataBlock, EQD.DataPointer) = True Then
                If EQD.DataPointer < LineChar1 Then
                    OKFlag = False
                End If
            End If
            EQD.DataPointer = LineEndChar

            If OKFlag = True Then
                M_tab_space_omit(EQD.DataBlock, EQD.DataPointer)

                ' Blank or comment-only lines leave the pointer at or past LineChar1 after
                ' skipping spaces. They are passed over without adding a part.
                If EQD.DataPointer >= LineChar1 Then
                    M_next_line(EQD.DataBlock, EQD.DataPointer)
                    Continue While
                End If

                ' Arrays are grown to the row about to be filled. NN2 gets two slots for this part
                ' at NumNode(0) + (NumParts - 1) * 2, after the port names. For example, with 2
                ' ports, part row 3 uses NN2(6) and NN2(7).
                ReDim Preserve EQD.Parts(EQD.NumParts)
                ReDim Preserve EQD.PartsConst(EQD.NumParts)
                ReDim Preserve EQD.NumNode(EQD.NumParts)
                ReDim Preserve NN2(EQD.NumNode(0) + EQD.NumParts * 2 - 1)


                EQD.Parts(EQD.NumParts) = M_read_text_until_tabspace2(EQD.DataBlock, EQD.DataPointer)

                '            //ノードの抽出
                Select Case Strings.Left(EQD.Parts(EQD.NumParts), 1)
                    ' Only the first letter selects the part type. Each type takes two entries;
                    ' for K they are the names of the coupled inductors, which is why both must
                    ' start with L.
                    Case "R", "C", "L", "K"      '//2018.02.26 "C"を追加

                        M_tab_space_omit(EQD.DataBlock, EQD.DataPointer)
                        NN2(EQD.NumNode(0) + (EQD.NumParts - 1) * 2) = M_read_text_until_tabspace2(EQD.DataBlock, EQD.DataPointer)

                        OKFlag = M_tab_space_omit(EQD.DataBlock, EQD.DataPointer)

                        NN2(EQD.NumNode(0) + (EQD.NumParts - 1) * 2 + 1) = M_read_text_until_tabspace2(EQD.DataBlock, EQD.DataPointer)

                        ' Syntax error if the second entry is missing or runs past the comment or
                        ' line end.
                        If OKFlag = False Or EQD.DataPointer > LineChar1 Then
                            EQD.Err = EQ_Syntax_Error
                            Return EQD
                        End If

                        If Strings.Left(EQD.Parts(EQD.NumParts), 1) = "K" And _
                            (Strings.Left(NN2(EQD.NumNode(0) + (EQD.NumParts - 1) * 2), 1) <> "L" Or Strings.Left(NN2(EQD.NumNode(0) + (EQD.NumParts - 1) * 2 + 1), 1) <> "L") Then
                            EQD.Err = EQ_Syntax_Error
                            Return EQD
                        End If

                        ' A part whose two entries match is rejected. A K coupling an inductor to
                        ' itself gives EQ_Parts_OverLoad; an R, C or L with both ends on one node
                        ' gives EQ_Node_OverLoad.
                        If NN2(EQD.NumNode(0) + (EQD.NumParts - 1) * 2) = NN2(EQD.NumNode(0) + (EQD.NumParts - 1) * 2 + 1) Then
                            If Strings.Left(EQD.Parts(EQD.NumParts), 1) = "K" Then
                                EQD.Err = EQ_Parts_OverLoad
                                Return EQD

                            Else
                                EQD.Err = EQ_Node_OverLoad
                                Return EQD
                            End If
                        End If

                    Case Else

                        EQD.Err = EQ_Syntax_Error
                        Return EQD
                End Select

                '            部品定数の抽出

                M_tab_space_omit(EQD.DataBlock, EQD.DataPointer)

                TmpChar = EQD.DataPointer
                ' The value must parse as a number within the line, but MVal is not kept. The
                ' pointer is restored and the raw token is stored instead, so suffixes such as p
                ' or n stay in PartsConst for GetUnit.
                If M_getnumericaldata2(MVal, EQD.DataBlock, EQD.DataPointer) = False Or EQD.DataPointer > LineChar1 Then
                    EQD.Err = EQ_Syntax_Error
                    Return EQD
                End If

                EQD.DataPointer = TmpChar
                EQD.PartsConst(EQD.NumParts) = M_read_text_until_tabspace(EQD.DataBlock, EQD.DataPointer)

                ' Every part row has exactly two entries.
                EQD.NumNode(EQD.NumParts) = 2

                EQD.NumParts += 1
                '  //ループが続行される場合、次の行へ
                M_next_line(EQD.DataBlock, EQD.DataPointer)

            End If
        End While


        ' NumParts still 1 means no part line was read before .ends.
        If EQD.NumParts = 1 Then
            '		//つながっている部品がなかったら
            EQD.Err = EQ_Parts_Nothing
            Return EQD

        End If

        '    	// - 部品の重なりチェック　K部品と部品
        For i = 0 To EQD.NumParts - 2
            ' Part names must be unique; a repeat gives EQ_Parts_OverLoad.
            For j = i + 1 To EQD.NumParts - 1
                If EQD.Parts(i) = EQD.Parts(j) Then
                    EQD.Err = EQ_Parts_OverLoad
                    Return EQD
                End If

            Next j

        Next i

        ' Node has one column per port. Row 0 fills all of them, while each part row fills only
        ' columns 0 and 1.
        ReDim EQD.Node(EQD.NumParts - 1, EQD.NumNode(0) - 1)

        For i = 0 To EQD.NumParts - 1
            If i = 0 Then
                BoxSize = EQD.NumNode(0) - 1
            Else
                BoxSize = 1
            End If
            For j = 0 To BoxSize
                If i = 0 Then
                    EQD.Node(i, j) = NN2(j)
                Else
                    ' Part row i takes the pair stored for it in NN2 after the port names.
                    EQD.Node(i, j) = NN2(EQD.NumNode(0) + (i - 1) * 2 + j)
                End If

            Next

        Next


        '    '//ノードの重なりチェック
        Dim Check As Boolean
        ' Each entry must appear somewhere else. For a K row, both inductor names must be part
        ' names; otherwise a node must also appear in a different row. A port no part uses, or a
        ' node reached by only one part, fails with EQ_Node_Not_Connected; a K naming an unknown
        ' inductor fails with EQ_Parts_Not_Used.
        For i = 0 To EQD.NumParts - 1
            For j = 0 To EQD.NumNode(i) - 1
                Check = False
                If i > 0 And Strings.Left(EQD.Parts(i), 1) = "K" Then
                    For k = 1 To EQD.NumParts - 1
                        If EQD.Node(i, j) = EQD.Parts(k) Then
                            Check = True
                        End If
                    Next k
                Else
                    For k = 0 To EQD.NumParts - 1
                        For n = 0 To EQD.NumNode(k) - 1

                            If i <> k And EQD.Node(i, j) = EQD.Node(k, n) Then
                                Check = True
                            End If
                        Next n

                    Next k
                End If

                If Check = False Then
                    If Strings.Left(EQD.Parts(i), 1) = "K" Then
                        EQD.Err = EQ_Parts_Not_Used
                        Return EQD
                    Else
                        EQD.Err = EQ_Node_Not_Connected
                        Return EQD
                    End If
                End If
            Next j
        Next i

        '    //重複ノード部品なしチェック

        Dim PN_Stack(EQD.NumParts - 1) As Integer
        ' PN_Stack collects the rows reached from row 0 by NodeCheck, and Num_Stack is their
        ' count. Any row left unreached means the circuit falls into separate pieces.
        Dim Num_Stack As Integer = 1
        PN_Stack(0) = 0
        Call NodeCheck(EQD.Node, EQD.NumNode, EQD.Parts, EQD.NumParts, PN_Stack, Num_Stack)

        If Num_Stack <> EQD.NumParts Then
            EQD.Err = EQ_Node_Not_Connected
            Return EQD
        End If

        ' Node2 starts with the ports in order, so Node2(0) and Node2(1) are the first two ports,
        ' which ZCalcSubckt relies on.
        ReDim EQD.Node2(EQD.NumNode(0) - 1)

        For i = 0 To EQD.NumNode(0) - 1
            EQD.Node2(i) = EQD.Node(0, i)
        Next

        EQD.NumNode2 = EQD.NumNode(0)

        ' Names from part rows are appended the first time they are seen. K rows contribute their
        ' inductor names here.
        For i = 1 To EQD.NumParts - 1
            For j = 0 To EQD.NumNode(i) - 1
                Check = True

                For k = 0 To EQD.NumNode2 - 1
                    If EQD.Node(i, j) = EQD.Node2(k) Then
                        Check = False
                    End If

                Next k

                If Check = True Then
                    ReDim Preserve EQD.Node2(EQD.NumNode2)
                    EQD.Node2(EQD.NumNode2) = EQD.Node(i, j)
                    EQD.NumNode2 += 1

                End If
            Next j
        Next i

        ' From here on, NumParts is the part count and the parts are rows 1 to NumParts.
        EQD.NumParts -= 1
        EQD.Err = EQ_No_Error

        Return EQD
    End Function
    ''' <summary>
    ''' Returns the impedance at the first port when it is driven with 1+0j and the other fixed
    ''' nodes are held at 0, at frequency Freq. The unknowns are the current of each non-K part and
    ''' the voltage of each free node. More than two ports returns -1+0j. Example: a single 50-ohm R
    ''' between the two ports gives the 1x2 matrix [50 | 1], a current of 0.02 and a result of
    ''' 50+0j.
    ''' </summary>
    Public Shared Function ZCalcSubckt(EQDat As EQData, Freq As Double) As Complex
        If EQDat.NumNode(0) > 2 Then
            Return Complex.Cplex(-1, 0)

        End If

        ' KPac is a stack of rows used to sort parts into groups joined by shared nodes. NPac(i) =
        ' 1 marks Node2(i) as a node whose voltage is fixed.
        Dim KPac(EQDat.NumParts) As Integer
        Dim NPac(EQDat.NumNode2 - 1) As Integer

        ' Indices 0 and 1 of Node2 are the two ports, so both are fixed from the start.
        NPac(0) = 1
        NPac(1) = 1

        Dim NNum As Integer = 0

        Dim i, j As Integer

        ' NNum counts the non-K parts; each gets one current unknown and one equation.
        For i = 1 To EQDat.NumParts
            If Strings.Left(EQDat.Parts(i), 1) <> "K" Then
                NNum += 1
            End If
        Next

        Dim NumStack As Integer = 0
        Dim StackTop As Integer
        Dim NumGroup As Integer = 0
        Dim KKpoint As Integer = 1
        Dim Check As Boolean

        '    //K部品算出の次の掃き出し行探索
        While NumStack < NNum + 1
            ' Each pass pushes a start row, and NodeCheck2 then pushes every row linked to it by
            ' shared node names. A group that holds neither row 0 (the ports) nor row 1 has the
            ' first node of its starting part marked as fixed at 0, which gives that group a
            ' reference. The loop ends once the stack holds NNum + 1 rows.
            StackTop = NumStack
            KPac(StackTop) = KKpoint
            NumStack += 1
            NodeCheck2(EQDat.Node, EQDat.NumNode, EQDat.Parts, EQDat.NumParts, KPac, NumStack)

            Check = True
            For i = StackTop To NumStack - 1
                If KPac(i) = 0 Or KPac(i) = 1 Then
                    Check = False
                End If
            Next

            If Check = True Then
                NumGroup += 1
                For i = 0 To EQDat.NumNode2 - 1
                    If EQDat.Node(KPac(StackTop), 0) = EQDat.Node2(i) Then
                        NPac(i) = 1
                    End If
                Next
            End If

            ' The next start is the lowest non-K part row from 2 up that is not yet on the stack.
            ' It stays unchanged if none is left.
            For i = 2 To EQDat.NumParts
                Check = True
                For j = 0 To NumStack - 1
                    If i = KPac(j) Or Strings.Left(EQDat.Parts(i), 1) = "K" Then
                        Check = False
                    End If
                Next j
                If Check = True Then
                    KKpoint = i
                    Exit For
                End If
            Next i
        End While

        '    //普通部品(K部品以外)の掃き出し

        Dim NPoint As Integer = 0
        ' NPoint counts the free nodes: those not fixed and not an inductor name taken from a K
        ' row. Each free node adds one voltage unknown and one current-balance equation.
        For i = 0 To EQDat.NumNode2 - 1
            If NPac(i) <> 1 And Strings.Left(EQDat.Node2(i), 1) <> "L" Then

                NPoint += 1

            End If

        Next

        ' Columns 0 to NNum - 1 are part currents, NNum to NNum + NPoint - 1 are free-node
        ' voltages, and the last column NNum + NPoint is the right-hand side.
        Dim Z(NNum + NPoint - 1, NNum + NPoint) As Complex
        ZeroFill(Z)

        '//	部品順番チェック
        Dim PRow(EQDat.NumParts - 1) As Integer
        Dim NRow(EQDat.NumNode2 - 1) As Integer

        KKpoint = 0

        ' PRow maps the zero-based part index i, which is row i + 1, to its current column. K
        ' parts get no column and keep 0.
        For i = 0 To EQDat.NumParts - 1
            If Strings.Left(EQDat.Parts(i + 1), 1) <> "K" Then
                PRow(i) = KKpoint
                KKpoint += 1
            End If
        Next


        KKpoint = 0

        ' NRow maps a Node2 index to its position among the free-node columns, counted from NNum.
        For i = 0 To EQDat.NumNode2 - 1

            If NPac(i) <> 1 And Strings.Left(EQDat.Node2(i), 1) <> "L" Then
                NRow(i) = KKpoint
                KKpoint += 1
            End If
        Next

        Dim MulC As Double
        Dim KL As Double
        Dim KPoint As Integer
        Dim NLine As Integer
        Dim Tmp As Integer

        ' One equation per non-K part, with its own impedance on the diagonal. Example: PartsConst
        ' 1.5p gives Val 1.5 times 1e-12 = 1.5e-12 for a C.
        For i = 0 To EQDat.NumParts - 1
            If Strings.Left(EQDat.Parts(i + 1), 1) <> "K" Then

                Select Case Strings.Left(EQDat.Parts(i + 1), 1)
                    Case "C"
                        MulC = Val(EQDat.PartsConst(i + 1)) * UnitTransform(GetUnit(EQDat.PartsConst(i + 1)))
                        Z(PRow(i), PRow(i)) = CalcZ_C(MulC, Freq)
                    Case "L"
                        KL = Val(EQDat.PartsConst(i + 1)) * UnitTransform(GetUnit(EQDat.PartsConst(i + 1)))

                        Z(PRow(i), PRow(i)) = CalcZ_L(KL, Freq)
                    Case "R"
                        ' R is purely real, and its suffix scales it like the others; for example,
                        ' 2k gives 2000.
                        Z(PRow(i), PRow(i)) = Complex.Cplex(Val(EQDat.PartsConst(i + 1)) * UnitTransform(GetUnit(EQDat.PartsConst(i + 1))), 0)

                End Select
                ' Finds a K row that names this part: KPoint is that K row and NLine the column of
                ' the other inductor in it. If several K rows name the part, the one with the
                ' highest row index is used.
                Check = False

                For j = 1 To EQDat.NumParts
                    Tmp = 0


                    Do
                        If EQDat.Node(j, Tmp) = EQDat.Parts(i + 1) Then
                            Check = True
                            KPoint = j
                            NLine = (Tmp + 1) Mod 2

                        End If
                        Tmp += 1

                    Loop While Tmp <= 1

                Next j
                If (Check = True) Then
                    ' j becomes the row of the partner inductor, and PRow(j - 1) is that
                    ' inductor's current column.
                    For j = 1 To EQDat.NumParts
                        If EQDat.Parts(j) = EQDat.Node(KPoint, NLine) Then
                            Exit For
                        End If

                    Next j

                    ' Mutual inductance is k * sqrt(L1 * L2), with k read directly from the K
                    ' value text by CDbl and the inductances scaled by their suffixes. CalcZ_L
                    ' turns it into the coupling term of this row. Example: L1 = 4n, L2 = 1n and k
                    ' = 0.5 give 0.5 * 2n = 1n.
                    KL = Math.Sqrt(Val(EQDat.PartsConst(i + 1)) * UnitTransform(GetUnit(EQDat.PartsConst(i + 1))) * Val(EQDat.PartsConst(j)) * UnitTransform(GetUnit(EQDat.PartsConst(j)))) * CDbl(EQDat.PartsConst(KPoint))
                    Z(PRow(i), PRow(j - 1)) = CalcZ_L(KL, Freq)
                End If

                ' KPoint and NLine are reused for the Node2 indices of the part's first and second
                ' node.
                For j = 0 To EQDat.NumNode2 - 1

                    If EQDat.Node(i + 1, 0) = EQDat.Node2(j) Then
                        KPoint = j
                    End If
                    If EQDat.Node(i + 1, 1) = EQDat.Node2(j) Then
                        NLine = j
                    End If
                Next j

                ' Each row reads Z I - V(first node) + V(second node) = 0. Marked nodes are known:
                ' port 1 (Node2(0)) is at 1+0j, the drive level, and every other one at 0, so
                ' port 1 puts +1 or -1 on the right-hand side as it is the first or second node.
                If (NPac(KPoint) = 1) Then
                    If KPoint = 0 Then Z(PRow(i), NNum + NPoint) = Complex.Cplex(1, 0)

                Else
                    Z(PRow(i), NNum + NRow(KPoint)) = Complex.Cplex(-1, 0)
                End If

                If (NPac(NLine) <> 1) Then
                    Z(PRow(i), NNum + NRow(NLine)) = Complex.Cplex(1, 0)
                ElseIf NLine = 0 Then
                    Z(PRow(i), NNum + NPoint) = Complex.Cplex(-1, 0)
                End If

            End If
        Next i

        '    //補間部品挿入 - 対消滅 Z={0,0} -> Z{1,1}
        For i = 0 To EQDat.NumNode2 - 1
            If NPac(i) <> 1 And Strings.Left(EQDat.Node2(i), 1) <> "L" Then

                ' This is one current-balance row per free node, the inductor names of K rows
                ' left out as above. A part leaving the node adds -1
                ' and a part entering it adds +1.
                For j = 0 To EQDat.NumParts - 1

                    If EQDat.Node(j + 1, 0) = EQDat.Node2(i) Then

                        Z(NNum + NRow(i), PRow(j)) = Complex.Cplex(-1, 0)

                    End If

                    If EQDat.Node(j + 1, 1) = EQDat.Node2(i) Then

                        Z(NNum + NRow(i), PRow(j)) = Complex.Cplex(1, 0)

                    End If
                Next j

            End If

        Next i

        '//Z行列掃き出し
        For i = 0 To NNum + NPoint - 1
            ' Elimination below makes no row exchange, so a zero diagonal is filled by adding the
            ' first row with a nonzero entry in that column, which leaves the solution unchanged.
            ' Current-balance rows touch only current columns, so their diagonal starts at zero.
            If Complex.ImReal(Z(i, i)) = 0 And Complex.Imaginary(Z(i, i)) = 0 Then

                Check = True

                For KPoint = 0 To NNum + NPoint - 1
                    If ((Complex.ImReal(Z(KPoint, i)) <> 0) Or (Complex.Imaginary(Z(KPoint, i)) <> 0)) And (Check = True) Then
                        Check = False
                        For NLine = 0 To (NNum + NPoint)
                            Z(i, NLine) += Z(KPoint, NLine)

                        Next NLine

                    End If

                Next KPoint

            End If

        Next i

        '    //実部品掃き出し
        Dim MulZ As Complex
        ' Gauss-Jordan elimination: row i clears column i in every other row, right-hand side
        ' included, leaving a diagonal matrix.
        For i = 0 To NNum + NPoint - 1
            For KPoint = 0 To NNum + NPoint - 1
                If (i <> KPoint) Then
                    MulZ = Z(KPoint, i)
                    For NLine = 0 To (NNum + NPoint)
                        Z(KPoint, NLine) -= Z(i, NLine) * MulZ / Z(i, i)
                    Next

                End If

            Next KPoint
        Next i

        '    //単位行列化
        For i = 0 To (NNum + NPoint - 1)
            ' Dividing the right-hand side by the diagonal gives each unknown; the first NNum are
            ' part currents.
            Z(i, NNum + NPoint) /= Z(i, i)

        Next

        Dim CplexC1 As Complex
        CplexC1 = Complex.Cplex(0, 0)

        ' Current leaving port 1 is the sum of currents of parts whose first node is port 1, minus
        ' those whose second node is. With a 1+0j drive, its inverse is the impedance.
        For NLine = 0 To (EQDat.NumParts - 1)
            If EQDat.Node(NLine + 1, 0) = EQDat.Node2(0) Then
                CplexC1 += Z(PRow(NLine), NNum + NPoint)

            End If

            If EQDat.Node(NLine + 1, 1) = EQDat.Node2(0) Then
                CplexC1 -= Z(PRow(NLine), NNum + NPoint)

            End If
        Next NLine

        '    //入力レベル1+0j
        Return Complex.Cplex(1, 0) / CplexC1
    End Function
    ''' <summary>
    ''' Builds the S matrix of the subcircuit between its ports at frequency Freq, with a 50-ohm
    ''' reference. Each R, C and uncoupled L becomes a two-port block, and each group of inductors
    ''' joined by K parts becomes one block with two ports per inductor. Each name used more than
    ''' twice becomes an ideal junction block whose ports take new random names. CalcSpara merges
    ''' the blocks starting from the one holding the first port, and the result is reordered to the
    ''' .subckt port order, indexed from 1.
    ''' </summary>
    Public Shared Function SCalcSubckt(EQDat As EQData, Freq As Double) As Spara
        Dim t As SparaArray
        Dim TParts() As String
        Dim ElemPorts() As Integer
        Dim CP As Complex  '// Complex元デバイスのZ算出
        Dim MutualLine As Long
        Dim PortName As String
        Dim S As Spara
        Dim Sp2 As Spara
        Dim ZZ(,,,) As Complex
        Dim sNode(,) As String
        Dim sNumNode() As Long
        Dim NumTParts As Long
        Dim MaxElemPorts As Integer
        Dim i, j, k, m As Long
        Dim NodeName(EQDat.NumNode2 - 1) As String
        Dim NodeUses(EQDat.NumNode2 - 1) As Integer
        Dim Check As Boolean
        Dim LastNode As Long = -1
        ' NodeName lists each distinct entry of rows 0 to NumParts, and NodeUses counts how many
        ' entries in those rows hold it. LastNode is the last filled index.
        For i = 0 To EQDat.NumParts
            For j = 0 To EQDat.NumNode(i) - 1
                Check = False
                If LastNode >= 0 Then
                    For m = 0 To LastNode
                        If EQDat.Node(i, j) = NodeName(m) Then
                            NodeUses(m) += 1
                            Check = True
                        End If
                    Next m
                End If

                If Check = False Then
                    LastNode += 1
                    NodeName(LastNode) = EQDat.Node(i, j)
                    NodeUses(LastNode) += 1
                End If
            Next j
        Next i

        Dim MaxUses As Integer = 0
        Dim NumJunction As Long = 0
        For i = 0 To LastNode
            ' NodeUses counts how many rows use each node, including the ports row. A node used
            ' more than twice becomes a junction element.
            If NodeUses(i) > 2 Then
                NumJunction += 1
            End If
            If NodeUses(i) > MaxUses Then
                MaxUses = NodeUses(i)
            End If
        Next i

        '    //以下 入力部品入れ

        Dim TmpMPars(0) As String
        ' TmpMPars collects, from index 1, the inductor names of all coupled groups in discovery
        ' order. MutualParts(g) is the index of the last name of group g, with MutualParts(0) = 0,
        ' so group g runs from MutualParts(g - 1) + 1 to MutualParts(g). MParsValue holds the
        ' matching inductances.
        Dim MParsValue(0) As Double
        Dim MutualParts(0) As Long

        MutualParts(0) = 0

        NumTParts = 0
        MaxElemPorts = 0
        Dim NumMP As Long = 0
        Dim NumMutual As Long = 0
        Dim ZP(,) As Double
        Dim CP2 As Complex
        Dim Tp2, Tp3, Tp4 As Long
        Dim MutualNo, NumElem As Long
        Dim Tmp As Boolean
        Dim Tmp2 As Boolean
        ' Parts become elements in row order. TParts names each element, or holds - for a coupled
        ' group or junction; ElemPorts is its port count and t.sSpara its S matrix.
        For i = 1 To EQDat.NumParts

            Tmp = True
            Tmp2 = True

            '        //入力語が計算済みだったら次の行へ
            If Strings.Left(EQDat.Parts(i), 1) = "L" Then

                ' An inductor already taken into a coupled group is skipped. Tmp turns False and
                ' Tmp2 stays True, so the plain-part branch below is not taken either.
                For j = 1 To NumMP
                    If EQDat.Parts(i) = TmpMPars(j) Then
                        Tmp = False


                    End If

                Next j
                '        //相互結合チェック部Boxへ入力語を入れる

                If Tmp = True Then
                    ' MutualCheck adds this inductor, and every inductor reachable from it through
                    ' K parts, to TmpMPars. If nothing was added, the inductor is uncoupled: Tmp2
                    ' turns False and it is placed below as an ordinary two-port.
                    MutualCheck(i, EQDat.Node, EQDat.NumNode, EQDat.Parts, EQDat.NumParts, TmpMPars, NumMP)

                    '            //相互結合チェックで新規の部品が見つかったら
                    If NumMP > MutualParts(NumMutual) Then

                        NumMutual += 1
                        ReDim Preserve MutualParts(NumMutual)
                        MutualParts(NumMutual) = NumMP

                        NumTParts += 1
                        ReDim Preserve TParts(NumTParts)
                        ReDim Preserve ElemPorts(NumTParts)
                        ReDim Preserve t.sSpara(NumTParts)
                        TParts(NumTParts) = "-"

                        ' Two ports per inductor in the group; for example, a K joining L1 and L2
                        ' gives a 4-port element.
                        ElemPorts(NumTParts) = 2 * (MutualParts(NumMutual) - MutualParts(NumMutual - 1))

                        ReDim Preserve MParsValue(NumMP)
                        '			//K部品値代入
                        For j = 1 To EQDat.NumParts
                            For k = MutualParts(NumMutual - 1) + 1 To MutualParts(NumMutual)

                                If EQDat.Parts(j) = TmpMPars(k) Then
                                    ' Inductances are scaled by their suffixes and stored at the
                                    ' same index as their name in TmpMPars.
                                    MParsValue(k) = Val(EQDat.PartsConst(j)) * UnitTransform(GetUnit(EQDat.PartsConst(j)))
                                End If

                            Next
                        Next

                    Else
                        '        //すでにある語句 ループ2へ (またはTmpMparsの部品が計算済み)
                        Tmp2 = False

                    End If
                End If

            End If
            '//普通部品(コンデンサ、コイル、抵抗）の挿入

            If Strings.Left(EQDat.Parts(i), 1) = "R" Or Strings.Left(EQDat.Parts(i), 1) = "C" Or (Strings.Left(EQDat.Parts(i), 1) = "L" And Tmp2 = False) Then

                NumTParts += 1
                ReDim Preserve TParts(NumTParts)
                ReDim Preserve ElemPorts(NumTParts)
                ReDim Preserve t.sSpara(NumTParts)
                TParts(NumTParts) = EQDat.Parts(i)

                ElemPorts(NumTParts) = 2
                ReDim t.sSpara(NumTParts).S(2, 2)

                '            //Cplex S Matrix値

                Select Case Strings.Left(EQDat.Parts(i), 1)
                    Case "R"
                        CP = Complex.Cplex(Val(EQDat.PartsConst(i)) * UnitTransform(GetUnit(EQDat.PartsConst(i))), 0)
                    Case "C"
                        CP = CalcZ_C(Val(EQDat.PartsConst(i)) * UnitTransform(GetUnit(EQDat.PartsConst(i))), Freq)
                    Case "L"
                        CP = CalcZ_L(Val(EQDat.PartsConst(i)) * UnitTransform(GetUnit(EQDat.PartsConst(i))), Freq)

                End Select

                ' S matrix of a series impedance Z between two 50-ohm ports: S11 = S22 = Z / (Z +
                ' 100) and S21 = S12 = 100 / (Z + 100). Example: R = 100 gives 0.5 in all four
                ' entries.
                With t.sSpara(NumTParts)
                    .S(1, 1) = CP
                    .S(1, 2) = Complex.Cplex(100, 0)
                    .S(2, 1) = Complex.Cplex(100, 0)
                    .S(2, 2) = CP
                    For j = 1 To 2
                        For k = 1 To 2
                            .S(j, k) /= CP + Complex.Cplex(100, 0)
                        Next
                    Next
                End With
            End If

            ' Nothing is placed yet while the first parts are K lines.
            If NumTParts > 0 AndAlso ElemPorts(NumTParts) > MaxElemPorts Then

                MaxElemPorts = ElemPorts(NumTParts)

            End If
        Next

        ' Second pass fills each coupled group's S matrix. At this point only coupled groups have
        ' more than two ports, so MutualNo walks the groups in the order they were created.
        MutualNo = 1
        For j = 1 To NumTParts
            If (ElemPorts(j) > 2) Then
                '            //i=MutualParts(k) ~ MutualParts(k+1)-1のSPARA作成
                ReDim ZP(MutualParts(MutualNo), MutualParts(MutualNo))
                For k = MutualParts(MutualNo - 1) + 1 To MutualParts(MutualNo)

                    For m = MutualParts(MutualNo - 1) + 1 To MutualParts(MutualNo)
                        For MutualLine = 1 To EQDat.NumParts
                            If (EQDat.Node(MutualLine, 0) = TmpMPars(k) And EQDat.Node(MutualLine, 1) = TmpMPars(m)) Or (EQDat.Node(MutualLine, 0) = TmpMPars(m) And EQDat.Node(MutualLine, 1) = TmpMPars(k)) Then
                                ZP(k, m) = Val(EQDat.PartsConst(MutualLine))
                            End If
                        Next MutualLine
                        If (k = m) Then

                            ZP(k, m) = 1

                        End If

                    Next m
                Next k

                '            //Z行列からS行列作成
                ReDim t.sSpara(j).S(2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)), 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)))

                ' ZZ is a square system stored with paired indices. Unknown (a, b) stands for S(a,
                ' b) of the group, equation (a, b) is its row, and the right-hand side sits at
                ' (2n, 2n + 1), where n is the group size. Equations for column b involve only
                ' unknowns of column b.
                ReDim ZZ(2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)), 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)), 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)), 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)) + 1)
                ZeroFill(ZZ)
                '            //マトリックス行列の初期値代入
                For k = 1 To MutualParts(MutualNo) - MutualParts(MutualNo - 1)
                    For m = 1 To MutualParts(MutualNo) - MutualParts(MutualNo - 1)
                        ZZ(2 * k - 1, 2 * m - 1, 2 * k - 1, 2 * m - 1) = Complex.Cplex(1, 0)
                        ZZ(2 * k - 1, 2 * m - 1, 2 * k, 2 * m - 1) = Complex.Cplex(1, 0)

                        For MutualLine = 1 To MutualParts(MutualNo) - MutualParts(MutualNo - 1)
                            ZZ(2 * k, 2 * m - 1, 2 * MutualLine, 2 * m - 1) = Complex.Cplex(0, 6.283185307179586 * Freq * ZP(MutualParts(MutualNo - 1) + MutualLine, MutualParts(MutualNo - 1) + k) * Math.Sqrt(MParsValue(MutualParts(MutualNo - 1) + MutualLine) * MParsValue(MutualParts(MutualNo - 1) + k)) / 50.0)

                        Next
                        ZZ(2 * k, 2 * m - 1, 2 * k - 1, 2 * m - 1) = Complex.Cplex(-1, 0)
                        ZZ(2 * k, 2 * m - 1, 2 * k, 2 * m - 1) += Complex.Cplex(1, 0)

                        ZZ(2 * k - 1, 2 * m, 2 * k - 1, 2 * m) = Complex.Cplex(1, 0)
                        ZZ(2 * k - 1, 2 * m, 2 * k, 2 * m) = Complex.Cplex(1, 0)
                        '                K部品以外の計算
                        For MutualLine = 1 To MutualParts(MutualNo) - MutualParts(MutualNo - 1)
                            ZZ(2 * k, 2 * m, 2 * MutualLine - 1, 2 * m) = Complex.Cplex(0, 6.283185307179586 * Freq * ZP(MutualParts(MutualNo - 1) + MutualLine, MutualParts(MutualNo - 1) + k) * Math.Sqrt(MParsValue(MutualParts(MutualNo - 1) + MutualLine) * MParsValue(MutualParts(MutualNo - 1) + k)) / 50.0)
                        Next MutualLine
                        ZZ(2 * k, 2 * m, 2 * k - 1, 2 * m) += Complex.Cplex(1, 0)
                        ZZ(2 * k, 2 * m, 2 * k, 2 * m) = Complex.Cplex(-1, 0)
                        ' The right-hand side is 1 only on the four rows of the inductor that owns
                        ' the driven port, where k = m.
                        If k = m Then
                            ZZ(2 * k - 1, 2 * m - 1, 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)), 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)) + 1) = Complex.Cplex(1, 0)
                            ZZ(2 * k, 2 * m - 1, 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)), 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)) + 1) = Complex.Cplex(1, 0)
                            ZZ(2 * k - 1, 2 * m, 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)), 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)) + 1) = Complex.Cplex(1, 0)
                            ZZ(2 * k, 2 * m, 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)), 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)) + 1) = Complex.Cplex(1, 0)
                        End If
                        '                 k,jに関する値が決まった
                    Next
                Next k
                ' Gauss-Jordan elimination over the paired indices, pivoting on each diagonal (k,
                ' m) in turn without row exchange. Tp4 stops at 2n, so the right-hand side at
                ' index 2n + 1 is updated on its own afterwards.
                For k = 1 To 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1))

                    For m = 1 To 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1))
                        For MutualLine = 1 To 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1))
                            For Tp2 = 1 To 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1))
                                If (k <> MutualLine) Or (m <> Tp2) Then
                                    CP2 = ZZ(MutualLine, Tp2, k, m)

                                    For Tp3 = 1 To 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1))
                                        For Tp4 = 1 To 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1))
                                            ZZ(MutualLine, Tp2, Tp3, Tp4) -= ZZ(k, m, Tp3, Tp4) * CP2 / ZZ(k, m, k, m)
                                        Next
                                    Next

                                    ZZ(MutualLine, Tp2, 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)), 1 + 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1))) -= ZZ(k, m, 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)), 1 + 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1))) * CP2 / ZZ(k, m, k, m)


                                End If

                            Next Tp2
                        Next MutualLine
                    Next m
                Next k

                '            //元行列に変換
                For k = 1 To (2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)))
                    For m = 1 To (2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)))
                        ' After elimination each row keeps only its diagonal, so S(k, m) is the
                        ' right-hand side divided by it.
                        t.sSpara(j).S(k, m) = ZZ(k, m, 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1)), 1 + 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1))) / ZZ(k, m, k, m)
                    Next
                Next

                MutualNo += 1
            End If

        Next


        ' Junction blocks are appended after the elements, so the arrays grow by NumJunction.
        ReDim Preserve ElemPorts(NumTParts + NumJunction)
        ReDim Preserve t.sSpara(NumTParts + NumJunction)
        ReDim sNumNode(NumTParts + NumJunction)

        ' sNode is made wide enough for the ports, the largest junction and the largest element.
        If (EQDat.NumNode(0) > MaxUses And EQDat.NumNode(0) > MaxElemPorts) Then
            ReDim sNode(NumTParts + NumJunction, EQDat.NumNode(0) - 1)

        Else
            If (MaxUses > MaxElemPorts) Then
                ReDim sNode(NumTParts + NumJunction, MaxUses - 1)
            Else
                ReDim sNode(NumTParts + NumJunction, MaxElemPorts - 1)

            End If
        End If

        '//入力インピーダンス部の作成
        sNumNode(0) = EQDat.NumNode(0)
        ' Row 0 of sNode is the port list. It takes part in junction renaming like an element, but
        ' CalcSpara never merges it as a block.
        For i = 0 To EQDat.NumNode(0) - 1
            sNode(0, i) = EQDat.Node(0, i)
        Next

        MutualNo = 1
        For j = 1 To (NumTParts)

            ' A coupled group lists the two nodes of each inductor in TmpMPars order, matching
            ' port pairs 2k-1 and 2k of its S matrix.
            If TParts(j) = "-" Then
                '        	//此処 Sp(,)の大きさを与える
                sNumNode(j) = 2 * (MutualParts(MutualNo) - MutualParts(MutualNo - 1))
                For k = 1 To (MutualParts(MutualNo) - MutualParts(MutualNo - 1))
                    For m = 1 To EQDat.NumParts

                        If TmpMPars(MutualParts(MutualNo - 1) + k) = EQDat.Parts(m) Then
                            sNode(j, 2 * k - 2) = EQDat.Node(m, 0)
                            sNode(j, 2 * k - 1) = EQDat.Node(m, 1)

                        End If
                    Next m

                Next k
                MutualNo += 1

            Else
                ' Plain parts keep their two nodes in written order, matching ports 1 and 2 of
                ' their S matrix.
                sNumNode(j) = 2
                For k = 1 To EQDat.NumParts
                    If TParts(j) = EQDat.Parts(k) Then
                        sNode(j, 0) = EQDat.Node(k, 0)
                        sNode(j, 1) = EQDat.Node(k, 1)
                    End If
                Next k
            End If
        Next

        ' NumElem marks the last real element, so junctions are linked only to elements and the
        ' port row, not to each other.
        NumElem = NumTParts
        For j = 0 To LastNode
            If NodeUses(j) > 2 Then

                '        	//この部品が新しいもの？ AB or CD
                NumTParts += 1
                ReDim Preserve TParts(NumTParts)

                TParts(NumTParts) = "-"
                ' The junction's port count is the number of entries that use this name.
                ElemPorts(NumTParts) = NodeUses(j)

                sNumNode(NumTParts) = NodeUses(j)

                If (ElemPorts(NumTParts) > MaxElemPorts) Then

                    MaxElemPorts = ElemPorts(NumTParts)
                End If

                '//速度アップのため、先に大きさを変更する
                ReDim t.sSpara(NumTParts).S(ElemPorts(NumTParts), ElemPorts(NumTParts))
                ' Ideal N-way junction: diagonal (2 - N) / N and off-diagonal 2 / N. Example: N =
                ' 3 gives -1/3 and 2/3.
                For k = 1 To ElemPorts(NumTParts)
                    For m = 1 To ElemPorts(NumTParts)

                        If k = m Then
                            t.sSpara(NumTParts).S(k, m) = Complex.Cplex((2 - ElemPorts(NumTParts)) / ElemPorts(NumTParts), 0)
                        Else
                            t.sSpara(NumTParts).S(k, m) = Complex.Cplex(2.0 / ElemPorts(NumTParts), 0)
                        End If
                    Next
                Next
                '//SPの代入が終了

                MutualLine = 0


                ' In each element or port row holding this node, the first matching entry is
                ' renamed to a fresh name, and that name becomes the next junction port. Each link
                ' is thus a one-to-one pair of equal names.
                For k = 0 To NumElem
                    Tmp = False

                    For Tp3 = 0 To sNumNode(k) - 1
                        If NodeName(j) = sNode(k, Tp3) Then
                            Tmp = True

                            Exit For
                        End If
                    Next

                    If Tmp = True Then

                        Tmp = False
                        While (Tmp = False)
                            PortName = ""
                            Tmp = True
                            ' A fresh name is 4 to 10 random upper-case letters, retried until it
                            ' matches no entry of the rows before this junction.
                            For m = 1 To 4 + Int(Rnd() * 7)
                                PortName &= Chr(65 + Int(Rnd() * 26))
                            Next
                            '			//方法が間違っているかも
                            For m = 0 To NumTParts - 1
                                For Tp4 = 0 To sNumNode(m) - 1
                                    If PortName = sNode(m, Tp4) Then
                                        Tmp = False
                                    End If
                                Next
                            Next

                        End While

                        ' Tp3 is the first entry of row k holding the node, as found by the Exit
                        ' For above.
                        sNode(NumTParts, MutualLine) = PortName
                        sNode(k, Tp3) = PortName
                        MutualLine += 1

                    End If

                Next k
            End If

        Next
        '//SPARA計算の終了
        '//Spara計算対象の検索

        For i = 1 To NumTParts
            ' MutualLine ends as the highest-numbered block holding the name now in sNode(0, 0),
            ' which is where merging starts.
            For j = 0 To sNumNode(i) - 1
                '	//0値はインピーダンス入力値 で 入力値が見つかったら
                If sNode(0, 0) = sNode(i, j) Then

                    MutualLine = i
                End If
            Next j
        Next i

        Dim uNumNode As Long = sNumNode(MutualLine)
        Dim uNode(uNumNode - 1) As String
        ' UsedParts(0) is unused, so its upper bound equals the number of elements used so far.
        Dim UsedParts(1) As Long
        ' Sp2 starts as a copy of that block's S matrix, and uNode as its node names. CalcSpara
        ' grows both as it absorbs further blocks.
        ReDim Sp2.S(ElemPorts(MutualLine), ElemPorts(MutualLine))
        For i = 0 To uNumNode - 1
            uNode(i) = sNode(MutualLine, i)
        Next i
        UsedParts(1) = MutualLine
        For i = 1 To ElemPorts(MutualLine)

            For j = 1 To ElemPorts(MutualLine)
                Sp2.S(i, j) = t.sSpara(MutualLine).S(i, j)
            Next j

        Next i

        '//Spara計算
        CalcSpara(t, Sp2, uNode, uNumNode, UsedParts, sNode, sNumNode, NumTParts)
        '//Spara計算終了

        ReDim S.S(sNumNode(0), sNumNode(0))

        ' CalcSpara leaves uNode in merged order. k and m find each entry's position in the port
        ' list, so S follows the .subckt port order.
        For i = 1 To sNumNode(0)
            For j = 1 To sNumNode(0)

                For k = 1 To sNumNode(0)
                    If uNode(i - 1) = sNode(0, k - 1) Then
                        Exit For
                    End If
                Next
                For m = 1 To sNumNode(0)
                    If uNode(j - 1) = sNode(0, m - 1) Then
                        Exit For
                    End If
                Next

                S.S(k, m) = Sp2.S(i, j)
            Next
        Next


        Return S
    End Function
    ''' <summary>
    ''' Depth-first search used by ReadSubCkt, where NumParts is still the row count including the
    ''' port row. From the row on top of PN_Stack, it adds every unlisted row that shares an entry
    ''' with it, whose part name is one of its entries, or that has its part name as an entry, and
    ''' recurses from each new row. PN_Stack is ByVal, but as an array its elements are shared with
    ''' the caller.
    ''' </summary>
    Private Shared Sub NodeCheck(ByVal Node As String(,), ByVal NumNode As Integer(), ByVal Parts As String(), ByVal NumParts As Integer, ByVal PN_Stack As Integer(), ByRef Num_Stack As Integer)

        ' The row to expand is fixed on entry, because recursive calls move Num_Stack.
        Dim Num_StackSave As Integer = Num_Stack
        Dim Num_Seek As Boolean
        For i As Integer = 0 To NumNode(PN_Stack(Num_StackSave - 1)) - 1


            For j As Integer = 0 To NumParts - 1
                For m As Integer = 0 To NumNode(j) - 1

                    If j <> PN_Stack(Num_StackSave - 1) And _
                        (Node(PN_Stack(Num_StackSave - 1), i) = Node(j, m) Or Node(PN_Stack(Num_StackSave - 1), i) = Parts(j) Or _
                            Parts(PN_Stack(Num_StackSave - 1)) = Node(j, m)) Then
                        Num_Seek = True
                        For ttt As Integer = 0 To Num_Stack - 1
                            If j = PN_Stack(ttt) Then
                                Num_Seek = False
                            End If

                        Next
                        If (Num_Seek = True) Then
                            PN_Stack(Num_Stack) = j

                            Num_Stack += 1

                            NodeCheck(Node, NumNode, Parts, NumParts, PN_Stack, Num_Stack)
                        End If
                    End If
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Same search as NodeCheck, but over rows 0 to NumParts, matching the part count set at the
    ''' end of ReadSubCkt. Rows are linked only through equal entry names, so a K row is not joined
    ''' to the inductors it names through their part names.
    ''' </summary>
    Private Shared Sub NodeCheck2(ByVal Node As String(,), ByVal NumNode As Integer(), ByVal Parts As String(), ByVal NumParts As Integer, ByVal PN_Stack As Integer(), ByRef Num_Stack As Integer)

        Dim Num_StackSave As Integer = Num_Stack
        Dim Num_Seek As Boolean
        For i As Integer = 0 To NumNode(PN_Stack(Num_StackSave - 1)) - 1


            For j As Integer = 0 To NumParts
                For m As Integer = 0 To NumNode(j) - 1

                    If j <> PN_Stack(Num_StackSave - 1) And (Node(PN_Stack(Num_StackSave - 1), i) = Node(j, m)) Then
                        Num_Seek = True
                        For ttt As Integer = 0 To Num_Stack - 1
                            If j = PN_Stack(ttt) Then
                                Num_Seek = False
                            End If

                        Next
                        If (Num_Seek = True) Then
                            PN_Stack(Num_Stack) = j

                            Num_Stack += 1

                            NodeCheck2(Node, NumNode, Parts, NumParts, PN_Stack, Num_Stack)
                        End If
                    End If
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Grows wParts (indexed from 1, with n_wParts entries) into the set of inductors reachable
    ''' from part i through K parts. For a K row naming part i, both part i and its partner are
    ''' added, and for a K row naming any listed inductor, its partner is added. Each addition
    ''' triggers a recursive pass, so the set is complete once a pass adds nothing.
    ''' </summary>
    Private Shared Sub MutualCheck(ByVal i As Long, ByVal Node As String(,), ByVal NumNode As Integer(), ByVal Parts As String(), ByVal NumParts As Integer, ByRef wParts As String(), ByRef n_wParts As Long)
        '//////////////////////////////////////////////////////////////////////////////
        '//	相互結合部品の抽出
        '//	Parts[i]部品値の算出を試みる
        '//////////////////////////////////////////////////////////////////////////////

        Dim j, k As Long
        Dim Side As Integer
        Dim MK_New, Check As Boolean
        For j = 1 To NumParts

            '//	K部品なら
            If Strings.Left(Parts(j), 1) = "K" Then

                '//		i部品につながっているかチェック
                If Parts(i) = Node(j, 0) Or Parts(i) = Node(j, 1) Then

                    '		//相互結合部品つながっていたら
                    '		//	パーツ名が既にbox中にあるか
                    MK_New = False
                    Check = True

                    For k = 1 To n_wParts
                        If wParts(k) = Parts(i) Then
                            Check = False
                        End If
                    Next

                    If Check = True Then
                        '			//	boxにi部品入れる
                        n_wParts += 1

                        ReDim Preserve wParts(n_wParts)
                        wParts(n_wParts) = Parts(i)
                        MK_New = True
                    End If

                    '		//	以下i部品と結合しているK部品の相手のbox入れ
                    If Parts(i) = Node(j, 0) Then
                        Side = 1
                    Else
                        Side = 0
                    End If

                    Check = True
                    For k = 1 To n_wParts
                        If wParts(k) = Node(j, Side) Then
                            Check = False
                        End If
                    Next

                    If Check = True Then
                        n_wParts += 1
                        ReDim Preserve wParts(n_wParts)
                        wParts(n_wParts) = Node(j, Side)
                        MK_New = True
                    End If

                    '	//	boxが書き換わっていたら再帰呼び出し
                    If MK_New = True Then
                        Call MutualCheck(i, Node, NumNode, Parts, NumParts, wParts, n_wParts)
                    End If

                End If

                '	//i部品(K部品)と結合している相手のチェック
                Check = False
                ' This also extends the set through K rows that do not name part i, reaching
                ' chains such as L1 to L2 to L3.
                For k = 1 To n_wParts
                    If wParts(k) = Node(j, 0) Then
                        Side = 1
                        Check = True
                        Exit For
                    Else
                        If wParts(k) = Node(j, 1) Then
                            Side = 0
                            Check = True
                            Exit For
                        End If
                    End If

                Next

                If Check = True Then
                    MK_New = True
                    For k = 1 To n_wParts
                        If wParts(k) = Node(j, Side) Then
                            MK_New = False
                        End If
                    Next

                    If MK_New = True Then
                        n_wParts += 1
                        ReDim Preserve wParts(n_wParts)
                        wParts(n_wParts) = Node(j, Side)
                        Call MutualCheck(i, Node, NumNode, Parts, NumParts, wParts, n_wParts)
                    End If

                End If
            End If
        Next j

    End Sub
    ''' <summary>
    ''' Merges one more block into the network given by uNode (its node names) and S (its 1-based S
    ''' matrix), then recurses; UsedParts lists the blocks merged so far. Each step picks a block
    ''' sharing a name with a non-port entry of uNode and solves the linked pair for the combined
    ''' matrix, dropping the linked ports. When only port names remain but unused blocks are left, a
    ''' ControlChars.Lf placeholder is added to both sides, joining the block without a shared node.
    ''' It stops when uNode holds only ports and every block is used.
    ''' </summary>
    Private Shared Sub CalcSpara(ByVal T As SparaArray, ByRef S As Spara, ByRef uNode As String(),
 ByVal uNumNode As Long, ByVal UsedParts As Long(), ByVal sNode As String(,), _
 ByVal sNumNode As Long(), ByVal sNumParts As Long)

        '//	uNodeのノードに接続するsNodeの部品が無ければその部品をuNodeに接続する
        '//////////////////////////////////////////////////////////////////////////////
        '//	与えられた構想行列のSparaを計算する
        '//	●   ●
        '//	uNode	sNode
        '//	=:uline	=:sline
        '//	uNumNode	sNumNode	uline	sline
        '//	  ●...●					●...●
        '//////////////////////////////////////////////////////////////////////////////

        Dim NotCheck As Boolean
        Dim sSS() As String
        Dim Zbox(,,,) As Complex
        Dim SBox(,) As Complex
        Dim B As Complex

        Dim i, j, k, m, n As Long
        Dim uNline, uNode1line, uNode2line, uNumNodeMul, pN, zLine, zCol As Long
        Dim uNumNodecheck As Long
        Dim sNumNodeP(), sNumNodeN() As Long
        '//i	uNodeノード

        '//	sNodeにuNode内の部品が新規なら
        For i = 0 To uNumNode - 1
            NotCheck = True
            For j = 0 To sNumNode(0) - 1
                If uNode(i) = sNode(0, j) Then
                    NotCheck = False

                End If

            Next

            If NotCheck = True Then
                Exit For

            End If

        Next
        If NotCheck = False Then
            ' Reaching sNumParts merged blocks ends the recursion.
            If UBound(UsedParts) >= sNumParts Then
                Exit Sub
            End If
            uNumNode += 1

            ' The placeholder links to the placeholder added to the chosen block; both have zero S
            ' rows and columns.
            ReDim Preserve uNode(uNumNode - 1)
            uNode(uNumNode - 1) = ControlChars.Lf

        End If

        ReDim sNumNodeP(0)
        ReDim sNumNodeN(0)

        ' j ends at the first unused block: with a placeholder, any unused block; otherwise the
        ' first one holding uNode(i). sNumNodeP and sNumNodeN, indexed from 1, record each linked
        ' pair as a zero-based index into uNode and one into the block's entries.
        For j = 1 To sNumParts

            NotCheck = True
            For k = 1 To UBound(UsedParts)
                If j = UsedParts(k) Then
                    NotCheck = False
                End If
            Next


            If NotCheck = True Then

                If (uNode(uNumNode - 1) = ControlChars.Lf) Then

                    ' The block's node count grows by one for its placeholder. sNumNode is shared
                    ' with the caller and later calls, so the larger count stays.
                    sNumNode(j) = sNumNode(j) + 1

                    ' sNode is widened when the new count exceeds its last column index. ReDim
                    ' Preserve gives this call a new array, which is passed on to the recursion.
                    If (sNumNode(j) > UBound(sNode, 2)) Then
                        ReDim Preserve sNode(sNumParts, sNumNode(j) - 1)
                    End If

                    ReDim Preserve sNumNodeP(UBound(sNumNodeP) + 1)
                    ReDim Preserve sNumNodeN(UBound(sNumNodeN) + 1)
                    sNode(j, sNumNode(j) - 1) = ControlChars.Lf
                    sNumNodeP(UBound(sNumNodeP)) = uNumNode - 1
                    sNumNodeN(UBound(sNumNodeN)) = sNumNode(j) - 1
                Else
                    NotCheck = False
                    For n = 0 To sNumNode(j) - 1
                        If uNode(i) = sNode(j, n) Then
                            ' Every pair of equal names between uNode and the block is recorded,
                            ' not only uNode(i).
                            For m = 0 To uNumNode - 1
                                For k = 0 To sNumNode(j) - 1

                                    If uNode(m) = sNode(j, k) Then
                                        ReDim Preserve sNumNodeP(UBound(sNumNodeP) + 1)
                                        ReDim Preserve sNumNodeN(UBound(sNumNodeN) + 1)
                                        sNumNodeP(UBound(sNumNodeP)) = m
                                        sNumNodeN(UBound(sNumNodeN)) = k
                                    End If
                                Next
                            Next
                            NotCheck = True

                            Exit For
                        End If
                    Next
                End If
                If NotCheck = True Then
                    Exit For
                End If
            End If
        Next
        '//掃き出し係数が求まったので、0行0列にある係数を求める

        ReDim SBox(uNumNode + sNumNode(j) - 2 * UBound(sNumNodeP), uNumNode + sNumNode(j) - 2 * UBound(sNumNodeP))
        ' Z here is an Integer map: Z(r) is the combined index, 1 to uNumNode + sNumNode(j), of
        ' the r-th unlinked port, with network ports first and then the block's.
        Dim Z(uNumNode + sNumNode(j) - 2 * UBound(sNumNodeP)) As Integer
        uNumNodecheck = 1
        For uNline = 1 To uNumNode + sNumNode(j)
            NotCheck = True
            For k = 1 To UBound(sNumNodeP)

                If (uNline = sNumNodeP(k) + 1 Or uNline = sNumNodeN(k) + uNumNode + 1) Then
                    NotCheck = False
                End If
            Next

            If NotCheck = True Then
                Z(uNumNodecheck) = uNline

                uNumNodecheck += 1
            End If


        Next

        ' One solve per unlinked port uNline, driven by a unit incident wave. Each solve yields
        ' one column of the merged S matrix.
        For uNline = 1 To uNumNode + sNumNode(j)

            NotCheck = True
            For k = 1 To UBound(sNumNodeP)
                If (uNline = sNumNodeP(k) + 1 Or uNline = sNumNodeN(k) + uNumNode + 1) Then
                    NotCheck = False
                End If
            Next

            If NotCheck = True Then
                '		//uNline=0のZbox要素群

                ReDim Zbox(uNumNode + sNumNode(j), 2, uNumNode + sNumNode(j), 3)
                ZeroFill(Zbox)
                For uNode1line = 1 To uNumNode
                    For uNode2line = 1 To uNumNode

                        '//掃き出し部をコピーする

                        If (uNode(uNode1line - 1) <> ControlChars.Lf And uNode(uNode2line - 1) <> ControlChars.Lf) Then
                            Zbox(uNode1line, 2, uNode2line, 1) = S.S(uNode1line, uNode2line)

                        End If
                    Next
                    '//uNline==0のZbox部が決まったので、uNline==uNline==0のZbox部を作る

                    Zbox(uNode1line, 2, uNode1line, 2) = Complex.Cplex(-1, 0)

                Next
                For uNode1line = uNumNode + 1 To uNumNode + sNumNode(j)
                    For uNode2line = uNumNode + 1 To uNumNode + sNumNode(j)

                        '//掃き出し部をコピーする

                        If sNode(j, uNode1line - uNumNode - 1) <> ControlChars.Lf And sNode(j, uNode2line - uNumNode - 1) <> ControlChars.Lf Then
                            Zbox(uNode1line, 2, uNode2line, 1) = T.sSpara(j).S(uNode1line - uNumNode, uNode2line - uNumNode)
                        End If
                    Next
                    '//uNline==0のZbox部が決まったので、uNline==uNline==0のZbox部を作る

                    Zbox(uNode1line, 2, uNode1line, 2) = Complex.Cplex(-1, 0)

                Next

                ' Rows (p, 1) set the incoming wave a_p: 1 at the driven port, the outgoing wave
                ' of the other end of a link, and 0 at every other port.
                For uNode1line = 1 To uNumNode + sNumNode(j)


                    '//uNline==0のZbox部が決まったので、uNline==uNline==0のZbox部を作る
                    Zbox(uNode1line, 1, uNode1line, 1) = Complex.Cplex(1, 0)
                    If (uNline = uNode1line) Then
                        Zbox(uNode1line, 1, uNumNode + sNumNode(j), 3) = Complex.Cplex(1, 0)
                    End If
                    ' pN keeps the index where the search stopped and is used only when a link was
                    ' found.
                    uNumNodeMul = 0
                    For pN = 1 To UBound(sNumNodeP)
                        If uNode1line = (sNumNodeP(pN) + 1) Then
                            uNumNodeMul = 1
                            Exit For
                        End If
                        If (uNode1line = uNumNode + sNumNodeN(pN) + 1) Then
                            uNumNodeMul = 2
                            Exit For
                        End If

                    Next pN
                    If uNumNodeMul = 1 Then
                        Zbox(uNode1line, 1, uNumNode + sNumNodeN(pN) + 1, 2) = Complex.Cplex(-1, 0)
                    End If
                    If uNumNodeMul = 2 Then
                        Zbox(uNode1line, 1, (sNumNodeP(pN) + 1), 2) = Complex.Cplex(-1, 0)
                    End If

                Next uNode1line

                ' Gauss-Jordan elimination over the paired indices without row exchange. zCol runs
                ' only to 2, so the right-hand side at (N, 3) is updated separately.
                For uNode1line = 1 To uNumNode + sNumNode(j)
                    For uNode2line = 1 To 2
                        For m = 1 To uNumNode + sNumNode(j)
                            For n = 1 To 2
                                '			//uNline数=uNode1line、図だとuNode1lineをuNode2line増やす
                                If uNode1line <> m Or uNode2line <> n Then
                                    B = Zbox(m, n, uNode1line, uNode2line)
                                    '/掃き出し演算
                                    For zLine = 1 To uNumNode + sNumNode(j)

                                        For zCol = 1 To 2

                                            Zbox(m, n, zLine, zCol) = Zbox(m, n, zLine, zCol) - Zbox(uNode1line, uNode2line, zLine, zCol) * B / Zbox(uNode1line, uNode2line, uNode1line, uNode2line)

                                        Next
                                    Next

                                    Zbox(m, n, uNumNode + sNumNode(j), 3) = Zbox(m, n, uNumNode + sNumNode(j), 3) - _
                                    Zbox(uNode1line, uNode2line, uNumNode + sNumNode(j), 3) * B / Zbox(uNode1line, uNode2line, uNode1line, uNode2line)


                                End If

                            Next n

                        Next m

                    Next uNode2line

                Next uNode1line

                '//掃き出し演算終了
                '//Sparaのコピー
                For i = 1 To uNumNode + sNumNode(j) - 2 * UBound(sNumNodeP)
                    ' i becomes the merged index of the driven port, so SBox column i receives the
                    ' outgoing waves at all unlinked ports.
                    If uNline = Z(i) Then
                        Exit For
                    End If
                Next
                For uNode2line = 1 To uNumNode + sNumNode(j) - 2 * UBound(sNumNodeP)
                    ' Each outgoing wave is the remaining right-hand side divided by its row's
                    ' diagonal.
                    SBox(uNode2line, i) = Zbox(Z(uNode2line), 2, uNumNode + sNumNode(j), 3) / Zbox(Z(uNode2line), 2, Z(uNode2line), 2)
                Next uNode2line

            End If

        Next uNline


        '//各パーツ毎のSparaが求まったので元行列に戻す
        ReDim S.S(uNumNode + sNumNode(j) - 2 * UBound(sNumNodeP), uNumNode + sNumNode(j) - 2 * UBound(sNumNodeP))

        For i = 1 To uNumNode + sNumNode(j) - 2 * UBound(sNumNodeP)
            For uNode2line = 1 To uNumNode + sNumNode(j) - 2 * UBound(sNumNodeP)

                S.S(i, uNode2line) = SBox(i, uNode2line)

            Next

        Next
        ' The new uNode lists the unlinked entries of the network, then those of the block,
        ' matching the order of Z and of the merged matrix.
        ReDim Preserve sSS(uNumNode + sNumNode(j) - 2 * UBound(sNumNodeP) - 1)
        k = 0
        For i = 0 To uNumNode - 1

            NotCheck = True

            For m = 1 To UBound(sNumNodeP)

                If (i = sNumNodeP(m)) Then
                    NotCheck = False
                End If
            Next

            If NotCheck = True Then
                sSS(k) = uNode(i)
                k += 1

            End If
        Next
        ' Indices here are zero-based offsets into the block, shifted by uNumNode.
        For uNode1line = uNumNode To uNumNode + sNumNode(j) - 1
            NotCheck = True

            For m = 1 To UBound(sNumNodeN)
                If (uNode1line = uNumNode + sNumNodeN(m)) Then
                    NotCheck = False
                End If
            Next


            If NotCheck = True Then
                sSS(k) = sNode(j, uNode1line - uNumNode)
                k += 1
            End If


        Next

        ' uNumNode becomes the merged port count.
        uNumNode = k

        ReDim uNode(uNumNode - 1)
        For i = 0 To uNumNode - 1

            uNode(i) = sSS(i)
        Next
        ' This call's UsedParts gains j before the recursion continues with the merged network.
        ReDim Preserve UsedParts(UBound(UsedParts) + 1)

        UsedParts(UBound(UsedParts)) = j

        CalcSpara(T, S, uNode, uNumNode, UsedParts, sNode, sNumNode, sNumParts)


    End Sub
    ''' <summary>
    ''' Sets every entry of a Complex array of any rank to 0+0j: a new array of the class holds
    ''' Nothing.
    ''' </summary>
    Private Shared Sub ZeroFill(ByVal A As Array)
        ' The flat counter n is split into one index per dimension, with the last dimension
        ' varying fastest. Example: for a 2 x 3 array, n = 4 gives Idx = (1, 1).
        Dim Idx(A.Rank - 1) As Integer
        For n As Integer = 0 To A.Length - 1
            Dim r As Integer = n
            For d As Integer = A.Rank - 1 To 0 Step -1
                Idx(d) = r Mod A.GetLength(d)
                r \= A.GetLength(d)
            Next
            A.SetValue(Complex.Cplex(0, 0), Idx)
        Next
    End Sub
    ''' <summary>
    ''' Returns the upper-case scale suffix of a value string, or an empty string if there is none.
    ''' It skips leading characters that can belong to the number (digits, space, sign, point, E or
    ''' e) and looks at the first other character. An all-numeric string ends the scan on a digit
    ''' and gives an empty result. Examples: 3.5n gives N and 10meg gives MEG.
    ''' </summary>
    Private Shared Function GetUnit(ByVal Number As String) As String

        Dim Tmp As Integer = 1, Tmp2 As String
        Dim LoopFlag As Boolean = True
        ' Number must not be empty, because Asc of an empty string raises an exception.
        While (LoopFlag = True)

            Tmp2 = Mid(Number, Tmp, 1)


            If (Asc(Tmp2) > 47 And Asc(Tmp2) < 58) Or Tmp2 = " " Or Tmp2 = "+" Or Tmp2 = "-" Or Tmp2 = "." Or Tmp2 = "E" Or Tmp2 = "e" Then
                Tmp += 1
            Else
                LoopFlag = False
            End If

            If Tmp > Len(Number) Then
                LoopFlag = False
            End If

        End While


        Dim Tmp3 As String = UCase(Tmp2)
        Select Case Tmp3
            Case "T", "G", "K", "U", "N", "P", "F"
                Return UCase(Tmp2)
            Case "M" '//半端な処理。MEGとMILに対応。
                ' Two more characters must follow the M for MEG or MIL; 2m has none, so it stays
                ' M.
                If Len(Number) >= Tmp + 2 Then
                    Tmp2 = UCase(Tmp2 + Mid(Number, Tmp + 1, 2))
                    If Tmp2 = "MEG" Or Tmp2 = "MIL" Then
                        Return Tmp2
                    Else
                        Return "M"
                    End If

                Else
                    Return "M"
                End If

            Case Else

                Return ""

        End Select

    End Function
    ''' <summary>
    ''' Multiplier for a suffix from GetUnit, case-insensitive. An empty or unknown suffix gives 1,
    ''' so a plain number keeps its value. M is milli and MEG is mega, as in SPICE value suffixes.
    ''' </summary>
    Private Shared Function UnitTransform(ByVal Unit As String) As Double
        Dim Tmp As String = UCase(Unit)
        Select Case Tmp
            Case "F"
                Return 1.0E-15
            Case "P"
                Return 1.0E-12
            Case "N"
                Return 0.000000001
            Case "U"
                Return 0.000001
            Case "M"
                Return 0.001
            Case "K"
                Return 1000.0
            Case "MEG"
                Return 1000000.0
            Case "G"
                Return 1000000000.0
            Case "T"
                Return 1000000000000.0
            Case "MIL"
                Return 0.0000254 '//25.4*(10^-6)
            Case Else
                Return 1
        End Select
    End Function

End Class
