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
        Assert.Equal(401, AttGp.Dat(0).y.Length)
        Assert.True(F.AttGExpand.Enabled)
        Assert.True(InkOf(F.AttG) > 1000)
        Assert.True(InkOf(F.Item3G) > 1000)
    End Sub

    <Fact>
    Public Sub MissingDatabaseIsReportedAndTheWindowCloses()
        Dim Saved As String = ThisProg_e.DBFile
        Dim Shown As String = ""
        Dim Dismiss As New Timer With {.Interval = 200}
        AddHandler Dismiss.Tick, Sub()
                                     For Each Box As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                         If Not TypeOf Box Is SelbeLio.SelbeLio Then
                                             Shown = Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box)
                                             Box.Close()
                                         End If
                                     Next
                                 End Sub
        ThisProg_e.DBFile = Path.Combine(Path.GetTempPath(), "NoSuch.dsm")
        Try
            Assert.Equal(DBModule.No_DBFile, DBModule.ReadDBFile(ThisProg_e.DBFile, Nothing, Nothing, Nothing, Nothing))
            Dismiss.Start()
            Dim F = StartProgram()
            Assert.Contains("NoSuch.dsm is not found", Shown)
            Assert.False(F.Visible)
        Finally
            Dismiss.Stop()
            ThisProg_e.DBFile = Saved
            SelbeLio.My.MyProject.Forms.SelbeLio = Nothing
        End Try
    End Sub

End Class
