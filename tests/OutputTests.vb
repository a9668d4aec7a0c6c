''' <summary>
''' The output jobs. Where a sub writes through a SaveFileDialog, the test runs the same library
''' calls on the same data that the sub hands them.
''' </summary>
Public Class OutputTests

    ''' <summary>
    ''' Row of an item in ILTable by name, or -1 if no row has it.
    ''' </summary>
    Private Shared Function RowOf(ByVal Itemname As String) As Integer
        Return Array.IndexOf(ILTable.Itemname, Itemname)
    End Function

    <Fact>
    Public Sub ExpandShowsTheGraphWindow()
        Dim F = StartProgram()
        ' Exactly one window comes up on the click, and gExpanded 4 marks the attenuation graph.
        Assert.Equal("BELNERIA GALMERIX Filter Simulator|Close|Save|", Assert.Single(Answering(Sub() F.AttGExpand.PerformClick())))
        Assert.Equal(4, gExpanded)
    End Sub

    <Fact>
    Public Sub DescriptionShowsTheShownParts()
        Dim F = StartProgram()
        Dim Text As String = Assert.Single(Answering(Sub() F.DescButton.PerformClick()))
        ' The description lists the parts now shown at positions 1 and 3.
        Assert.Contains("Itemname : " & F.Item1Name.Text, Text)
        Assert.Contains("Itemname : " & F.Item3Name.Text, Text)
        ' " , " and "&&" start new lines.
        Assert.DoesNotContain("&&", Text)
        ' Line ends are made uniform first; a separator becomes a line break followed by four
        ' spaces of indent.
        Assert.Contains(vbCrLf & Space(4) & "Rated Voltage", Text.Replace(vbLf, vbCrLf).Replace(vbCr & vbCrLf, vbCrLf))
    End Sub

    <Fact>
    Public Sub EachGraphDrawsIntoABitmap()
        Dim F = StartProgram()
        ' Each graph is drawn with its own settings into a bitmap of its box's size, and the
        ' middle row must hold over 20 non-white pixels.
        For Each Pair In {Tuple.Create(F.Item1G, Imp1Gp), Tuple.Create(F.Item3G, Imp3Gp), Tuple.Create(F.AttG, AttGp)}
            Dim Bmp As New Bitmap(Pair.Item1.Width, Pair.Item1.Height)
            Dim g As Graphics = Graphics.FromImage(Bmp)
            g.Clear(Color.White)
            GDraw_e.DrawGraphBox(g, Pair.Item1, Pair.Item2)
            Assert.True(Enumerable.Range(0, Bmp.Width).Count(Function(x) Bmp.GetPixel(x, Bmp.Height \ 2).ToArgb() <> Color.White.ToArgb()) > 20)
        Next
        ' A bar above the y range ends at the frame's top, clear of the title.
        Dim Bar As New GDraw_e.GraphParameters With {.spLeft = 45, .spTop = 40, .spBottom = 50, .gTitle = "", .xTitle = "", .yTitle = "", .xMin = 0, .xMax = 10, .xDiv = 5, .yMin = 0, .yMax = 10, .yDiv = 5}
        ' One point at x 5 and y 20, above yMax 10.
        Bar.Dat = {New GDraw_e.GraphParameters.DispData With {.x = {5.0}, .y = {20.0}, .gColor = Pens.Blue}}
        Dim BarBmp As New Bitmap(F.AttG.Width, F.AttG.Height)
        GDraw_e.DrawGraphBox(Graphics.FromImage(BarBmp), F.AttG, Bar)
        ' x 5 is the middle of 0 to 10, so the bar stands halfway across the plot, which starts at
        ' 45 and is Width - 65 wide.
        Dim BarX As Integer = 45 + (F.AttG.Width - 65) \ 2
        ' Blue just below spTop 40, and none in rows 0 to 39 above it.
        Assert.Equal(Color.Blue.ToArgb(), BarBmp.GetPixel(BarX, 41).ToArgb())
        Assert.DoesNotContain(Color.Blue.ToArgb(), Enumerable.Range(0, 40).Select(Function(y) BarBmp.GetPixel(BarX, y).ToArgb()))
    End Sub

    <Fact>
    Public Sub SparameterFileReadsBack()
        Dim F = StartProgram()
        Dim i As Integer = RowOf(F.Item1Name.Text)
        ' As DoSparaSave sets it up.
        Dim Spara As Touchstone_File_Library.TSData = DBModule.GetSparaData(ILTable, i, ThisProg_e.DBFile)
        Spara.FreqType = "MHZ"
        Spara.ParamType = "S"
        Spara.DataFormat = "RI"
        Spara.RefRes = 50.0
        Spara.NumPorts = 2
        Dim Out As String = Path.Combine(Path.GetTempPath(), ILTable.IDTable(i).SpFile)
        ' Written under the item's file name in the temp folder, then read back.
        Touchstone_File_Library.TS_WriteData(Spara, Out, "! " & ILTable.IDTable(i).SpFile & vbCrLf, "! Freq[MHz]", True, True)
        Dim Back As Touchstone_File_Library.TSData = Touchstone_File_Library.TS_ReadData(Out)
        Assert.Equal(Touchstone_File_Library.TS_No_Error, Back.Err)
        ' DataArray holds numbers only after TS_ExtractDataArray.
        Touchstone_File_Library.TS_ExtractDataArray(Back)
        Assert.Equal(Spara.NumPoints, Back.NumPoints)
        ' Every point's frequency and all four S entries must read back within 1e-9.
        For n As Integer = 0 To Spara.NumPoints - 1
            Assert.Equal(Spara.FreqArray(n), Back.FreqArray(n), 0.000001)
            For Each Port As Integer() In {New Integer() {1, 1}, New Integer() {2, 1}, New Integer() {1, 2}, New Integer() {2, 2}}
                Assert.Equal(Math_Function_Library.Complex.ImReal(Spara.DataArray(n, Port(0), Port(1))), Math_Function_Library.Complex.ImReal(Back.DataArray(n, Port(0), Port(1))), 0.000000001)
                Assert.Equal(Math_Function_Library.Complex.Imaginary(Spara.DataArray(n, Port(0), Port(1))), Math_Function_Library.Complex.Imaginary(Back.DataArray(n, Port(0), Port(1))), 0.000000001)
            Next
        Next
        ' L type saves its inductor, then its capacitor.
        F.LButton.Checked = True
        Dim Shown = Answering(Sub() F.SparaButton.PerformClick())
        ' The first field of each shown text is the dialog title: two dialogs, in this order.
        Assert.Equal({"Save Inductor/FerriteBeads Sparameter Data", "Save Capacitor Sparameter Data"}, Shown.Select(Function(s) s.Split("|"c)(0)))
    End Sub

    <Fact>
    Public Sub SpiceFileReadsBackAsTheSamePart()
        Dim F = StartProgram()
        ' The first item that has an equivalent circuit.
        Dim i As Integer = Array.FindIndex(ILTable.IDTable, Function(d) d.EqFlag)
        ' As DoSpiceSave writes it.
        Dim Spice As Spice_File_Library.EQData = DBModule.GetSpiceData(ILTable, i, ThisProg_e.DBFile)
        Dim Cmt As String = "* " & ILTable.IDTable(i).EqFile & vbCrLf & ".SubCkt " & ILTable.IDTable(i).EqFile & " " & Spice.Node(0, 0) & " " & Spice.Node(0, 1) & vbCrLf & "****************************" & vbCrLf
        ' Parts start at 1, as Parts(0) is empty.
        For j As Integer = 1 To UBound(Spice.Parts)
            Cmt += Spice.Parts(j) & " " & Spice.Node(j, 0) & " " & Spice.Node(j, 1) & " " & Spice.PartsConst(j) & vbCrLf
        Next
        Cmt += "****************************" & vbCrLf & ".ends " & ILTable.IDTable(i).EqFile & vbCrLf
        Dim Out As String = Path.Combine(Path.GetTempPath(), ILTable.IDTable(i).EqFile & ".cir")
        File.WriteAllText(Out, Cmt)
        ' ReadSubCkt finds the ".ends" line whatever its case.
        Dim Back As Spice_File_Library.EQData = Spice_File_Library.ReadSubCkt(Out)
        Assert.Equal(0, CInt(Back.Err))
        Assert.Equal(UBound(Spice.Parts), CInt(Back.NumParts))
        Assert.Equal(Spice.Parts(1), Back.Parts(1))
        ' The subcircuit is the same part as the S-parameters (frequency in Hz there, MHz here).
        Dim Spara As Touchstone_File_Library.TSData = DBModule.GetSparaData(ILTable, i, ThisProg_e.DBFile)
        For Each n As Integer In {10, 40, 70}
            ' Z comes from S11 of a series element at 50 Ohm and is compared with the circuit at
            ' the same frequency.
            Dim Z As Math_Function_Library.Complex = ElectricCalc_Library.CalcZ_2P_Series(Spara.DataArray(n, 1, 1), 50.0)
            Dim Zc As Math_Function_Library.Complex = Spice_File_Library.ZCalcSubckt(Back, Spara.FreqArray(n) * 1000000.0)
            ' Both must agree within 0.01 % of |Z|.
            Assert.Equal(Math_Function_Library.Complex.ImAbs(Z), Math_Function_Library.Complex.ImAbs(Zc), Math_Function_Library.Complex.ImAbs(Z) * 0.0001)
            Assert.Equal(Math_Function_Library.Complex.ImReal(Z), Math_Function_Library.Complex.ImReal(Zc), Math_Function_Library.Complex.ImAbs(Z) * 0.0001)
        Next
        ' The shipped database holds a capacitor without an equivalent circuit.
        Assert.Contains(ILTable.IDTable.Where(Function(d, n) ILTable.ProdCode(n) = 1), Function(d) Not d.EqFlag)
        ' L type saves its inductor, then its capacitor.
        F.LButton.Checked = True
        Dim Shown = Answering(Sub() F.SpiceButton.PerformClick())
        ' The same order as the S-parameter save.
        Assert.Equal({"Save Inductor/FerriteBeads Spice Model Data", "Save Capacitor Spice Model Data"}, Shown.Select(Function(s) s.Split("|"c)(0)))
    End Sub

End Class
