''' <summary>
''' Writes the parts database (DorraRio.dsm) in the layout that DBModule reads, with FilePut where
''' DBModule has FileGet. Each part's S-parameters are computed from its equivalent circuit as a
''' series element between two 50 Ohm ports, S11 = Z / (Z + 100), and the SPICE block holds the
''' same elements. Run: mono MakeDB.exe [output file].
''' </summary>
Public Class MakeDB

    Public Structure Part
        Dim ProdCode As Byte
        Dim ClsCode As Byte
        Dim SizeL As Short      'CaseSize in files older than 1.02
        Dim SizeW As Short
        Dim Chr As Single
        Dim Itemname As String
        Dim Description As String
        Dim EqFlag As Boolean
        Dim Freq() As Double    'MHz
        Dim Parts() As String   'SPICE elements R, L or C between nodes 1 and 2
        Dim Node(,) As Short
        Dim Value() As Double
    End Structure

    Public Shared Sub Main(ByVal args() As String)
        Dim Filename As String = "DorraRio.dsm"
        If args.Length > 0 Then Filename = args(0)
        WriteDB(Filename, "1.02", {"Capacitor", "Inductor", "FerriteBeads"}, _
                {"Ceramic Capacitor", "High-Q Capacitor", "Multilayer Inductor", "Wire Wound Inductor", "Chip Ferrite Bead", "High Current Bead"}, _
                {1, 2, 1, 2, 1, 2}, ShippedParts())
    End Sub

    '----(Function)出荷するパーツ----
    Public Shared Function ShippedParts() As Part()
        Return {Cap("BGC15X7R102", 1, 1000, 500, 0.000000001, 0.05, 0.0000000004, True), _
                Cap("BGC15X7R103", 1, 1000, 500, 0.00000001, 0.03, 0.00000000045, True), _
                Cap("BGC18X7R104", 1, 1600, 800, 0.0000001, 0.02, 0.0000000006, False), _
                Cap("BGQ15C0G100", 2, 1000, 500, 0.00000000001, 0.3, 0.00000000035, True), _
                Cap("BGQ18C0G101", 2, 1600, 800, 0.0000000001, 0.15, 0.0000000005, True), _
                Ind("BGL15H2N2", 3, 1000, 500, 0.0000000022, 0.1, 0.00000000000005, True), _
                Ind("BGL15H10N", 3, 1000, 500, 0.00000001, 0.3, 0.00000000000008, True), _
                Ind("BGL18W47N", 4, 1600, 800, 0.000000047, 0.5, 0.0000000000001, True), _
                Ind("BGL21W220N", 4, 2000, 1250, 0.00000022, 1.2, 0.0000000000002, False), _
                Bead("BGB15S121", 5, 1000, 500, 0.15, 150, 0.0000003, 0.0000000000002, True), _
                Bead("BGB15S601", 5, 1000, 500, 0.4, 700, 0.0000015, 0.0000000000003, False), _
                Bead("BGB18H221", 6, 1600, 800, 0.05, 300, 0.0000005, 0.0000000000005, True)}
    End Function

    ' A capacitor is C, ESR and ESL in series, from 1 MHz.
    Public Shared Function Cap(ByVal Name As String, ByVal Cls As Byte, ByVal SizeL As Short, ByVal SizeW As Short, _
                               ByVal C As Double, ByVal ESR As Double, ByVal ESL As Double, ByVal EqFlag As Boolean) As Part
        Dim P As Part = NewPart(1, Name, Cls, SizeL, SizeW, EqFlag, 1.0)
        P.Chr = C
        P.Description = "Capacitance : " & Format(C * 1000000000000.0, "0.###") & "pF +/-10% , Rated Voltage : 50Vdc&&ESR : " & ESR & "Ohm , ESL : " & ESL * 1000000000.0 & "nH"
        P.Parts = {"", "R1", "L1", "C1"}
        P.Node = New Short(,) {{1, 2}, {1, 3}, {3, 4}, {4, 2}}
        P.Value = {0, ESR, ESL, C}
        Return P
    End Function

    ' An inductor is Rdc in series with L, in parallel with Cp; the first point is DC.
    Public Shared Function Ind(ByVal Name As String, ByVal Cls As Byte, ByVal SizeL As Short, ByVal SizeW As Short, _
                               ByVal L As Double, ByVal Rdc As Double, ByVal Cp As Double, ByVal EqFlag As Boolean) As Part
        Dim P As Part = NewPart(2, Name, Cls, SizeL, SizeW, EqFlag, 0.0)
        P.Chr = L
        P.Description = "Inductance : " & L * 1000000000.0 & "nH +/-5% , Rdc : " & Rdc & "Ohm max.&&Rated Current : 300mA"
        P.Parts = {"", "R1", "L1", "C1"}
        P.Node = New Short(,) {{1, 2}, {1, 3}, {3, 2}, {1, 2}}
        P.Value = {0, Rdc, L, Cp}
        Return P
    End Function

    ' A ferrite bead is Rdc in series with Rp, L and C in parallel; the first point is DC. Chr is
    ' its impedance at 100 MHz.
    Public Shared Function Bead(ByVal Name As String, ByVal Cls As Byte, ByVal SizeL As Short, ByVal SizeW As Short, _
                                ByVal Rdc As Double, ByVal Rp As Double, ByVal L As Double, ByVal C As Double, ByVal EqFlag As Boolean) As Part
        Dim P As Part = NewPart(3, Name, Cls, SizeL, SizeW, EqFlag, 0.0)
        P.Parts = {"", "R1", "R2", "L1", "C1"}
        P.Node = New Short(,) {{1, 2}, {1, 3}, {3, 2}, {3, 2}, {3, 2}}
        P.Value = {0, Rdc, Rp, L, C}
        P.Chr = Complex.Abs(CalcZ(P, 100.0))
        P.Description = "Impedance : " & Format(P.Chr, "0") & "Ohm +/-25% at 100MHz , Rdc : " & Rdc & "Ohm max.&&Rated Current : 500mA"
        Return P
    End Function

    Private Shared Function NewPart(ByVal Prod As Byte, ByVal Name As String, ByVal Cls As Byte, ByVal SizeL As Short, _
                                    ByVal SizeW As Short, ByVal EqFlag As Boolean, ByVal FirstFreq As Double) As Part
        Dim P As Part
        P.ProdCode = Prod
        P.ClsCode = Cls
        P.SizeL = SizeL
        P.SizeW = SizeW
        P.Itemname = Name
        P.EqFlag = EqFlag
        ' 1 MHz to 10 GHz, 20 points a decade; a first frequency of 0 adds the DC point.
        ReDim P.Freq(80 + IIf(FirstFreq = 0, 1, 0))
        For i As Integer = 0 To 80
            P.Freq(UBound(P.Freq) - 80 + i) = 10.0 ^ (i / 20)
        Next
        Return P
    End Function

    '----(Function)等価回路のインピーダンス----
    ' Elements that do not end on node 2 form the series chain from node 1; those from node 1 to 2
    ' stand across the part, and the others end the chain in parallel.
    Public Shared Function CalcZ(ByVal P As Part, ByVal FreqMHz As Double) As Complex
        Dim w As Double = 2 * Math.PI * FreqMHz * 1000000.0
        Dim Zser As Complex = 0, Ypar As Complex = 0, Yout As Complex = 0
        For j As Integer = 1 To UBound(P.Parts)
            Dim Z As Complex
            Select Case P.Parts(j).Substring(0, 1)
                Case "R" : Z = P.Value(j)
                Case "L" : Z = New Complex(0, w * P.Value(j))
                Case Else : Z = New Complex(0, -1 / (w * P.Value(j)))
            End Select
            If P.Node(j, 1) <> 2 Then
                Zser += Z
            ElseIf P.Node(j, 0) = 1 Then
                Yout += 1 / Z
            Else
                Ypar += 1 / Z
            End If
        Next
        ' At DC an inductor shorts the parallel group and a capacitor is open.
        If w = 0 Then Return Zser
        Return 1 / (1 / (Zser + 1 / Ypar) + Yout)
    End Function

    '----(Procedure)データベースの書込み----
    ' sDBVersion "" writes no DB version and no CRYear fields; below "1.02" a part has one
    ' CaseSize (SizeL) and the full 2 x 2 S-parameter set per point.
    Public Shared Sub WriteDB(ByVal Filename As String, ByVal sDBVersion As String, ByVal Products() As String, _
                              ByVal Classes() As String, ByVal ClsSortKey() As Byte, ByVal Items() As Part)
        Dim OldDB As Boolean = Val(sDBVersion) < 1.02
        Dim SV As Integer = IIf(sDBVersion = "", 0, 2)
        ' sDate, sVersion, sPerson and, where there is one, sDBVersion, each a length byte and text.
        Dim Header As String() = {"2026/12/15", "1.0.0", "SelbeLio", sDBVersion}
        Dim HeaderSize As Short = 2
        For Each h As String In Header
            If h <> "" Then HeaderSize += 1 + Len(h)
        Next
        Dim ListSize As Integer = 4
        Dim i, j As Integer
        For Each P As Part In Items
            ListSize += IIf(OldDB, 13, 15) + Len(P.Itemname)
        Next
        Dim Addr As Integer = HeaderSize + TableSize(Products) + TableSize(Classes) + ListSize + 1

        If IO.File.Exists(Filename) Then IO.File.Delete(Filename)
        Dim fn As Integer = FreeFile()
        FileOpen(fn, Filename, OpenMode.Binary)
        FilePut(fn, HeaderSize)
        For Each s As String In Header
            If s <> "" Then
                FilePut(fn, CByte(Len(s)))
                FilePut(fn, s)
            End If
        Next
        FilePut(fn, TableSize(Products))
        For i = 0 To UBound(Products)
            FilePut(fn, CByte(Len(Products(i))))
            FilePut(fn, CByte(i + 1))
            FilePut(fn, Products(i))
        Next
        FilePut(fn, TableSize(Classes))
        For i = 0 To UBound(Classes)
            FilePut(fn, CByte(Len(Classes(i))))
            FilePut(fn, ClsSortKey(i))
            FilePut(fn, Classes(i))
        Next
        FilePut(fn, ListSize)
        For Each P As Part In Items
            FilePut(fn, CByte(IIf(OldDB, 13, 15) + Len(P.Itemname)))
            FilePut(fn, P.ProdCode)
            FilePut(fn, P.ClsCode)
            FilePut(fn, P.SizeL)
            If Not OldDB Then FilePut(fn, P.SizeW)
            FilePut(fn, P.Chr)
            FilePut(fn, P.Itemname)
            FilePut(fn, Addr)
            Addr += BlockSize(P, OldDB, SV)
        Next

        For Each P As Part In Items
            'パーツの説明
            FilePut(fn, CShort(Len(P.Description)))
            FilePut(fn, P.Description)
            FilePut(fn, CByte(1))
            FilePut(fn, CByte(Len("SP-" & P.Itemname)))
            FilePut(fn, "SP-" & P.Itemname)
            If SV > 0 Then FilePut(fn, CShort(2026))
            FilePut(fn, P.EqFlag)
            If P.EqFlag Then
                FilePut(fn, CByte(1))
                FilePut(fn, CByte(Len("EQ-" & P.Itemname)))
                FilePut(fn, "EQ-" & P.Itemname)
                If SV > 0 Then FilePut(fn, CShort(2026))
            End If
            'Sパラメータ
            FilePut(fn, SparaSize(P, OldDB))
            FilePut(fn, CByte(Len(P.Itemname & ".s2p")))
            FilePut(fn, P.Itemname & ".s2p")
            FilePut(fn, CShort(P.Freq.Length))
            For Each f As Double In P.Freq
                Dim Z As Complex = CalcZ(P, f)
                Dim S11 As Complex = Z / (Z + 100)
                FilePut(fn, f)
                ' The older layout holds (1,1), (2,1), (1,2), (2,2) of a series element.
                For Each S As Complex In IIf(OldDB, {S11, 1 - S11, 1 - S11, S11}, {S11})
                    FilePut(fn, S.Real)
                    FilePut(fn, S.Imaginary)
                Next
            Next
            '等価回路
            If P.EqFlag Then
                FilePut(fn, SpiceSize(P))
                FilePut(fn, CByte(Len(P.Itemname)))
                FilePut(fn, P.Itemname)
                For j = 0 To UBound(P.Parts)
                    If j > 0 Then
                        FilePut(fn, CByte(Len(P.Parts(j))))
                        FilePut(fn, P.Parts(j))
                    End If
                    FilePut(fn, P.Node(j, 0))
                    FilePut(fn, P.Node(j, 1))
                    If j > 0 Then FilePut(fn, P.Value(j))
                Next
            End If
        Next
        FileClose(fn)
    End Sub

    Private Shared Function TableSize(ByVal Names() As String) As Short
        TableSize = 2
        For Each s As String In Names
            TableSize += 2 + Len(s)
        Next
    End Function

    Private Shared Function SparaSize(ByVal P As Part, ByVal OldDB As Boolean) As Integer
        Return 4 + 1 + Len(P.Itemname & ".s2p") + 2 + P.Freq.Length * (8 + IIf(OldDB, 64, 16))
    End Function

    Private Shared Function SpiceSize(ByVal P As Part) As Integer
        SpiceSize = 4 + 1 + Len(P.Itemname) + 4
        For j As Integer = 1 To UBound(P.Parts)
            SpiceSize += 1 + Len(P.Parts(j)) + 4 + 8
        Next
    End Function

    Private Shared Function BlockSize(ByVal P As Part, ByVal OldDB As Boolean, ByVal SV As Integer) As Integer
        BlockSize = 2 + Len(P.Description) + 1 + 1 + Len("SP-" & P.Itemname) + SV + 2 + SparaSize(P, OldDB)
        If P.EqFlag Then BlockSize += 1 + 1 + Len("EQ-" & P.Itemname) + SV + SpiceSize(P)
    End Function

End Class
