Imports TS = SelbeLio.Touchstone_File_Library
Imports Cx = SelbeLio.Math_Function_Library.Complex

Public Class TouchstoneTests

    ''' <summary>Points at 1, 2 and 4 (in Unit); element (r, c) of point n is (n + r / 10, c / 100 - 0.5).</summary>
    Private Shared Function Made(ByVal Ports As Short, Optional ByVal Unit As String = "MHZ") As TS.TSData
        ' TSData is a Structure, so a plain Dim gives a usable value with no New.
        Dim D As TS.TSData
        D.FreqType = Unit
        D.ParamType = "S"
        D.DataFormat = "RI"
        D.RefRes = 50
        D.NumPorts = Ports
        D.NumPoints = 3
        D.FreqArray = {1.0, 2.0, 4.0}
        ' Rows and columns run from 1 to Ports, and index 0 of those two dimensions is left
        ' unused; points run from 0 to 2.
        ReDim D.DataArray(2, Ports, Ports)
        For n As Integer = 0 To 2
            For r As Integer = 1 To Ports
                For c As Integer = 1 To Ports
                    ' For example point 1, row 2, column 1 holds 1.2 - j0.49. Every element of
                    ' every point differs from the rest, so a swapped index shows up.
                    D.DataArray(n, r, c) = Cx.Cplex(n + r / 10, c / 100 - 0.5)
                Next
            Next
        Next
        Return D
    End Function

    Private Shared Function RoundTrip(ByVal D As TS.TSData, ByVal AdjustDecimal As Boolean) As TS.TSData
        ' The extension carries the port count in the Touchstone manner, for example Made.s2p or
        ' Made.s4p.
        Dim F As String = Path.Combine(Path.GetTempPath(), "Made.s" & D.NumPorts & "p")
        TS.TS_WriteData(D, F, "! made" & vbCrLf, "! Freq", True, AdjustDecimal)
        ' The read-back data becomes the return value here, while the checks below still run
        ' against it.
        RoundTrip = TS.TS_ReadData(F)
        Assert.Equal(TS.TS_No_Error, RoundTrip.Err)
        Assert.Equal(D.NumPorts, RoundTrip.NumPorts)
        ' FreqArray and DataArray of the read data are compared only after TS_ExtractDataArray has
        ' been called on it.
        TS.TS_ExtractDataArray(RoundTrip)
        Assert.Equal(D.FreqArray, RoundTrip.FreqArray)
        For n As Integer = 0 To 2
            For r As Integer = 1 To D.NumPorts
                For c As Integer = 1 To D.NumPorts
                    ' The 1e-9 tolerance absorbs rounding from writing the numbers as text.
                    Assert.Equal(Cx.ImReal(D.DataArray(n, r, c)), Cx.ImReal(RoundTrip.DataArray(n, r, c)), 0.000000001)
                    Assert.Equal(Cx.Imaginary(D.DataArray(n, r, c)), Cx.Imaginary(RoundTrip.DataArray(n, r, c)), 0.000000001)
                Next
            Next
        Next
    End Function

    <Fact>
    Public Sub WrittenFileReadsBackInBothForms()
        For Each AdjustDecimal As Boolean In {False, True}
            RoundTrip(Made(2), AdjustDecimal)
        Next
        ' Frequencies of 100000 and more in the file's unit.
        Dim D As TS.TSData = Made(2, "HZ")
        D.FreqArray = {1000000.0, 2000000.0, 4000000.0}
        ' Large frequencies are written and read back only with AdjustDecimal on.
        RoundTrip(D, True)
    End Sub

    <Fact>
    Public Sub ExtractsPointsAndFrequencies()
        Dim D As TS.TSData = RoundTrip(Made(2), False)
        Assert.Equal(3, TS.TS_ExtractNumPoints(D))
        Assert.Equal(1.0, TS.TS_ExtractStartFreq(D))
        Assert.Equal(4.0, TS.TS_ExtractStopFreq(D))
        ' Index 2 returns 2.0, the second of 1, 2 and 4 MHz, so TS_ExtractFreq counts points from
        ' 1.
        Assert.Equal(2.0, TS.TS_ExtractFreq(D, 2))
    End Sub

    <Fact>
    Public Sub OneAndFourPortFilesKeepTheirElementOrder()
        ' Touchstone lists two-port data column by column and other port counts row by row, so the
        ' distinct elements made for 1 and 4 ports catch a wrong order.
        RoundTrip(Made(1), False)
        RoundTrip(Made(4), True)
    End Sub

    <Fact>
    Public Sub ReadDataReportsWhatIsNotTouchstone()
        Assert.Equal(TS.TS_No_File, TS.TS_ReadData(Path.Combine(Path.GetTempPath(), "NoSuch.s2p")).Err)
        Dim F As String = Path.Combine(Path.GetTempPath(), "Bad.s2p")
        ' Texts that must be rejected: one with no option line, one with the unit THZ and one with
        ' the data format XY.
        For Each Text As String In {"! no option line" & vbCrLf & "1 0.1 0.2" & vbCrLf, "# THZ S RI R 50" & vbCrLf & "1 0.1 0.2" & vbCrLf, "# MHZ S XY R 50" & vbCrLf & "1 0.1 0.2" & vbCrLf}
            File.WriteAllText(F, Text)
            Assert.Equal(TS.TS_Not_Touchstone, TS.TS_ReadData(F).Err)
        Next
    End Sub

    <Fact>
    Public Sub UnitTransformScalesTheFrequencies()
        Dim D As TS.TSData = Made(2, "GHZ")
        ' Going from GHz to MHz multiplies each frequency by 1000; THZ is not an accepted unit and
        ' gives False.
        Assert.True(TS.TS_UnitTransform(D, "MHZ"))
        Assert.Equal({1000.0, 2000.0, 4000.0}, D.FreqArray)
        Assert.Equal("MHZ", D.FreqType)
        Assert.False(TS.TS_UnitTransform(D, "THZ"))
    End Sub

    <Fact>
    Public Sub DataTransformGoesToMagnitudeAndDecibelAndBack()
        Dim D As TS.TSData = Made(2)
        D.DataArray(0, 1, 1) = Cx.Cplex(-0.2, 0)
        D.DataArray(0, 2, 1) = Cx.Cplex(0, 0.1)
        Assert.True(TS.TS_DataTransform(D, "MA"))
        Assert.Equal(0.2, Cx.ImReal(D.DataArray(0, 1, 1)), 0.000000001)
        ' -0.2 + j0 has magnitude 0.2 and an angle of +180 or -180 degrees, so only the size of
        ' the angle is checked.
        Assert.Equal(180.0, Math.Abs(Cx.Imaginary(D.DataArray(0, 1, 1))), 0.000000001)
        Assert.True(TS.TS_DataTransform(D, "DB"))
        ' j0.1 has magnitude 0.1, which is 20 x log10(0.1) = -20 dB at 90 degrees; the data goes
        ' from MA straight to DB.
        Assert.Equal(-20.0, Cx.ImReal(D.DataArray(0, 2, 1)), 0.000000001)
        Assert.Equal(90.0, Cx.Imaginary(D.DataArray(0, 2, 1)), 0.000000001)
        Assert.True(TS.TS_DataTransform(D, "RI"))
        ' A fresh Made(2) with the same two changes is the reference, so the round trip MA, DB, RI
        ' must rebuild every element of point 0.
        Dim Back As TS.TSData = Made(2)
        Back.DataArray(0, 1, 1) = Cx.Cplex(-0.2, 0)
        Back.DataArray(0, 2, 1) = Cx.Cplex(0, 0.1)
        For r As Integer = 1 To 2
            For c As Integer = 1 To 2
                Assert.Equal(Cx.ImReal(Back.DataArray(0, r, c)), Cx.ImReal(D.DataArray(0, r, c)), 0.000000001)
                Assert.Equal(Cx.Imaginary(Back.DataArray(0, r, c)), Cx.Imaginary(D.DataArray(0, r, c)), 0.000000001)
            Next
        Next
        Assert.False(TS.TS_DataTransform(D, "XY"))
    End Sub

    <Fact>
    Public Sub ClipsBetweenTwoPoints()
        Dim D As TS.TSData = Made(2)
        ' TS_ClipDataPoint gives the index of the first point at or above the frequency: 3 MHz
        ' gives 2 (4 MHz), 2 MHz gives 1, and 0.5 MHz, below every point, gives 0.
        Assert.Equal(2, TS.TS_ClipDataPoint(D, 3.0))
        Assert.Equal(1, TS.TS_ClipDataPoint(D, 2.0))
        Assert.Equal(0, TS.TS_ClipDataPoint(D, 0.5))
        ' Halfway from 2 to 4 MHz: halfway from point 1 to point 2.
        Dim S As Math_Function_Library.Complex = New TS().TS_ClipSpara(D, 3.0, 2, 1)
        Assert.Equal(1.7, Cx.ImReal(S), 0.000000001)
        Assert.Equal(-0.49, Cx.Imaginary(S), 0.000000001)
        ' Above the last point, the last point's value is returned.
        Assert.Equal(Cx.ImReal(D.DataArray(2, 1, 2)), Cx.ImReal(New TS().TS_ClipSpara(D, 5.0, 1, 2)))
    End Sub

    <Fact>
    Public Sub OnePointTwoPortFileReads()
        Dim F As String = Path.Combine(Path.GetTempPath(), "One.s2p")
        ' A single line with LF-only line ends holds 100 MHz and four RI pairs; the second pair,
        ' 0.8 + j0.2, must land in (2, 1), the Touchstone order S11, S21, S12, S22.
        File.WriteAllText(F, "# MHZ S RI R 50" & vbLf & "100 0.5 -0.1 0.8 0.2 0.05 -0.01 -0.4 0.3" & vbLf)
        Dim D As TS.TSData = TS.TS_ReadData(F)
        Assert.Equal(TS.TS_No_Error, D.Err)
        Assert.Equal(2S, D.NumPorts)
        TS.TS_ExtractDataArray(D)
        ' NumPoints is checked only after TS_ExtractDataArray.
        Assert.Equal(1S, D.NumPoints)
        Assert.Equal({100.0}, D.FreqArray)
        Assert.Equal(0.8, Cx.ImReal(D.DataArray(0, 2, 1)), 0.000000001)
        Assert.Equal(0.2, Cx.Imaginary(D.DataArray(0, 2, 1)), 0.000000001)
    End Sub

End Class
