Imports Cx = SelbeLio.Math_Function_Library.Complex

''' <summary>
''' Cir(RLC) and each later call to Cir overwrite the same temporary Test.cir, so a netlist must be
''' read before the next call; the assembly-wide DisableTestParallelization keeps tests from writing
''' it at the same time.
''' </summary>
Public Class SpiceTests

    Private Shared Function Cir(ByVal ParamArray Lines() As String) As String
        Dim F As String = Path.Combine(Path.GetTempPath(), "Test.cir")
        File.WriteAllText(F, String.Join(vbCrLf, Lines) & vbCrLf)
        Return F
    End Function

    ''' <summary>
    ''' Resistor, inductor and capacitor in series from port node 1 to port node 2 through inner
    ''' nodes 3 and 4; the expected impedance and S-parameter values below are worked from 50 Ohm,
    ''' 10 nH and 1.5 pF.
    ''' </summary>
    Private Shared ReadOnly RLC As String() = {"* series RLC", ".SubCkt RLC 1 2", "R1 1 3 50", "L1 3 4 10n", "C1 4 2 1.5p", ".ends RLC"}

    <Fact>
    Public Sub ReadSubCktAcceptsANetlist()
        ' Parts is read from index 1, and PartsConst keeps the value text with its suffix ("1.5p")
        ' rather than a number; Node2 lists the port nodes 1 and 2 before the inner nodes 3 and 4.
        Dim E As Spice_File_Library.EQData = Spice_File_Library.ReadSubCkt(Cir(RLC))
        Assert.Equal(Spice_File_Library.EQ_No_Error, E.Err)
        Assert.Equal(3, E.NumParts)
        Assert.Equal({"R1", "L1", "C1"}, {E.Parts(1), E.Parts(2), E.Parts(3)})
        Assert.Equal({"1", "2", "3", "4"}, E.Node2)
        Assert.Equal("1.5p", E.PartsConst(3))
    End Sub

    <Fact>
    Public Sub ReadSubCktGivesEachError()
        Assert.Equal(Spice_File_Library.EQ_No_File, Spice_File_Library.ReadSubCkt(Path.Combine(Path.GetTempPath(), "NoSuch.cir")).Err)
        ' Each pair is an expected Err code and a netlist: no .SubCkt line, no .ends line, both
        ' ports on one node, an unknown element letter, a missing value, a repeated part name, no
        ' parts, a K line naming an inductor that is absent, and inner node 3 reached by only one
        ' part.
        For Each Bad As Object() In {New Object() {2, New String() {"R1 1 2 50", ".ends"}}, _
                                     New Object() {3, New String() {".SubCkt X 1 2", "R1 1 2 50"}}, _
                                     New Object() {4, New String() {".SubCkt X 1 1", "R1 1 2 50", ".ends X"}}, _
                                     New Object() {5, New String() {".SubCkt X 1 2", "Q1 1 2 50", ".ends X"}}, _
                                     New Object() {5, New String() {".SubCkt X 1 2", "R1 1 2", ".ends X"}}, _
                                     New Object() {6, New String() {".SubCkt X 1 2", "R1 1 2 50", "R1 1 2 60", ".ends X"}}, _
                                     New Object() {7, New String() {".SubCkt X 1 2", ".ends X"}}, _
                                     New Object() {8, New String() {".SubCkt X 1 2", "L1 1 2 1n", "K1 L1 L9 0.5", ".ends X"}}, _
                                     New Object() {9, New String() {".SubCkt X 1 2", "R1 1 3 50", ".ends X"}}}
            ' Bad holds Objects, so both sides go through CInt to compare as Integers.
            Assert.Equal(CInt(Bad(0)), CInt(Spice_File_Library.ReadSubCkt(Cir(CType(Bad(1), String()))).Err))
        Next
    End Sub

    <Fact>
    Public Sub ZCalcSubcktSolvesTheNetlist()
        Dim Z As Cx = Spice_File_Library.ZCalcSubckt(Spice_File_Library.ReadSubCkt(Cir(".SubCkt R 1 2", "R1 1 2 50", ".ends R")), 1000000.0)
        Assert.Equal(50.0, Cx.ImReal(Z), 0.000000001)
        Assert.Equal(0.0, Cx.Imaginary(Z), 0.000000001)
        ' Port 1 at the second end of a part and port 2 at the first end of one.
        Assert.Equal(50.0, Cx.ImReal(Spice_File_Library.ZCalcSubckt(Spice_File_Library.ReadSubCkt(Cir(".SubCkt R 1 2", "R1 3 1 20", "R2 2 3 30", ".ends R")), 1000000.0)), 0.000000001)
        ' At 1 GHz the reactance is 62.83 - 106.10 = -43.27 Ohm: 2 pi x 1e9 x 10e-9 for the
        ' inductor and 1 / (2 pi x 1e9 x 1.5e-12) for the capacitor.
        Z = Spice_File_Library.ZCalcSubckt(Spice_File_Library.ReadSubCkt(Cir(RLC)), 1000000000.0)
        Assert.Equal(50.0, Cx.ImReal(Z), 0.000001)
        Assert.Equal(2 * Math.PI * 0.00000001 * 1000000000.0 - 1 / (2 * Math.PI * 0.0000000000015 * 1000000000.0), Cx.Imaginary(Z), 0.000001)
    End Sub

    <Fact>
    Public Sub SCalcSubcktGivesTheSeriesElement()
        ' With 50 Ohm ports a 50 Ohm series element gives S11 = 50 / 150 = 1/3 and S21 = 1 - S11 =
        ' 2/3.
        Dim S As ElectricCalc_Library.Spara = Spice_File_Library.SCalcSubckt(Spice_File_Library.ReadSubCkt(Cir(".SubCkt R 1 2", "R1 1 2 50", ".ends R")), 1000000.0)
        Assert.Equal(1 / 3, Cx.ImReal(S.S(1, 1)), 0.000000001)
        Assert.Equal(2 / 3, Cx.ImReal(S.S(2, 1)), 0.000000001)
        Dim Z As Cx = Spice_File_Library.ZCalcSubckt(Spice_File_Library.ReadSubCkt(Cir(RLC)), 1000000000.0)
        S = Spice_File_Library.SCalcSubckt(Spice_File_Library.ReadSubCkt(Cir(RLC)), 1000000000.0)
        ' The expected S11 comes from ZCalcSubckt's own result, so this part checks that
        ' SCalcSubckt agrees with ZCalcSubckt rather than checking either value on its own.
        Dim S11 As Cx = Z / (Z + 100)
        Assert.Equal(Cx.ImReal(S11), Cx.ImReal(S.S(1, 1)), 0.000000001)
        Assert.Equal(Cx.Imaginary(S11), Cx.Imaginary(S.S(1, 1)), 0.000000001)
        ' S12 and S21 are both expected to equal 1 - S11, as for any series element between equal
        ' ports.
        Assert.Equal(Cx.ImReal(1 - S11), Cx.ImReal(S.S(1, 2)), 0.000000001)
        Assert.Equal(Cx.Imaginary(1 - S11), Cx.Imaginary(S.S(2, 1)), 0.000000001)
    End Sub

    <Fact>
    Public Sub CoupledInductorsAddTheirMutualInductance()
        ' 10 nH + 10 nH + 2 x 0.5 x 10 nH in series aiding with 50 Ohm between them: 50 Ohm
        ' and 30 nH, j188.5 Ohm at 1 GHz.
        Dim E As Spice_File_Library.EQData = Spice_File_Library.ReadSubCkt(Cir(".SubCkt LL 1 2", "R1 3 4 50", "L1 1 3 10n", "L2 4 2 10n", "K1 L1 L2 0.5", ".ends LL"))
        Assert.Equal(Spice_File_Library.EQ_No_Error, E.Err)
        Dim Z As Cx = Spice_File_Library.ZCalcSubckt(E, 1000000000.0)
        Assert.Equal(50.0, Cx.ImReal(Z), 0.000001)
        Assert.Equal(2 * Math.PI * 0.00000003 * 1000000000.0, Cx.Imaginary(Z), 0.000001)
        Dim S As ElectricCalc_Library.Spara = Spice_File_Library.SCalcSubckt(E, 1000000000.0)
        Assert.Equal(Cx.ImReal(Z / (Z + 100)), Cx.ImReal(S.S(1, 1)), 0.000000001)
        Assert.Equal(Cx.Imaginary(Z / (Z + 100)), Cx.Imaginary(S.S(1, 1)), 0.000000001)
        ' The K line first.
        E = Spice_File_Library.ReadSubCkt(Cir(".SubCkt LL 1 2", "K1 L1 L2 0.5", "L1 1 3 10n", "R1 3 4 50", "L2 4 2 10n", ".ends LL"))
        ' The coupling must take effect even though K1 appears before both inductors it names.
        Assert.Equal(Cx.Imaginary(Z / (Z + 100)), Cx.Imaginary(Spice_File_Library.SCalcSubckt(E, 1000000000.0).S(1, 1)), 0.000000001)
        ' A second coupled pair of 20 nH after the first: 100 Ohm and 30 nH + 60 nH.
        E = Spice_File_Library.ReadSubCkt(Cir(".SubCkt LL 1 2", "R1 3 4 50", "L1 1 3 10n", "L2 4 5 10n", "K1 L1 L2 0.5", "L3 5 6 20n", "R2 6 7 50", "L4 7 2 20n", "K2 L3 L4 0.5", ".ends LL"))
        ' The expected value is built directly: 30 nH + 60 nH = 90 nH gives 2 pi x 1e9 x 90e-9 =
        ' 565.5 Ohm. It holds only if K2 couples L3 with L4 and nothing from the first pair.
        Z = Cx.Cplex(100, 2 * Math.PI * 0.00000009 * 1000000000.0)
        S = Spice_File_Library.SCalcSubckt(E, 1000000000.0)
        Assert.Equal(Cx.ImReal(Z / (Z + 100)), Cx.ImReal(S.S(1, 1)), 0.000000001)
        Assert.Equal(Cx.Imaginary(Z / (Z + 100)), Cx.Imaginary(S.S(1, 1)), 0.000000001)
    End Sub

End Class
