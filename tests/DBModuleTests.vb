''' <summary>
''' Checks DBModule against the shipped database and against small databases that MakeDB writes to
''' the temp folder. Single bytes of a good file are changed so that each status code comes back.
''' Older layouts are read back together with their S-parameter and SPICE data, and sizes and
''' characteristic strings are converted both ways. Every read fills the fields H, P, C and IL
''' through the call, so each test reads before it inspects them.
''' </summary>
Public Class DBModuleTests

    Private H As DBModule.HeaderInfo
    Private P, C As DBModule.ProdDefTable
    Private IL As DBModule.ItemListTable

    ''' <summary>Writes a database with MakeDB in the given layout; returns its path.</summary>
    Private Shared Function WriteDB(ByVal Name As String, ByVal sDBVersion As String, ByVal ParamArray Parts() As MakeDB.MakeDB.Part) As String
        Dim F As String = Path.Combine(Path.GetTempPath(), Name)
        MakeDB.MakeDB.WriteDB(F, sDBVersion, {"Capacitor", "Inductor", "FerriteBeads"}, {"Cap A", "Cap B", "Ind A", "Bead A"}, {2, 1, 1, 1}, Parts)
        Return F
    End Function

    ''' <summary>
    ''' Capacitor CAP1 with C 1.5 pF, ESR 0.05 and ESL 4.7 nH, and inductor IND1 with L 10 nH, Rdc
    ''' 0.2 and EPC 0.1 pF; the SPICE and fit checks bear out this order of values.
    ''' </summary>
    Private Shared Function TwoParts() As MakeDB.MakeDB.Part()
        Return {MakeDB.MakeDB.Cap("CAP1", 1, 1000, 500, 0.0000000000015, 0.05, 0.0000000047, True), _
                MakeDB.MakeDB.Ind("IND1", 3, 2000, 1250, 0.00000001, 0.2, 0.0000000000001, False)}
    End Function

    <Fact>
    Public Sub ReadsTheShippedDatabase()
        Assert.Equal(DBModule.No_Error, DBModule.ReadDBFile(ThisProg_e.DBFile, H, P, C, IL))
        Assert.Equal("1.02", H.sDBVersion)
        Assert.Equal({"Capacitor", "Inductor", "FerriteBeads"}, P.ProdName)
        Assert.True(C.ProdName.Length >= 6)
        ' ProdCode counts from 1, so it indexes ProdName one lower.
        Assert.Equal(CByte(1), IL.ProdCode(0))
        Assert.Equal("Capacitor", P.ProdName(IL.ProdCode(0) - 1))
        Assert.Equal(CShort(1000), IL.SizeL(0))
        Assert.Equal(CShort(500), IL.SizeW(0))
        ' Characteristics are Single: 1 nF for this first capacitor.
        Assert.Equal(0.000000001F, IL.Chr(0))
        Assert.Equal("BGC15X7R102", IL.Itemname(0))
        ' Descriptions keep their " , " and "&&" separators, which the description window turns
        ' into line breaks.
        Assert.Contains(" , ", IL.IDTable(0).Description)
        Assert.Contains("&&", IL.IDTable(0).Description)
        Assert.Equal(CShort(2026), IL.IDTable(0).SpCRYear)
        Assert.All(IL.Itemname, Sub(n) Assert.DoesNotContain(",", n))
    End Sub

    <Fact>
    Public Sub ReportsEachFaultOfTheFile()
        Assert.Equal(DBModule.No_DBFile, DBModule.ReadDBFile(Path.Combine(Path.GetTempPath(), "NoSuch.dsm"), H, P, C, IL))
        Dim Good As Byte() = File.ReadAllBytes(WriteDB("Faults.dsm", "1.02", TwoParts()))
        ' The file opens with the header size as an Int16; the product table starts there with its
        ' own Int16 size, and the class table follows likewise, so every offset below is worked
        ' out from this good file.
        Dim HeaderSize As Integer = BitConverter.ToInt16(Good, 0)
        Dim ProdSize As Integer = BitConverter.ToInt16(Good, HeaderSize)
        ' (byte to change, change, status): the DB version's length, the first product's and
        ' class's name length, and the item list's size one byte short.
        For Each Fault As Integer() In {New Integer() {HeaderSize - 5, -1, DBModule.Header_Size_Error}, _
                                        New Integer() {HeaderSize + 2, 1, DBModule.ProdDef_Size_Error}, _
                                        New Integer() {HeaderSize + ProdSize + 2, 1, DBModule.Cls_Size_Error}, _
                                        New Integer() {HeaderSize + ProdSize + BitConverter.ToInt16(Good, HeaderSize + ProdSize), -1, DBModule.File_Size_Short}}
            ' A fresh copy each pass, so each fault is tried alone on an otherwise good file.
            Dim Bad As Byte() = Good.Clone()
            Bad(Fault(0)) += Fault(1)
            File.WriteAllBytes(Path.Combine(Path.GetTempPath(), "Bad.dsm"), Bad)
            ' Each changed file must give exactly its own status.
            Assert.Equal(CByte(Fault(2)), DBModule.ReadDBFile(Path.Combine(Path.GetTempPath(), "Bad.dsm"), H, P, C, IL))
        Next
        ' ReadDBFile stops a short list at the size check; the list itself then reads past its end.
        Assert.Equal(DBModule.ItemList_Size_Error, DBModule.ReadItemListTable(IL, Path.Combine(Path.GetTempPath(), "Bad.dsm")))
    End Sub

    <Fact>
    Public Sub ReadsTheOlderLayouts()
        ' The empty version and "1.01" are the older layouts.
        For Each Version As String In {"", "1.01"}
            Dim F As String = WriteDB("Old.dsm", Version, MakeDB.MakeDB.Cap("OLDCAP", 1, 1608, 0, 0.00000001, 0.05, 0.0000000005, False), _
                                      MakeDB.MakeDB.Bead("OLDBEAD", 4, 2012, 0, 0.1, 300, 0.0000005, 0.0000000000005, True))
            Assert.Equal(DBModule.No_Error, DBModule.ReadDBFile(F, H, P, C, IL))
            ' These layouts carry no length and width, only one case size number per item: 1608
            ' and 2012 here.
            Assert.Null(IL.SizeL)
            Assert.Equal({CShort(1608), CShort(2012)}, IL.CaseSize)
            Assert.Equal({"OLDCAP", "OLDBEAD"}, IL.Itemname)
            ' The empty-version layout reads EqCRYear as 0.
            Assert.Equal(CShort(IIf(Version = "", 0, 2026)), IL.IDTable(1).EqCRYear)
            For i As Integer = 0 To 1
                Dim S As Touchstone_File_Library.TSData = DBModule.GetSparaData(IL, i, F)
                ' The capacitor sweep has 81 points from 1 MHz, the bead 82 from 0 MHz, and both
                ' end at 10000 MHz.
                Assert.Equal(IIf(i = 0, 81, 82), CInt(S.NumPoints))
                Assert.Equal(IIf(i = 0, 1.0, 0.0), S.FreqArray(0))
                Assert.Equal(10000.0, S.FreqArray(S.NumPoints - 1), 6)
                ' For a series element between 50 Ohm ports, S11 = Z/(Z+100) and S21 = 100/(Z+100)
                ' = 1 - S11, and S22 equals S11.
                Assert.Equal(Math_Function_Library.Complex.ImReal(1 - S.DataArray(40, 1, 1)), Math_Function_Library.Complex.ImReal(S.DataArray(40, 2, 1)), 12)
                Assert.Equal(Math_Function_Library.Complex.Imaginary(S.DataArray(40, 1, 1)), Math_Function_Library.Complex.Imaginary(S.DataArray(40, 2, 2)), 12)
            Next
            Assert.Equal("OLDBEAD.s2p", IL.IDTable(1).SpFile)
            ' Parts(0) stays empty, and numbering starts at 1.
            Assert.Equal({Nothing, "R1", "R2", "L1", "C1"}, DBModule.GetSpiceData(IL, 1, F).Parts)
        Next
    End Sub

    <Fact>
    Public Sub GetSparaDataGivesTheSeriesElement()
        Dim F As String = WriteDB("New.dsm", "1.02", TwoParts())
        Assert.Equal(DBModule.No_Error, DBModule.ReadDBFile(F, H, P, C, IL))
        Dim S As Touchstone_File_Library.TSData = DBModule.GetSparaData(IL, 1, F)
        ' The inductor's sweep starts at DC.
        Assert.Equal(0.0, S.FreqArray(0))
        ' At DC the inductor is its Rdc: S11 = 0.2 / 100.2.
        Assert.Equal(0.2 / 100.2, Math_Function_Library.Complex.ImReal(S.DataArray(0, 1, 1)), 12)
        ' At point 30 the series relations hold: S21 = S12 = 1 - S11 and S22 = S11.
        Dim S11 = S.DataArray(30, 1, 1)
        Assert.Equal(Math_Function_Library.Complex.ImReal(1 - S11), Math_Function_Library.Complex.ImReal(S.DataArray(30, 2, 1)), 12)
        Assert.Equal(Math_Function_Library.Complex.Imaginary(1 - S11), Math_Function_Library.Complex.Imaginary(S.DataArray(30, 1, 2)), 12)
        Assert.Equal(Math_Function_Library.Complex.Imaginary(S11), Math_Function_Library.Complex.Imaginary(S.DataArray(30, 2, 2)), 12)
        ' The S-parameter file name is the item name with .s2p.
        Assert.Equal("IND1.s2p", IL.IDTable(1).SpFile)
    End Sub

    <Fact>
    Public Sub GetSpiceDataScalesTheValues()
        Dim F As String = WriteDB("New.dsm", "1.02", TwoParts())
        Assert.Equal(DBModule.No_Error, DBModule.ReadDBFile(F, H, P, C, IL))
        Dim E As Spice_File_Library.EQData = DBModule.GetSpiceData(IL, 0, F)
        Assert.Equal("CAP1", IL.IDTable(0).EqFile)
        ' Values are written with SI prefixes: 0.05 as 50m, 4.7e-9 as 4.7n, 1.5e-12 as 1.5p.
        Assert.Equal({Nothing, "R1", "L1", "C1"}, E.Parts)
        Assert.Equal({Nothing, "50m", "4.7n", "1.5p"}, E.PartsConst)
        ' Node(0, *) are the terminals 1 and 2; R1 runs from 1 to 3, L1 from 3 to 4 and C1 from 4
        ' to 2, one series chain.
        Assert.Equal({"1", "2", "1", "3", "3", "4", "4", "2"}, {E.Node(0, 0), E.Node(0, 1), E.Node(1, 0), E.Node(1, 1), E.Node(2, 0), E.Node(2, 1), E.Node(3, 0), E.Node(3, 1)})
    End Sub

    <Fact>
    Public Sub SizesAndCharacteristicsGoBothWays()
        ' Five digits each for length and width, in thousandths: 02000 is 2.0 and 01250 is 1.25.
        Assert.Equal("2.0 x 1.25", DBModule.CaseSizeToSize("0200001250"))
        Assert.Equal("0200001250", DBModule.SizeToCaseSize("2.0 x 1.25", False))
        ' True selects the older single five-digit code: 01608 for 1.6 x 0.8 and 02013 for 2.0 x
        ' 1.25.
        Assert.Equal("1.6 x 0.8", DBModule.CaseSizeToSize("01608"))
        Assert.Equal("01608", DBModule.SizeToCaseSize("1.6 x 0.8", True))
        Assert.Equal("2.0 x 1.25", DBModule.CaseSizeToSize("02013"))
        Assert.Equal("02013", DBModule.SizeToCaseSize("2.0 x 1.25", True))
        ' Capacitors show 1 nF as 1000 pF and 47 nF as 0.047 uF; inductors use nH and beads Ohm.
        Assert.Equal("1000 pF", DBModule.ChrToStrChr(0.000000001F, "Capacitor"))
        Assert.Equal(0.000000001F, DBModule.StrChrToChr("1000 pF"), 15)
        Assert.Equal("0.047 uF", DBModule.ChrToStrChr(0.000000047F, "Capacitor"))
        Assert.Equal("2.2 nH", DBModule.ChrToStrChr(0.0000000022F, "Inductor"))
        Assert.Equal(0.0000000022F, DBModule.StrChrToChr("2.2 nH"), 15)
        Assert.Equal("120 Ohm", DBModule.ChrToStrChr(120.0F, "FerriteBeads"))
        Assert.Equal(120.0F, DBModule.StrChrToChr("120 Ohm"))
    End Sub

    <Fact>
    Public Sub CodesAreFoundByName()
        Assert.Equal(DBModule.No_Error, DBModule.ReadDBFile(ThisProg_e.DBFile, H, P, C, IL))
        ' Codes count from 1, and an unknown name gives 0.
        Assert.Equal(CByte(3), DBModule.GetProdCode(P, "FerriteBeads"))
        Assert.Equal(CByte(0), DBModule.GetProdCode(P, "Resistor"))
        Assert.Equal(CByte(2), DBModule.GetClsCode(C, C.ProdName(1)))
        Assert.Equal(CByte(0), DBModule.GetClsCode(C, "None"))
    End Sub

    <Fact>
    Public Sub CalcHeaderSizeFillsTheCallersHeader()
        H.sDate = "2026/12/15" : H.sVersion = "1.0.0" : H.sPerson = "me"
        DBModule.CalcHeaderSize(H)
        ' Each size field is its string's length, and Size 22 counts more than these three.
        Assert.Equal({22, 10, 5, 2}, {CInt(H.Size), H.SizeOfsDate, H.SizeOfsVersion, H.SizeOfsPerson})
    End Sub

End Class
