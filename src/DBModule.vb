' Reads a binary component database through the Visual Basic file-number API, and converts its
' values between stored and display forms. The file is a chain of blocks located by 1-based
' positions. A header's first Short is its own length, the product and class tables each begin
' with a Short length, and the item index begins with an Integer length; each block starts where
' the one before it ends. ReadDBFile has ExamDBFileSize probe the file, then runs the readers in
' file order; each reader reopens the file, walks the offsets again and returns one of the Byte
' status codes. GetSparaData and GetSpiceData follow an index entry's ItemAddr into its
' description record to load the S-parameter points or the equivalent-circuit netlist, and the
' header's version string picks the record layout throughout.
Imports System.IO

Public Class DBModule
    ''' <summary>
    ''' Holds either the product table or the class table. The three arrays run in parallel, so
    ''' index k of NameSize, SortKey and ProdName describes one entry, and that entry's code is k
    ''' plus 1. Size is the table's byte length from the file, its own two bytes included.
    ''' </summary>
    Structure ProdDefTable
        Dim Size As Short '2 bytes
        Dim NameSize() As Byte '1 byte for each item
        Dim SortKey() As Byte '1 byte for each item
        Dim ProdName() As String 'Variable size
    End Structure

    ''' <summary>
    ''' Mirrors the file header: a Short byte length, then each string preceded by its 1-byte
    ''' length. sDBVersion is only read when the stored Size reaches past the third string, and an
    ''' empty sDBVersion selects the oldest record layout in the other readers.
    ''' </summary>
    Structure HeaderInfo
        Dim Size As Short '2 bytes
        Dim sDate As String 'size from SizeOfsDate
        Dim sVersion As String
        Dim sPerson As String
        Dim sDBVersion As String
        Dim SizeOfsDate As Byte '1 byte
        Dim SizeOfsVersion As Byte '1 bytes
        Dim SizeOfsPerson As Byte '1 byte
        Dim SizeOfsDBVersion As Byte '1 byte
    End Structure

    ''' <summary>
    ''' Parallel arrays with one slot per index entry. Files whose version reads below 1.02 fill
    ''' CaseSize only, and later ones fill SizeL and SizeW only. ItemAddr is the 1-based file
    ''' position of the entry's description record, and IDTable holds that record as parsed. Size is
    ''' a 4-byte Integer, unlike the Short sizes of the other tables.
    ''' </summary>
    Structure ItemListTable
        Dim Size As Integer
        Dim ItemSize() As Byte '1 byte
        Dim ProdCode() As Byte '1 byte
        Dim ClsCode() As Byte '1 byte
        Dim CaseSize() As Short '2 bytes
        Dim SizeL() As Short '2 bytes
        Dim SizeW() As Short '2 bytes
        Dim Chr() As Single '4 byte
        Dim Itemname() As String
        Dim ItemAddr() As Integer
        Dim IDTable() As ItemDescTable
    End Structure

    ''' <summary>
    ''' Description record that ItemAddr points to. The CRYear fields are only stored when the
    ''' header has a DB version string, and the Eq fields only when EqFlag is set. SpFile and EqFile
    ''' are filled by GetSparaData and GetSpiceData, not by ReadItemListTable. The offset sums in
    ''' those two functions place EqVersion two bytes after the start of EqFlag.
    ''' </summary>
    Structure ItemDescTable
        Dim Description As String 'Variable size
        Dim SpVersion As Byte '1 byte
        Dim SpControlNumber As String 'Variable size
        Dim SpCRYear As Short '2 bytes
        Dim SpFile As String 'Variable size
        Dim EqFlag As Boolean '1 byte
        Dim EqVersion As Byte '1 byte
        Dim EqControlNumber As String 'Variable size
        Dim EqCRYear As Short '2 bytes
        Dim EqFile As String 'Variable size
    End Structure

    Public Const SizeOfHeaderInfoSize As Byte = 2
    Public Const SizeOfHeaderInfoItemSize As Byte = 1
    Public Const NumberOfHeaderInfoItems As Byte = 3

    ''' <summary>
    ''' Size counts the 2-byte size field, the three length bytes and the three strings, and leaves
    ''' sDBVersion out. For example, strings of 10, 4 and 6 characters give 5 + 20 = 25. Len returns
    ''' 0 for a Nothing string, and a string over 255 characters makes the Byte assignment overflow.
    ''' </summary>
    Public Shared Sub CalcHeaderSize(ByRef HInfo As DBModule.HeaderInfo)
        With HInfo
            .Size = 5 + Len(.sDate) + Len(.sVersion) + Len(.sPerson)
            .SizeOfsDate = Len(.sDate)
            .SizeOfsVersion = Len(.sVersion)
            .SizeOfsPerson = Len(.sPerson)
        End With
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of Prod in the table. The loop doesn't stop at a match, so with
    ''' duplicate names the last one wins, and with no match the result stays 0. A position above
    ''' 255 can't fit the Byte result.
    ''' </summary>
    Public Shared Function GetProdCode(ByVal PDTable As DBModule.ProdDefTable, ByVal Prod As String) As Byte
        Dim i As Integer

        For i = 0 To UBound(PDTable.ProdName)
            If Prod = PDTable.ProdName(i) Then
                GetProdCode = i + 1
            End If
        Next i

    End Function

    ''' <summary>
    ''' Same lookup as GetProdCode, run over the class table: the last match wins and the result is
    ''' 0 when the name is absent.
    ''' </summary>
    Public Shared Function GetClsCode(ByVal ClsTable As DBModule.ProdDefTable, ByVal Cls As String) As Byte
        Dim i As Integer

        For i = 0 To UBound(ClsTable.ProdName)
            If Cls = ClsTable.ProdName(i) Then
                GetClsCode = i + 1
            End If
        Next i

    End Function


