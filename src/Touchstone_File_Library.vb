' Reads, converts and writes Touchstone network-parameter files held in a TSData value that every
' routine takes ByRef. TS_ReadData loads the file bytes and parses the option line (unit,
' parameter type, format, reference resistance). It also infers the port count from the first data
' lines. TS_ExtractDataArray must run next to fill FreqArray and DataArray; it and the TS_Extract*
' line scanners reopen the file by Filename as text and group data lines per point from NumPorts.
' With the arrays filled, the Clip routines look up or interpolate by frequency, the Transform
' routines rescale or reformat in place, and TS_WriteData writes the struct back out.
Imports System.IO
Imports SelbeLio.Math_Function_Library
Imports SelbeLio.Math_Function_Library.Complex
Imports SelbeLio.Memory_Access_Library

Public Class Touchstone_File_Library
    Public Const NV As Integer = 0
    Public Const NS As String = ""
    ''' <summary>
    ''' Frequency-unit keywords accepted on the option line; TS_UnitTransform maps them to
    ''' multipliers of 1, 1e3, 1e6 and 1e9 Hz.
    ''' </summary>
    Public Const TS_HZ As String = "HZ"
    Public Const TS_KHZ As String = "KHZ"
    Public Const TS_MHZ As String = "MHZ"
    Public Const TS_GHZ As String = "GHZ"
    ''' <summary>
    ''' Parameter-type keywords. TS_ReadData accepts S, Y, Z, G and H, while TS_WriteData also
    ''' accepts E, Voltage and VOLTAGE_RATIO.
    ''' </summary>
    Public Const TS_S As String = "S"
    Public Const TS_Y As String = "Y"
    Public Const TS_Z As String = "Z"
    Public Const TS_G As String = "G"
    Public Const TS_H As String = "H"
    Public Const TS_E As String = "E"
    Public Const TS_Voltage As String = "Voltage"
    Public Const TS_VOLTAGE_RATIO As String = "VOLTAGE_RATIO"
    ''' <summary>
    ''' Data-format keywords for magnitude/angle, dB/angle and real/imaginary pairs, converted among
    ''' each other by TS_DataTransform.
    ''' </summary>
    Public Const TS_MA As String = "MA"
    Public Const TS_DB As String = "DB"
    Public Const TS_RI As String = "RI"
    ''' <summary>
    ''' Result codes stored in TSData.Err, set by TS_ReadData and, on a rejected type field, by
    ''' TS_WriteData.
    ''' </summary>
    Public Const TS_No_Error As Byte = 0
    Public Const TS_No_File As Byte = 1
    Public Const TS_Not_Touchstone As Byte = 2
    ''' <summary>
    ''' Parse state and results for one file. DataBlock holds the whole file as bytes and
    ''' DataPointer is the byte offset the reading helpers move forward, while DataStartLoc keeps
    ''' the offset of the first data line for TS_ExtractStartFreq.
    ''' </summary>
    Public Structure TSData

        Dim Filename As String
        Dim DataBlock() As Byte
        Dim DataPointer As Long
        Dim DataSize As Long
        Dim FreqType As String
        Dim ParamType As String
        Dim DataFormat As String
        Dim RefRes As Double
        Dim NumPorts As Short
        Dim DataStartLoc As Long
        Dim FreqArray() As Double
        ''' <summary>
        ''' Indexed (point, row port, column port) with ports counted from 1; index 0 of both port
        ''' dimensions is zeroed but not filled by TS_ExtractDataArray.
        ''' </summary>
        Dim DataArray(,,) As Complex
        Dim NumPoints As Short
        Dim Err As Byte

    End Structure
    ''' <summary>
    ''' Parses only the header and the first data lines, so FreqArray and DataArray stay empty until
    ''' TS_ExtractDataArray runs. On any failure it returns early with Err set and the other fields
    ''' only as far as parsing got.
    ''' </summary>
    Public Shared Function TS_ReadData(ByRef Filename As String) As TSData
        Dim TSDat As TSData
        Dim ReadStat As Boolean
        Dim Cursor As Byte
        Dim Temp As Double
        Dim i As Integer
        Dim NumCol As Integer

        ' A missing file returns at once with only Err set, before anything is read.
        If Dir(Filename) = NS Then 'file not found
            TSDat.Err = TS_No_File

            Return TSDat

        End If

        'load data block
        FileOpen(1, Filename, OpenMode.Binary)
        ' The whole file goes into DataBlock in one read; LOF gives its length in bytes. File
        ' number 1 is used, so no other open file may hold that number during this call.
        TSDat.DataSize = LOF(1)
        ReDim TSDat.DataBlock(TSDat.DataSize - 1)
        FileGet(1, TSDat.DataBlock, -1)
        FileClose(1)
        TSDat.Filename = Filename
        TSDat.DataPointer = 0

        'seek for options line & assume following line is freq mark
        ReadStat = M_string_seek_comment_omit("#", "!", TSDat.DataBlock, TSDat.DataPointer)

        ' No '#' found means no option line, so the file is rejected.
        If ReadStat = False Then 'no language keyword found
            TSDat.Err = TS_Not_Touchstone

            Return TSDat

        End If

        'move pointer to next byte
        TSDat.DataPointer = TSDat.DataPointer + 1
        M_tab_space_omit(TSDat.DataBlock, TSDat.DataPointer)

        '*** read option line ***
        'read freq type
        TSDat.FreqType = M_read_text_until_tabspace2(TSDat.DataBlock, TSDat.DataPointer)
        ' The keywords must come in a fixed order: unit, parameter type, format, then the
        ' reference token and its value; a keyword in any other position fails one of these
        ' checks.
        If TSDat.FreqType <> TS_HZ And TSDat.FreqType <> TS_KHZ And TSDat.FreqType <> TS_MHZ And TSDat.FreqType <> TS_GHZ Then
            TSDat.Err = TS_Not_Touchstone

            Return TSDat

        End If
        M_tab_space_omit(TSDat.DataBlock, TSDat.DataPointer)

        'read param type
        TSDat.ParamType = M_read_text_until_tabspace2(TSDat.DataBlock, TSDat.DataPointer)
        If TSDat.ParamType <> TS_S And TSDat.ParamType <> TS_Y And TSDat.ParamType <> TS_Z And TSDat.ParamType <> TS_G And TSDat.ParamType <> TS_H Then
            TSDat.Err = TS_Not_Touchstone

            Return TSDat

        End If
        M_tab_space_omit(TSDat.DataBlock, TSDat.DataPointer)

        'read data format
        TSDat.DataFormat = M_read_text_until_tabspace2(TSDat.DataBlock, TSDat.DataPointer)
        If TSDat.DataFormat <> TS_MA And TSDat.DataFormat <> TS_DB And TSDat.DataFormat <> TS_RI Then
            TSDat.Err = TS_Not_Touchstone

            Return TSDat

        End If
        M_tab_space_omit(TSDat.DataBlock, TSDat.DataPointer)

        'skip reference description
        M_read_text_until_tabspace2(TSDat.DataBlock, TSDat.DataPointer)
        M_tab_space_omit(TSDat.DataBlock, TSDat.DataPointer)

        'read reference resistance value
        ReadStat = M_getnumericaldata(TSDat.RefRes, TSDat.DataBlock, TSDat.DataPointer)
        ' The reference resistance must parse as a number; it is kept in RefRes and written back
        ' on the option line by TS_WriteData.
        If ReadStat = False Then
            TSDat.Err = TS_Not_Touchstone

            Return TSDat

        End If


        'seek for freq line
        Cursor = 1
        ' The helper's result drives the loops: 1 means keep skipping, 2 is treated as an error,
        ' and 0 means a number comes next, which marks the first data line.
        While Cursor = 1
            Cursor = M_not_numericalcode_omit2("!", TSDat.DataBlock, TSDat.DataPointer)
        End While
        If Cursor = 2 Then
            TSDat.Err = TS_Not_Touchstone

            Return TSDat

        End If

        'count numbers on freqline
        TSDat.DataStartLoc = TSDat.DataPointer
        ' NumCol starts at 1 because the first value is read before the loop's increments, which
        ' only happen when another number follows on the same line. Example: a one-port line 'f re
        ' im' ends with NumCol = 3.
        NumCol = 1
        ReadStat = True
        While Cursor = 0 And ReadStat = True
            'read in a numerical value first
            ReadStat = M_getnumericaldata(Temp, TSDat.DataBlock, TSDat.DataPointer)
            'seek to next numeric code
            Cursor = M_not_numericalcode_omit2("!", TSDat.DataBlock, TSDat.DataPointer)
            If Cursor = 0 Then
                NumCol = NumCol + 1
            End If
        End While

        'read error
        If ReadStat = False Then
            ' A number that fails to parse anywhere on the first data line rejects the file.
            TSDat.Err = TS_Not_Touchstone

            Return TSDat

        End If

        'read freq array for 2 port file
        If NumCol = 9 Then
            ' The loop keeps going while i is below 9 and ends once a line of 9 numbers, the next
            ' point, is found, or at the end of the data.
            i = 1

            'read each line
            While i < 9 And TSDat.DataSize > TSDat.DataPointer
                'get next line head
                While Cursor = 1
                    Cursor = M_not_numericalcode_omit2("!", TSDat.DataBlock, TSDat.DataPointer)
                End While

                If Cursor = 2 Then 'error occur
                    TSDat.Err = TS_Not_Touchstone

                    Return TSDat

                End If

                'count numbers on the line
                i = 1
                ' i counts this line's numbers the same way NumCol did for the first line.
                ReadStat = True
                While Cursor = 0 And ReadStat = True
                    'read in a numerical value first
                    ReadStat = M_getnumericaldata(Temp, TSDat.DataBlock, TSDat.DataPointer)
                    'seek to next numeric code
                    Cursor = M_not_numericalcode_omit2("!", TSDat.DataBlock, TSDat.DataPointer)
                    If Cursor = 0 Then
                        i = i + 1
                    End If
                End While
                If ReadStat = False Then 'error
                    TSDat.Err = TS_Not_Touchstone

                    Return TSDat

                End If

                'check number of number on the freq line & add or finish
                If i <> 9 Then 'add numbers of this line
                    ' Continuation lines of the same point are added to NumCol; a 9-number line is
                    ' taken as the next point's start and not added.
                    NumCol = NumCol + i

                End If
            End While
            ' A first line of 9 numbers fits both a two-port point and the first line of a
            ' four-port point. Following lines are therefore added until the next 9-number
            ' line or the end of the data. Example: 9+8+8+8 = 33 numbers gives Sqrt(16) = 4
            ' ports, while 9 alone gives 2.
            TSDat.NumPorts = CShort(Math.Sqrt((NumCol - 1) / 2))

        Else
            ' Any other first-line width holds a whole point, frequency plus N pairs: 3 numbers
            ' gives Int(1.5) = 1 port and 7 gives Int(3.5) = 3.
            TSDat.NumPorts = Int(NumCol / 2)
        End If

        ' Later byte reads start again from the file's beginning; DataStartLoc keeps the data
        ' position.
        TSDat.DataPointer = 0 'reset data pointer to zero
        TSDat.Err = TS_No_Error

        Return TSDat

    End Function
    ''' <summary>
    ''' Re-reads the first number of the first data line from DataBlock, so it needs a successful
    ''' TS_ReadData. The value stays in the file's own unit even after TS_UnitTransform, which
    ''' changes only FreqArray.
    ''' </summary>
    Public Shared Function TS_ExtractStartFreq(ByRef TSDat As TSData) As Double

        TSDat.DataPointer = TSDat.DataStartLoc
        ' The function name serves as the output variable that the helper fills.
        M_getnumericaldata(TS_ExtractStartFreq, TSDat.DataBlock, TSDat.DataPointer)
        TSDat.DataPointer = 0

    End Function
    ''' <summary>
    ''' Scans the file text and returns the first number of the last point's first line, i.e. the
    ''' final frequency in the file's unit. Needs Filename and NumPorts from TS_ReadData and returns
    ''' 0 if no data line is found.
    ''' </summary>
    Public Shared Function TS_ExtractStopFreq(ByRef TSDat As TSData) As Double
        Dim fs As Object, myfile
        Dim line As String
        Dim buff
        Dim i As Integer, k As Integer
        Dim Freq As Double
        Dim LineWait As Boolean
        Dim ReadLimit As Integer

        ' Line reads go through a late-bound COM FileSystemObject, so this needs the Windows
        ' scripting runtime.
        fs = CreateObject("Scripting.FileSystemObject")
        myfile = fs.getfile(TSDat.Filename)
        myfile = myfile.OpenasTextstream
        If TSDat.NumPorts = 2 Then
            ReadLimit = 1

        Else
            ' Lines per point: N rows of Int((N-1)/4+1) lines each, since a line holds at most
            ' four pairs. N = 4 gives 4·1 = 4 lines, N = 5 gives 5·2 = 10 and N = 1 gives 1; two
            ' ports share one line.
            ReadLimit = TSDat.NumPorts * Int((TSDat.NumPorts - 1) / 4 + 1)

        End If
        While Not myfile.atendofstream

            ' k numbers the data lines within one point; only the k = 0 line carries the
            ' frequency.
            For k = 0 To ReadLimit - 1
                If myfile.atendofstream = True Then
                    Exit For

                End If

                LineWait = True
                ' Non-data lines are consumed inside this loop without advancing k, so comments
                ' and the option line do not shift the grouping.
                While LineWait = True And Not myfile.atendofstream
                    'read a line from file & rm all tab-space
                    line = Replace(myfile.readline, vbTab, " ")
                    'split the line
                    buff = Split(line, " ")
                    ' Val reads leading digits, so it is 0 both for text lines such as '#' or '!'
                    ' ones and for a line starting with a zero frequency; the first token's last
                    ' character tells them apart. A blank line has no token and is skipped.
                    If Val(line) = 0 Then 'check from the last item
                        For i = 0 To UBound(buff) 'extract non-empty cell
                            If buff(i) <> "" Then 'first non empty cell is a number
                                ' A token not ending in '0', such as '!', is taken as non-data and
                                ' the next line is read; '0' or '0.0' counts as a data line.
                                If Strings.Right(buff(i), 1) <> "0" Then 'can read another line
                                    Exit For

                                Else
                                    If k = 0 Then
                                        Freq = 0

                                    End If
                                End If

                                'find our last item
                                LineWait = False
                                Exit For

                            End If
                        Next i

                    Else
                        For i = 0 To UBound(buff)
                            If buff(i) <> "" Then
                                If k = 0 Then
                                    ' Each point overwrites Freq, so it ends as the last point's
                                    ' frequency.
                                    Freq = Val(buff(i))
                                    Exit For

                                Else
                                    Exit For

                                End If 'k = 0

                            End If

                        Next i

                        LineWait = False

                    End If

                End While 'LineWait = True & file.atendofstream = False

            Next k

        End While
        myfile.Close()
        TS_ExtractStopFreq = Freq

    End Function
    ''' <summary>
    ''' Counts points with the same line grouping as TS_ExtractStopFreq, adding one per group's
    ''' first line; TS_ExtractDataArray sizes its arrays from this count. Example: a two-port file
    ''' with 201 data lines gives 201.
    ''' </summary>
    Public Shared Function TS_ExtractNumPoints(ByRef TSDat As TSData) As Integer
        Dim Count As Integer
        Dim fs As Object, myfile
        Dim line As String
        Dim buff
        Dim ReadLimit As Integer
        Dim k As Integer
        Dim LineWait As Boolean
        Dim i As Integer

        fs = CreateObject("Scripting.FileSystemObject")
        myfile = fs.getfile(TSDat.Filename)
        myfile = myfile.OpenasTextstream
        If TSDat.NumPorts = 2 Then
            ReadLimit = 1

        Else
            ReadLimit = TSDat.NumPorts * Int(((TSDat.NumPorts - 1) / 4 + 1))

        End If
        Count = 0
        While Not myfile.atendofstream 'line by line
            For k = 0 To ReadLimit - 1
                If myfile.atendofstream = True Then
                    Exit For

                End If

                LineWait = True
                While LineWait = True And Not myfile.atendofstream
                    'read a line from file & rm all tab-space
                    line = Replace(myfile.readline, vbTab, " ")
                    'split the line
                    buff = Split(line, " ")
                    If Val(line) = 0 Then 'check from the last item
                        For i = 0 To UBound(buff) 'extract non-empty cell
                            If buff(i) <> "" Then 'first non empty cell is a number
                                If Strings.Right(buff(i), 1) <> "0" Then 'can read another line
                                    Exit For

                                Else
                                    If k = 0 Then
                                        ' A zero-frequency line counts as a new point only when it
                                        ' is a group's first line.
                                        Count = Count + 1 'new point

                                    End If

                                End If
                                LineWait = False
                                'find our last item
                                Exit For

                            End If

                        Next i

                    Else
                        If k = 0 Then
                            Count = Count + 1 'new point

                        End If
                        LineWait = False

                    End If

                End While

            Next k

        End While
        myfile.Close()
        TS_ExtractNumPoints = Count

    End Function
    ''' <summary>
    ''' Returns the frequency of point p, counted from 1, by scanning groups until p first lines
    ''' have been read. A p below 1 returns 0, and a p past the last point returns the last
    ''' frequency.
    ''' </summary>
    Public Shared Function TS_ExtractFreq(ByRef TSDat As TSData, ByRef p As Integer) As Double
        Dim fs As Object, myfile
        Dim i As Integer
        Dim k As Integer
        Dim line As String
        Dim buff
        Dim readcount As Integer, ReadLimit As Integer
        Dim dblbuff As Double
        Dim LineWait As Boolean

        fs = CreateObject("Scripting.FileSystemObject")
        myfile = fs.getfile(TSDat.Filename)
        myfile = myfile.OpenasTextstream
        If TSDat.NumPorts = 2 Then
            ReadLimit = 1

        Else
            ReadLimit = TSDat.NumPorts * Int(((TSDat.NumPorts - 1) / 4 + 1))

        End If
        readcount = 0
        ' The count is checked only between groups, so point p's remaining lines are still read;
        ' they do not change dblbuff.
        While (readcount < p And Not myfile.atendofstream) 'line by line
            For k = 0 To ReadLimit - 1
                If myfile.atendofstream = True Then
                    Exit For

                End If
                LineWait = True
                While (LineWait = True) And Not myfile.atendofstream
                    'read a line from file & rm all tab-space
                    line = Replace(myfile.readline, vbTab, " ")
                    'split the line
                    buff = Split(line, " ")
                    If Val(line) = 0 Then 'check from the last item

                        For i = 0 To UBound(buff) 'extract non-empty cel
                            If buff(i) <> "" Then 'first non empty cell is a number

                                If Strings.Right(buff(i), 1) <> "0" Then 'can read another line
                                    Exit For

                                Else
                                    If k = 0 Then
                                        dblbuff = 0
                                        readcount = readcount + 1

                                    End If

                                End If

                                'find our last item
                                LineWait = False
                                Exit For

                            End If
                        Next i

                    Else
                        For i = 0 To UBound(buff)
                            If buff(i) <> "" Then
                                If k = 0 Then
                                    dblbuff = Val(buff(i))
                                    readcount = readcount + 1
                                    Exit For

                                Else
                                    Exit For

                                End If

                            End If

                        Next i
                        LineWait = False

                    End If

                End While

            Next k

        End While
        myfile.Close()
        TS_ExtractFreq = dblbuff

    End Function
    ''' <summary>
    ''' Fills FreqArray and DataArray by re-reading the file as text after TS_ReadData has set
    ''' NumPorts. col is 0 for a point's frequency, then runs 1..2N² alternating real and imaginary
    ''' parts, while rowcount is the point index.
    ''' </summary>
    Public Shared Sub TS_ExtractDataArray(ByRef TSDat As TSData)
        Dim i, row, col As Integer
        Dim fs As Object, myfile
        Dim line As String
        Dim dblbuff As Double
        Dim dataholder As Object
        Dim rowcount As Integer
        Dim linesignal, colsignal As Boolean

        TSDat.NumPoints = TS_ExtractNumPoints(TSDat)
        ReDim TSDat.FreqArray(0 To TSDat.NumPoints - 1)
        ReDim TSDat.DataArray(0 To TSDat.NumPoints - 1, 0 To TSDat.NumPorts, 0 To (TSDat.NumPorts))
        'init array
        For i = 0 To TSDat.NumPoints - 1
            For row = 0 To TSDat.NumPorts
                For col = 0 To TSDat.NumPorts
                    ' Zeroing first leaves any entry missing from the file at 0.
                    TSDat.DataArray(i, row, col) = Cplex(0, 0)
                Next
            Next
        Next
        fs = CreateObject("Scripting.FileSystemObject")
        myfile = fs.getfile(TSDat.Filename)
        myfile = myfile.OpenasTextstream
        rowcount = 0
        col = 0
        'col = number count of the current point ;row = cell of the line
        While Not myfile.atendofstream 'line by line
            linesignal = True
            While linesignal = True And Not myfile.atendofstream
                'read a line from file & rm all tab-space
                line = myfile.readline
                line = Replace(line, vbTab, " ")
                'split the line
                dataholder = Split(line, " ")
                ' -32767 is a sentinel that survives only if the line has no token or its first
                ' token does not convert to Double.
                dblbuff = -32767
                ' Resume Next sends a failed string-to-Double conversion on to colsignal = False,
                ' ending the search with the sentinel still set.
                On Error Resume Next
                colsignal = True
                i = 0
                While colsignal = True And i <= UBound(dataholder)
                    If dataholder(i) <> "" Then
                        dblbuff = dataholder(i) 'find the first in the line
                        colsignal = False
                    Else
                        i = i + 1
                    End If
                End While

                On Error GoTo 0
                ' Only numeric lines are parsed; any other line leaves linesignal True and the
                ' next line is read.
                If dblbuff <> -32767 Then
                    i = 0
                    For row = 0 To UBound(dataholder)
                        If dataholder(row) <> "" Then
                            ' A point's first number is its frequency; i counts the numbers taken
                            ' from this line.
                            If col = 0 Then
                                TSDat.FreqArray(rowcount) = Val(dataholder(row))
                                i = i + 1
                                col = col + 1

                            ElseIf TSDat.NumPorts = 2 Then
                                ' Two-port pairs fill entries (1,1), (2,1), (1,2), (2,2) in that
                                ' order, odd col real and even col imaginary. Row = Int((col-1)/2)
                                ' Mod 2 + 1 and column = Int((col+3)/4), so col 3 and 4 go to
                                ' (2,1) and col 5 and 6 to (1,2).
                                If col Mod 2 = 1 Then
                                    TSDat.DataArray(rowcount, Int((col - 1) / 2) Mod 2 + 1, Int((col + 3) / 4)) = SetReal(TSDat.DataArray(rowcount, Int((col - 1) / 2) Mod 2 + 1, Int((col + 3) / 4)), Val(dataholder(row)))
                                Else
                                    TSDat.DataArray(rowcount, Int((col - 1) / 2) Mod 2 + 1, Int((col + 3) / 4)) = SetImag(TSDat.DataArray(rowcount, Int((col - 1) / 2) Mod 2 + 1, Int((col + 3) / 4)), Val(dataholder(row)))

                                End If

                                col = col + 1 'next number
                                ' A two-port point fills one line, so col reaching 9 ends it.
                                If col = 9 Then 'fulfill a line
                                    Exit For

                                End If
                            Else
                                ' Multiport entries are stored row by row. Row =
                                ' Int((2N-1+col)/(2N)) and column = Int((col-1)/2) Mod N + 1; for
                                ' N = 4, col 8 is the imaginary part of (1,4) and col 9 the real
                                ' part of (2,1).
                                If col Mod 2 = 1 Then
                                    TSDat.DataArray(rowcount, Int((2 * TSDat.NumPorts - 1 + col) / (2 * TSDat.NumPorts)), Int((col - 1) / 2) Mod TSDat.NumPorts + 1) = SetReal(TSDat.DataArray(rowcount, Int((2 * TSDat.NumPorts - 1 + col) / (2 * TSDat.NumPorts)), Int((col - 1) / 2) Mod TSDat.NumPorts + 1), Val(dataholder(row)))
                                Else
                                    TSDat.DataArray(rowcount, Int((2 * TSDat.NumPorts - 1 + col) / (2 * TSDat.NumPorts)), Int((col - 1) / 2) Mod TSDat.NumPorts + 1) = SetImag(TSDat.DataArray(rowcount, Int((2 * TSDat.NumPorts - 1 + col) / (2 * TSDat.NumPorts)), Int((col - 1) / 2) Mod TSDat.NumPorts + 1), Val(dataholder(row)))

                                End If
                                i = i + 1
                                col = col + 1 'next number
                                ' Decides where the current file line ends. While col ≤ 2N+1 the
                                ' line also holds the frequency, so it ends after 9 numbers or at
                                ' the end of matrix row 1. Later lines end after 8 numbers or at a
                                ' row end, where col Mod 2N = 1. For N = 5 the lines hold 9, 2, 8,
                                ' 2… numbers.
                                If Int(((col - 1) / (2 * TSDat.NumPorts + 1))) = 0 Then

                                    If i = 9 Or col Mod (2 * TSDat.NumPorts + 1) = 0 Then
                                        Exit For

                                    End If

                                ElseIf i = 8 Or col Mod (2 * TSDat.NumPorts) = 1 Then
                                    Exit For

                                End If

                            End If

                        End If
                    Next row

                    linesignal = False

                End If

            End While

            ' 2 * N ^ 2 + 1 is 2N²+1 since ^ binds tighter: 9 numbers for two ports, 33 for four.
            ' The next point then starts at FreqArray(rowcount).
            If col = 2 * TSDat.NumPorts ^ 2 + 1 Then
                'thats enough for a single frequency point!
                rowcount = rowcount + 1
                col = 0

            End If

        End While
        myfile.Close()

    End Sub
    ''' <summary>
    ''' Interpolates one matrix entry linearly at Freq, clamping to the first or last point outside
    ''' the range; FreqArray must be ascending and filled. Example: 0.2 at 1 and 0.4 at 2 give 0.2 +
    ''' (0.2/1)·0.5 = 0.3 at 1.5. Unlike the other routines it is not Shared, so it needs an
    ''' instance.
    ''' </summary>
    Public Function TS_ClipSpara(ByRef TSDat As TSData, ByRef Freq As Double, ByRef Port1 As Integer, ByRef Port2 As Integer) As Complex
        Dim j As Integer

        If Freq <= TSDat.FreqArray(0) Then
            TS_ClipSpara = TSDat.DataArray(0, Port1, Port2)

        End If
        If Freq >= TSDat.FreqArray(TSDat.NumPoints - 1) Then
            TS_ClipSpara = TSDat.DataArray(TSDat.NumPoints - 1, Port1, Port2)

        End If
        If Freq > TSDat.FreqArray(0) And Freq < TSDat.FreqArray(TSDat.NumPoints - 1) Then
            For j = 0 To TSDat.NumPoints - 2
                ' An exact hit on an inner point returns that point's value unchanged.
                If Freq = TSDat.FreqArray(j) Then
                    TS_ClipSpara = TSDat.DataArray(j, Port1, Port2)

                End If
                If Freq > TSDat.FreqArray(j) And Freq < TSDat.FreqArray(j + 1) Then
                    TS_ClipSpara = TSDat.DataArray(j, Port1, Port2) + ((TSDat.DataArray(j + 1, Port1, Port2) - TSDat.DataArray(j, Port1, Port2)) / Cplex(TSDat.FreqArray(j + 1) - TSDat.FreqArray(j), 0)) * Cplex((Freq - TSDat.FreqArray(j)), 0)

                End If

            Next j

        End If

    End Function
    ''' <summary>
    ''' Maps Freq to a point index: 0 below the range, the last index above it, its own index on an
    ''' exact match, and the upper neighbour between two points. With frequencies 1, 2, 3, Freq 2.4
    ''' gives 2 and Freq 2 gives 1.
    ''' </summary>
    Public Shared Function TS_ClipDataPoint(ByRef TSDat As TSData, ByRef Freq As Double) As Integer
        Dim j As Integer

        If Freq <= TSDat.FreqArray(0) Then
            TS_ClipDataPoint = 0

        End If
        If Freq >= TSDat.FreqArray(TSDat.NumPoints - 1) Then
            TS_ClipDataPoint = TSDat.NumPoints - 1
        End If
        If Freq > TSDat.FreqArray(0) And Freq < TSDat.FreqArray(TSDat.NumPoints - 1) Then
            For j = 0 To TSDat.NumPoints - 2
                If Freq = TSDat.FreqArray(j) Then
                    TS_ClipDataPoint = j

                End If
                If Freq > TSDat.FreqArray(j) And Freq < TSDat.FreqArray(j + 1) Then
                    TS_ClipDataPoint = j + 1

                End If

            Next j

        End If

    End Function
    ''' <summary>
    ''' Rescales FreqArray by ScaleX/ScaleY, the sizes of the current and new units in Hz. Example:
    ''' 1500 in MHZ becomes 1500·1e6/1e9 = 1.5 in GHZ. An unknown NewUnit returns False before
    ''' anything changes.
    ''' </summary>
    Public Shared Function TS_UnitTransform(ByRef TSDat As TSData, ByRef NewUnit As String) As Boolean
        Dim ScaleY, ScaleX As Double
        Dim i As Long

        Select Case NewUnit
            Case TS_HZ
                ScaleY = 1
            Case TS_KHZ
                ScaleY = 1000
            Case TS_MHZ
                ScaleY = 1000000
            Case TS_GHZ
                ScaleY = 1000000000
            Case Else
                Return False

        End Select
        Select Case TSDat.FreqType
            Case TS_HZ
                ScaleX = 1
            Case TS_KHZ
                ScaleX = 1000
            Case TS_MHZ
                ScaleX = 1000000
            Case TS_GHZ
                ScaleX = 1000000000
        End Select
        ' Uses NumPoints from TS_ExtractDataArray; while it is still 0 no frequency changes.
        For i = 0 To TSDat.NumPoints - 1
            TSDat.FreqArray(i) = TSDat.FreqArray(i) * ScaleX / ScaleY

        Next i
        TSDat.FreqType = NewUnit
        Return True

    End Function
    ''' <summary>
    ''' Converts every entry of ports 1..N in place between RI, MA and DB. The real slot holds the
    ''' real part, magnitude or dB and the imaginary slot the imaginary part or angle in degrees. An
    ''' unknown target returns False before any entry or DataFormat changes.
    ''' </summary>
    Public Shared Function TS_DataTransform(ByRef TSDat As TSData, ByRef NewDataFormat As String) As Boolean
        Dim ReTemp, ImTemp As Double
        Dim i As Long
        Dim k As Integer
        Dim j As Integer

        'Convert between RI, MA & DB format
        Select Case TSDat.DataFormat
            Case TS_RI
                Select Case NewDataFormat
                    Case TS_RI
                        'no change happen
                    Case TS_MA
                        For i = 0 To TSDat.NumPoints - 1
                            For k = 1 To TSDat.NumPorts
                                For j = 1 To TSDat.NumPorts
                                    ' Both new values come from the original entry before either
                                    ' slot is overwritten; the 180/π factor turns ImArg's radians
                                    ' into degrees.
                                    ReTemp = ImAbs(TSDat.DataArray(i, k, j))
                                    ImTemp = ImArg(TSDat.DataArray(i, k, j)) * 180 / Math.PI
                                    TSDat.DataArray(i, k, j) = SetReal(TSDat.DataArray(i, k, j), ReTemp)
                                    TSDat.DataArray(i, k, j) = SetImag(TSDat.DataArray(i, k, j), ImTemp)

                                Next j
                            Next k
                        Next i

                    Case TS_DB
                        For i = 0 To TSDat.NumPoints - 1
                            For k = 1 To TSDat.NumPorts
                                For j = 1 To TSDat.NumPorts
                                    ' 20·log10 of the magnitude, with Log(x)/Log(10) giving log10:
                                    ' magnitude 0.1 gives -20 dB, and a zero magnitude gives
                                    ' negative infinity.
                                    ReTemp = 20 * Math.Log(ImAbs(TSDat.DataArray(i, k, j))) / Math.Log(10)
                                    ImTemp = ImArg(TSDat.DataArray(i, k, j)) * 180 / Math.PI
                                    TSDat.DataArray(i, k, j) = SetReal(TSDat.DataArray(i, k, j), ReTemp)
                                    TSDat.DataArray(i, k, j) = SetImag(TSDat.DataArray(i, k, j), ImTemp)

                                Next j
                            Next k
                        Next i

                    Case Else
                        Return False

                End Select
            Case TS_MA
                Select Case NewDataFormat
                    Case TS_RI
                        For i = 0 To TSDat.NumPoints - 1
                            For k = 1 To TSDat.NumPorts
                                For j = 1 To TSDat.NumPorts
                                    ' Polar to Cartesian with the angle in degrees: magnitude 2 at
                                    ' 90° gives about (0, 2).
                                    ReTemp = ImReal(TSDat.DataArray(i, k, j)) * Math.Cos(Imaginary(TSDat.DataArray(i, k, j)) * Math.PI / 180)
                                    ImTemp = ImReal(TSDat.DataArray(i, k, j)) * Math.Sin(Imaginary(TSDat.DataArray(i, k, j)) * Math.PI / 180)
                                    TSDat.DataArray(i, k, j) = SetReal(TSDat.DataArray(i, k, j), ReTemp)
                                    TSDat.DataArray(i, k, j) = SetImag(TSDat.DataArray(i, k, j), ImTemp)

                                Next j
                            Next k
                        Next i

                    Case TS_MA
                        'no change happen
                    Case TS_DB
                        For i = 0 To TSDat.NumPoints - 1
                            For k = 1 To TSDat.NumPorts
                                For j = 1 To TSDat.NumPorts
                                    ' Between MA and DB only the magnitude slot changes; the angle
                                    ' is kept.
                                    TSDat.DataArray(i, k, j) = SetReal(TSDat.DataArray(i, k, j), (20 * Math.Log(ImReal(TSDat.DataArray(i, k, j))) / Math.Log(10)))

                                Next j
                            Next k
                        Next i

                    Case Else
                        Return False

                End Select
            Case TS_DB
                Select Case NewDataFormat
                    Case TS_RI 'it should be formula SParameters=10^(Rayleigh/20)
                        For i = 0 To TSDat.NumPoints - 1
                            For k = 1 To TSDat.NumPorts
                                For j = 1 To TSDat.NumPorts
                                    ' Turns dB back into linear magnitude first, e.g. -20 dB into
                                    ' 0.1; the next two lines must read this updated real slot
                                    ' before the polar-to-Cartesian step.
                                    TSDat.DataArray(i, k, j) = SetReal(TSDat.DataArray(i, k, j), 10 ^ (ImReal(TSDat.DataArray(i, k, j)) / 20))
                                    ReTemp = ImReal(TSDat.DataArray(i, k, j)) * Math.Cos(Imaginary(TSDat.DataArray(i, k, j)) * Math.PI / 180)
                                    ImTemp = ImReal(TSDat.DataArray(i, k, j)) * Math.Sin(Imaginary(TSDat.DataArray(i, k, j)) * Math.PI / 180)
                                    TSDat.DataArray(i, k, j) = SetReal(TSDat.DataArray(i, k, j), ReTemp)
                                    TSDat.DataArray(i, k, j) = SetImag(TSDat.DataArray(i, k, j), ImTemp)

                                Next j
                            Next k
                        Next i

                    Case TS_MA
                        For i = 0 To TSDat.NumPoints - 1
                            For k = 1 To TSDat.NumPorts
                                For j = 1 To TSDat.NumPorts
                                    TSDat.DataArray(i, k, j) = SetReal(TSDat.DataArray(i, k, j), 10 ^ (ImReal(TSDat.DataArray(i, k, j)) / 20))

                                Next j
                            Next k
                        Next i

                    Case TS_DB
                        'no change happen
                    Case Else
                        Return False
                End Select
        End Select
        TSDat.DataFormat = NewDataFormat
        Return True

    End Function
    ''' <summary>
    ''' Writes TSData as a Touchstone text file. The three type fields are checked first, and a
    ''' rejection sets Err and returns before the file is created; otherwise any existing file at
    ''' Filename is overwritten. Header is written as given with no line break added.
    ''' </summary>
    Public Shared Sub TS_WriteData(ByRef TSDat As TSData, Filename As String, Optional Header As String = "", Optional FreqComment As String = "", Optional Delimiter As Boolean = True, Optional AdjustDecimal As Boolean = False)
        Dim sw As StreamWriter
        Dim i As Long
        Dim j, k As Integer
        Dim RealCart, ImagCart As Double
        Dim Tb As String

        If TSDat.FreqType <> TS_HZ And TSDat.FreqType <> TS_KHZ And TSDat.FreqType <> TS_MHZ And TSDat.FreqType <> TS_GHZ Then
            TSDat.Err = TS_Not_Touchstone

            Exit Sub

        End If
        If TSDat.ParamType <> TS_S And TSDat.ParamType <> TS_Y And TSDat.ParamType <> TS_Z And TSDat.ParamType <> TS_G And TSDat.ParamType <> TS_H And TSDat.ParamType <> TS_E And TSDat.ParamType <> TS_Voltage And TSDat.ParamType <> TS_VOLTAGE_RATIO Then
            TSDat.Err = TS_Not_Touchstone

            Exit Sub

        End If
        If TSDat.DataFormat <> TS_RI And TSDat.DataFormat <> TS_MA And TSDat.DataFormat <> TS_DB Then
            TSDat.Err = TS_Not_Touchstone

            Exit Sub

        End If

        sw = New StreamWriter(Filename)
        If Header <> NS Then
            sw.Write(Header)

        End If
        ' Option line in the form '# MHZ S MA R 50', built from the struct's current unit and
        ' format, so the data is written as transformed.
        sw.WriteLine("# " & TSDat.FreqType & " " & TSDat.ParamType & " " & TSDat.DataFormat & " R " & TSDat.RefRes)
        If FreqComment <> NS Then
            sw.WriteLine(FreqComment)
        End If
        ' AdjustDecimal writes fixed-width columns: the frequency field is 12 characters, e.g.
        ' four spaces plus '0.500000', and each value 13, such as two spaces plus '0.123456789' or
        ' one space plus '-0.123456789'.
        If AdjustDecimal = True Then
            For i = 0 To TSDat.NumPoints - 1

                ' A zero frequency is a bare '0' right-aligned in the same 12-character field.
                If TSDat.FreqArray(i) = 0 Then
                    sw.Write(Space(11) & "0")

                ElseIf TSDat.FreqArray(i) < 1 Then
                    sw.Write(Space(4) & Format(TSDat.FreqArray(i), "0.000000"))

                Else
                    ' Right-aligns the frequency: 4 spaces for 1 to 9.99 and 2 for 100.
                    ' Frequencies of 100000 or more in the current unit get none.
                    sw.Write(Space(Math.Max(0, 4 - Int(Math.Log10(TSDat.FreqArray(i))))) & Format(TSDat.FreqArray(i), "####0.000000"))

                End If
                For k = 1 To TSDat.NumPorts
                    For j = 1 To TSDat.NumPorts
                        ' Two-port points are written column by column, (1,1), (2,1), (1,2),
                        ' (2,2), matching the order TS_ExtractDataArray reads; other sizes are
                        ' written row by row.
                        If TSDat.NumPorts = 2 Then
                            RealCart = ImReal(TSDat.DataArray(i, j, k))
                            ImagCart = Imaginary(TSDat.DataArray(i, j, k))

                        Else
                            RealCart = ImReal(TSDat.DataArray(i, k, j))
                            ImagCart = Imaginary(TSDat.DataArray(i, k, j))

                        End If

                        ' Zero is written as a bare '0' right-aligned in the 13-character field,
                        ' without decimals.
                        If RealCart = 0 Then
                            sw.Write(Space(12) & "0")
                        ElseIf RealCart > 0 Then
                            sw.Write("  " & Format(RealCart, "0.000000000"))
                        Else
                            sw.Write(" " & Format(RealCart, "0.000000000"))

                        End If
                        'end of real part
                        If ImagCart = 0 Then
                            sw.Write(Space(12) & "0")
                        ElseIf ImagCart > 0 Then
                            sw.Write("  " & Format(ImagCart, "0.000000000"))
                        Else
                            sw.Write(" " & Format(ImagCart, "0.000000000"))

                        End If
                        'end of imag part
                        If j Mod 4 = 0 Or (j = TSDat.NumPorts And TSDat.NumPorts <> 2) Or (k = TSDat.NumPorts And j = TSDat.NumPorts) Then
                            sw.Write(vbCrLf)
                            If k <> TSDat.NumPorts Or j <> TSDat.NumPorts Then
                                sw.Write(Space(12))
                            End If

                        End If
                        'end of line
                    Next j
                Next k

            Next i

        Else

            ' Delimiter chooses space or tab between fields; numbers use default text conversion,
            ' with no fixed width.
            If Delimiter = True Then
                Tb = " "
            Else
                Tb = vbTab
            End If

            For i = 0 To TSDat.NumPoints - 1
                sw.Write(TSDat.FreqArray(i) & Tb)
                For k = 1 To TSDat.NumPorts
                    For j = 1 To TSDat.NumPorts
                        If TSDat.NumPorts = 2 Then
                            sw.Write(ImReal(TSDat.DataArray(i, j, k)) & Tb)
                            sw.Write(Imaginary(TSDat.DataArray(i, j, k)))

                        Else
                            sw.Write(ImReal(TSDat.DataArray(i, k, j)) & Tb)
                            sw.Write(Imaginary(TSDat.DataArray(i, k, j)))

                        End If
                        ' Same line-break rule as the fixed-width branch, without indentation.
                        If j Mod 4 = 0 Or (j = TSDat.NumPorts And TSDat.NumPorts <> 2) Or (k = TSDat.NumPorts And j = TSDat.NumPorts) Then
                            sw.Write(vbCrLf)
                        Else
                            sw.Write(Tb)
                        End If
                        'end of element

                    Next j

                Next k

            Next i
        End If

        sw.Close()

    End Sub

End Class
