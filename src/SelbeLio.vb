''' <summary>
''' Drives the filter simulator's main window. On load it reads the parts database into the shared
''' tables and prepares box lists, graph settings and circuit pictures. It then checks TButton, so
''' FilterType_CheckedChanged builds the first circuit and display. Each circuit type decides
''' whether positions 1 to 3 plot inductor-kind or capacitor-kind impedance, and the L type leaves
''' position 1 unused. Box, item and termination events hand off to shared helper routines, gated by
''' the shared event flags. Expand, save and export each share one handler that finds its control by
''' place in fixed arrays, whose orders must agree.
''' </summary>
Public Class SelbeLio

#Region "Declarations..."
    'データベースの内容
    Public Shared HInfo As DBModule.HeaderInfo
    ''' <summary>
    ''' Product names; ILTable.ProdCode counts from 1 into this table, so code 1 is ProdName(0).
    ''' </summary>
    Public Shared PDTable As DBModule.ProdDefTable
    Public Shared ClsTable As DBModule.ProdDefTable
    Public Shared ILTable As DBModule.ItemListTable

    ' The remembered selections of the 12 slots (see ReLoadBoxList) and the slot in use of each
    ' position that has two kinds.
    Public Shared sCat(11), sSize(11), sChr(11), sItem(11) As String
    Public Shared T1, T2, T3, PI1 As Integer

    '終端抵抗
    Public Shared vR1 As Double = 50.0
    ''' <summary>
    ''' Both terminations start at 50; typing passes them to ReflectTermInput, and leaving the box
    ''' passes them to JudgeTextInput.
    ''' </summary>
    Public Shared vR2 As Double = 50.0

    ' A handler does its job only while its flag is on; the code turns the flags off while it
    ' refills a box itself.
    Public Shared oPartsEventFlag, KindEventFlag, CBoxEventFlag, CBoxTextEventFlag As Boolean

    ''' <summary>
    ''' Position graphs 1 to 3 get their kind anew on each circuit change, while AttGp is set once
    ''' at load.
    ''' </summary>
    Public Shared Imp1Gp, Imp2Gp, Imp3Gp, AttGp As GDraw_e.GraphParameters

    '回路図エリアの縦のずれ
    Public Shared Ycor As Integer = 0
    'Graph_eに表示するグラフ(1-4)
    Public Shared gExpanded As Integer