#Region "File Error Handler"
    ''' <summary>
    ''' Status codes returned by the readers. 0 is success, and 255 covers any runtime error other
    ''' than error number 5.
    ''' </summary>
    Public Const No_Error As Byte = 0
    Public Const No_DBFile As Byte = 1
    Public Const File_Size_Short As Byte = 2
    Public Const Header_Size_Error As Byte = 3
    Public Const ProdDef_Size_Error As Byte = 4
    Public Const Cls_Size_Error As Byte = 5
    Public Const ItemList_Size_Error As Byte = 6
    Public Const Exception_Error As Byte = 255


#End Region

    ''' <summary>
    ''' Reads the header from the start of the file. In binary mode FileGet fills a String with as
    ''' many characters as it already holds, so each string is first sized with Space from its
    ''' length byte. Success needs the read to stop exactly Size bytes in; a shorter or longer
    ''' header gives Header_Size_Error. The handle is closed on every path, and On Error GoTo 0
    ''' clears the handler before each return.
    ''' </summary>
    Public Shared Function ReadHeaderInfo(ByRef HInfo As DBModule.HeaderInfo, ByVal Filename As String) As Byte
        On Error GoTo HandleError
        Dim HeaderNum As Integer
        HeaderNum = FreeFile()
        FileOpen(HeaderNum, Filename, OpenMode.Binary)

        FileGet(HeaderNum, HInfo.Size)
        FileGet(HeaderNum, HInfo.SizeOfsDate)
        HInfo.sDate = Space(HInfo.SizeOfsDate)
        FileGet(HeaderNum, HInfo.sDate)
        FileGet(HeaderNum, HInfo.SizeOfsVersion)
        HInfo.sVersion = Space(HInfo.SizeOfsVersion)
        FileGet(HeaderNum, HInfo.sVersion)
        FileGet(HeaderNum, HInfo.SizeOfsPerson)
        HInfo.sPerson = Space(HInfo.SizeOfsPerson)
        FileGet(HeaderNum, HInfo.sPerson)

        ' Seek is the 1-based position of the next byte. If the three strings end with Seek at 26,
        ' a Size of 27 or more triggers the DB version read, and 25 skips it and passes the check
        ' below.
        If HInfo.Size > Seek(HeaderNum) Then
            'Has to be new DB file, read DBVersion
            FileGet(HeaderNum, HInfo.SizeOfsDBVersion)
            HInfo.sDBVersion = Space(HInfo.SizeOfsDBVersion)
            FileGet(HeaderNum, HInfo.sDBVersion)
        End If

        ' Size counts every header byte, including its own field. For example, a 25-byte header
        ' leaves Seek at 26.
        If HInfo.Size = Seek(HeaderNum) - 1 Then
            'Everything is cool
        Else
            FileClose(HeaderNum)
            On Error GoTo 0
            Return Header_Size_Error
        End If
        FileClose(HeaderNum)
        On Error GoTo 0
        Return No_Error
' Error number 5 is reported as File_Size_Short and any other error as Exception_Error. The caller
' sees only the code, and the other readers map errors the same way.
HandleError:
        FileClose(HeaderNum)
        If Err.Number = &H5 Then
            On Error GoTo 0
            Return File_Size_Short
        Else
            On Error GoTo 0
            Return Exception_Error
        End If
    End Function

    ''' <summary>
    ''' The file's first Short is the header length, so this table starts at position HeaderOffset +
    ''' 1. Each entry is a length byte, a sort-key byte and the name, and entries are read until the
    ''' position reaches the table's end.
    ''' </summary>
    Public Shared Function ReadProdDefTable(ByRef PDTable As DBModule.ProdDefTable, ByVal Filename As String) As Byte
        On Error GoTo HandleError
        Dim HeaderNum As Integer
        Dim HeaderOffset As Short
        HeaderNum = FreeFile()
        FileOpen(HeaderNum, Filename, OpenMode.Binary)

        FileGet(HeaderNum, HeaderOffset)

        Seek(HeaderNum, HeaderOffset + 1)
        FileGet(HeaderNum, PDTable.Size)

        ' Slot 0 is filled on the first pass. Each later pass grows all three arrays by one, and a
        ' later pass is recognised by slot 0 already holding a name. If the table holds only its
        ' 2-byte size, the loop never runs and the arrays keep one empty entry.
        ReDim PDTable.NameSize(0)
        ReDim PDTable.SortKey(0)
        ReDim PDTable.ProdName(0)

        ' For example, HeaderOffset 25 and Size 40 put the table at positions 26 through 65.
        ' Reading continues while Seek is below 66, and the check below passes only if it ends
        ' there.
        While Seek(HeaderNum) < HeaderOffset + PDTable.Size + 1
            'Check if first time through loop
            If PDTable.ProdName(0) <> "" Then
                ReDim Preserve PDTable.NameSize(UBound(PDTable.NameSize) + 1)
                ReDim Preserve PDTable.SortKey(UBound(PDTable.SortKey) + 1)
                ReDim Preserve PDTable.ProdName(UBound(PDTable.ProdName) + 1)
            End If
            FileGet(HeaderNum, PDTable.NameSize(UBound(PDTable.NameSize)))
            FileGet(HeaderNum, PDTable.SortKey(UBound(PDTable.SortKey)))
            PDTable.ProdName(UBound(PDTable.ProdName)) = Space(PDTable.NameSize(UBound(PDTable.NameSize)))
            FileGet(HeaderNum, PDTable.ProdName(UBound(PDTable.ProdName)))
        End While

        ' The size counts the table's own size field, so the read must end exactly on start +
        ' Size.
        If HeaderOffset + PDTable.Size = Seek(HeaderNum) - 1 Then
            'Everything is cool
        Else
            FileClose(HeaderNum)
            On Error GoTo 0
            Return ProdDef_Size_Error
        End If
        FileClose(HeaderNum)
        On Error GoTo 0
        Return No_Error
