''' <summary>
''' Drives the main window the way a user does: each test starts it with StartProgram, sets a
''' control's Checked, SelectedIndex or Text, and then reads the labels and the shared graph data
''' that the window's handlers have updated by the time the setter returns (AttGp, Imp1Gp, Imp2Gp,
''' Imp3Gp). StartProgram clears the default form instance and the remembered selections, so no test
''' inherits another's choices. Answering closes the dialogs a step opens and gathers their texts.
''' FirstOf turns a product code into the first matching name in ILTable's order; codes 1, 2 and 3
''' are the ones MakeDB gives capacitors, inductors and beads.
''' </summary>
Public Class WindowTests

    Private Shared Function FirstOf(ByVal Prod As Byte) As String
        Return ILTable.Itemname(Array.IndexOf(ILTable.ProdCode, Prod))
    End Function

    <Fact>
    Public Sub StartShowsTTypeWithFirstPartsAndAttenuation()
        Dim F = StartProgram()
        Assert.True(F.TButton.Checked)
        Assert.True(F.T_Filter_Pic.Visible)
        Assert.Equal(FirstOf(2), F.Item1Name.Text)
        Assert.Equal(FirstOf(2), F.Item2Name.Text)
        Assert.Equal(FirstOf(1), F.Item3Name.Text)
        Assert.Equal(FirstOf(2), F.ItemBox.Text)
        ' The attenuation curve is expected to hold 401 points.
        Assert.Equal(401, AttGp.Dat(0).y.Length)
        Assert.True(F.AttGExpand.Enabled)
        ' More than 1000 non-white pixels shows that a graph was drawn, without checking its
        ' shape.
        Assert.True(InkOf(F.AttG) > 1000)
        Assert.True(InkOf(F.Item3G) > 1000)
    End Sub

    <Fact>
    Public Sub MissingDatabaseIsReportedAndTheWindowCloses()
        Dim Saved As String = ThisProg_e.DBFile
        ThisProg_e.DBFile = Path.Combine(Path.GetTempPath(), "NoSuch.dsm")
        Try
            Dim F As SelbeLio.SelbeLio = Nothing
            Dim Shown = Answering(Sub() F = StartProgram())
            ' Exactly one dialog must appear, and its text must name the missing file.
            Assert.Contains("NoSuch.dsm is not found", Assert.Single(Shown))
            Assert.False(F.Visible)
        Finally
            ThisProg_e.DBFile = Saved
            ' Clearing the default instance makes the next StartProgram build a new form instead
            ' of reusing this hidden one.
            SelbeLio.My.MyProject.Forms.SelbeLio = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub FilterTypeChangesTheCircuitAndLayouts()
        Dim F = StartProgram()
        F.PIButton.Checked = True
        Assert.Equal({"C1", "C2", "L"}, {F.Item1Label.Text, F.Item2Label.Text, F.Item3Label.Text})
        Assert.True(F.PI_Filter_Pic.Visible And Not F.T_Filter_Pic.Visible)
        ' After the switch to PI, Imp1Gp and Imp2Gp have a highest Dat index of 1 and Imp3Gp has
        ' 2.
        Assert.Equal({1, 1, 2}, {UBound(Imp1Gp.Dat), UBound(Imp2Gp.Dat), UBound(Imp3Gp.Dat)})
        Assert.Equal(FirstOf(1), F.Item1Name.Text)
        Assert.Equal(FirstOf(2), F.Item3Name.Text)
        ' The L type leaves the first item slot empty, so its name is hidden, a no-data marker
        ' shows, its expand button is disabled and oPartsBox offers only L and C.
        F.LButton.Checked = True
        Assert.False(F.Item1Name.Visible)
        Assert.True(F.Item1GNoData.Visible)
        Assert.False(F.Item1GExpand.Enabled)
        Assert.Equal({"L", "C"}, F.oPartsBox.Items.Cast(Of String).ToArray())
        Assert.True(F.AttGExpand.Enabled)
    End Sub

    <Fact>
    Public Sub CategoryFiltersThePartsAndAPartChangesTheGraphs()
        Dim F = StartProgram()
        ' Clone keeps a copy, because the comparison needs the curve as it was before the change.
        Dim Att As Double() = AttGp.Dat(0).y.Clone()
        F.CatBox.SelectedIndex = 2
        Dim Cls As Byte = DBModule.GetClsCode(ClsTable, F.CatBox.Text)
        Dim Listed = F.ItemBox.Items.Cast(Of String).ToArray()
        ' ItemBox must list exactly the ILTable names of the chosen class, in table order.
        Assert.Equal(ILTable.Itemname.Where(Function(n, i) ILTable.ClsCode(i) = Cls), Listed)
        F.ItemBox.SelectedIndex = 1
        Assert.Equal(Listed(1), F.Item1Name.Text)
        Assert.Equal(Listed(1), Imp1Gp.gTitle)
        Assert.NotEqual(Att, AttGp.Dat(0).y)
    End Sub

    <Fact>
    Public Sub KindBoxSwitchesToABeadAndBack()
        Dim F = StartProgram()
        F.ItemBox.SelectedIndex = 2
        Dim Chosen As String = F.Item1Name.Text
        ' KindBox index 1 puts the first bead into item 1 and relabels the characteristic
        ' "Impedance"; going back to index 0 must restore the earlier choice in both the name and
        ' ItemBox.
        F.KindBox.SelectedIndex = 1
        Assert.Equal(FirstOf(3), F.Item1Name.Text)
        Assert.Equal("Impedance", F.ECharLabel.Text)
        F.KindBox.SelectedIndex = 0
        Assert.Equal(Chosen, F.Item1Name.Text)
        Assert.Equal(Chosen, F.ItemBox.Text)
    End Sub

    <Fact>
    Public Sub TerminationChangesTheAttenuationAndWrongTextReturns()
        Dim F = StartProgram()
        Dim Att As Double() = AttGp.Dat(0).y.Clone()
        F.R1Value.Text = "100"
        ' vR1 is a shared field that StartProgram resets to 50, so 100 here comes from the text
        ' change.
        Assert.Equal(100.0, vR1)
        Assert.NotEqual(Att, AttGp.Dat(0).y)
        For Each Wrong As String In {"abc", "-5", ""}
            Dim Shown = Answering(Sub()
                                      F.R1Value.Text = Wrong
                                      ' No focus moves in the test, so OnLeave is invoked through
                                      ' reflection to run the check on leaving the box; each bad
                                      ' text must give one dialog and put back the last good value
                                      ' "100".
                                      GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F.R1Value, {EventArgs.Empty})
                                  End Sub)
            Assert.Single(Shown)
            Assert.Equal("100", F.R1Value.Text)
        Next
    End Sub

    <Fact>
    Public Sub CopyButtonMakesTheNamesEqual()
        Dim F = StartProgram()
        F.oPartsBox.SelectedIndex = 1
        F.ItemBox.SelectedIndex = 3
        Assert.NotEqual(F.Item1Name.Text, F.Item2Name.Text)
        ' After the click the two item names match, and Imp1Gp's title follows Item1Name.
        F.Item1toItem2Button.PerformClick()
        Assert.Equal(F.Item2Name.Text, F.Item1Name.Text)
        Assert.Equal(F.Item1Name.Text, Imp1Gp.gTitle)
    End Sub

    <Fact>
    Public Sub LabelBoxChangesTheLabelMode()
        Dim F = StartProgram()
        F.wLabel.Checked = True
        ' Checking wLabel sets Labelmode 2 on the first two impedance graphs, 4 on the third and a
        ' nonzero value on the attenuation graph; unchecking it sets the attenuation graph back to
        ' 0.
        Assert.Equal({2, 2, 4}, {Imp1Gp.Labelmode, Imp2Gp.Labelmode, Imp3Gp.Labelmode})
        Assert.NotEqual(0, AttGp.Labelmode)
        F.wLabel.Checked = False
        Assert.Equal(0, AttGp.Labelmode)
    End Sub

    <Fact>
    Public Sub LabelsStayInPlaceThroughChanges()
        Dim F = StartProgram()
        Dim Start = {F.Item1GLabel.Left, F.ECharLabel.Left, F.Item1Name.Left}
        Dim First As Integer = F.ItemBox.Items.IndexOf(F.ItemBox.Text)
        ' Two rounds of switching the filter type and the part and back must leave Item1GLabel and
        ' ECharLabel exactly where they started.
        For Each Turn As Integer In {1, 2}
            F.PIButton.Checked = True
            F.TButton.Checked = True
            F.ItemBox.SelectedIndex = Turn + 1
            F.ItemBox.SelectedIndex = First
        Next
        Assert.Equal({Start(0), Start(1)}, {F.Item1GLabel.Left, F.ECharLabel.Left})
        ' ChangeLabelText rounds the half pixel of an odd width change: one pixel either way.
        Assert.InRange(F.Item1Name.Left, Start(2) - 1, Start(2) + 1)
    End Sub

End Class
