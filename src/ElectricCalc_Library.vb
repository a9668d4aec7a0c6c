' Converts between reflection data and element impedances, turns impedances into capacitance,
' inductance and Q, and reduces three- and four-port S-parameters to single quantities by solving
' the wave equations of fixed test connections. The two fitting routines sit on top of these
' helpers. They convert each S11 sample of a two-port sweep to a series impedance with
' CalcZ_2P_Series, turn it into a per-point C or L with CalcC or CalcL, and pick model values from
' smoothed windows. Both switch the sweep's frequency unit to hertz while working and switch it
' back before every exit taken after the switch. All members are Shared and keep no state between
' calls.
Imports System.Math

Public Class ElectricCalc_Library
    ''' <summary>
    ''' Filled by FitToL_Eq_EPModel, whose formulas treat Rdc as in series with L, EPR and EPC, and
    ''' those three as in parallel with each other.
    ''' </summary>
    Public Structure L_Eq_EPModel
        Dim Rdc As Double
        Dim L As Double
        Dim EPR As Double
        Dim EPC As Double
    End Structure

    ''' <summary>
    ''' Filled by FitToC_Eq_ESModel: C comes from the low-frequency plateau, ESR from the last
    ''' capacitive point, and ESL from the inductive region or from the resonance.
    ''' </summary>
    Public Structure C_Eq_ESModel
        Dim C As Double
        Dim ESR As Double
        Dim ESL As Double
    End Structure

    ''' <summary>
    ''' Callers index S from 1 in both dimensions, so S(1,1) is S11; ComposeSpara and GetShuntSpara
    ''' allocate bounds of 2, which leaves row and column 0 unused.
    ''' </summary>
    Public Structure Spara
        Dim S(,) As Math_Function_Library.Complex
    End Structure

    ''' <summary>
    ''' Z = Z0(1+S11)/(1-S11); for example S11 = 1/3 with Z0 = 50 gives 50·(4/3)/(2/3) = 100 ohms.
    ''' S11 = 1 makes the denominator zero.
    ''' </summary>
    Public Shared Function CalcZ_1P(ByVal S11 As Math_Function_Library.Complex, _
                             ByVal Z0 As Math_Function_Library.Complex) As Math_Function_Library.Complex
        CalcZ_1P = Z0 * (Math_Function_Library.Complex.Cplex(1, 0) + S11) / _
                        (Math_Function_Library.Complex.Cplex(1, 0) - S11)
        Return CalcZ_1P
    End Function

    ''' <summary>
    ''' Inverse of CalcZ_1P: Z = 100 with Z0 = 50 gives 50/150 = 1/3.
    ''' </summary>
    Public Shared Function CalcS11_1P(ByVal Z As Math_Function_Library.Complex, _
                              ByVal Z0 As Math_Function_Library.Complex) As Math_Function_Library.Complex
        CalcS11_1P = (Z - Z0) / (Z + Z0)
        Return CalcS11_1P
    End Function

    ''' <summary>
    ''' For an element in series between two Z0 ports, port 1 sees Z + Z0 when port 2 is matched, so
    ''' subtracting Z0 from the one-port impedance leaves the element. Example: S11 = 1/3 with Z0 =
    ''' 50 gives 100 - 50 = 50 ohms.
    ''' </summary>
    Public Shared Function CalcZ_2P_Series(ByVal S11 As Math_Function_Library.Complex, _
                                    ByVal Z0 As Math_Function_Library.Complex) As Math_Function_Library.Complex
        CalcZ_2P_Series = CalcZ_1P(S11, Z0) - Z0
        Return CalcZ_2P_Series
    End Function

    ''' <summary>
    ''' Inverse of CalcZ_2P_Series, (Z+Z0-Z0)/(Z+Z0+Z0); Z = 50 with Z0 = 50 gives 1/3, which
    ''' converts back to 50.
    ''' </summary>
    Public Shared Function CalcS11_2P_Series(ByVal Z As Math_Function_Library.Complex, _
                                      ByVal Z0 As Math_Function_Library.Complex) As Math_Function_Library.Complex
        CalcS11_2P_Series = Z / (Math_Function_Library.Complex.Cplex(2, 0) * Z0 + Z)
        Return CalcS11_2P_Series
    End Function

    ''' <summary>
    ''' For a shunt element, port 1 sees Z in parallel with port 2's matched Z0, so Zin =
    ''' Z·Z0/(Z+Z0) is solved for Z. Example: Zin = 25 with Z0 = 50 gives 50·25/25 = 50.
    ''' </summary>
    Public Shared Function CalcZ_2P_Shunt(ByVal S11 As Math_Function_Library.Complex, _
                                   ByVal Z0 As Math_Function_Library.Complex) As Math_Function_Library.Complex
        Dim Zin As Math_Function_Library.Complex
        Zin = CalcZ_1P(S11, Z0)
        CalcZ_2P_Shunt = Z0 * Zin / (Z0 - Zin)
        Return CalcZ_2P_Shunt
    End Function

    ''' <summary>
    ''' Forms Z in parallel with Z0, then reflects that against Z0; Z = 50 with Z0 = 50 gives 25
    ''' ohms and S11 = -1/3.
    ''' </summary>
    Public Shared Function CalcS11_2P_Shunt(ByVal Z As Math_Function_Library.Complex, _
                                     ByVal Z0 As Math_Function_Library.Complex) As Math_Function_Library.Complex
        CalcS11_2P_Shunt = CalcS11_1P(Z * Z0 / (Z + Z0), Z0)
        Return CalcS11_2P_Shunt
    End Function

    ''' <summary>
    ''' Reads the reactance as a capacitor's, X = -1/(2πfC), so a negative imaginary part yields a
    ''' positive C; f is in hertz, which the fitting routines ensure before calling.
    ''' </summary>
    Public Shared Function CalcC(ByVal Z As Math_Function_Library.Complex, ByVal f As Double) As Double
        CalcC = -1 / ((2 * PI) * f * Math_Function_Library.Complex.Imaginary(Z))
        Return CalcC
    End Function

    ''' <summary>
    ''' Reads the reactance as X = 2πfL, so a capacitive (negative) reactance yields a negative L.
    ''' </summary>
    Public Shared Function CalcL(ByVal Z As Math_Function_Library.Complex, ByVal f As Double) As Double
        CalcL = Math_Function_Library.Complex.Imaginary(Z) / ((2 * PI) * f)
        Return CalcL
    End Function

    ''' <summary>
    ''' Reactance over resistance with the sign dropped; Z = 2 + 10j gives Q = 5.
    ''' </summary>
    Public Shared Function CalcQ(ByVal Z As Math_Function_Library.Complex) As Double
        CalcQ = Abs(Math_Function_Library.Complex.Imaginary(Z) / Math_Function_Library.Complex.ImReal(Z))
        Return CalcQ
    End Function

    ''' <summary>
    ''' Pure reactance -1/(2πfC) with no real part; C = 1e-9 at 1e6 Hz gives about -159j ohms.
    ''' </summary>
    Public Shared Function CalcZ_C(ByVal C As Double, ByVal f As Double) As Math_Function_Library.Complex
        CalcZ_C = Math_Function_Library.Complex.Cplex(0, -1 / ((2 * PI) * f * C))
        Return CalcZ_C
    End Function

    ''' <summary>
    ''' Pure reactance 2πfL; L = 1e-6 at 1e6 Hz gives about 6.28j ohms.
    ''' </summary>
    Public Shared Function CalcZ_L(ByVal L As Double, ByVal f As Double) As Math_Function_Library.Complex
        CalcZ_L = Math_Function_Library.Complex.Cplex(0, (2 * PI) * f * L)
        Return CalcZ_L
    End Function

    ''' <summary>
    ''' Mixed-mode differential transmission: the input drive is port 1 minus port 2, the output is
    ''' port 4 minus port 3, and the division by 2 normalises the two difference pairs.
    ''' </summary>
    Public Shared Function CalcSdd21(ByVal S As Spara) As Math_Function_Library.Complex
        'Only valid for 4PSpara UnBalance
        CalcSdd21 = (S.S(4, 1) - S.S(4, 2) - S.S(3, 1) + S.S(3, 2)) / Math_Function_Library.Complex.Cplex(2, 0)
        Return CalcSdd21
    End Function

    ''' <summary>
    ''' Common-mode counterpart of CalcSdd21: both inputs and both outputs act in phase, so all four
    ''' transfer terms add.
    ''' </summary>
    Public Shared Function CalcScc21(ByVal S As Spara) As Math_Function_Library.Complex
        'Only valid for 4PSpara UnBalance
        CalcScc21 = (S.S(4, 1) + S.S(4, 2) + S.S(3, 1) + S.S(3, 2)) / Math_Function_Library.Complex.Cplex(2, 0)
        Return CalcScc21
    End Function

    ''' <summary>
    ''' Drives port 1 with a unit wave, shorts port 2 (a2 = -b2) and wires port 3 straight to port 4
    ''' (a4 = b3, a3 = b4). The wave returned at port 1 is then turned into an impedance against a
    ''' fixed 50 ohm reference.
    ''' </summary>
    Public Shared Function CalcZdiff(ByVal S As Spara) As Math_Function_Library.Complex
        Dim a, b, c, d, e, f, g As Math_Function_Library.Complex

        ' a, b and c come from the port 3 equation after a2 is eliminated through the short,
        ' giving e·a = b + c·d, where e = a4 and d = a3.
        a = Math_Function_Library.Complex.Cplex(1, 0) + S.S(2, 2) - S.S(3, 4) - S.S(2, 2) * S.S(3, 4) + S.S(2, 4) * S.S(3, 2)
        b = (Math_Function_Library.Complex.Cplex(1, 0) + S.S(2, 2)) * S.S(3, 1) - S.S(2, 1) * S.S(3, 2)
        c = (Math_Function_Library.Complex.Cplex(1, 0) + S.S(2, 2)) * S.S(3, 3) - S.S(2, 3) * S.S(3, 2)
        ' d is a3, solved from the port 4 equation once e and a2 are substituted.
        d = ((a * S.S(4, 1) + b * S.S(4, 4)) * (Math_Function_Library.Complex.Cplex(1, 0) + S.S(2, 2)) - (a * S.S(2, 1) + b * S.S(2, 4)) * S.S(4, 2)) / _
                ((a * (Math_Function_Library.Complex.Cplex(1, 0) - S.S(4, 3)) - c * S.S(4, 4)) * (Math_Function_Library.Complex.Cplex(1, 0) + S.S(2, 2)) + (c * S.S(2, 4) + a * S.S(2, 3)) * S.S(4, 2))
        ' e = a4, taken from the port 3 relation above.
        e = (b + c * d) / a
        ' f = -a2, which follows from b2 = -a2 at the shorted port.
        f = (S.S(2, 1) + e * S.S(2, 4) + d * S.S(2, 3)) / (Math_Function_Library.Complex.Cplex(1, 0) + S.S(2, 2))
        ' g = b1 with a1 = 1, the input reflection of the whole arrangement.
        g = S.S(1, 1) + e * S.S(1, 4) + d * S.S(1, 3) - f * S.S(1, 2)
        CalcZdiff = Math_Function_Library.Complex.Cplex(50, 0) * (Math_Function_Library.Complex.Cplex(1, 0) + g) / (Math_Function_Library.Complex.Cplex(1, 0) - g)
        Return CalcZdiff

    End Function

    ''' <summary>
    ''' Gauss-Jordan solve of 11 unknowns, with column 11 as the right-hand side. Ports 1 and 2 join
    ''' at an ideal three-way junction (-1/3 on its diagonal, 2/3 elsewhere) whose third arm carries
    ''' the unit drive; ports 3 and 4 join at a second such junction whose third arm is shorted.
    ''' </summary>
    Public Shared Function CalcZcom(ByVal S As Spara) As Math_Function_Library.Complex
        Dim i, j As Integer

        Dim m(10, 11) As Math_Function_Library.Complex

        For i = 0 To 10
            For j = 0 To 11
                m(i, j) = Math_Function_Library.Complex.Cplex(0, 0)
            Next
        Next

        ' Rows 0-2 describe the first junction: unknown 0 is the wave returned on the driven arm,
        ' and the -1/3 and 2/3 entries in column 11 are the unit drive's contribution.
        m(0, 0) = Math_Function_Library.Complex.Cplex(1, 0)
        m(0, 2) = Math_Function_Library.Complex.Cplex(-2 / 3, 0)
        m(0, 4) = Math_Function_Library.Complex.Cplex(-2 / 3, 0)
        m(0, 11) = Math_Function_Library.Complex.Cplex(-1 / 3, 0)

        m(1, 1) = Math_Function_Library.Complex.Cplex(1, 0)
        m(1, 2) = Math_Function_Library.Complex.Cplex(1 / 3, 0)
        m(1, 4) = Math_Function_Library.Complex.Cplex(-2 / 3, 0)
        m(1, 11) = Math_Function_Library.Complex.Cplex(2 / 3, 0)

        m(2, 2) = Math_Function_Library.Complex.Cplex(-2 / 3, 0)
        m(2, 3) = Math_Function_Library.Complex.Cplex(1, 0)
        m(2, 4) = Math_Function_Library.Complex.Cplex(1 / 3, 0)
        m(2, 11) = Math_Function_Library.Complex.Cplex(2 / 3, 0)


        ' Rows 3-6 are b = S·a, with unknowns 1, 3, 8 and 6 standing for a1 to a4 and unknowns 2,
        ' 4, 7 and 5 for b1 to b4.
        m(3, 1) = S.S(1, 1)
        m(3, 2) = Math_Function_Library.Complex.Cplex(-1, 0)
        m(3, 3) = S.S(1, 2)
        m(3, 6) = S.S(1, 4)
        m(3, 8) = S.S(1, 3)

        m(4, 1) = S.S(2, 1)
        m(4, 3) = S.S(2, 2)
        m(4, 4) = Math_Function_Library.Complex.Cplex(-1, 0)
        m(4, 6) = S.S(2, 4)
        m(4, 8) = S.S(2, 3)

        m(5, 1) = S.S(4, 1)
        m(5, 3) = S.S(4, 2)
        m(5, 5) = Math_Function_Library.Complex.Cplex(-1, 0)
        m(5, 6) = S.S(4, 4)
        m(5, 8) = S.S(4, 3)

        m(6, 1) = S.S(3, 1)
        m(6, 3) = S.S(3, 2)
        m(6, 6) = S.S(3, 4)
        m(6, 7) = Math_Function_Library.Complex.Cplex(-1, 0)
        m(6, 8) = S.S(3, 3)

        ' Rows 7-9 describe the second junction, which feeds a4 and a3 from b3, b4 and wave 10 of
        ' its third arm; row 10 sets x9 + x10 = 0, a short on that arm.
        m(7, 5) = Math_Function_Library.Complex.Cplex(-1 / 3, 0)
        m(7, 6) = Math_Function_Library.Complex.Cplex(-1, 0)
        m(7, 7) = Math_Function_Library.Complex.Cplex(2 / 3, 0)
        m(7, 10) = Math_Function_Library.Complex.Cplex(2 / 3, 0)

        m(8, 5) = Math_Function_Library.Complex.Cplex(2 / 3, 0)
        m(8, 7) = Math_Function_Library.Complex.Cplex(-1 / 3, 0)
        m(8, 8) = Math_Function_Library.Complex.Cplex(-1, 0)
        m(8, 10) = Math_Function_Library.Complex.Cplex(2 / 3, 0)

        m(9, 5) = Math_Function_Library.Complex.Cplex(2 / 3, 0)
        m(9, 7) = Math_Function_Library.Complex.Cplex(2 / 3, 0)
        m(9, 9) = Math_Function_Library.Complex.Cplex(-1, 0)
        m(9, 10) = Math_Function_Library.Complex.Cplex(-1 / 3, 0)

        m(10, 9) = Math_Function_Library.Complex.Cplex(1, 0)
        m(10, 10) = Math_Function_Library.Complex.Cplex(1, 0)

        ' There is no row swapping, so each diagonal entry, as changed by the earlier steps, must
        ' be nonzero when its row is reached. The j = i entry is skipped during division so the
        ' pivot stays available for the other columns, and only then is it set to 1.
        For i = 0 To 10
            For j = 0 To 11
                If (i <> j) Then
                    m(i, j) = m(i, j) / m(i, i)
                End If
            Next
            m(i, i) = Math_Function_Library.Complex.Cplex(1, 0)

            ' Column i is skipped here so that m(k,i) keeps its multiplier until the whole row is
            ' updated, after which it is cleared; once every row is done, column 11 holds the
            ' solution.
            For k As Integer = 0 To 10
                If (k <> i) Then
                    For j = 0 To 11
                        If (i <> j) Then
                            m(k, j) = m(k, j) - m(i, j) * m(k, i)
                        End If
                    Next
                    m(k, i) = Math_Function_Library.Complex.Cplex(0, 0)
                End If
            Next
        Next

        ' Unknown 0, the reflection at the driven arm, is converted with a fixed 50 ohm reference.
        Return Math_Function_Library.Complex.Cplex(50, 0) * (Math_Function_Library.Complex.Cplex(1, 0) + m(0, 11)) / (Math_Function_Library.Complex.Cplex(1, 0) - m(0, 11))
    End Function

    ''' <summary>
    ''' Uses the same Gauss-Jordan scheme on 9 unknowns, with column 9 as the right-hand side, and
    ''' reads only ports 1 to 3 of S. Port 1 gets a unit wave, and ports 2 and 3 feed a four-arm
    ''' network with ±1/2 coefficients that has one arm shorted and one arm loaded by Z.
    ''' </summary>
    Public Shared Function CalcSds21(ByVal S As Spara, ByVal Z As Math_Function_Library.Complex) As Math_Function_Library.Complex
        Dim i, j As Integer

        Dim m(8, 9) As Math_Function_Library.Complex

        For i = 0 To 8
            For j = 0 To 9
                m(i, j) = Math_Function_Library.Complex.Cplex(0, 0)
            Next
        Next

        ' Rows 0-2 give b1, b2 and b3 (unknowns 0-2) from a1 = 1 and from a2 and a3 (unknowns 3
        ' and 4); S11, S21 and S31 sit on the right-hand side as the drive.
        m(0, 0) = Math_Function_Library.Complex.Cplex(1, 0)
        m(0, 3) = Math_Function_Library.Complex.Cplex(-1, 0) * S.S(1, 2)
        m(0, 4) = Math_Function_Library.Complex.Cplex(-1, 0) * S.S(1, 3)
        m(0, 9) = S.S(1, 1)

        m(1, 1) = Math_Function_Library.Complex.Cplex(1, 0)
        m(1, 3) = Math_Function_Library.Complex.Cplex(-1, 0) * S.S(2, 2)
        m(1, 4) = Math_Function_Library.Complex.Cplex(-1, 0) * S.S(2, 3)
        m(1, 9) = S.S(2, 1)

        m(2, 2) = Math_Function_Library.Complex.Cplex(1, 0)
        m(2, 3) = Math_Function_Library.Complex.Cplex(-1, 0) * S.S(3, 2)
        m(2, 4) = Math_Function_Library.Complex.Cplex(-1, 0) * S.S(3, 3)
        m(2, 9) = S.S(3, 1)

        ' Rows 3-6: the four-arm network maps b2, b3 and the returned waves 7 and 8 into a2, a3
        ' and the outgoing waves 5 and 6.
        m(3, 1) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)
        m(3, 2) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)
        m(3, 3) = Math_Function_Library.Complex.Cplex(1, 0)
        m(3, 7) = Math_Function_Library.Complex.Cplex(1 / 2, 0)
        m(3, 8) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)

        m(4, 1) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)
        m(4, 2) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)
        m(4, 4) = Math_Function_Library.Complex.Cplex(1, 0)
        m(4, 7) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)
        m(4, 8) = Math_Function_Library.Complex.Cplex(1 / 2, 0)

        m(5, 1) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)
        m(5, 2) = Math_Function_Library.Complex.Cplex(1 / 2, 0)
        m(5, 5) = Math_Function_Library.Complex.Cplex(1, 0)
        m(5, 7) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)
        m(5, 8) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)

        m(6, 1) = Math_Function_Library.Complex.Cplex(1 / 2, 0)
        m(6, 2) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)
        m(6, 6) = Math_Function_Library.Complex.Cplex(1, 0)
        m(6, 7) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)
        m(6, 8) = Math_Function_Library.Complex.Cplex(-1 / 2, 0)

        ' Row 7 sets x7 = -x6, a short on that arm.
        m(7, 6) = Math_Function_Library.Complex.Cplex(1, 0)
        m(7, 7) = Math_Function_Library.Complex.Cplex(1, 0)

        ' Row 8 sets x8 = (Z-50)/(Z+50)·x5, the reflection of a load Z on the arm of unknown 5; Z
        ' = 50 makes the coefficient 0, a matched load.
        m(8, 5) = (Math_Function_Library.Complex.Cplex(50, 0) - Z) / (Math_Function_Library.Complex.Cplex(50, 0) + Z)
        m(8, 8) = Math_Function_Library.Complex.Cplex(1, 0)

        ' Same pivot rule as CalcZcom: no row swaps, and each diagonal must be nonzero when it is
        ' reached.
        For i = 0 To 8
            For j = 0 To 9
                If (i <> j) Then
                    m(i, j) = m(i, j) / m(i, i)
                End If
            Next
            m(i, i) = Math_Function_Library.Complex.Cplex(1, 0)

            For k As Integer = 0 To 8
                If (k <> i) Then
                    For j = 0 To 9
                        If (i <> j) Then
                            m(k, j) = m(k, j) - m(i, j) * m(k, i)
                        End If
                    Next
                    m(k, i) = Math_Function_Library.Complex.Cplex(0, 0)
                End If
            Next
        Next

        ' Unknown 5 is the wave heading into the load. Scaling it by sqrt(1-|Γ|²), with Γ =
        ' (Z-50)/(Z+50), accounts for the fraction of power Z absorbs from a 50 ohm line. Z = 50
        ' gives a factor of 1, and Z = 150 gives |Γ| = 0.5 and a factor of about 0.866.
        Return m(5, 9) * Math_Function_Library.Complex.Cplex(Math.Sqrt(1 - Math.Pow(Math_Function_Library.Complex.ImAbs((Z - Math_Function_Library.Complex.Cplex(50, 0)) / (Z + Math_Function_Library.Complex.Cplex(50, 0))), 2)), 0)

    End Function

    ''' <summary>
    ''' Needs a two-port sweep with at least two points; when it has fewer, and on the early exits
    ''' below, Ceq is left unchanged.
    ''' </summary>
    Public Shared Sub FitToC_Eq_ESModel(ByVal TSDat As Touchstone_File_Library.TSData, ByRef Ceq As C_Eq_ESModel, _
                                 Optional ByVal CFlag As Boolean = False, Optional ByVal LFlag As Boolean = False)
        If TSDat.NumPorts <> 2 Or TSDat.NumPoints <= 1 Then
            Exit Sub
        End If

        Dim FreqType As String
        Dim i, j, k, n, MinIndex As Integer
        Dim sum, Cmin, Cmax, Cap() As Double

        Dim ff, LArray() As Double
        Dim FBLMin(), FBLMax(), FBL As Double
        Dim Flag As Boolean

        ' Probes FreqArray(0) so that an unallocated frequency array ends the fit quietly instead
        ' of raising an error.
        On Error Resume Next
        ff = TSDat.FreqArray(0)
        If Err.Number > 0 Then
            On Error GoTo 0
            Exit Sub
        End If
        On Error GoTo 0

        ' Saved so that the unit can be restored after the hertz conversion.
        FreqType = TSDat.FreqType

        Flag = True
        Touchstone_File_Library.TS_UnitTransform(TSDat, Touchstone_File_Library.TS_HZ)
        ' Walks up from point 1 while Im(S11) stays negative, which is capacitive for a series
        ' element. j ends as the last such point, or as the final point if the sign never changes;
        ' point 0 is never tested.
        i = 1
        Do While (Math_Function_Library.Complex.Imaginary(TSDat.DataArray(i, 1, 1)) < 0)
            i = i + 1
            If i = TSDat.NumPoints Then
                Exit Do
            End If
        Loop

        j = i - 1
        ' With fewer than 12 capacitive points (indices 0..j) there is too little data for the
        ' 11-point averages, so the unit is restored and the fit gives up.
        If (j <= 10) Then
            Touchstone_File_Library.TS_UnitTransform(TSDat, FreqType)
            Exit Sub
        End If

        ' ESR is the resistance at the last capacitive point, just before Im(S11) changes sign.
        Ceq.ESR = Math_Function_Library.Complex.ImReal(CalcZ_2P_Series(TSDat.DataArray(j, 1, 1), Math_Function_Library.Complex.Cplex(TSDat.RefRes, 0)))

        ' Cap(0..j) holds the series capacitance of each point.
        ReDim Cap(j)

        For i = 0 To j
            Cap(i) = CalcC(CalcZ_2P_Series(TSDat.DataArray(i, 1, 1), Math_Function_Library.Complex.Cplex(TSDat.RefRes, 0)), TSDat.FreqArray(i))
        Next

        '------------------------------------------------------------------------------------------------------------------------------------------
        Cmin = 1.0E+20
        ' Cmin and Cmax track the extreme 11-point moving averages centred at i = 5 up to j-5,
        ' which keeps every window inside Cap.
        Cmax = -1.0E+20
        i = 5

        Do While (Flag)
            sum = 0.0#
            k = 0
            ' k counts consecutive rises of Cap within the current window, resets at each
            ' non-rise, and restarts at 0 for every window.
            For n = i - 5 To i + 5
                sum = sum + Cap(n)
                ' Point j has no next point to rise to.
                If (n < j AndAlso Cap(n + 1) > Cap(n)) Then
                    k = k + 1
                Else
                    k = 0
                End If

                ' Five rises in a row, at a centre above 5% of the last capacitive frequency, end
                ' the scan once this window's average has been recorded. Example: with f(j) = 100
                ' MHz, the test only applies to centres above 5 MHz.
                If (k = 5 And TSDat.FreqArray(i) > TSDat.FreqArray(j) * 0.05) Then
                    Flag = False
                End If
            Next
            sum = sum / 11

            If (sum < Cmin) Then
                Cmin = sum
            End If

            If (sum > Cmax) Then
                Cmax = sum
            End If

            ' Otherwise the scan stops at the last window that fits, centred at j-5.
            If (i = j - 5) Then
                Flag = False
            End If
            i = i + 1
        Loop

        ' CFlag selects the largest average instead of the smallest.
        If (CFlag) Then
            Ceq.C = Cmax
        Else
            Ceq.C = Cmin
        End If

        ' ESL comes from the inductive region only when requested and when at least one point lies
        ' above j; LArray(i) holds the inductance at point i+j+1.
        If (LFlag And TSDat.NumPoints > j + 1) Then
            ReDim LArray(TSDat.NumPoints - j - 2)

            For i = 0 To TSDat.NumPoints - j - 2
                LArray(i) = CalcL(CalcZ_2P_Series(TSDat.DataArray(i + j + 1, 1, 1), Math_Function_Library.Complex.Cplex(TSDat.RefRes, 0)), TSDat.FreqArray(i + j + 1))
            Next

            ' Splits the points above j into windows spanning under half a decade and records each
            ' window's minimum and maximum. Each next window starts at the first point at least
            ' 0.1 decade above the current start. Example: at 25 points per decade (0.04 decade
            ' apart), a window holds 13 points and the next one starts 3 points later.
            ReDim FBLMin(0)
            ReDim FBLMax(0)
            i = 0
            n = 0
            Do While (n < TSDat.NumPoints - j - 1)
                FBLMin(UBound(FBLMin)) = 1.0E+20
                FBLMax(UBound(FBLMax)) = -1.0E+20

                ' n runs to the end of the current window, and reaching the last point ends both
                ' loops.
                n = i
                Do While ((Math.Log(TSDat.FreqArray(n + j + 1)) - Math.Log(TSDat.FreqArray(i + j + 1))) / Math.Log(10) < 0.5)
                    If (LArray(n) < FBLMin(UBound(FBLMin))) Then
                        FBLMin(UBound(FBLMin)) = LArray(n)
                    End If

                    If (LArray(n) > FBLMax(UBound(FBLMax))) Then
                        FBLMax(UBound(FBLMax)) = LArray(n)
                    End If
                    n = n + 1
                    If (n = TSDat.NumPoints - j - 1) Then
                        Exit Do
                    End If
                Loop

                ' A new slot is added only while points remain, so the final window is the one
                ' that reached the end.
                If (n < TSDat.NumPoints - j - 1) Then
                    ReDim Preserve FBLMin(UBound(FBLMin) + 1)
                    ReDim Preserve FBLMax(UBound(FBLMax) + 1)

                    k = i + 1
                    Do While ((Math.Log(TSDat.FreqArray(k + j + 1)) - Math.Log(TSDat.FreqArray(i + j + 1))) / Math.Log(10) < 0.1)
                        k = k + 1
                    Loop
                    i = k
                End If
            Loop

            ' Picks the flattest window, the one with the smallest max-min spread; its midpoint
            ' becomes ESL.
            FBL = 1.0E+20
            For i = 0 To UBound(FBLMin)
                If (FBL > FBLMax(i) - FBLMin(i)) Then
                    FBL = FBLMax(i) - FBLMin(i)
                    MinIndex = i
                End If
            Next

            Ceq.ESL = (FBLMax(MinIndex) + FBLMin(MinIndex)) / 2

            ' A spread above 5% of the estimate means there is no flat region, so the fallback
            ' below is used. LFlag is ByVal, so clearing it only steers this routine.
            If (FBL > Ceq.ESL * 0.05) Then
                LFlag = False
            End If
        Else
            LFlag = False
        End If

        If (LFlag = False) Then
            ' Im(S11) changed sign after j, so f(j) is taken as the resonance, where ω²·L·C = 1.
            If (j <> TSDat.NumPoints - 1) Then
                Ceq.ESL = 1 / ((2 * PI * TSDat.FreqArray(j)) ^ 2 * Ceq.C)
            Else
                ' When the sweep never changes sign, the reactance at f(j) is -1/(ωCap(j)) = ωL -
                ' 1/(ωC), so L = (1/C - 1/Cap(j))/ω². The ^ operator binds first, so this reads
                ' (1/ω²)·(1/C - 1/Cap(j)).
                Ceq.ESL = 1 / (2 * PI * TSDat.FreqArray(j)) ^ 2 * (1 / Ceq.C - 1 / Cap(j))
            End If
        End If

        ' Restores the caller's frequency unit.
        Touchstone_File_Library.TS_UnitTransform(TSDat, FreqType)

    End Sub

    ''' <summary>
    ''' Mirrors the capacitor fit for an inductor: L comes from the low-frequency plateau of
    ''' per-point inductance, and EPR and EPC come from the last inductive point or from the
    ''' capacitive region above it. A negative Rdc, the default, means it is measured at the first
    ''' point.
    ''' </summary>
    Public Shared Sub FitToL_Eq_EPModel(ByVal TSDat As Touchstone_File_Library.TSData, ByRef Leq As L_Eq_EPModel, _
                                 Optional ByVal Rdc As Double = -1, Optional ByVal LFlag As Boolean = False, Optional ByVal CFlag As Boolean = False)
        If TSDat.NumPorts <> 2 Or TSDat.NumPoints <= 1 Then
            Exit Sub
        End If

        Dim FreqType As String
        Dim Zreal, Zimag As Double
        Dim i, j, k, n, MinIndex As Integer
        Dim sum, Lmin, Lmax, Ldc() As Double

        Dim ff, CArray() As Double
        Dim FBLMin(), FBLMax(), FBL As Double
        Dim Flag As Boolean

        On Error Resume Next
        ff = TSDat.FreqArray(0)
        If Err.Number > 0 Then
            On Error GoTo 0
            Exit Sub
        End If
        On Error GoTo 0

        FreqType = TSDat.FreqType

        Flag = True
        Touchstone_File_Library.TS_UnitTransform(TSDat, Touchstone_File_Library.TS_HZ)

        If (Rdc < 0) Then
            ' Point 0 is taken as the one closest to DC.
            Leq.Rdc = Math_Function_Library.Complex.ImReal(CalcZ_2P_Series(TSDat.DataArray(0, 1, 1), Math_Function_Library.Complex.Cplex(TSDat.RefRes, 0)))
        Else
            Leq.Rdc = Rdc
        End If

        ' Finds the last point with Im(S11) > 0, which is inductive for a series element; point 0
        ' is never tested.
        i = 1
        Do While (Math_Function_Library.Complex.Imaginary(TSDat.DataArray(i, 1, 1)) > 0)
            i = i + 1
            If i = TSDat.NumPoints Then
                Exit Do
            End If
        Loop

        j = i - 1
        If (j <= 10) Then
            Touchstone_File_Library.TS_UnitTransform(TSDat, FreqType)
            Exit Sub
        End If

        ' Series impedance at the last inductive point, with Rdc removed from the real part.
        Zreal = Math_Function_Library.Complex.ImReal(CalcZ_2P_Series(TSDat.DataArray(j, 1, 1), Math_Function_Library.Complex.Cplex(TSDat.RefRes, 0))) - Leq.Rdc
        Zimag = Math_Function_Library.Complex.Imaginary(CalcZ_2P_Series(TSDat.DataArray(j, 1, 1), Math_Function_Library.Complex.Cplex(TSDat.RefRes, 0)))

        ' The parallel equivalent of R + jX has conductance R/(R²+X²), so EPR = (R²+X²)/R.
        ' Example: R = 100 and X = 100 give 200 ohms.
        Leq.EPR = (Zreal ^ 2 + Zimag ^ 2) / Zreal
        ReDim Ldc(j)

        ' A zero-frequency point would make CalcL divide by zero, so it takes the value of the
        ' next point instead.
        For i = 0 To j
            If (TSDat.FreqArray(i) = 0) Then
                Ldc(i) = CalcL(CalcZ_2P_Series(TSDat.DataArray(i + 1, 1, 1), Math_Function_Library.Complex.Cplex(TSDat.RefRes, 0)), TSDat.FreqArray(i + 1))
            Else
                Ldc(i) = CalcL(CalcZ_2P_Series(TSDat.DataArray(i, 1, 1), Math_Function_Library.Complex.Cplex(TSDat.RefRes, 0)), TSDat.FreqArray(i))
            End If
        Next

        ' Runs the same 11-point moving-average scan as the capacitor fit, ended by a run of five
        ' rises past 5% of f(j) or by the last window that fits.
        Lmin = 1.0E+20
        Lmax = -1.0E+20
        i = 5

        Do While (Flag)
            sum = 0.0#
            k = 0
            For n = i - 5 To i + 5
                sum = sum + Ldc(n)
                If (n < j AndAlso Ldc(n + 1) > Ldc(n)) Then
                    k = k + 1
                Else
                    k = 0
                End If

                If (k = 5 And TSDat.FreqArray(i) > TSDat.FreqArray(j) * 0.05) Then
                    Flag = False
                End If
            Next
            sum = sum / 11

            If (sum < Lmin) Then
                Lmin = sum
            End If

            If (sum > Lmax) Then
                Lmax = sum
            End If

            If (i = j - 5) Then
                Flag = False
            End If
            i = i + 1
        Loop

        ' LFlag selects the largest average instead of the smallest.
        If (LFlag) Then
            Leq.L = Lmax
        Else
            Leq.L = Lmin
        End If

        ' EPC comes from the capacitive region above j, using the same half-decade windows;
        ' CArray(i) holds the capacitance at point i+j+1.
        If (CFlag And TSDat.NumPoints > j + 1) Then
            ReDim CArray(TSDat.NumPoints - j - 2)

            For i = 0 To TSDat.NumPoints - j - 2
                CArray(i) = CalcC(CalcZ_2P_Series(TSDat.DataArray(i + j + 1, 1, 1), Math_Function_Library.Complex.Cplex(TSDat.RefRes, 0)), TSDat.FreqArray(i + j + 1))
            Next

            ReDim FBLMin(0)
            ReDim FBLMax(0)
            i = 0
            n = 0
            Do While (n < TSDat.NumPoints - j - 1)
                FBLMin(UBound(FBLMin)) = 1.0E+20
                FBLMax(UBound(FBLMax)) = -1.0E+20

                n = i
                Do While ((Math.Log(TSDat.FreqArray(n + j + 1)) - Math.Log(TSDat.FreqArray(i + j + 1))) / Math.Log(10) < 0.5)
                    If (CArray(n) < FBLMin(UBound(FBLMin))) Then
                        FBLMin(UBound(FBLMin)) = CArray(n)
                    End If

                    If (CArray(n) > FBLMax(UBound(FBLMax))) Then
                        FBLMax(UBound(FBLMax)) = CArray(n)
                    End If
                    n = n + 1
                    If (n = TSDat.NumPoints - j - 1) Then
                        Exit Do
                    End If
                Loop

                If (n < TSDat.NumPoints - j - 1) Then
                    ReDim Preserve FBLMin(UBound(FBLMin) + 1)
                    ReDim Preserve FBLMax(UBound(FBLMax) + 1)

                    k = i + 1
                    Do While ((Math.Log(TSDat.FreqArray(k + j + 1)) - Math.Log(TSDat.FreqArray(i + j + 1))) / Math.Log(10) < 0.1)
                        k = k + 1
                    Loop
                    i = k
                End If
            Loop

            FBL = 1.0E+20
            For i = 0 To UBound(FBLMin)
                If (FBL > FBLMax(i) - FBLMin(i)) Then
                    FBL = FBLMax(i) - FBLMin(i)
                    MinIndex = i
                End If
            Next

            ' EPC is set to the midpoint of the flattest window.
            Leq.EPC = (FBLMax(MinIndex) + FBLMin(MinIndex)) / 2

            ' A spread above 5% rejects the window-based value; CFlag is ByVal, so clearing it
            ' only affects this routine.
            If (FBL > Leq.EPC * 0.05) Then
                CFlag = False
            End If
        Else
            CFlag = False
        End If

        ' Fallback at the last inductive point, with L, EPR and EPC in parallel after Rdc. The
        ' susceptance there is ωC - 1/(ωL) = -X/(R²+X²), so C = 1/(ω²L) - X/(ω(R²+X²)).
        If (CFlag = False) Then
            Leq.EPC = 1 / ((2 * PI * TSDat.FreqArray(j)) ^ 2 * Leq.L) - Zimag / ((2 * PI * TSDat.FreqArray(j)) * (Zreal ^ 2 + Zimag ^ 2))
        End If

        ' Restores the caller's frequency unit.
        Touchstone_File_Library.TS_UnitTransform(TSDat, FreqType)

    End Sub

    ''' <summary>
    ''' Cascades port 2 of s1 into port 1 of s2, summing the repeated bounces between s1's S22 and
    ''' s2's S11 as 1/(1 - S22·S11). The result is returned through the function name. Example: if
    ''' s2 is matched (S11 = 0), the result has S11 = s1.S11 and S21 = s1.S21·s2.S21.
    ''' </summary>
    Public Shared Function ComposeSpara(ByVal s1 As Spara, ByVal s2 As Spara) As Spara
        Dim a, b As Math_Function_Library.Complex

        ComposeSpara.S = New Math_Function_Library.Complex(2, 2) {}

        ' a is the wave entering s2 for each unit wave into s1's port 1, and b is the part of it
        ' reflected back into s1.
        a = s1.S(2, 1) / (Math_Function_Library.Complex.Cplex(1, 0) - s2.S(1, 1) * s1.S(2, 2))
        b = a * s2.S(1, 1)

        ComposeSpara.S(1, 1) = s1.S(1, 1) + b * s1.S(1, 2)
        ComposeSpara.S(2, 1) = a * s2.S(2, 1)

        ' Repeats the steps from the port 2 side to get S22 and S12.
        a = s2.S(1, 2) / (Math_Function_Library.Complex.Cplex(1, 0) - s1.S(2, 2) * s2.S(1, 1))
        b = a * s1.S(2, 2)

        ComposeSpara.S(2, 2) = s2.S(2, 2) + b * s2.S(2, 1)
        ComposeSpara.S(1, 2) = a * s1.S(1, 2)
    End Function

    ''' <summary>
    ''' Builds a two-port in which s hangs as a shunt branch: one of its ports is shorted, and the
    ''' other is the third arm of an ideal three-way junction that joins the new ports. Example: a
    ''' branch reflection of -1 gives S11 = -1 and S21 = 0, while +1 gives S11 = 0 and S21 = 1.
    ''' </summary>
    Public Shared Function GetShuntSpara(ByVal s As Spara) As Spara
        Dim a, b, d As Math_Function_Library.Complex

        GetShuntSpara.S = New Math_Function_Library.Complex(2, 2) {}

        ' With port 2 shorted (a2 = -b2), the branch reflection at port 1 is Γ = S11 - S12·S21/(1
        ' + S22), and d is the subtracted term.
        d = s.S(2, 1) * s.S(1, 2) / (Math_Function_Library.Complex.Cplex(1, 0) + s.S(2, 2))
        ' A junction whose third arm is loaded by Γ gives S11' = -1/3 + (4/9)Γ/(1 + Γ/3), where a
        ' = 1 + Γ/3 and b = (2/3)Γ/a.
        a = Math_Function_Library.Complex.Cplex(1, 0) + Math_Function_Library.Complex.Cplex(1 / 3, 0) * s.S(1, 1) - Math_Function_Library.Complex.Cplex(1 / 3, 0) * d
        b = (Math_Function_Library.Complex.Cplex(2 / 3, 0) * s.S(1, 1) - Math_Function_Library.Complex.Cplex(2 / 3, 0) * d) / a

        GetShuntSpara.S(1, 1) = Math_Function_Library.Complex.Cplex(-1 / 3, 0) + Math_Function_Library.Complex.Cplex(2 / 3, 0) * b
        GetShuntSpara.S(2, 1) = Math_Function_Library.Complex.Cplex(2 / 3, 0) + Math_Function_Library.Complex.Cplex(2 / 3, 0) * b

        ' The second half shorts port 1 instead and uses the port 2 reflection to get S22 and S12.
        d = s.S(1, 2) * s.S(2, 1) / (Math_Function_Library.Complex.Cplex(1, 0) + s.S(1, 1))
        a = Math_Function_Library.Complex.Cplex(1, 0) + Math_Function_Library.Complex.Cplex(1 / 3, 0) * s.S(2, 2) - Math_Function_Library.Complex.Cplex(1 / 3, 0) * d
        b = (Math_Function_Library.Complex.Cplex(2 / 3, 0) * s.S(2, 2) - Math_Function_Library.Complex.Cplex(2 / 3, 0) * d) / a

        GetShuntSpara.S(2, 2) = Math_Function_Library.Complex.Cplex(-1 / 3, 0) + Math_Function_Library.Complex.Cplex(2 / 3, 0) * b
        GetShuntSpara.S(1, 2) = Math_Function_Library.Complex.Cplex(2 / 3, 0) + Math_Function_Library.Complex.Cplex(2 / 3, 0) * b
    End Function
End Class