HandleError:
        FileClose(HeaderNum)
        If Err.Number = &H5 Then
            On Error GoTo 0
            Return File_Size_Short
        Else
            On Error GoTo 0
            Return Exception_Error
        End If
    End Function


    ''' <summary>
    ''' The class table follows the product table, whose first Short is its own length. ClsOffset is
    ''' that length, so the class table starts at HeaderOffset + ClsOffset + 1. Parsing and the end
    ''' check match ReadProdDefTable.
    ''' </summary>
    Public Shared Function ReadClsTable(ByRef ClsTable As DBModule.ProdDefTable, ByVal Filename As String) As Byte
        On Error GoTo HandleError

        Dim HeaderNum As Integer
        Dim HeaderOffset, ClsOffset As Short

        HeaderNum = FreeFile()
        FileOpen(HeaderNum, Filename, OpenMode.Binary)

        FileGet(HeaderNum, HeaderOffset)
        Seek(HeaderNum, HeaderOffset + 1)
        FileGet(HeaderNum, ClsOffset)
        Seek(HeaderNum, HeaderOffset + ClsOffset + 1)
        FileGet(HeaderNum, ClsTable.Size)

        ReDim ClsTable.NameSize(0)
        ReDim ClsTable.SortKey(0)
        ReDim ClsTable.ProdName(0)

        While Seek(HeaderNum) < HeaderOffset + ClsOffset + ClsTable.Size + 1
            'Check if first time through loop
            If ClsTable.ProdName(0) <> "" Then
                ReDim Preserve ClsTable.NameSize(UBound(ClsTable.NameSize) + 1)
                ReDim Preserve ClsTable.SortKey(UBound(ClsTable.SortKey) + 1)
                ReDim Preserve ClsTable.ProdName(UBound(ClsTable.ProdName) + 1)
            End If
            FileGet(HeaderNum, ClsTable.NameSize(UBound(ClsTable.NameSize)))
            FileGet(HeaderNum, ClsTable.SortKey(UBound(ClsTable.SortKey)))
            ClsTable.ProdName(UBound(ClsTable.ProdName)) = Space(ClsTable.NameSize(UBound(ClsTable.NameSize)))
            FileGet(HeaderNum, ClsTable.ProdName(UBound(ClsTable.ProdName)))
        End While

        ' With a 25-byte header and a 40-byte product table, a 30-byte class table spans positions
        ' 66 through 95 and must end with Seek at 96.
        If HeaderOffset + ClsOffset + ClsTable.Size = Seek(HeaderNum) - 1 Then
            'Everything is cool
        Else
            FileClose(HeaderNum)
            On Error GoTo 0
            Return Cls_Size_Error
        End If

        FileClose(HeaderNum)
        On Error GoTo 0
        Return No_Error
HandleError:
        FileClose(HeaderNum)
        If Err.Number = &H5 Then
            On Error GoTo 0
            Return File_Size_Short
        Else
            On Error GoTo 0
            Return Exception_Error
        End If
    End Function

    ''' <summary>
    ''' Reads the item index, and for each entry jumps to its description record and back. The
    ''' header is reread here only for its version string, and that call's status is ignored.
    ''' </summary>
    Public Shared Function ReadItemListTable(ByRef ILTable As DBModule.ItemListTable, ByVal Filename As String) As Byte
        On Error GoTo HandleError
        Dim HInfo As DBModule.HeaderInfo

        Dim HeaderNum As Integer
        Dim HeaderOffset, ClsOffset, IndexOffset As Short
        Dim DescSize As Short
        Dim TempSeek As Integer
        Dim TempDescSize As Byte

        ReadHeaderInfo(HInfo, Filename)

        HeaderNum = FreeFile()
        FileOpen(HeaderNum, Filename, OpenMode.Binary)

        FileGet(HeaderNum, HeaderOffset)
        Seek(HeaderNum, HeaderOffset + 1)

        FileGet(HeaderNum, ClsOffset)
        Seek(HeaderNum, HeaderOffset + ClsOffset + 1)

        FileGet(HeaderNum, IndexOffset)
        Seek(HeaderNum, HeaderOffset + ClsOffset + IndexOffset + 1)

        FileGet(HeaderNum, ILTable.Size)


        ReDim ILTable.ItemSize(0)
        ReDim ILTable.ProdCode(0)
        ReDim ILTable.ClsCode(0)
        ' Val of the version string picks the layout. Val of an empty or non-numeric string is 0,
        ' so a header without a DB version uses the CaseSize layout.
        If Val(HInfo.sDBVersion) < 1.02 Then
            ReDim ILTable.CaseSize(0)
        Else
            ReDim ILTable.SizeL(0)
            ReDim ILTable.SizeW(0)
        End If
        ReDim ILTable.Chr(0)
        ReDim ILTable.Itemname(0)
        ReDim ILTable.ItemAddr(0)
        ReDim ILTable.IDTable(0)

        While Seek(HeaderNum) < HeaderOffset + ClsOffset + IndexOffset + ILTable.Size + 1
            'Check if first time through loop
            If ILTable.Itemname(0) <> "" Then
                ReDim Preserve ILTable.ItemSize(UBound(ILTable.ItemSize) + 1)
                ReDim Preserve ILTable.ProdCode(UBound(ILTable.ProdCode) + 1)
                ReDim Preserve ILTable.ClsCode(UBound(ILTable.ClsCode) + 1)
                If Val(HInfo.sDBVersion) < 1.02 Then
                    ReDim Preserve ILTable.CaseSize(UBound(ILTable.CaseSize) + 1)
                Else
                    ReDim Preserve ILTable.SizeL(UBound(ILTable.SizeL) + 1)
                    ReDim Preserve ILTable.SizeW(UBound(ILTable.SizeW) + 1)
                End If

                ReDim Preserve ILTable.Chr(UBound(ILTable.Chr) + 1)
                ReDim Preserve ILTable.Itemname(UBound(ILTable.Itemname) + 1)
                ReDim Preserve ILTable.ItemAddr(UBound(ILTable.ItemAddr) + 1)
                ReDim Preserve ILTable.IDTable(UBound(ILTable.IDTable) + 1)
            End If
            FileGet(HeaderNum, ILTable.ItemSize(UBound(ILTable.ItemSize)))
            FileGet(HeaderNum, ILTable.ProdCode(UBound(ILTable.ProdCode)))
            FileGet(HeaderNum, ILTable.ClsCode(UBound(ILTable.ClsCode)))
            If Val(HInfo.sDBVersion) < 1.02 Then
                FileGet(HeaderNum, ILTable.CaseSize(UBound(ILTable.CaseSize)))
            Else
                FileGet(HeaderNum, ILTable.SizeL(UBound(ILTable.SizeL)))
                FileGet(HeaderNum, ILTable.SizeW(UBound(ILTable.SizeW)))
            End If

            FileGet(HeaderNum, ILTable.Chr(UBound(ILTable.Chr)))

            ' ItemSize counts the whole entry: three code bytes, the size field or fields, the
            ' 4-byte Single and the 4-byte ItemAddr. That is 13 bytes in the older layout and 15
            ' in the newer, so an ItemSize of 40 leaves a name of 27 or 25 characters.
            If Val(HInfo.sDBVersion) < 1.02 Then
                ILTable.Itemname(UBound(ILTable.Itemname)) = Space(ILTable.ItemSize(UBound(ILTable.ItemSize)) - 13)
            Else
                ILTable.Itemname(UBound(ILTable.Itemname)) = Space(ILTable.ItemSize(UBound(ILTable.ItemSize)) - 15)
            End If
            FileGet(HeaderNum, ILTable.Itemname(UBound(ILTable.Itemname)))
            FileGet(HeaderNum, ILTable.ItemAddr(UBound(ILTable.ItemAddr)))

            ' ItemAddr is an absolute position, so the index position is saved here and restored
            ' after the record is parsed. The loop test and the end check both depend on that
            ' restore.
            TempSeek = Seek(HeaderNum)
            Seek(HeaderNum, ILTable.ItemAddr(UBound(ILTable.ItemAddr)))
            With ILTable.IDTable(UBound(ILTable.IDTable))
                ' Record layout: a Short length and the description, the S-parameter version byte,
                ' a length byte and the control number, then the CRYear Short when the header has
                ' a DB version string, then the flag.
                FileGet(HeaderNum, DescSize)
                .Description = Space(DescSize)
                FileGet(HeaderNum, .Description)

                FileGet(HeaderNum, .SpVersion)

                FileGet(HeaderNum, TempDescSize)
                .SpControlNumber = Space(TempDescSize)
                FileGet(HeaderNum, .SpControlNumber)

                If HInfo.sDBVersion <> "" Then
                    FileGet(HeaderNum, .SpCRYear)
                End If
                'Spara file comes after this
                FileGet(HeaderNum, .EqFlag)

                ' The equivalent-circuit fields are only read when the flag is set; otherwise they
                ' keep their default values.
                If .EqFlag Then
                    FileGet(HeaderNum, .EqVersion)

                    FileGet(HeaderNum, TempDescSize)
                    .EqControlNumber = Space(TempDescSize)
                    FileGet(HeaderNum, .EqControlNumber)

                    If HInfo.sDBVersion <> "" Then
                        FileGet(HeaderNum, .EqCRYear)
                    End If
                    'Eq File comes after this
                End If
            End With

            Seek(HeaderNum, TempSeek)
        End While

        ' The index's 4-byte Size also counts itself. For example, an index starting at position
        ' 96 with Size 200 must end at 295.
        If HeaderOffset + ClsOffset + IndexOffset + ILTable.Size = Seek(HeaderNum) - 1 Then
            'Everything is cool
        Else
            FileClose(HeaderNum)
            On Error GoTo 0
            Return ItemList_Size_Error
        End If

        FileClose(HeaderNum)
        On Error GoTo 0
        Return No_Error
HandleError:
        FileClose(HeaderNum)
        If Err.Number = &H5 Then
            On Error GoTo 0
            Return File_Size_Short
        Else
            On Error GoTo 0
            Return Exception_Error
        End If
    End Function

    ''' <summary>
    ''' Loads the S-parameter block of entry i into a new TSData. IDTable(i).EqFlag must already be
    ''' set by ReadItemListTable, because the flag decides how far the block lies from ItemAddr.
    ''' IDTable(i).SpFile is written into the array the caller's table shares, so the caller sees
    ''' the name even though ILTable is passed by value.
    ''' </summary>
    Public Shared Function GetSparaData(ByVal ILTable As DBModule.ItemListTable, ByVal i As Integer, ByVal Filename As String) As Touchstone_File_Library.TSData
        Dim HInfo As DBModule.HeaderInfo
        Dim TSDataOut As Touchstone_File_Library.TSData

        Dim HeaderNum As Integer
        Dim CRYearSize, EqControlNumberSize, SpControlNumberSize As Byte
        Dim DescSize As Short
        Dim SpBlockSize As Integer 'Long size
        Dim Extra As Byte 'Byte size
        Dim i1, i2, i3 As Integer
        Dim j As Integer

        ReadHeaderInfo(HInfo, Filename)

        ' CInt(True) is -1, so CRYearSize is 2 when the header has a DB version string and 0
        ' otherwise. That is the width of the CRYear Short, which only such files store.
        CRYearSize = Math.Abs(CInt(HInfo.sDBVersion <> "")) * 2
        Dim RE, IM As Double

        Dim FILE_PARAM As Integer
        ' FILE_PARAM is the number of rows and columns stored per point: 2 for files below version
        ' 1.02, and 1 for later ones.
        If Val(HInfo.sDBVersion) < 1.02 Then
            FILE_PARAM = 2
        Else
            FILE_PARAM = 1
        End If

        HeaderNum = FreeFile()
        FileOpen(HeaderNum, Filename, OpenMode.Binary)

        Seek(HeaderNum, ILTable.ItemAddr(i)) '2 byte
        FileGet(HeaderNum, DescSize)

        ' ItemAddr points at the description's 2-byte length. +2 skips that length and
        ' +DescSize skips the description, so the byte at +3 is the length byte before the
        ' S-parameter control number.
        Seek(HeaderNum, ILTable.ItemAddr(i) + DescSize + 3)
        FileGet(HeaderNum, SpControlNumberSize) '1 byte
        'Now decide wether we need to jump over previous file
        If ILTable.IDTable(i).EqFlag Then
            'Have to read size of Eq file to determine if we need to jump over
            Seek(HeaderNum, ILTable.ItemAddr(i) + DescSize + SpControlNumberSize + CRYearSize + 7)
            FileGet(HeaderNum, EqControlNumberSize)
            j = 0
        Else
            j = -2
        End If

        ' Start of the S-parameter block. With EqFlag set, j = 0 makes this ItemAddr +
        ' DescSize + SpControlNumberSize + EqControlNumberSize + 2 * CRYearSize + 8, which also
        ' skips the equivalent-circuit control number and its CRYear. Without it, j = -2 makes it
        ' ItemAddr + DescSize + SpControlNumberSize + CRYearSize + 6, and EqControlNumberSize
        ' stays 0.
        Seek(HeaderNum, ILTable.ItemAddr(i) + DescSize + SpControlNumberSize + EqControlNumberSize + CRYearSize * (1 + (j + 2) / 2) + j + 8)

        ' The block opens with a 4-byte size and a length-prefixed file name, followed by the
        ' point count and the points.
        FileGet(HeaderNum, SpBlockSize)
        FileGet(HeaderNum, Extra)
        ILTable.IDTable(i).SpFile = Space(Extra)
        FileGet(HeaderNum, ILTable.IDTable(i).SpFile)

        With TSDataOut
            FileGet(HeaderNum, .NumPoints)

            ' Each stored value is two Doubles, or 16 bytes, so the bytes left divided by
            ' FILE_PARAM squared times 16 bound the point count. For example, 1,600 bytes left in
            ' a newer file allow at most 100 points. The check runs before any array is sized from
            ' the count.
            If .NumPoints < 0 OrElse .NumPoints > (LOF(HeaderNum) - Seek(HeaderNum) + 1) \ (FILE_PARAM * FILE_PARAM * 16) Then
                FileClose(HeaderNum)
                Throw New InvalidDataException("S-parameter point count exceeds the data in the database file.")
            End If

            ' Only indexes 1 and 2 of the last two dimensions are used, and index 0 stays empty. A
            ' count of 0 gives empty arrays.
            ReDim .FreqArray(.NumPoints - 1)
            ReDim .DataArray(.NumPoints - 1, 2, 2)

            For i1 = 0 To .NumPoints - 1
                FileGet(HeaderNum, .FreqArray(i1))
                ' The inner loop runs over the first matrix index, so each point's values arrive
                ' in the order (1,1), (2,1), (1,2), (2,2).
                For i2 = 1 To FILE_PARAM
                    For i3 = 1 To FILE_PARAM
                        FileGet(HeaderNum, RE)
                        FileGet(HeaderNum, IM)
                        .DataArray(i1, i3, i2) = Cplex(RE, IM)
                    Next i3
                Next i2
                'If Fileparam = 1 then need to solve the other 3 parameters
                If FILE_PARAM = 1 Then
                    ' With one stored value, (2,1) is set to Cplex(1, 0) minus (1,1), (1,2) is set
                    ' to that same value, and (2,2) is set to (1,1).
                    .DataArray(i1, 2, 1) = Cplex(1, 0) - .DataArray(i1, 1, 1)
                    .DataArray(i1, 1, 2) = .DataArray(i1, 2, 1)
                    .DataArray(i1, 2, 2) = .DataArray(i1, 1, 1)
                End If
            Next
        End With
        FileClose(HeaderNum)


        Return TSDataOut
    End Function

    ''' <summary>
    ''' Loads the equivalent-circuit netlist of entry i. The offsets follow the layout with EqFlag
    ''' set: both control numbers and both CRYear fields come before the S-parameter block, and that
    ''' block's size is then skipped to reach the circuit block. IDTable(i).EqFile is written into
    ''' the shared array, as in GetSparaData.
    ''' </summary>
    Public Shared Function GetSpiceData(ByVal ILTable As DBModule.ItemListTable, ByVal i As Integer, ByVal Filename As String) As Spice_File_Library.EQData
        Dim HInfo As DBModule.HeaderInfo
        Dim EQDataOut As Spice_File_Library.EQData

        Dim HeaderNum As Integer
        Dim CRYearSize, EqControlNumberSize, SpControlNumberSize As Byte
        Dim DescSize As Short
        Dim SpBlockSize, EqBlockSize As Integer
        Dim Extra As Byte 'Byte size
        Dim NodeTemp As Short 'Integer size
        Dim ValueTemp As Double '8 byte size
        Dim i1 As Integer

        ReadHeaderInfo(HInfo, Filename)

        CRYearSize = Math.Abs(CInt(HInfo.sDBVersion <> "")) * 2

        HeaderNum = FreeFile()
        FileOpen(HeaderNum, Filename, OpenMode.Binary)

        Seek(HeaderNum, ILTable.ItemAddr(i))
        FileGet(HeaderNum, DescSize)

        Seek(HeaderNum, ILTable.ItemAddr(i) + DescSize + 3)
        FileGet(HeaderNum, SpControlNumberSize)

        ' The sum takes 2 bytes for the DescSize Short, the description, 1 for SpVersion, 1 for
        ' the length byte, the control number, the CRYear, 2 for the flag and 1 for EqVersion,
        ' which comes to DescSize + SpControlNumberSize + CRYearSize + 7.
        Seek(HeaderNum, ILTable.ItemAddr(i) + DescSize + SpControlNumberSize + CRYearSize + 7)
        FileGet(HeaderNum, EqControlNumberSize) '1 byte

        ' Adding the Eq length byte, the Eq control number and the second CRYear gives +8 with
        ' CRYearSize counted twice. This is where the S-parameter block's 4-byte size sits.
        Seek(HeaderNum, ILTable.ItemAddr(i) + DescSize + SpControlNumberSize + EqControlNumberSize + CRYearSize * 2 + 8)
        FileGet(HeaderNum, SpBlockSize) '4 byte

        ' Skipping SpBlockSize bytes from the Integer's position reaches the equivalent-circuit
        ' block.
        Seek(HeaderNum, ILTable.ItemAddr(i) + DescSize + SpControlNumberSize + EqControlNumberSize + SpBlockSize + CRYearSize * 2 + 8)

        FileGet(HeaderNum, EqBlockSize) '4 byte
        FileGet(HeaderNum, Extra) '1 byte
        ILTable.IDTable(i).EqFile = Space(Extra)
        FileGet(HeaderNum, ILTable.IDTable(i).EqFile)
        'Have to determine if equivalent file exists for timing purposes

        ReDim EQDataOut.Parts(100)
        ' The arrays start with 101 slots and double when full.
        ReDim EQDataOut.PartsConst(100)
        ReDim EQDataOut.Node(100, 1)

        ' The circuit's first node pair goes in Node(0, ...). Parts(0) and PartsConst(0) stay
        ' empty, so parts begin at index 1.
        FileGet(HeaderNum, NodeTemp)
        EQDataOut.Node(0, 0) = NodeTemp
        FileGet(HeaderNum, NodeTemp)
        EQDataOut.Node(0, 1) = NodeTemp

        i1 = 1
        ' The loop stops at the end of the circuit block, whose size counts from its own Integer,
        ' or at end of file. Each part is a length-prefixed name, two node Shorts and a Double
        ' value.
        While Seek(HeaderNum) < ILTable.ItemAddr(i) + DescSize + SpControlNumberSize + EqControlNumberSize + SpBlockSize + EqBlockSize + CRYearSize * 2 + 8 AndAlso Not EOF(HeaderNum)
            'End of the file
            If i1 > UBound(EQDataOut.Parts) Then
                ' At i1 = 101 the arrays grow to 203 slots. Node is rebuilt instead of using ReDim
                ' Preserve, because Preserve can only change the last dimension. Array.Copy copies
                ' in row-major order, and each row keeps its two columns, so old rows land at the
                ' same indexes.
                ReDim Preserve EQDataOut.Parts(i1 * 2)
                ReDim Preserve EQDataOut.PartsConst(i1 * 2)
                Dim NodeOld As Array = EQDataOut.Node
                ReDim EQDataOut.Node(i1 * 2, 1)
                Array.Copy(NodeOld, EQDataOut.Node, NodeOld.Length)
            End If
            FileGet(HeaderNum, Extra)
            EQDataOut.Parts(i1) = Space(Extra)
            FileGet(HeaderNum, EQDataOut.Parts(i1))
            FileGet(HeaderNum, NodeTemp)
            EQDataOut.Node(i1, 0) = NodeTemp
            FileGet(HeaderNum, NodeTemp)
            EQDataOut.Node(i1, 1) = NodeTemp
            FileGet(HeaderNum, ValueTemp)
            ' The first letter of the part name picks the scaling, compared without regard to
            ' case: C is scaled as capacitance, L as inductance, and anything else as resistance.
            Select Case UCase(Strings.Left(EQDataOut.Parts(i1), 1))
                Case "C"
                    EQDataOut.PartsConst(i1) = ScaledCValue(ValueTemp)
                Case "L"
                    EQDataOut.PartsConst(i1) = ScaledLValue(ValueTemp)
                Case Else
                    EQDataOut.PartsConst(i1) = ScaledRValue(ValueTemp)
            End Select
            i1 = i1 + 1
        End While
        ' Trims Parts and PartsConst to the parts actually read. Node keeps its spare rows, so its
        ' length is not the part count.
        ReDim Preserve EQDataOut.Parts(i1 - 1)
        ReDim Preserve EQDataOut.PartsConst(i1 - 1)

        FileClose(HeaderNum)

        Return EQDataOut
    End Function

    ''' <summary>
    ''' Runs the checks and readers in file order and returns the first non-zero status. Outputs
    ''' filled before a failure stay filled. A missing file returns No_DBFile before anything is
    ''' opened.
    ''' </summary>
    Public Shared Function ReadDBFile(ByVal Filename As String, ByRef HInfo As DBModule.HeaderInfo, ByRef PDTable As DBModule.ProdDefTable, ByRef ClsTable As DBModule.ProdDefTable, ByRef ILTable As DBModule.ItemListTable) As Byte
        Dim Status As Byte
        If File.Exists(Filename) = False Then
            Return No_DBFile
        End If

        Status = ExamDBFileSize(Filename)
        If Status <> No_Error Then
            Return Status
        End If

        Status = ReadHeaderInfo(HInfo, Filename)
        If Status <> No_Error Then
            Return Status
        End If

        Status = ReadProdDefTable(PDTable, Filename)
        If Status <> No_Error Then
            Return Status
        End If

        Status = ReadClsTable(ClsTable, Filename)
        If Status <> No_Error Then
            Return Status
        End If

        Status = ReadItemListTable(ILTable, Filename)
        Return Status

    End Function

    ''' <summary>
    ''' Checks that the file reaches the last item's description record. It walks the block lengths
    ''' to the item index, reads the index's last 4 bytes, which hold the final entry's ItemAddr,
    ''' and reads one byte at that address. Only a runtime error gives a non-zero result, and the
    ''' byte read is discarded.
    ''' </summary>
    Public Shared Function ExamDBFileSize(ByVal Filename As String) As Byte
        On Error GoTo HandleError
        Dim HeaderNum As Integer
        Dim HeaderOffset, ClsOffset, IndexOffset As Short
        Dim ItemOffset As Integer
        Dim lowerValue As Byte
        Dim LastRecord As Integer
        HeaderNum = FreeFile()
        FileOpen(HeaderNum, Filename, OpenMode.Binary)
        'find the file content offset
        FileGet(HeaderNum, HeaderOffset)
        Seek(HeaderNum, HeaderOffset + 1)
        FileGet(HeaderNum, ClsOffset)
        Seek(HeaderNum, HeaderOffset + ClsOffset + 1)
        FileGet(HeaderNum, IndexOffset)
        'find the last byte
        Seek(HeaderNum, HeaderOffset + ClsOffset + IndexOffset + 1)
        FileGet(HeaderNum, ItemOffset)

        ' This position is the first of the index's last 4 bytes. With lengths of 25, 40, 30 and
        ' 200, the index spans positions 96 through 295, and the Integer is read from 292.
        Seek(HeaderNum, HeaderOffset + ClsOffset + IndexOffset + ItemOffset - 3)
        FileGet(HeaderNum, LastRecord)
        'check is file size last record
        Seek(HeaderNum, LastRecord)
        FileGet(HeaderNum, lowerValue)
        FileClose(HeaderNum)
        On Error GoTo 0
        Return No_Error
