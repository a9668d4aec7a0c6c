Imports Cx = SelbeLio.Math_Function_Library.Complex
Imports EC = SelbeLio.ElectricCalc_Library

''' <summary>
''' Checks the complex-number, circuit, fitting, sorting and byte-seek libraries against values
''' worked by hand; Near compares real and imaginary parts within a tolerance.
''' </summary>
Public Class LibraryTests

    ''' <summary>
    ''' The default tolerance is 1e-9, and callers loosen it for large values.
    ''' </summary>
    Private Shared Sub Near(ByVal Re As Double, ByVal Im As Double, ByVal Z As Cx, Optional ByVal Tol As Double = 0.000000001)
        Assert.Equal(Re, Cx.ImReal(Z), Tol)
        Assert.Equal(Im, Cx.Imaginary(Z), Tol)
    End Sub

    ''' <summary>The S-parameters of a series element Z between two 50 Ohm ports.</summary>
    Private Shared Function Series(ByVal Z As Cx) As EC.Spara
        ' Bounds of 2 leave index 0 unused, so ports count from 1 as in the library.
        Series.S = New Cx(2, 2) {}
        ' The 100 is the two 50 Ohm ports in series with Z: Z = 50 gives S11 = 1/3 and S21 = 2/3.
        Series.S(1, 1) = Z / (Z + 100) : Series.S(2, 2) = Series.S(1, 1)
        Series.S(2, 1) = 100 / (Z + 100) : Series.S(1, 2) = Series.S(2, 1)
    End Function

    ''' <summary>A part's sweep as MakeDB computes it, set up as a two-port Touchstone file in MHz.</summary>
    Private Shared Function Sweep(ByVal P As MakeDB.MakeDB.Part) As Touchstone_File_Library.TSData
        ' Only S11 is computed, with the same series formula as Series.
        Sweep.FreqType = "MHZ" : Sweep.NumPorts = 2 : Sweep.RefRes = 50
        Sweep.NumPoints = P.Freq.Length
        Sweep.FreqArray = P.Freq.Clone()
        ReDim Sweep.DataArray(P.Freq.Length - 1, 2, 2)
        For n As Integer = 0 To P.Freq.Length - 1
            Dim Z As System.Numerics.Complex = MakeDB.MakeDB.CalcZ(P, P.Freq(n))
            Sweep.DataArray(n, 1, 1) = Cx.Cplex(Z.Real, Z.Imaginary) / Cx.Cplex(Z.Real + 100, Z.Imaginary)
        Next
    End Function

    <Fact>
    Public Sub ImpedanceAndSParameterConversions()
        Dim Z0 As Cx = Cx.Cplex(50, 0)
        ' One port: (100 - 50) / (100 + 50) = 1/3.
        Near(1 / 3, 0, EC.CalcS11_1P(Cx.Cplex(100, 0), Z0))
        Near(100, 0, EC.CalcZ_1P(Cx.Cplex(1 / 3, 0), Z0))
        ' Series 100 Ohm: 100 / (100 + 100) = 0.5.
        Near(0.5, 0, EC.CalcS11_2P_Series(Cx.Cplex(100, 0), Z0))
        Near(100, 0, EC.CalcZ_2P_Series(Cx.Cplex(0.5, 0), Z0))
        ' 50 Ohm to ground in parallel with the 50 Ohm load: 25 Ohm, S11 = -1/3.
        Near(-1 / 3, 0, EC.CalcS11_2P_Shunt(Cx.Cplex(50, 0), Z0))
        Near(50, 0, EC.CalcZ_2P_Shunt(Cx.Cplex(-1 / 3, 0), Z0))
        ' Converting a value to impedance and back must give it again.
        Assert.Equal(0.000000001, EC.CalcC(EC.CalcZ_C(0.000000001, 1000000.0), 1000000.0), 0.000000000000001)
        Assert.Equal(0.00000001, EC.CalcL(EC.CalcZ_L(0.00000001, 1000000000.0), 1000000000.0), 0.000000000000001)
        ' 1 nF at 1 Hz is -1/(2 pi f C), about -1.59e8, hence the looser tolerance.
        Near(0, -1 / (2 * Math.PI * 0.000000001), EC.CalcZ_C(0.000000001, 1.0), 0.000001)
        ' Q = |X| / R = 20 / 2.
        Assert.Equal(10.0, EC.CalcQ(Cx.Cplex(2, -20)))
    End Sub

    <Fact>
    Public Sub CascadeAndShuntOfTwoPorts()
        ' Two 50 Ohm series elements in cascade are 100 Ohm: S11 = S21 = 0.5.
        Dim S As EC.Spara = EC.ComposeSpara(Series(Cx.Cplex(50, 0)), Series(Cx.Cplex(50, 0)))
        ' The cascaded pair is 100 Ohm in series, so S11 = 100/200.
        Near(0.5, 0, S.S(1, 1))
        Near(0.5, 0, S.S(2, 1))
        Near(0.5, 0, S.S(2, 2))
        ' The same element to ground: S11 = -50 / 150, S21 = 100 / 150.
        S = EC.GetShuntSpara(Series(Cx.Cplex(50, 0)))
        Near(-1 / 3, 0, S.S(1, 1))
        Near(2 / 3, 0, S.S(2, 1))
        Near(2 / 3, 0, S.S(1, 2))
        ' A capacitor: S11 = -Z0 / (2 Z + Z0).
        Dim Zc As Cx = Cx.Cplex(0, -30)
        Dim Want As Cx = -50 / (2 * Zc + 50)
        ' For Zc = -30j this is -50 / (50 - 60j), at port 2 as at port 1.
        Near(Cx.ImReal(Want), Cx.Imaginary(Want), EC.GetShuntSpara(Series(Zc)).S(2, 2))
    End Sub

    <Fact>
    Public Sub FourPortReductions()
        ' Two 50 Ohm series elements, from port 1 to 4 and from port 2 to 3.
        Dim S As EC.Spara
        S.S = New Cx(4, 4) {}
        For r As Integer = 1 To 4
            For c As Integer = 1 To 4
                ' Entries with r = c are 1/3, and entries with r + c = 5 (ports 1-4 and 2-3) are
                ' 2/3, so each port sees 50 Ohm in series with a 50 Ohm load.
                S.S(r, c) = Cx.Cplex(If(r = c, 1 / 3, If(r + c = 5, 2 / 3, 0)), 0)
            Next
        Next
        ' The two lines are equal and uncoupled, so differential and common transmission both
        ' equal one line's 2/3.
        Near(2 / 3, 0, EC.CalcSdd21(S))
        Near(2 / 3, 0, EC.CalcScc21(S))
        ' With the far ends shorted: the two in series differentially, in parallel in common.
        Near(100, 0, EC.CalcZdiff(S))
        Near(25, 0, EC.CalcZcom(S))
        ' Port 1 through to port 2, port 3 matched; the differential load 150 Ohm.
        For r As Integer = 1 To 4
            For c As Integer = 1 To 4
                ' Only S12 and S21 are 1, and ports 3 and 4 reflect nothing.
                S.S(r, c) = Cx.Cplex(If(r + c = 3, 1, 0), 0)
            Next
        Next
        Near(0.8 * Math.Sqrt(0.75), 0, EC.CalcSds21(S, Cx.Cplex(150, 0)))
    End Sub

    <Fact>
    Public Sub FitsGiveTheEquivalentCircuits()
        Dim C As EC.C_Eq_ESModel
        ' A capacitor of 1 nF, ESR 0.1 Ohm and ESL 1 nH; the fit must give these back within the
        ' tolerances.
        EC.FitToC_Eq_ESModel(Sweep(MakeDB.MakeDB.Cap("C", 1, 0, 0, 0.000000001, 0.1, 0.000000001, False)), C)
        Assert.Equal(0.000000001, C.C, 0.00000000002)
        Assert.Equal(0.1, C.ESR, 0.001)
        Assert.Equal(0.000000001, C.ESL, 0.0000000001)
        ' An ideal capacitor never resonates in the sweep.
        EC.FitToC_Eq_ESModel(Sweep(MakeDB.MakeDB.Cap("C", 1, 0, 0, 0.000000001, 0, 0, False)), C)
        Assert.Equal(0.000000001, C.C, 0.00000000002)
        Dim L As EC.L_Eq_EPModel
        ' An inductor of 10 nH, Rdc 0.2 Ohm and EPC 0.1 pF.
        EC.FitToL_Eq_EPModel(Sweep(MakeDB.MakeDB.Ind("L", 3, 0, 0, 0.00000001, 0.2, 0.0000000000001, False)), L)
        Assert.Equal(0.2, L.Rdc, 0.000001)
        Assert.Equal(0.00000001, L.L, 0.0000000002)
        Assert.Equal(0.0000000000001, L.EPC, 0.00000000000001)
    End Sub

    <Fact>
    Public Sub ComplexArithmeticAndFunctions()
        Dim A As Cx = Cx.Cplex(1, 2), B As Cx = Cx.Cplex(3, -1)
        Near(4, 1, A + B)
        Near(-2, 3, A - B)
        ' (1 + 2j)(3 - j) = 3 + 5j + 2 = 5 + 5j.
        Near(5, 5, A * B)
        Near(1, 2, (A * B) / B)
        Near(3, 2, 2 + A)
        Near(2, 4, A * 2)
        Near(-1, -2, -A)
        Near(1, -2, Cx.ImConj(A))
        Assert.Equal(5.0, Cx.ImAbs(Cx.Cplex(3, 4)))
        ' Angles fall in (-pi, pi], so the second and third quadrants give opposite signs.
        Assert.Equal(3 * Math.PI / 4, Cx.ImArg(Cx.Cplex(-1, 1)), 12)
        Assert.Equal(-3 * Math.PI / 4, Cx.ImArg(Cx.Cplex(-1, -1)), 12)
        ' The negative real axis.
        Assert.Equal(Math.PI, Cx.ImArg(Cx.Cplex(-1, 0)), 12)
        Near(0, 2, Cx.ImSqrt(Cx.Cplex(-4, 0)))
        ' Principal logarithm: ln(-1) = j pi, and exp(j pi) = -1.
        Near(0, Math.PI, Cx.ImLn(Cx.Cplex(-1, 0)))
        Near(-1, 0, Cx.ImExp(Cx.Cplex(0, Math.PI)))
        ' sin(j) = j sinh 1, cos(j) = cosh 1 and tan(j) = j tanh 1.
        Near(0, Math_Function_Library.Sinh(1), Cx.ImSin(Cx.Cplex(0, 1)))
        Near(Math_Function_Library.Cosh(1), 0, Cx.ImCos(Cx.Cplex(0, 1)))
        Near(0, Math_Function_Library.Tanh(1), Cx.ImTan(Cx.Cplex(0, 1)))
        ' A Double compares as a complex number with a zero imaginary part.
        Assert.True(Cx.Cplex(2, 0) = 2.0 And Cx.Cplex(2, 1) <> 2.0)
    End Sub

    <Fact>
    Public Sub RealHelpers()
        ' cos(pi/3) = 0.5 gives sec 2, and sin(pi/6) = 0.5 gives cosec 2.
        Assert.Equal(2.0, Math_Function_Library.Sec(Math.PI / 3), 12)
        Assert.Equal(2.0, Math_Function_Library.Cosec(Math.PI / 6), 12)
        Assert.Equal(1.0, Math_Function_Library.Cot(Math.PI / 4), 12)
        Assert.Equal(Math.PI / 6, Math_Function_Library.Asin(0.5), 12)
        Assert.Equal(Math.PI, Math_Function_Library.Acos(-1), 12)
        Assert.Equal(0.0, Math_Function_Library.Acos(1), 12)
        Assert.Equal((Math.E - 1 / Math.E) / 2, Math_Function_Library.Sinh(1), 12)
        Assert.Equal(0.0, Math_Function_Library.Tanh(0))
        ' 0.125 has three digits after the point; 42 has none.
        Assert.Equal(3, Math_Function_Library.NumDigitsAfterDecimalCount(0.125))
        Assert.Equal(0, Math_Function_Library.NumDigitsAfterDecimalCount(42))
    End Sub

    <Fact>
    Public Sub SortsUpAndDown()
        Dim Sorter As New SortCls
        For Each Quick As Boolean In {True, False}
            ' Quick sort and bubble sort must pass the same checks, and both return True on
            ' success.
            Dim Sort As Func(Of Object, Boolean, Boolean) = If(Quick, New Func(Of Object, Boolean, Boolean)(AddressOf Sorter.QuickSort), AddressOf Sorter.BubbleSort)
            Dim N As Object() = {5, 2, 8, 5, 1}
            Assert.True(Sort(N, True))
            Assert.Equal(New Object() {1, 2, 5, 5, 8}, N)
            Assert.True(Sort(N, False))
            Assert.Equal(New Object() {8, 5, 5, 2, 1}, N)
            Dim T As Object() = {"pear", "apple", "fig"}
            Sort(T, True)
            Assert.Equal(New Object() {"apple", "fig", "pear"}, T)
            Sort(T, False)
            Assert.Equal(New Object() {"pear", "fig", "apple"}, T)
            ' As ReLoadBoxList sorts categories: row 0 the SortKey, row 1 the name.
            Dim Cat(1, 2) As Object
            Cat(0, 0) = 3 : Cat(1, 0) = "C"
            Cat(0, 1) = 1 : Cat(1, 1) = "A"
            Cat(0, 2) = 2 : Cat(1, 2) = "B"
            Assert.True(Sort(Cat, True))
            ' Columns move as wholes: sorted by row 0's keys 1, 2, 3, row 1 becomes A, B, C.
            Assert.Equal(New Object() {"A", "B", "C"}, {Cat(1, 0), Cat(1, 1), Cat(1, 2)})
            ' A text column first: the numbers beside it stay numbers.
            Dim Named(1, 1) As Object
            Named(0, 0) = "b" : Named(1, 0) = 2.5
            Named(0, 1) = "a" : Named(1, 1) = 1.5
            For Each Up As Boolean In {True, False}
                Assert.True(Sort(Named, Up))
                ' Sorting by the text row puts "a" first when going up, so its 1.5 moves to column
                ' 0.
                Assert.Equal(If(Up, 1.5, 2.5), Named(1, 0))
                ' The paired value is still a Double, not turned into text.
                Assert.IsType(Of Double)(Named(1, 1))
            Next
            Dim Longs As Long() = {3, 1, 2}
            Assert.True(Sort(Longs, True))
            Assert.Equal(New Long() {1, 2, 3}, Longs)
            Dim Bytes As Byte() = {3, 1, 2}
            Assert.True(Sort(Bytes, False))
            Assert.Equal(New Byte() {3, 2, 1}, Bytes)
            ' An empty array sorts; a non-array, or an array holding Nothing, gives False.
            Assert.True(Sort(New Object() {}, True))
            Assert.False(Sort(7, True))
            Assert.False(Sort(New Object() {Nothing, 1}, True))
        Next
    End Sub

    <Fact>
    Public Sub SeekInLineFindsAMatchOnTheLastByte()
        Dim Pointer As Long = 0
        ' The match ends on the last byte, and Pointer is left at its start, 2.
        Assert.True(Memory_Access_Library.M_string_seek_in_line("abc", System.Text.Encoding.ASCII.GetBytes("xxabc"), Pointer))
        Assert.Equal(2L, Pointer)
        Pointer = 0
        Assert.True(Memory_Access_Library.M_string_seek_in_line("abc", System.Text.Encoding.ASCII.GetBytes("abc"), Pointer))
        Assert.Equal(0L, Pointer)
        ' From the start of the second line, as ReadSubCkt seeks line by line.
        Pointer = 9
        Assert.True(Memory_Access_Library.M_string_seek_in_line2(".ends", System.Text.Encoding.ASCII.GetBytes("R1 1 2 5" & vbLf & ".ENDS"), Pointer))
        ' "R1 1 2 5" and the line feed take 9 bytes, so ".ends" matches ".ENDS" at 9 and case is
        ' ignored.
        Assert.Equal(9L, Pointer)
    End Sub

End Class