#End Region

    Private Sub SelbeLio_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ReadDBFile fills all four shared tables and returns a status byte; only No_Error lets
        ' loading go on.
        Dim Status As Byte = ReadDBFile(DBFile, HInfo, PDTable, ClsTable, ILTable)
        If Status <> No_Error Then
            ' Each size check has its own message, and any other status falls to the general one.
            Select Case Status
                Case No_DBFile
                    MsgBox("The database file " & DBFile & " is not found.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
                Case File_Size_Short
                    MsgBox("The database file is too short.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
                Case Header_Size_Error
                    MsgBox("The header size of the database file is wrong.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
                Case ProdDef_Size_Error
                    MsgBox("The product table size of the database file is wrong.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
                Case Cls_Size_Error
                    MsgBox("The class table size of the database file is wrong.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
                Case ItemList_Size_Error
                    MsgBox("The item list size of the database file is wrong.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
                Case Else
                    MsgBox("The database file cannot be read.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
            End Select
            ' Closing and returning at once keeps the setup below from running on tables that were
            ' not read.
            Me.Close()
            Return
        End If
        ' These run before TButton is checked, so the circuit change it triggers finds items, box
        ' lists, attenuation graph settings and circuit pictures ready.
        InitsItems()
        MakeInitBoxList()
        SetAttGraphParam(AttGp, wLabel.Checked)
        InitCirPics()
        ' FilterType_CheckedChanged lays out the T type circuit and shows its first parts.
        TButton.Checked = True
        ' The terminations answer typing once InitMainDisp has filled them and the parts.
        AddHandler R1Value.TextChanged, AddressOf R1Value_TextChanged
        AddHandler R2Value.TextChanged, AddressOf R2Value_TextChanged
    End Sub

    '----回路タイプの変更----
    Private Sub FilterType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TButton.CheckedChanged, PIButton.CheckedChanged, LButton.CheckedChanged
        ' Both the button turned off and the one turned on raise this event; returning for the
        ' unchecked one rebuilds the circuit once per change. Sender is Object, so Checked is read
        ' late-bound.
        If Not sender.Checked Then Return
        ' The old circuit is hidden before ChangeCircuit and shown again only after the graph
        ' kinds below fit the new type.
        HideCircuit()
        ChangeCircuit()
        ' T type: positions 1 and 2 plot inductor impedance, position 3 capacitor; the PI type is
        ' the reverse.
        If TButton.Checked Then
            SetLImpGraphParam(Imp1Gp, wLabel.Checked)
            SetLImpGraphParam(Imp2Gp, wLabel.Checked)
            SetCImpGraphParam(Imp3Gp, wLabel.Checked)
        ElseIf PIButton.Checked Then
            SetCImpGraphParam(Imp1Gp, wLabel.Checked)
            SetCImpGraphParam(Imp2Gp, wLabel.Checked)
            SetLImpGraphParam(Imp3Gp, wLabel.Checked)
        Else
            ' The L type has no position 1 part, so Imp1Gp keeps its earlier settings; Graph_Paint
            ' does not draw Item1G then.
            SetLImpGraphParam(Imp2Gp, wLabel.Checked)
            SetCImpGraphParam(Imp3Gp, wLabel.Checked)
        End If
        ShowCircuit()
        InitMainDisp()
    End Sub

    Private Sub oPartsBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles oPartsBox.SelectedIndexChanged
        If oPartsEventFlag Then ChangeoParts()
    End Sub

    Private Sub KindBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KindBox.SelectedIndexChanged
        If KindEventFlag Then
            ' A new kind clears every box's choice, then picks the item and relabels the
            ' characteristic box to match.
            ReLoadBoxList(CBox_All_Clear)
            ChangeSelectedItem()
            ChangeEcharLabel()
        End If
    End Sub

    Private Sub CatBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CatBox.SelectedIndexChanged
        ' Each of the three boxes reloads the lists with the mode that keeps its own choice.
        If CBoxEventFlag Then ReLoadBoxList(CBox_Cat_Keep)
    End Sub

    Private Sub SizeBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SizeBox.SelectedIndexChanged
        If CBoxEventFlag Then ReLoadBoxList(CBox_Size_Keep)
    End Sub

    Private Sub ECharBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ECharBox.SelectedIndexChanged
        If CBoxEventFlag Then ReLoadBoxList(CBox_Chr_Keep)
    End Sub

    Private Sub CBox_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles CatBox.DrawItem, SizeBox.DrawItem, ECharBox.DrawItem
        MakeBoxList(sender, e)
    End Sub

    Private Sub CBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CatBox.Leave, SizeBox.Leave, ECharBox.Leave
        ChangeBoxItem(sender)
    End Sub

    Private Sub ItemBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItemBox.SelectedIndexChanged
        ' Gated by its own flag, apart from the three boxes' CBoxEventFlag.
        If CBoxTextEventFlag Then ChangeSelectedItem()
    End Sub

    '----終端抵抗の入力----
    Private Sub R1Value_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Each keystroke passes the text and its field to ReflectTermInput; on leaving,
        ' JudgeTextInput checks the same pair.
        ReflectTermInput(R1Value, vR1)
    End Sub

    Private Sub R2Value_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ReflectTermInput(R2Value, vR2)
    End Sub

    Private Sub R1Value_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles R1Value.Leave
        JudgeTextInput(R1Value, vR1)
    End Sub

    Private Sub R2Value_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles R2Value.Leave
        JudgeTextInput(R2Value, vR2)
    End Sub

    Private Sub Item1toItem2Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Item1toItem2Button.Click
        DoItem1ToItem2()
    End Sub

    Private Sub Item2toItem1Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Item2toItem1Button.Click
        DoItem2ToItem1()
    End Sub

    Private Sub wLabel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wLabel.CheckedChanged
        ChangeGraphLabel()
    End Sub

    '----グラフの再描画----
    Private Sub Graph_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Item1G.Paint, Item2G.Paint, Item3G.Paint, AttG.Paint
        ' Clearing first leaves a blank white box wherever nothing is drawn, as for Item1G in the
        ' L type.
        e.Graphics.Clear(Color.White)
        ' L type has no position 1 part, and the attenuation graph is drawn only while its data
        ' are valid: DoAttGraphJob enables its buttons then. While a dialog disables the window,
        ' the buttons read as disabled too.
        If sender Is Item1G And Not LButton.Checked Then DrawGraphBox(e.Graphics, Item1G, Imp1Gp)
        If sender Is Item2G Then DrawGraphBox(e.Graphics, Item2G, Imp2Gp)
        If sender Is Item3G Then DrawGraphBox(e.Graphics, Item3G, Imp3Gp)
        If sender Is AttG And (AttGExpand.Enabled Or Not Enabled) Then DrawGraphBox(e.Graphics, AttG, AttGp)
    End Sub

    '----グラフの拡大表示----
    Private Sub GExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Item1GExpand.Click, Item2GExpand.Click, Item3GExpand.Click, AttGExpand.Click
        ' IndexOf gives 0 to 3 in array order, so gExpanded runs 1 to 4, and the attenuation
        ' button gives 4; it is set before the dialog opens.
        gExpanded = Array.IndexOf({Item1GExpand, Item2GExpand, Item3GExpand, AttGExpand}, sender) + 1
        Graph_e.ShowDialog()
    End Sub

    Private Sub GSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Item1GSave.Click, Item2GSave.Click, Item3GSave.Click, AttGSave.Click
        ' The button array follows the same order as the box and parameter arrays below, so index
        ' i pairs each button with its graph.
        Dim i As Integer = Array.IndexOf({Item1GSave, Item2GSave, Item3GSave, AttGSave}, sender)
        SaveImage({Item1G, Item2G, Item3G, AttG}(i), {Imp1Gp, Imp2Gp, Imp3Gp, AttGp}(i))
    End Sub

    Private Sub GExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Item1GExport.Click, Item2GExport.Click, Item3GExport.Click
        Dim i As Integer = Array.IndexOf({Item1GExport, Item2GExport, Item3GExport}, sender)
        ' Exports under the name shown for that position; the attenuation graph has no name label
        ' and goes through AttGExport_Click.
        SaveImpData({Imp1Gp, Imp2Gp, Imp3Gp}(i), {Item1Name, Item2Name, Item3Name}(i).Text)
    End Sub

    Private Sub AttGExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttGExport.Click
        SaveAttData()
    End Sub

    '----ファイル出力と説明----
    Private Sub SparaButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SparaButton.Click
        SaveSparameter()
    End Sub

    Private Sub SpiceButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpiceButton.Click
        SaveSpice()
    End Sub

    Private Sub DescButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DescButton.Click
        Description_e.ShowDialog()
    End Sub

End Class