HandleError:
        FileClose(HeaderNum)
        If Err.Number = &H5 Then
            On Error GoTo 0
            Return File_Size_Short
        Else
            On Error GoTo 0
            Return Exception_Error
        End If
    End Function

#Region "simulation frequency"
    ''' <summary>
    ''' Turns a stored case-size code into "L x W" text. A 5-digit code puts the length in tenths in
    ''' the hundreds and the width in tenths in the rest, so 01608 gives 1.6 x 0.8. 02013 is
    ''' special-cased to 2.0 x 1.25, and codes from 10100 up are one thousandths value used for both
    ''' sides. A 10-digit code is two 5-digit thousandths values, so 0160000800 also gives 1.6 x
    ''' 0.8. Other lengths return Nothing, and values above 32767 overflow the Short.
    ''' </summary>
    Public Shared Function CaseSizeToSize(ByVal CaseSize As String) As String
        Dim SizeLong, SizeWide As Short
        Select Case Len(CaseSize)
            Case Is = 5
                SizeLong = Val(CaseSize)
                If SizeLong >= 10100 Then
                    CaseSizeToSize = Format(SizeLong / 1000, "0.0") & " x " & Format(SizeLong / 1000, "0.0")
                ElseIf SizeLong = 2013 Then
                    CaseSizeToSize = "2.0 x 1.25"
                Else
                    CaseSizeToSize = Format(Int(SizeLong / 100) / 10, "0.0") & " x " & Format((SizeLong Mod (Int(SizeLong / 100) * 100)) / 10, "0.0")
                End If
            Case Is = 10
                SizeLong = Val(Strings.Left(CaseSize, 5))
                SizeWide = Val(Strings.Right(CaseSize, 5))
                CaseSizeToSize = Format(SizeLong / 1000, "0.0##") & " x " & Format(SizeWide / 1000, "0.0##")
        End Select
    End Function

    ''' <summary>
    ''' Inverse of CaseSizeToSize. The newer form splits on "x" and writes each side in thousandths,
    ''' so "1.6 x 0.8" gives 0160000800. The older form takes the width from the last four
    ''' characters, puts the larger value first and packs length tenths times 100 plus width tenths.
    ''' The +0.51 rounds 12.5 up to 13, so "2.0 x 1.25" gives 2000 + 13 = 02013 and "1.6 x 0.8"
    ''' gives 01608. Values above 10 are scaled by 1000 as a single number.
    ''' </summary>
    Public Shared Function SizeToCaseSize(ByVal Size As String, ByVal bOldVersion As Boolean) As String
        Dim CaseSplit As Object
        Select Case bOldVersion
            Case False
                CaseSplit = Split(Size, "x")
                SizeToCaseSize = Format(Val(CaseSplit(0)) * 1000, "00000") & Format(Val(CaseSplit(1)) * 1000, "00000")
            Case True
                If Val(Size) > 10 Then
                    SizeToCaseSize = Format(Val(Size) * 1000, "00000")
                ElseIf Val(Size) >= Val(Strings.Right(Size, 4)) Then
                    SizeToCaseSize = Format(Int(Val(Size) * 10 + 0.01) * 100 + Int(Val(Strings.Right(Size, 4)) * 10 + 0.51), "00000")
                Else
                    SizeToCaseSize = Format(Int(Val(Strings.Right(Size, 4)) * 10 + 0.01) * 100 + Int(Val(Size) * 10 + 0.51), "00000")
                End If
        End Select

    End Function
#End Region

#Region "Print functions"
    ''' <summary>
    ''' Formats a stored characteristic for display according to the mode text. A mode containing
    ''' Beads prints ohms. Otherwise the value's size picks u, n or p units, and Capacitor in the
    ''' mode picks F over H. The thresholds sit just under 1e-5, 1e-8 and 1e-11, so a value of
    ''' exactly 1e-5 lands in the upper band, and anything below the last threshold prints pF
    ''' whatever the mode. For example, 4.7e-6 with a Capacitor mode gives 4.7 uF.
    ''' </summary>
    Public Shared Function ChrToStrChr(ByVal Chr As Single, ByVal mode As String) As String
        If InStr(mode, "Beads", CompareMethod.Binary) > 0 Then
            ChrToStrChr = Format(Chr, "####") & " Ohm"
        ElseIf Chr >= 0.00000999999 Then
            If InStr(mode, "Capacitor", CompareMethod.Binary) > 0 Then
                ChrToStrChr = Format(Chr * 1000000.0, "###") & " uF"
            Else
                ChrToStrChr = Format(Chr * 1000000.0, "###") & " uH"
            End If
        ElseIf Chr >= 0.00000000999999 Then
            If InStr(mode, "Capacitor", CompareMethod.Binary) > 0 Then
                ChrToStrChr = Format(Chr * 1000000.0, "0.0##") & " uF"
            Else
                ChrToStrChr = Format(Chr * 1000000.0, "0.0##") & " uH"
            End If
        ElseIf Chr >= 0.00000000000999999 Then
            If InStr(mode, "Capacitor", CompareMethod.Binary) > 0 Then
                ChrToStrChr = Format(Chr * 1000000000000.0, "####") & " pF"
            Else
                ChrToStrChr = Format(Chr * 1000000000.0, "0.0") & " nH"
            End If
        Else
            ChrToStrChr = Format(Chr * 1000000000000.0, "0.0") & " pF"
        End If
    End Function

    ''' <summary>
    ''' Parses text such as ChrToStrChr's output back to a value. The first of p, n and u found,
    ''' checked in that order, sets the scale, and Val reads the leading number. "4.7 uF" gives
    ''' 4.7e-6, and text with none of those letters, such as an Ohm value, comes back unscaled.
    ''' </summary>
    Public Shared Function StrChrToChr(ByVal StrChr As String) As Single
        If InStr(StrChr, "p") > 0 Then
            StrChrToChr = Val(StrChr) * 0.000000000001
        ElseIf InStr(StrChr, "n") > 0 Then
            StrChrToChr = Val(StrChr) * 0.000000001
        ElseIf InStr(StrChr, "u") > 0 Then
            StrChrToChr = Val(StrChr) * 0.000001
        Else
            StrChrToChr = Val(StrChr)
        End If
    End Function

    ''' <summary>
    ''' Gives a SPICE-style value with a unit suffix: femto below 1e-14, pico below 1e-8, and micro
    ''' otherwise. There is no nano band, so 4.7e-9 gives 4700p.
    ''' </summary>
    Private Shared Function ScaledCValue(ByVal Cap As Double) As String
        If Cap < 10 ^ -14 Then
            ScaledCValue = Get5DigitVal(Cap * 10 ^ 15) & "f"
        ElseIf Cap < 10 ^ -8 Then
            ScaledCValue = Get5DigitVal(Cap * 10 ^ 12) & "p"
        Else
            ScaledCValue = Get5DigitVal(Cap * 10 ^ 6) & "u"
        End If
    End Function

    ''' <summary>
    ''' The suffixes follow SPICE, where Meg means mega because M means milli. Values below 0.1 are
    ''' given in milli, so 0.05 gives 50m, and values from 0.1 up to 1000 carry no suffix.
    ''' </summary>
    Private Shared Function ScaledRValue(ByVal Res As Double) As String
        If Res < 0.1 Then
            ScaledRValue = Get5DigitVal(Res * 1000) & "m"
        ElseIf Res >= 10 ^ 9 Then
            ScaledRValue = Get5DigitVal(Res * 10 ^ -9) & "G"
        ElseIf Res >= 10 ^ 6 Then
            ScaledRValue = Get5DigitVal(Res * 10 ^ -6) & "Meg"
        ElseIf Res >= 1000 Then
            ScaledRValue = Get5DigitVal(Res * 10 ^ -3) & "k"
        Else
            ScaledRValue = Get5DigitVal(Res)
        End If
    End Function

    ''' <summary>
    ''' Inductance bands are femto below 1e-14, pico below 1e-11, nano below 1e-8, and micro
    ''' otherwise; 2.2e-9 gives 2.2n.
    ''' </summary>
    Private Shared Function ScaledLValue(ByVal Ind As Double) As String
        If Ind < 10 ^ -14 Then
            ScaledLValue = Get5DigitVal(Ind * 10 ^ 15) & "f"
        ElseIf Ind < 10 ^ -11 Then
            ScaledLValue = Get5DigitVal(Ind * 10 ^ 12) & "p"
        ElseIf Ind < 10 ^ -8 Then
            ScaledLValue = Get5DigitVal(Ind * 10 ^ 9) & "n"
        Else
            ScaledLValue = Get5DigitVal(Ind * 10 ^ 6) & "u"
        End If
    End Function

    ''' <summary>
    ''' Rounds to five significant digits. Exp is the floor of the base-10 logarithm, and the value
    ''' is scaled to one leading digit, rounded to four decimals and scaled back. For 4700.123, Exp
    ''' is 3 and 4.700123 rounds to 4.7001, giving 4700.1. Zero is returned directly because its
    ''' logarithm is negative infinity. Math.Round rounds halves to even.
    ''' </summary>
    Private Shared Function Get5DigitVal(ByVal Tx As Double) As Double
        If Tx = 0 Then
            Get5DigitVal = 0
        Else
            Dim Exp As Integer
            Exp = Int(Math.Log(Math.Abs(Tx)) / Math.Log(10))
            Get5DigitVal = Math.Round(Tx * 10 ^ (-Exp), 4) * 10 ^ Exp
        End If
    End Function
#End Region

End Class
