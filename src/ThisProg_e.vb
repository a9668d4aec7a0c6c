' Runs the main window of a filter simulator that joins two or three catalogue parts into a T, PI
' or L network, using the controls of SelbeLio and shared tables such as ILTable. MakeInitBoxList
' builds master lists once. ReLoadBoxList filters those lists into four selection boxes for a slot
' numbered 0 to 11 and caches the result per slot. ChangeSelectedItem stores the chosen part and
' redraws. GetImpGraphData and GetAttGraphData fill graph records that GDraw_e draws, and the save
' routines write the same data as Touchstone, SPICE, CSV or image files. InitoPartsBox must run
' before InitKindBox and ReLoadBoxList, which read the part selection.
Imports System.IO
Imports System.Windows.Forms.VisualStyles
Imports System.Reflection
Imports SelbeLio.SelbeLio

''' <summary>
''' Every member is Shared and works on the controls reached through SelbeLio, so the arrays below
''' act as program-wide caches rather than per-instance state.
''' </summary>
Public Class ThisProg_e

#Region "Declarations..."

    '程序所在路径
    Public Shared ThisProgPath As String = IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
    '数据库文件名
    Public Shared DBFile As String = ThisProgPath & "\DorraRio.dsm"


    ''' <summary>
    ''' Per-slot caches of the category, size, characteristic and item lists last shown, each held
    ''' as one comma-joined string of display text and indexed by the slot number from
    ''' ReLoadBoxList. An empty sItemname entry means the slot has no cache yet, and ReLoadBoxList
    ''' then rebuilds it from the master lists.
    ''' </summary>
    Public Shared sCatItem(11) As String
    Public Shared sSizeItem(11) As String
    Public Shared sChrItem(11) As String
    Public Shared sItemname(11) As String

    ''' <summary>
    ''' Widest entry text in pixels of each slot's four lists. These are saved with the comma-joined
    ''' caches so a reload from cache can size the drop-downs without measuring again.
    ''' </summary>
    Public Shared sMaxCatWidth(11) As Integer
    Public Shared sMaxSizeWidth(11) As Integer
    Public Shared sMaxChrWidth(11) As Integer
    Public Shared sMaxItemWidth(11) As Integer

    ''' <summary>
    ''' Master lists built by MakeInitBoxList. The suffixes C, L and B hold rows of product code 1,
    ''' 2 and 3, which the title tables used when saving name as capacitor, inductor and ferrite
    ''' bead. Size entries hold zero-padded case-size keys, and characteristic entries hold what
    ''' StrChrToChr returns rather than display text.
    ''' </summary>
    Public Shared CatItem_C() As Object
    Public Shared SizeItem_C() As Object
    Public Shared ChrItem_C() As Object
    Public Shared Itemname_C() As Object
    Public Shared CatItem_L() As Object
    Public Shared SizeItem_L() As Object
    Public Shared ChrItem_L() As Object
    Public Shared Itemname_L() As Object
    Public Shared CatItem_B() As Object
    Public Shared SizeItem_B() As Object
    Public Shared ChrItem_B() As Object
    Public Shared Itemname_B() As Object

    ''' <summary>
    ''' Widest display text of each master list, measured in Arial 9 by StoreItems. MakeInitBoxList
    ''' resets these to 0 before each rebuild.
    ''' </summary>
    Public Shared MaxCatWidth_C As Integer
    Public Shared MaxSizeWidth_C As Integer
    Public Shared MaxChrWidth_C As Integer
    Public Shared MaxItemWidth_C As Integer
    Public Shared MaxCatWidth_L As Integer
    Public Shared MaxSizeWidth_L As Integer
    Public Shared MaxChrWidth_L As Integer
    Public Shared MaxItemWidth_L As Integer
    Public Shared MaxCatWidth_B As Integer
    Public Shared MaxSizeWidth_B As Integer
    Public Shared MaxChrWidth_B As Integer
    Public Shared MaxItemWidth_B As Integer

    ''' <summary>
    ''' KeepCode values for ReLoadBoxList. CBox_All_Clear restores all four boxes from the slot's
    ''' saved state. Any other value names the box whose current text is kept while the other boxes
    ''' are refiltered against it.
    ''' </summary>
    Public Const CBox_All_Clear As Byte = 0
    Public Const CBox_Cat_Keep As Byte = 1
    Public Const CBox_Size_Keep As Byte = 2
    Public Const CBox_Chr_Keep As Byte = 3
    Public Const Cbox_Item_Keep As Byte = 4

#End Region

#Region "Initialization..."

    '----(Procedure)Form初期化----
    Public Shared Sub InitCirPics()
        ' Each circuit picture is made transparent and then assigned back to its PictureBox so the
        ' control shows the altered bitmap. The implicit Image-to-Bitmap conversion means each
        ' picture must hold a Bitmap.
        Dim TPic, PIPic, Lpic As Bitmap
        With SelbeLio
            TPic = .T_Filter_Pic.Image
            PIPic = .PI_Filter_Pic.Image
            Lpic = .L_Filter_Pic.Image
            TPic.MakeTransparent()
            PIPic.MakeTransparent()
            Lpic.MakeTransparent()
            .T_Filter_Pic.Image = TPic
            .PI_Filter_Pic.Image = PIPic
            .L_Filter_Pic.Image = Lpic
        End With
    End Sub

    '----(Procedure)項目選択の履歴初期化----
    Public Shared Sub InitsItems()
        ' Resets the saved category, size and characteristic choice of all twelve slots to
        ' "(ALL)", which a full ReLoadBoxList writes back into the boxes. Saved item names in
        ' sItem are left untouched.
        For i As Integer = 0 To 11
            sCat(i) = "(ALL)"
            sSize(i) = "(ALL)"
            sChr(i) = "(ALL)"
        Next
    End Sub

    '----(Procedure)Main画面表示の初期化----
    Public Shared Sub InitMainDisp()
        'デフォルトのパーツ品名は0-10
        Dim Item1, Item2, Item3 As String
        Dim i As Integer
        Dim Judge As Boolean
        With SelbeLio

            ' Graphics objects for the four graph picture boxes are taken up front. Each graph is
            ' cleared to white and redrawn below once its data is loaded.
            Dim G1 As Graphics = .Item1G.CreateGraphics
            Dim G2 As Graphics = .Item2G.CreateGraphics
            Dim G3 As Graphics = .Item3G.CreateGraphics
            Dim G4 As Graphics = .AttG.CreateGraphics

            ' The terminal resistance boxes show the stored values. GetAttGraphData later reads R1
            ' and R2 back from these same text boxes.
            .R1Value.Text = vR1
            .R2Value.Text = vR2

            'パーツ選択ボックス
            InitoPartsBox()
            ' A zero here is taken as unset. The defaults 2, 9 and 7 are the inductor-kind slot
            ' numbers of L2 in T type, L in L type and L in PI type, under the slot formula of
            ' ReLoadBoxList.
            If T2 = 0 Then T2 = 2
            If T3 = 0 Then T3 = 9
            If PI1 = 0 Then PI1 = 7

            '種類選択ボックス
            '品名選択ボックス
            If .TButton.Checked Then
                ' The part box now shows its first position, L1, so the kind box opens on the kind
                ' index of the remembered L1 slot, 0 or 1.
                InitKindBox(T1)
                ' When no item is saved yet, defaults are seeded. The first Inductor row of
                ' ILTable goes to slots 0 and 2 and to the L1 and L2 names. The first FerriteBeads
                ' row goes to slots 1 and 3, and the first Capacitor row goes to slot 4 and the C
                ' name.
                If sItem(T1) = "" Then
                    'Lの種類選択ボックス
                    '結果表示値の設定
                    i = 0
                    Judge = True
                    Do While Judge
                        ' Each scan stops only on a match, so ILTable must hold at least one row
                        ' of every product name. ProdCode minus one indexes PDTable.ProdName.
                        If PDTable.ProdName(ILTable.ProdCode(i) - 1) = "Inductor" Then
                            Item1 = ILTable.Itemname(i)
                            Item2 = ILTable.Itemname(i)
                            sItem(0) = ILTable.Itemname(i)
                            sItem(2) = ILTable.Itemname(i)
                            Judge = False
                        End If
                        i += 1
                    Loop

                    i = 0
                    Judge = True
                    Do While Judge
                        If PDTable.ProdName(ILTable.ProdCode(i) - 1) = "FerriteBeads" Then
                            sItem(1) = ILTable.Itemname(i)
                            sItem(3) = ILTable.Itemname(i)
                            Judge = False
                        End If
                        i += 1
                    Loop

                    i = 0
                    Judge = True
                    Do While Judge
                        If PDTable.ProdName(ILTable.ProdCode(i) - 1) = "Capacitor" Then
                            Item3 = ILTable.Itemname(i)
                            sItem(4) = ILTable.Itemname(i)
                            Judge = False
                        End If
                        i += 1
                    Loop
                Else
                    ' Saved items are reused: positions 1 and 2 come from their remembered slots,
                    ' and C always uses slot 4 because the capacitor has a single kind.
                    Item1 = sItem(T1)
                    Item2 = sItem(T2)
                    Item3 = sItem(4)
                End If
            ElseIf .PIButton.Checked Then
                ' Without an argument the kind box opens at index 0, and InitKindBox forces 0 for
                ' the C1 part shown first anyway. First-run seeding below puts the first Capacitor
                ' row in C1 and C2 (slots 5 and 6), the first Inductor in L (slot 7) and the first
                ' FerriteBeads row in slot 8.
                InitKindBox()
                If sItem(PI1) = "" Then
                    'Cの種類選択ボックス
                    '結果表示値の設定
                    i = 0
                    Judge = True
                    Do While Judge
                        If PDTable.ProdName(ILTable.ProdCode(i) - 1) = "Capacitor" Then
                            Item1 = ILTable.Itemname(i)
                            Item2 = ILTable.Itemname(i)
                            sItem(5) = ILTable.Itemname(i)
                            sItem(6) = ILTable.Itemname(i)
                            Judge = False
                        End If
                        i += 1
                    Loop

                    i = 0
                    Judge = True
                    Do While Judge
                        If PDTable.ProdName(ILTable.ProdCode(i) - 1) = "Inductor" Then
                            Item3 = ILTable.Itemname(i)
                            sItem(7) = ILTable.Itemname(i)
                            Judge = False
                        End If
                        i += 1
                    Loop

                    i = 0
                    Judge = True
                    Do While Judge
                        If PDTable.ProdName(ILTable.ProdCode(i) - 1) = "FerriteBeads" Then
                            sItem(8) = ILTable.Itemname(i)
                            Judge = False
                        End If
                        i += 1
                    Loop
                Else
                    ' C1 and C2 sit in the fixed slots 5 and 6. Only the L position has two kind
                    ' slots, 7 and 8.
                    Item1 = sItem(5)
                    Item2 = sItem(6)
                    Item3 = sItem(PI1)
                End If
            Else
                ' L-type slots start at 9, so subtracting 9 turns slot 9 or 10 into kind index 0
                ' or 1. Seeding puts the first Inductor in slot 9, the first FerriteBeads row in
                ' slot 10 and the first Capacitor in slot 11. L type has no first position, so
                ' Item1 gets no value in this branch.
                InitKindBox(T3 - 9)
                If sItem(9) = "" Then
                    '結果表示値の設定
                    i = 0
                    Judge = True
                    Do While Judge
                        If PDTable.ProdName(ILTable.ProdCode(i) - 1) = "Inductor" Then
                            Item2 = ILTable.Itemname(i)
                            sItem(9) = ILTable.Itemname(i)
                            Judge = False
                        End If
                        i += 1
                    Loop

                    i = 0
                    Judge = True
                    Do While Judge
                        If PDTable.ProdName(ILTable.ProdCode(i) - 1) = "FerriteBeads" Then
                            sItem(10) = ILTable.Itemname(i)
                            Judge = False
                        End If
                        i += 1
                    Loop

                    i = 0
                    Judge = True
                    Do While Judge
                        If PDTable.ProdName(ILTable.ProdCode(i) - 1) = "Capacitor" Then
                            Item3 = ILTable.Itemname(i)
                            sItem(11) = ILTable.Itemname(i)
                            Judge = False
                        End If
                        i += 1
                    Loop
                Else
                    ' L uses its remembered slot 9 or 10, and C is always slot 11.
                    Item2 = sItem(T3)
                    Item3 = sItem(11)
                End If
            End If
            '結果表示
            If Not .LButton.Checked Then ChangeLabelText(.Item1Name, Item1)
            ' In L type only the second and third name labels carry parts. The first label keeps
            ' its text, and graph 1 is cleared but not drawn.
            ChangeLabelText(.Item2Name, Item2)
            ChangeLabelText(.Item3Name, Item3)

            '　ITEM1NO　のインピーダンスグラフデータ取得
            If Not .LButton.Checked Then GetImpGraphData(Imp1Gp, .Item1Name.Text)
            '　ITEM1NO　インピーダンスグラフ描画
            G1.Clear(Color.White)
            ' Graph 1 is cleared for every circuit type but drawn only when a first part exists.
            If Not .LButton.Checked Then GDraw_e.DrawGraphBox(G1, .Item1G, Imp1Gp)

            '　ITEM2NO　のインピーダンスグラフデータ取得
            GetImpGraphData(Imp2Gp, .Item2Name.Text)
            '　ITEM2NO　インピーダンスグラフ描画
            G2.Clear(Color.White)
            GDraw_e.DrawGraphBox(G2, .Item2G, Imp2Gp)

            '　ITEM3NO　のインピーダンスグラフデータ取得
            GetImpGraphData(Imp3Gp, .Item3Name.Text)
            '　ITEM3NO　インピーダンスグラフ描画
            G3.Clear(Color.White)
            ' Once the three impedance graphs are done, the attenuation graph is computed from the
            ' part names now shown in the labels. The selection boxes are then refilled by a full
            ' reload for the current slot, and the characteristic label is matched to the kind
            ' box.
            GDraw_e.DrawGraphBox(G3, .Item3G, Imp3Gp)

            'ATTグラフ描画
            DoAttGraphJob(GetAttGraphData(), G4)

            'アイテムボックスにリスト設定
            ReLoadBoxList(CBox_All_Clear)

            'EcharBox項目を設定
            ChangeEcharLabel()
        End With
    End Sub


    ''----(Procedure)PartsBox選択画面の初期設定----
    ' 機能；Partsボックスの初期処理
    ' 戻値；なし
    ''----
    Public Shared Sub InitoPartsBox()
        ' The flag stays lowered while the part list is rebuilt and is raised after the first part
        ' is selected. T and PI type get three part names and L type two. L type's index 0 maps to
        ' the second name label, as handled in ChangeoParts.
        oPartsEventFlag = False
        With SelbeLio
            .oPartsBox.Items.Clear()
            If .TButton.Checked Then   'T回路のとき
                .oPartsBox.Items.Add("L1")
                .oPartsBox.Items.Add("L2")
                .oPartsBox.Items.Add("C")
            ElseIf .PIButton.Checked Then
                .oPartsBox.Items.Add("C1")    'PI回路のとき
                .oPartsBox.Items.Add("C2")
                .oPartsBox.Items.Add("L")
            Else    'L回路のとき
                .oPartsBox.Items.Add("L")
                .oPartsBox.Items.Add("C")
            End If
            ' Selection always restarts at the first part. InitKindBox and ReLoadBoxList then read
            ' this selection.
            .oPartsBox.Text = .oPartsBox.Items(0)
        End With
        oPartsEventFlag = True
    End Sub

    ''----(Procedure)KindBox選択画面の初期設定----
    ' 機能；KindBoxの初期処理　
    ' 戻値；なし
    ''----
    Public Shared Sub InitKindBox(Optional ByVal SKind As Integer = 0)
        ' SKind is the kind index to show. For an L part any value other than 1 falls back to 0,
        ' so callers can pass ProdCode minus 2 directly: inductor code 2 gives 0, ferrite bead
        ' code 3 gives 1, and capacitor code 1 gives -1, which becomes 0. A C part has only the
        ' Capacitor entry and the box is disabled.
        KindEventFlag = False
        With SelbeLio
            .KindBox.Items.Clear()
            ' Only the first character decides the list, so L1, L2 and L count as inductor
            ' positions and C, C1 and C2 as capacitor positions.
            If .oPartsBox.Text.Substring(0, 1) = "L" Then
                .KindBox.Items.Add("Inductor")
                .KindBox.Items.Add("Ferrite Bead")
                .KindBox.Enabled = True
                If SKind <> 1 Then SKind = 0
            Else
                .KindBox.Items.Add("Capacitor")
                .KindBox.Enabled = False
                SKind = 0
            End If
            .KindBox.Text = .KindBox.Items(SKind)
        End With
        KindEventFlag = True
    End Sub
#End Region

#Region "Save data..."

    ''----(Procedure)Sパラメータファイルの書込み----
    ' 機能；Sパラメータファイル書込み　
    ' 戻値；なし
    ''----
    Public Shared Sub SaveSparameter()
        ' ItemStatus True selects the inductor/ferrite bead title and symbol. Positions 1 and 2
        ' are inductors in T type, position 2 in L type; position 3 is the inductor in PI type.
        With SelbeLio
            ' L type has no first part, so only positions 2 and 3 are offered. Each call opens its
            ' own save dialog.
            If Not .LButton.Checked Then DoSparaSave(.Item1Name.Text, .TButton.Checked)
            DoSparaSave(.Item2Name.Text, Not .PIButton.Checked)
            DoSparaSave(.Item3Name.Text, .PIButton.Checked)
        End With
    End Sub

    ''' <summary>
    ''' Writes one part's S-parameters as a two-port Touchstone file. The part is looked up by name,
    ''' and the dialog proposes the table's S-parameter file name. Nothing is written unless the
    ''' user confirms. ItemStatus only selects the dialog title and the node drawing in the header.
    ''' </summary>
    Private Shared Sub DoSparaSave(ByVal Itemname As String, ByVal ItemStatus As Boolean)
        Dim wDialog As New SaveFileDialog
        Dim Spara As Touchstone_File_Library.TSData
        Dim Cmt2 As String
        Dim Node2 As String
        Dim FreqComment As String, n0 As Integer
        Dim i As Integer
        FreqComment = "! Freq[MHz].  S11 Real    S11 Imag      S21 Real    S21 Imag      S12 Real    S12 Imag      S22 Real    S22 Imag"
        ' The name must exist in ILTable. The loop leaves i on the matching row, and the same i
        ' indexes IDTable and the data fetch below.
        For i = 0 To UBound(ILTable.Itemname)
            If ILTable.Itemname(i) = Itemname Then Exit For
        Next
        'Set File Property
        wDialog.FileName = ILTable.IDTable(i).SpFile
        wDialog.Filter = "Touchstone File(*.s2p)|*.s2p"
        If ItemStatus Then
            wDialog.Title = "Save Inductor/FerriteBeads Sparameter Data"
        Else
            wDialog.Title = "Save Capacitor Sparameter Data"
        End If

        wDialog.RestoreDirectory = True
        If wDialog.ShowDialog() = DialogResult.OK Then
            'Set Data File
            Spara = GetSparaData(ILTable, i, DBFile)
            ' n0 is 1 when sample 0 is a 0 MHz point. The range line starts at FreqArray(n0), so a
            ' leading DC sample is left out of the stated start frequency, while NumPoints still
            ' counts it in the STEP figure.
            If Spara.FreqArray(0) = 0.0 Then
                n0 = 1    'DC点データなし
            Else
                n0 = 0    'DC点データあり
            End If

            ' The data is written in MHz, as S-parameters in real and imaginary form, referenced
            ' to 50 Ohm.
            Spara.FreqType = Touchstone_File_Library.TS_MHZ
            Spara.ParamType = Touchstone_File_Library.TS_S
            Spara.DataFormat = Touchstone_File_Library.TS_RI

            Spara.RefRes = 50.0
            Spara.NumPorts = 2

            If ItemStatus Then
                Node2 = "o---GGG---o"
            Else
                Node2 = "o---| |---o"
            End If
            Cmt2 = "! " & ILTable.IDTable(i).SpFile & "     S-PARAMETER MODEL  ( Standard Model )" & vbCrLf & "!--------------------------------------------------------------------------------------------------------" & vbCrLf & "! Model Generated by BELNERIA GALMERIX Corporation (http://www.filter-models.example)" & vbCrLf & "! Version " & ILTable.IDTable(i).SpVersion & ".0" & vbCrLf & "! BELNERIA GALMERIX Control No. " & ILTable.IDTable(i).SpControlNumber & vbCrLf & IIf(ILTable.IDTable(i).SpCRYear = 0, "", "! Copyright(c) " & ILTable.IDTable(i).SpCRYear & " BELNERIA GALMERIX CO.,LTD. All Rights Reserved." & vbCrLf) & "!--------------------------------------------------------------------------------------------------------" & vbCrLf & "!" & vbCrLf
            ' Product code 1, 2 or 3 picks the product title and the DC bias quantity: voltage in
            ' V for capacitors, current in A for the other two. Each "&&" in the description
            ' starts a new comment line. Only the start frequency is formatted, so 0.1 prints as
            ' 0.1MHz.
            Cmt2 = Cmt2 & "! Product Description (link to Parts Catalog)" & vbCrLf & "! https://catalog.example/parts/detail?pn=" & ILTable.Itemname(i) & "&u=M" & vbCrLf & "!" & vbCrLf & "! Products Name : " & {"Multilayer Ceramic Capacitors", "Inductors", "Ferrite Bead Inductors"}(ILTable.ProdCode(i) - 1) & vbCrLf & "!" & vbCrLf & "! Characteristics :" & vbCrLf & "!     " & Replace(ILTable.IDTable(i).Description, "&&", vbCrLf & "!     ") & vbCrLf & "!     (Conditions: Temperature = 25 [degC] , DC Bias " & {"Voltage", "Current", "Current"}(ILTable.ProdCode(i) - 1) & " = 0 [" & {"V", "A", "A"}(ILTable.ProdCode(i) - 1) & "])" & vbCrLf & "!" & vbCrLf & "! External Node Assignments :" & vbCrLf & "!" & vbCrLf & "!  1  " & Node2 & "  2" & vbCrLf & "!" & vbCrLf & "! GND o---------o GND" & vbCrLf & "!" & vbCrLf & "!--------------------------------------------------------------------------------------------------------" & vbCrLf & "! Frequency Range : " & Format(Spara.FreqArray(n0), "#0.#####") & "MHz  -  " & Spara.FreqArray(Spara.NumPoints - 1) & "MHz   [ " & Spara.NumPoints & " STEP ]" & vbCrLf
            ' The header and the column heading comment go to the library writer together with the
            ' chosen path.
            Touchstone_File_Library.TS_WriteData(Spara, wDialog.FileName, Cmt2, FreqComment, True, True)
        End If
    End Sub

    '----(Procedure)標準モデルの書込み----
    Public Shared Sub SaveSpice()
        With SelbeLio
            ' Same position rules as SaveSparameter. Parts without an equivalent circuit give no
            ' dialog at all.
            If Not .LButton.Checked Then DoSpiceSave(.Item1Name.Text, .TButton.Checked)
            DoSpiceSave(.Item2Name.Text, Not .PIButton.Checked)
            DoSpiceSave(.Item3Name.Text, .PIButton.Checked)
        End With
    End Sub

    ''' <summary>
    ''' Writes one part's SPICE subcircuit (.cir) only when its table row has EqFlag set; otherwise
    ''' it returns without asking for a file. The S-parameters are read only to state the frequency
    ''' range of capacitor models. The file holds a "*" comment header, a .SubCkt line with the
    ''' external nodes, one element line per circuit part and a closing .ends under the table's
    ''' model name.
    ''' </summary>
    Private Shared Sub DoSpiceSave(ByVal Itemname As String, ByVal ItemStatus As Boolean)
        Dim wDialog As New SaveFileDialog
        Dim Spara As Touchstone_File_Library.TSData
        Dim Spice As Spice_File_Library.EQData
        Dim Cmt As String, Cmt2 As String
        Dim FreqLow As String, FreqHigh As String, Node2 As String
        Dim i As Integer

        For i = 0 To UBound(ILTable.Itemname)
            If ILTable.Itemname(i) = Itemname Then Exit For
        Next

        If ILTable.IDTable(i).EqFlag = True Then
            Spara = GetSparaData(ILTable, i, DBFile)
            Spice = GetSpiceData(ILTable, i, DBFile)

            'Set File Property
            wDialog.FileName = ILTable.IDTable(i).EqFile
            wDialog.Filter = "Spice Subcircuit File(*.cir)|*.cir"

            If ItemStatus Then
                wDialog.Title = "Save Inductor/FerriteBeads Spice Model Data"
            Else
                wDialog.Title = "Save Capacitor Spice Model Data"
            End If

            wDialog.RestoreDirectory = True

            If wDialog.ShowDialog() = DialogResult.OK Then

                'Set Data File
                If ItemStatus Then
                    Node2 = "o---GGG---o"
                Else
                    ' Only capacitor models get a frequency range line. FreqLow and FreqHigh stay
                    ' empty for inductors and ferrite beads, matching the IIf that omits the line.
                    ' A leading 0 MHz sample prints as 0Hz.
                    FreqLow = ScaledFreqValue(Spara.FreqArray(0))
                    FreqHigh = ScaledFreqValue(Spara.FreqArray(Spara.NumPoints - 1))
                    Node2 = "o---| |---o"
                End If
                ' The header has the same layout as the Touchstone file, with "*" as the comment
                ' mark and the equivalent-circuit fields of IDTable.
                Cmt2 = "* " & ILTable.IDTable(i).EqFile & "     SPICE MODEL  ( Standard Model )" & vbCrLf & "*--------------------------------------------------------------------------------------------------------" & vbCrLf & "* Model Generated by BELNERIA GALMERIX Corporation (http://www.filter-models.example)" & vbCrLf & "* Version " & ILTable.IDTable(i).EqVersion & ".0" & vbCrLf & "* BELNERIA GALMERIX Control No. " & ILTable.IDTable(i).EqControlNumber & vbCrLf & IIf(ILTable.IDTable(i).EqCRYear = 0, "", "* Copyright(c) " & ILTable.IDTable(i).EqCRYear & " BELNERIA GALMERIX CO.,LTD. All Rights Reserved." & vbCrLf) & "*--------------------------------------------------------------------------------------------------------" & vbCrLf & "*" & vbCrLf
                Cmt2 = Cmt2 & "* Product Description (link to Parts Catalog)" & vbCrLf & "* https://catalog.example/parts/detail?pn=" & ILTable.Itemname(i) & "&u=M" & vbCrLf & "*" & vbCrLf & "* Products Name : " & {"Multilayer Ceramic Capacitors", "Inductors", "Ferrite Bead Inductors"}(ILTable.ProdCode(i) - 1) & vbCrLf & "*" & vbCrLf & "* Characteristics :" & vbCrLf & "*     " & Replace(ILTable.IDTable(i).Description, "&&", vbCrLf & "*     ") & vbCrLf & "*     (Conditions: Temperature = 25 [degC] , DC Bias " & {"Voltage", "Current", "Current"}(ILTable.ProdCode(i) - 1) & " = 0 [" & {"V", "A", "A"}(ILTable.ProdCode(i) - 1) & "])" & vbCrLf & "*" & vbCrLf & IIf(ItemStatus, "", "* Frequency Range : " & FreqLow & " - " & FreqHigh & vbCrLf & "*" & vbCrLf) & "* External Node Assignments :" & vbCrLf & "*" & vbCrLf & "*  1  " & Node2 & "  2" & vbCrLf & "*" & vbCrLf & "*--------------------------------------------------------------------------------------------------------" & vbCrLf

                ' Node(0, 0) and Node(0, 1) are the external nodes on the .SubCkt line. Parts rows
                ' 1 to UBound become element lines of name, two nodes and value, so Parts entry 0
                ' is never written.
                Cmt = Cmt2 & ".SubCkt " & ILTable.IDTable(i).EqFile & " " & Spice.Node(0, 0) & " " & Spice.Node(0, 1) & vbCrLf & "****************************" & vbCrLf
                For j As Integer = 1 To UBound(Spice.Parts)
                    Cmt += Spice.Parts(j) & " " & Spice.Node(j, 0) & " " & Spice.Node(j, 1) & " " & Spice.PartsConst(j) & vbCrLf
                Next
                Cmt += "****************************" & vbCrLf & ".ends " & ILTable.IDTable(i).EqFile & vbCrLf
                'Write Data
                Dim sw As New StreamWriter(wDialog.FileName)
                ' The whole text is built first and written in a single call.
                sw.Write(Cmt)
                sw.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a frequency in MHz into text with a unit chosen by size. For example, 2500 gives
    ''' 2.5GHz, 50 gives 50MHz, 0.5 gives 500kHz and 0.0005 gives 500Hz.
    ''' </summary>
    Private Shared Function ScaledFreqValue(ByVal Freq As Double) As String
        If Freq >= 1000 Then
            ScaledFreqValue = Freq * 0.001 & "GHz"
        ElseIf Freq >= 1 Then
            ScaledFreqValue = Freq & "MHz"
        ElseIf Freq >= 0.001 Then
            ScaledFreqValue = Freq * 1000 & "kHz"
        Else
            ScaledFreqValue = Freq * 1000000 & "Hz"
        End If
    End Function
#End Region

#Region "Change..."

    ''' <summary>
    ''' Loads the selection boxes for the part now chosen in the part box. The part index is mapped
    ''' to a name label, and that part's table row gives its kind. A full ReLoadBoxList then refills
    ''' the boxes from the slot's saved state before the item box is set to the labelled part.
    ''' </summary>
    Public Shared Sub ChangeoParts()
        Dim CurrentItem As String
        Dim nShift As Integer
        Dim n As Integer
        Dim Ifn As Integer
        With SelbeLio
            ' In L type the part list holds only L and C, which live in the second and third
            ' labels. The index is therefore shifted by one, so L at index 0 reads Item2Name.
            If .LButton.Checked Then
                nShift = 1
            Else
                nShift = 0
            End If
            Ifn = .oPartsBox.SelectedIndex + nShift
            Select Case Ifn
                Case 0
                    CurrentItem = .Item1Name.Text
                Case 1
                    CurrentItem = .Item2Name.Text
                Case 2
                    CurrentItem = .Item3Name.Text
            End Select

            ' CurrentItem must name a row of ILTable; n ends on that row.
            For n = 0 To UBound(ILTable.Itemname)
                If ILTable.Itemname(n) = CurrentItem Then Exit For
            Next

            ' ProdCode minus 2 gives the kind index: 0 for inductors, 1 for ferrite beads, and -1
            ' for capacitors, which InitKindBox turns into 0.
            InitKindBox(ILTable.ProdCode(n) - 2)
            ' The kind box has to be set before ReLoadBoxList, because the slot is computed from
            ' both the part and kind indexes.
            ReLoadBoxList()
            .ItemBox.Text = CurrentItem

            ChangeEcharLabel()
        End With
    End Sub

    ''' <summary>
    ''' Owner-draw handler for combo box rows. Each row is drawn in the box's font and centred
    ''' vertically: white when selected, gray for row 0, black otherwise. In the category, size and
    ''' characteristic boxes row 0 is the "(ALL)" entry added by ReLoadBoxList. A negative index
    ''' means the edit area, which shows the box text.
    ''' </summary>
    Public Shared Sub MakeBoxList(ByVal sender As Object, ByVal e As DrawItemEventArgs)
        Dim Box As ComboBox = CType(sender, ComboBox)
        Dim Txt As String
        Dim TxtFont As Font = New Font(Box.Font.Name, Box.Font.Size)
        Dim TxtHeight As Single
        e.DrawBackground()
        If e.Index > -1 Then
            Txt = Box.Items.Item(e.Index).ToString
        Else
            Txt = Box.Text
        End If
        ' The vertical offset is half the spare height, so bounds 20 high with text 14 high give
        ' 3.
        TxtHeight = (e.Bounds.Height - e.Graphics.MeasureString(Txt, TxtFont).Height) / 2
        e.DrawFocusRectangle()
        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            e.Graphics.DrawString(Txt, TxtFont, Brushes.White, e.Bounds.X, e.Bounds.Y + TxtHeight)
        Else
            If e.Index = 0 Then
                e.Graphics.DrawString(Txt, TxtFont, Brushes.Gray, e.Bounds.X, e.Bounds.Y + TxtHeight)
            Else
                e.Graphics.DrawString(Txt, TxtFont, Brushes.Black, e.Bounds.X, e.Bounds.Y + TxtHeight)
            End If
        End If
        ' The font is created for each draw call and released here.
        TxtFont.Dispose()
    End Sub

    ''----(Procedure)ボックスリストのセットアップ----
    ' 機能；ボックスリストのセットアップ
    ' 戻値；なし
    ''----
    Public Shared Sub MakeInitBoxList()

        ' Builds the master lists for all three product codes in one pass over ILTable. Each row
        ' adds its category, size key, characteristic and item name to its product's lists,
        ' skipping duplicates; categories, sizes and characteristics are then sorted. This must
        ' run before a slot is loaded for the first time, because that path copies these arrays.
        Dim nCls As Integer, sCls As String
        Dim strCase As String, strChr As String
        Dim i As Integer
        Dim SortCls As SortCls = New SortCls

        ' Each list restarts as one empty element. StoreItems writes element 0 first and grows the
        ' array only once element 0 holds a value, which the rFlag arguments below test.
        ReDim CatItem_C(0)
        ReDim SizeItem_C(0)
        ReDim ChrItem_C(0)
        ReDim Itemname_C(0)
        ReDim CatItem_L(0)
        ReDim SizeItem_L(0)
        ReDim ChrItem_L(0)
        ReDim Itemname_L(0)
        ReDim CatItem_B(0)
        ReDim SizeItem_B(0)
        ReDim ChrItem_B(0)
        ReDim Itemname_B(0)
        MaxCatWidth_C = 0
        MaxSizeWidth_C = 0
        MaxChrWidth_C = 0
        MaxItemWidth_C = 0
        MaxCatWidth_L = 0
        MaxSizeWidth_L = 0
        MaxChrWidth_L = 0
        MaxItemWidth_L = 0
        MaxCatWidth_B = 0
        MaxSizeWidth_B = 0
        MaxChrWidth_B = 0
        MaxItemWidth_B = 0

        For i = 0 To UBound(ILTable.Itemname)
            ' The category sort key and name come from ClsTable at the row's class code minus one.
            nCls = ClsTable.SortKey(ILTable.ClsCode(i) - 1)
            sCls = ClsTable.ProdName(ILTable.ClsCode(i) - 1)
            ' Databases older than version 1.02 have one case size padded to five digits. Newer
            ' ones join length and width, each padded to five digits, so SizeL 160 and SizeW 80
            ' give 0016000080.
            If Val(HInfo.sDBVersion) < 1.02 Then
                strCase = Format(ILTable.CaseSize(i), "00000")
            Else
                strCase = Format(ILTable.SizeL(i), "00000") & Format(ILTable.SizeW(i), "00000")
            End If
            ' The characteristic becomes display text for its product here. StrChrToChr turns it
            ' back for storage, so list entries compare and sort in that form while widths are
            ' measured on the display text.
            strChr = ChrToStrChr(ILTable.Chr(i), PDTable.ProdName(ILTable.ProdCode(i) - 1))
            Select Case ILTable.ProdCode(i)
                Case 1
                    'Cを格納するときはカテゴリのソート順に従って格納する。
                    StoreItems(CatItem_C, MaxCatWidth_C, sCls, sCls, CatItem_C(0) <> "", nCls)
                    ' Size entries keep the raw key, and the width is measured on the
                    ' CaseSizeToSize display text. The empty test uses 0 for size and
                    ' characteristic lists and "" for category and item lists.
                    StoreItems(SizeItem_C, MaxSizeWidth_C, strCase, CaseSizeToSize(strCase), SizeItem_C(0) <> 0)
                    StoreItems(ChrItem_C, MaxChrWidth_C, StrChrToChr(strChr), strChr, ChrItem_C(0) <> 0)
                    StoreItems(Itemname_C, MaxItemWidth_C, ILTable.Itemname(i), ILTable.Itemname(i), Itemname_C(0) <> "")
                Case 2
                    StoreItems(CatItem_L, MaxCatWidth_L, sCls, sCls, CatItem_L(0) <> "", nCls)
                    StoreItems(SizeItem_L, MaxSizeWidth_L, strCase, CaseSizeToSize(strCase), SizeItem_L(0) <> 0)
                    StoreItems(ChrItem_L, MaxChrWidth_L, StrChrToChr(strChr), strChr, ChrItem_L(0) <> 0)
                    StoreItems(Itemname_L, MaxItemWidth_L, ILTable.Itemname(i), ILTable.Itemname(i), Itemname_L(0) <> "")
                Case 3
                    StoreItems(CatItem_B, MaxCatWidth_B, sCls, sCls, CatItem_B(0) <> "", nCls)
                    StoreItems(SizeItem_B, MaxSizeWidth_B, strCase, CaseSizeToSize(strCase), SizeItem_B(0) <> 0)
                    StoreItems(ChrItem_B, MaxChrWidth_B, StrChrToChr(strChr), strChr, ChrItem_B(0) <> 0)
                    StoreItems(Itemname_B, MaxItemWidth_B, ILTable.Itemname(i), ILTable.Itemname(i), Itemname_B(0) <> "")
            End Select
        Next
        ' Category entries sort by their three-digit prefix, which places them in ClsTable
        ' sort-key order. Item-name lists are not sorted and keep ILTable order.
        SortCls.QuickSort(CatItem_C, True)
        SortCls.QuickSort(SizeItem_C, True)
        SortCls.QuickSort(ChrItem_C, True)
        SortCls.QuickSort(CatItem_L, True)
        SortCls.QuickSort(SizeItem_L, True)
        SortCls.QuickSort(ChrItem_L, True)
        SortCls.QuickSort(CatItem_B, True)
        SortCls.QuickSort(SizeItem_B, True)
        SortCls.QuickSort(ChrItem_B, True)
        ' Drops the three-character sort prefix added by StoreItems, leaving plain category names.
        For i = 0 To UBound(CatItem_C)
            CatItem_C(i) = CStr(CatItem_C(i)).Substring(3)
        Next
        For i = 0 To UBound(CatItem_L)
            CatItem_L(i) = CStr(CatItem_L(i)).Substring(3)
        Next
        For i = 0 To UBound(CatItem_B)
            CatItem_B(i) = CStr(CatItem_B(i)).Substring(3)
        Next

    End Sub

    ''' <summary>
    ''' Adds pItem to wItem when it is not already present, and widens MaxWidth to the Arial 9 width
    ''' of sItem, its display text. rFlag False means element 0 is still unused, so it is written in
    ''' place instead of appended. A positive pOrder turns the entry into a sort key: the order
    ''' number padded to three digits, followed by the value.
    ''' </summary>
    Private Shared Sub StoreItems(ByRef wItem() As Object, ByRef MaxWidth As Integer, _
                                  ByVal pItem As Object, ByVal sItem As String, ByVal rFlag As Boolean, _
                                  Optional ByVal pOrder As Integer = -1)
        'コンボボックスに追加する項目がなければ項目を追加する。
        Dim i As Integer
        Dim j As Integer
        Dim TextFont As Font = New Font("Arial", 9)

        ' Entries are compared whole, and in prefixed lists also without their first three
        ' characters, so a category already stored as a key is found by its plain name.
        For i = 0 To UBound(wItem)
            If pItem = wItem(i) Then Exit For
            If wItem(0) IsNot Nothing And pOrder > 0 Then
                If pItem = CStr(wItem(i)).Substring(3) Then Exit For
            End If
        Next
        ' A loop that finds no match ends with i one past the last index.
        If i = UBound(wItem) + 1 Then
            If rFlag Then ReDim Preserve wItem(UBound(wItem) + 1)
            wItem(UBound(wItem)) = pItem
            If pOrder > 0 Then
                ' The zero count is 2 minus the integer part of log10(pOrder), so 7 becomes "007",
                ' 42 becomes "042" and 123 stays "123".
                wItem(UBound(wItem)) = New String("0"c, 2 - Int(Math.Log10(pOrder))) & pOrder & wItem(UBound(wItem))
            End If
            ' Widths only grow, so MaxWidth ends as the widest text seen over all calls for that
            ' list.
            j = TextRenderer.MeasureText(sItem, TextFont).Width
            If j > MaxWidth Then
                MaxWidth = j
            End If
        End If
        TextFont.Dispose()

    End Sub

    ''----(Procedure)ボックスリストのセットアップ----
    ' 機能；ボックスリストのセットアップ
    ' 戻値；なし
    ''----
    Public Shared Sub ReLoadBoxList(Optional ByVal KeepCode As Byte = CBox_All_Clear)
        ' Refills the category, size, characteristic and item boxes for the current slot. A full
        ' reload restores the slot's saved choices and lists, from its cache or from the master
        ' lists. Any other KeepCode saves the kept box's text and rebuilds the other lists from
        ' ILTable rows matching the other boxes' text, where "(ALL)" matches anything. These
        ' locals shadow the same-named saved-choice arrays, which are therefore reached as
        ' SelbeLio.sCat and so on.
        Dim sCat() As Object
        Dim sSize() As Object
        Dim sChr() As Object
        Dim sItem() As Object

        Dim nCls As Integer
        Dim strCls As String
        Dim strCase As String
        Dim strChr As String
        Dim sTmp(,) As Object
        Dim SortCls As SortCls = New SortCls

        Dim i As Integer
        Dim j As Integer
        Dim Slot As Integer
        Dim TextWidth As Integer
        Dim ConFirm As Boolean

        With SelbeLio
            ' Both flags stay False for the whole rebuild. They are raised just before the final
            ' item fallback, so that last text change happens with them True.
            CBoxEventFlag = False
            CBoxTextEventFlag = False
            ' Every box except the kept one is emptied, and the first three get "(ALL)" as entry
            ' 0.
            If KeepCode <> CBox_Cat_Keep Then .CatBox.Items.Clear()
            If KeepCode <> CBox_Size_Keep Then .SizeBox.Items.Clear()
            If KeepCode <> CBox_Chr_Keep Then .ECharBox.Items.Clear()
            If KeepCode <> Cbox_Item_Keep Then .ItemBox.Items.Clear()
            If KeepCode <> CBox_Cat_Keep Then .CatBox.Items.Add("(ALL)")
            If KeepCode <> CBox_Size_Keep Then .SizeBox.Items.Add("(ALL)")
            If KeepCode <> CBox_Chr_Keep Then .ECharBox.Items.Add("(ALL)")

            ' Slots come from the part and kind indexes. T type gives L1 0 or 1, L2 2 or 3 and C
            ' 4. PI type gives C1 5, C2 6 and L 7 or 8. L type gives L 9 or 10 and C 11. For
            ' example, PI type with L chosen as a ferrite bead gives 5 + 2 + 1 = 8.
            If .TButton.Checked Then
                Slot = .oPartsBox.SelectedIndex * 2 + .KindBox.SelectedIndex
            ElseIf .PIButton.Checked Then
                Slot = 5 + .oPartsBox.SelectedIndex + .KindBox.SelectedIndex
            Else
                Slot = 9 + .oPartsBox.SelectedIndex * 2 + .KindBox.SelectedIndex
            End If

            ' A full reload writes the saved choices into the boxes; otherwise the kept box's text
            ' is saved for the slot. With Cbox_Item_Keep nothing is saved here.
            Select Case KeepCode
                Case CBox_All_Clear
                    .CatBox.Text = SelbeLio.sCat(Slot)
                    .SizeBox.Text = SelbeLio.sSize(Slot)
                    .ECharBox.Text = SelbeLio.sChr(Slot)
                    .ItemBox.Text = SelbeLio.sItem(Slot)
                Case CBox_Cat_Keep
                    SelbeLio.sCat(Slot) = .CatBox.Text
                Case CBox_Size_Keep
                    SelbeLio.sSize(Slot) = .SizeBox.Text
                Case CBox_Chr_Keep
                    SelbeLio.sChr(Slot) = .ECharBox.Text
            End Select
            ' Before a filtered rebuild, the caches of the rebuilt boxes are emptied because the
            ' loop below appends to them. The item cache is emptied every time.
            Select Case KeepCode
                Case CBox_All_Clear
                Case Else
                    If KeepCode <> CBox_Cat_Keep Then sCatItem(Slot) = ""
                    If KeepCode <> CBox_Size_Keep Then sSizeItem(Slot) = ""
                    If KeepCode <> CBox_Chr_Keep Then sChrItem(Slot) = ""
                    sItemname(Slot) = ""
            End Select

            ' Gray text marks a box left on "(ALL)".
            If .CatBox.Text = "(ALL)" Then
                .CatBox.ForeColor = Color.Gray
            Else
                .CatBox.ForeColor = Color.Black
            End If
            If .SizeBox.Text = "(ALL)" Then
                .SizeBox.ForeColor = Color.Gray
            Else
                .SizeBox.ForeColor = Color.Black
            End If
            If .ECharBox.Text = "(ALL)" Then
                .ECharBox.ForeColor = Color.Gray
            Else
                .ECharBox.ForeColor = Color.Black
            End If

            Dim MaxCatWidth As Integer = 0
            Dim MaxSizeWidth As Integer = 0
            Dim MaxChrWidth As Integer = 0
            Dim MaxItemWidth As Integer = 0

            ' OldDB selects the size-key form, the same way MakeInitBoxList does.
            Dim OldDB As Boolean = (Val(HInfo.sDBVersion) < 1.02)
            If KeepCode = CBox_All_Clear Then
                ConFirm = True
                ' An empty item cache means the slot was never loaded. The master lists and widths
                ' of the part's product are taken: capacitor lists for a C part, and inductor or
                ' ferrite bead lists by kind index for an L part.
                If sItemname(Slot) = "" Then
                    If .oPartsBox.Text.Substring(0, 1) = "C" Then
                        sCat = CatItem_C
                        sSize = SizeItem_C
                        sChr = ChrItem_C
                        sItem = Itemname_C
                        MaxCatWidth = ThisProg_e.MaxCatWidth_C
                        MaxSizeWidth = ThisProg_e.MaxSizeWidth_C
                        MaxChrWidth = ThisProg_e.MaxChrWidth_C
                        MaxItemWidth = ThisProg_e.MaxItemWidth_C
                    Else
                        'PartsがLのとき
                        If .KindBox.SelectedIndex = 0 Then
                            sCat = CatItem_L
                            sSize = SizeItem_L
                            sChr = ChrItem_L
                            sItem = Itemname_L
                            MaxCatWidth = ThisProg_e.MaxCatWidth_L
                            MaxSizeWidth = ThisProg_e.MaxSizeWidth_L
                            MaxChrWidth = ThisProg_e.MaxChrWidth_L
                            MaxItemWidth = ThisProg_e.MaxItemWidth_L
                        Else
                            sCat = CatItem_B
                            sSize = SizeItem_B
                            sChr = ChrItem_B
                            sItem = Itemname_B
                            MaxCatWidth = ThisProg_e.MaxCatWidth_B
                            MaxSizeWidth = ThisProg_e.MaxSizeWidth_B
                            MaxChrWidth = ThisProg_e.MaxChrWidth_B
                            MaxItemWidth = ThisProg_e.MaxItemWidth_B
                        End If
                    End If

                    ' Caches hold display text: sizes pass through CaseSizeToSize and
                    ' characteristics through ChrToStrChr for the product. Each entry is followed
                    ' by a comma that is trimmed below.
                    For i = 0 To UBound(sCat)
                        sCatItem(Slot) += sCat(i) & ","
                    Next i
                    For i = 0 To UBound(sSize)
                        sSizeItem(Slot) += CaseSizeToSize(sSize(i)) & ","
                    Next i
                    For i = 0 To UBound(sChr)
                        If .oPartsBox.Text.Substring(0, 1) = "C" Then
                            sChrItem(Slot) += ChrToStrChr(sChr(i), "Capacitor") & ","
                        Else
                            If .KindBox.SelectedIndex = 0 Then
                                sChrItem(Slot) += ChrToStrChr(sChr(i), "Inductor") & ","
                            Else
                                sChrItem(Slot) += ChrToStrChr(sChr(i), "FerriteBeads") & ","
                            End If
                        End If
                    Next i
                    For i = 0 To UBound(sItem)
                        sItemname(Slot) += sItem(i) & ","
                    Next i

                    ' Removing the last character drops the trailing comma, so "a,b," becomes
                    ' "a,b".
                    sCatItem(Slot) = sCatItem(Slot).Substring(0, Len(sCatItem(Slot)) - 1)
                    sSizeItem(Slot) = sSizeItem(Slot).Substring(0, Len(sSizeItem(Slot)) - 1)
                    sChrItem(Slot) = sChrItem(Slot).Substring(0, Len(sChrItem(Slot)) - 1)
                    sItemname(Slot) = sItemname(Slot).Substring(0, Len(sItemname(Slot)) - 1)
                    sMaxCatWidth(Slot) = MaxCatWidth
                    sMaxSizeWidth(Slot) = MaxSizeWidth
                    sMaxChrWidth(Slot) = MaxChrWidth
                    sMaxItemWidth(Slot) = MaxItemWidth

                Else
                    ' For a cached slot the strings are split back into arrays. Sizes and
                    ' characteristics are converted from display text back to stored form, so the
                    ' shared filling code below treats both paths alike.
                    sCat = Split(sCatItem(Slot), ",")
                    Dim sSizeTmp() As String = Split(sSizeItem(Slot), ",")
                    Dim sChrTmp() As String = Split(sChrItem(Slot), ",")
                    sItem = Split(sItemname(Slot), ",")
                    ReDim sSize(UBound(sSizeTmp))
                    ReDim sChr(UBound(sChrTmp))
                    For i = 0 To UBound(sSize)
                        sSize(i) = SizeToCaseSize(sSizeTmp(i), OldDB)
                    Next
                    For i = 0 To UBound(sChr)
                        sChr(i) = StrChrToChr(sChrTmp(i))
                    Next
                    MaxCatWidth = sMaxCatWidth(Slot)
                    MaxSizeWidth = sMaxSizeWidth(Slot)
                    MaxChrWidth = sMaxChrWidth(Slot)
                    MaxItemWidth = sMaxItemWidth(Slot)
                End If

            Else
                ' Filtered rebuild. ConFirm becomes True only if the current item text is among
                ' the rebuilt items. sTmp holds sort keys in row 0 and category names in row 1.
                ConFirm = False
                ReDim sTmp(1, 0)
                ReDim sSize(0)
                ReDim sChr(0)
                ReDim sItem(0)
                For i = 0 To UBound(ILTable.Itemname)
                    ' A row is taken when a C part meets product code 1, or when an L part meets
                    ' the code equal to the kind index plus 2.
                    If (.oPartsBox.Text.Substring(0, 1) = "C" And ILTable.ProdCode(i) = 1) _
                        Or (.oPartsBox.Text.Substring(0, 1) = "L" And .KindBox.SelectedIndex = ILTable.ProdCode(i) - 2) Then
                        nCls = ClsTable.SortKey(ILTable.ClsCode(i) - 1)
                        strCls = ClsTable.ProdName(ILTable.ClsCode(i) - 1)
                        With ILTable
                            If OldDB Then
                                strCase = Format(.CaseSize(i), "00000")
                            Else
                                strCase = Format(.SizeL(i), "00000") & Format(.SizeW(i), "00000")
                            End If
                        End With
                        ' From here strCase holds display text, so the size filter compares it
                        ' directly with the size box text.
                        strCase = CaseSizeToSize(strCase)
                        strChr = ChrToStrChr(ILTable.Chr(i), PDTable.ProdName(ILTable.ProdCode(i) - 1))
                        ' A category is collected only if the category box is being rebuilt and
                        ' the row matches the current size and characteristic choices. The next
                        ' blocks filter each box on the other boxes in the same way.
                        If (KeepCode <> CBox_Cat_Keep _
                            AndAlso (.SizeBox.Text = strCase Or .SizeBox.Text = "(ALL)")) _
                            AndAlso (.ECharBox.Text = strChr Or .ECharBox.Text = "(ALL)") Then
                            For j = 0 To UBound(sTmp, 2)
                                If strCls = sTmp(1, j) Then Exit For
                            Next j
                            If j = UBound(sTmp, 2) + 1 Then
                                ' Column 0 is reused while its name is empty; after that the table
                                ' grows by one column per new category.
                                If sTmp(1, 0) <> "" Then ReDim Preserve sTmp(1, UBound(sTmp, 2) + 1)
                                sTmp(0, UBound(sTmp, 2)) = nCls
                                sTmp(1, UBound(sTmp, 2)) = strCls
                                TextWidth = TextRenderer.MeasureText(strCls, .CatBox.Font).Width
                                If TextWidth > MaxCatWidth Then
                                    MaxCatWidth = TextWidth
                                End If
                            End If
                        End If
                        If (KeepCode <> CBox_Size_Keep _
                           AndAlso (.CatBox.Text = strCls Or .CatBox.Text = "(ALL)")) _
                           AndAlso (.ECharBox.Text = strChr Or .ECharBox.Text = "(ALL)") Then
                            For j = 0 To UBound(sSize)
                                If strCase = CaseSizeToSize(sSize(j)) Then Exit For
                            Next j
                            If j = UBound(sSize) + 1 Then
                                ' Element 0 is reused while it still holds its initial 0.
                                If sSize(0) <> 0 Then ReDim Preserve sSize(UBound(sSize) + 1)
                                ' The list keeps the stored key, converted back with
                                ' SizeToCaseSize, while the cache takes the display text.
                                sSize(UBound(sSize)) = SizeToCaseSize(strCase, OldDB)
                                sSizeItem(Slot) += strCase & ","
                                TextWidth = TextRenderer.MeasureText(strCase, .SizeBox.Font).Width
                                If TextWidth > MaxSizeWidth Then
                                    MaxSizeWidth = TextWidth
                                End If
                            End If
                        End If
                        If (KeepCode <> CBox_Chr_Keep _
                           AndAlso (.CatBox.Text = strCls Or .CatBox.Text = "(ALL)")) _
                           AndAlso (.SizeBox.Text = strCase Or .SizeBox.Text = "(ALL)") Then
                            For j = 0 To UBound(sChr)
                                If StrChrToChr(strChr) = sChr(j) Then Exit For
                            Next j
                            If j = UBound(sChr) + 1 Then
                                If sChr(0) <> 0 Then ReDim Preserve sChr(UBound(sChr) + 1)
                                sChr(UBound(sChr)) = StrChrToChr(strChr)
                                sChrItem(Slot) += strChr & ","
                                TextWidth = TextRenderer.MeasureText(strChr, .ECharBox.Font).Width
                                If TextWidth > MaxChrWidth Then
                                    MaxChrWidth = TextWidth
                                End If
                            End If
                        End If
                        ' Items must match all three other boxes. Each row is one item, so no
                        ' duplicate check is made.
                        If (KeepCode <> Cbox_Item_Keep _
                           AndAlso (.CatBox.Text = strCls Or .CatBox.Text = "(ALL)")) _
                           AndAlso (.SizeBox.Text = strCase Or .SizeBox.Text = "(ALL)") _
                           AndAlso (.ECharBox.Text = strChr Or .ECharBox.Text = "(ALL)") Then
                            ' Element 0 is reused while it is still empty.
                            If sItem(0) <> "" Then ReDim Preserve sItem(UBound(sItem) + 1)
                            sItem(UBound(sItem)) = ILTable.Itemname(i)
                            sItemname(Slot) += ILTable.Itemname(i) & ","
                            If .ItemBox.Text = ILTable.Itemname(i) Then ConFirm = True
                            TextWidth = TextRenderer.MeasureText(ILTable.Itemname(i), .ItemBox.Font).Width
                            If TextWidth > MaxItemWidth Then
                                MaxItemWidth = TextWidth
                            End If
                        End If
                    End If
                Next
                ' QuickSort receives the whole two-row table, and category names are then read
                ' from row 1 in the resulting order.
                SortCls.QuickSort(sTmp, True)
                SortCls.QuickSort(sSize, True)
                SortCls.QuickSort(sChr, True)
                SortCls = Nothing
                ' Only a rebuilt category list is copied out and cached; a kept box keeps its
                ' earlier cache.
                If KeepCode <> CBox_Cat_Keep Then
                    ReDim sCat(UBound(sTmp, 2))
                    For i = 0 To UBound(sCat)
                        sCat(i) = sTmp(1, i)
                        sCatItem(Slot) += sCat(i) & ","
                    Next i
                    sCatItem(Slot) = sCatItem(Slot).Substring(0, Len(sCatItem(Slot)) - 1)
                End If
                If KeepCode <> CBox_Size_Keep Then
                    sSizeItem(Slot) = sSizeItem(Slot).Substring(0, Len(sSizeItem(Slot)) - 1)
                End If
                If KeepCode <> CBox_Chr_Keep Then
                    sChrItem(Slot) = sChrItem(Slot).Substring(0, Len(sChrItem(Slot)) - 1)
                End If
                ' The item cache is rebuilt on every filtered reload.
                sItemname(Slot) = sItemname(Slot).Substring(0, Len(sItemname(Slot)) - 1)
                sMaxCatWidth(Slot) = MaxCatWidth
                sMaxSizeWidth(Slot) = MaxSizeWidth
                sMaxChrWidth(Slot) = MaxChrWidth
                sMaxItemWidth(Slot) = MaxItemWidth
            End If

            ' The boxes receive display text: sizes through CaseSizeToSize and characteristics
            ' through ChrToStrChr. Capacitors use PDTable entry 0, and L parts use entry kind
            ' index plus 1, the same order as product code minus 1.
            If KeepCode <> CBox_Cat_Keep Then
                For i = 0 To UBound(sCat)
                    SelbeLio.CatBox.Items.Add(sCat(i))
                Next
            End If
            If KeepCode <> CBox_Size_Keep Then
                For i = 0 To UBound(sSize)
                    SelbeLio.SizeBox.Items.Add(CaseSizeToSize(sSize(i)))
                Next
            End If
            If KeepCode <> CBox_Chr_Keep Then
                For i = 0 To UBound(sChr)
                    If .oPartsBox.Text.Substring(0, 1) = "C" Then
                        SelbeLio.ECharBox.Items.Add(ChrToStrChr(sChr(i), PDTable.ProdName(0)))
                    Else
                        SelbeLio.ECharBox.Items.Add(ChrToStrChr(sChr(i), PDTable.ProdName(.KindBox.SelectedIndex + 1)))
                    End If
                Next
            End If

            ' Item names are added in list order.
            For i = 0 To UBound(sItem)
                SelbeLio.ItemBox.Items.Add(sItem(i))
            Next

            ' A drop-down is widened only when its widest text leaves less than 20 pixels of
            ' margin. For example, a box 120 wide with a widest text of 130 gets a drop-down 150
            ' wide.
            If MaxCatWidth > SelbeLio.CatBox.Width - 20 Then SelbeLio.CatBox.DropDownWidth = MaxCatWidth + 20
            If MaxSizeWidth > SelbeLio.SizeBox.Width - 20 Then SelbeLio.SizeBox.DropDownWidth = MaxSizeWidth + 20
            If MaxChrWidth > SelbeLio.ECharBox.Width - 20 Then SelbeLio.ECharBox.DropDownWidth = MaxChrWidth + 20
            If MaxItemWidth > SelbeLio.ItemBox.Width - 20 Then SelbeLio.ItemBox.DropDownWidth = MaxItemWidth + 20

            CBoxEventFlag = True
            CBoxTextEventFlag = True

            ' When the earlier item is no longer offered, the first item is shown instead.
            If Not ConFirm Then SelbeLio.ItemBox.Text = SelbeLio.ItemBox.Items(0)
        End With
    End Sub

    '----(Procedure)選択項目のインデックスを変更----
    Public Shared Sub ChangeBoxItem(ByVal wBox As ComboBox)
        ' Selects the list entry whose text equals the box text. When none matches, the For loop
        ' leaves i equal to Items.Count and the text is reset to the first entry.
        Dim i As Integer
        For i = 0 To wBox.Items.Count - 1
            If wBox.Text = wBox.Items.Item(i) Then
                wBox.SelectedIndex = i
                Exit For
            End If
        Next i
        If i = wBox.Items.Count Then wBox.Text = wBox.Items.Item(0)
    End Sub

    Public Shared Sub ChangeSelectedItem()
        ' Stores the item box text for the current slot, then redraws the impedance graph of the
        ' part being edited and the attenuation graph.
        Dim Slot As Integer
        Dim nShift As Integer

        ' Item text changes are kept from the text flag while the labels and graphs are updated,
        ' and the flag is raised again at the end.
        CBoxTextEventFlag = False

        With SelbeLio
            ' Uses the same slot formula as ReLoadBoxList.
            If .TButton.Checked Then
                Slot = .oPartsBox.SelectedIndex * 2 + .KindBox.SelectedIndex
            ElseIf .PIButton.Checked Then
                Slot = 5 + .oPartsBox.SelectedIndex + .KindBox.SelectedIndex
            Else
                Slot = 9 + .oPartsBox.SelectedIndex * 2 + .KindBox.SelectedIndex
            End If

            sItem(Slot) = .ItemBox.Text
            ' Slots of positions with two kinds (0/1, 2/3, 7/8, 9/10) are also remembered, so
            ' InitMainDisp can reopen the kind last used. The capacitor slots 4, 5, 6 and 11 have
            ' one kind and are not recorded.
            If Slot = 0 Or Slot = 1 Then T1 = Slot
            If Slot = 2 Or Slot = 3 Then T2 = Slot
            If Slot = 7 Or Slot = 8 Then PI1 = Slot
            If Slot = 9 Or Slot = 10 Then T3 = Slot

            ' L type shifts the part index by one, as in ChangeoParts.
            If .LButton.Checked Then
                nShift = 1
            Else
                nShift = 0
            End If

            Select Case .oPartsBox.SelectedIndex + nShift
                Case 0
                    Dim G1 As Graphics = .Item1G.CreateGraphics
                    ChangeLabelText(.Item1Name, .ItemBox.Text)
                    'ITEM1NO of Impeadance graph data 
                    GetImpGraphData(Imp1Gp, .Item1Name.Text)
                    'ITEM1NO of Impeadance graph drawing
                    G1.Clear(Color.White)
                    GDraw_e.DrawGraphBox(G1, .Item1G, Imp1Gp)
                    ' Each Graphics object from CreateGraphics is disposed after drawing.
                    G1.Dispose()
                Case 1
                    Dim G2 As Graphics = .Item2G.CreateGraphics
                    ChangeLabelText(.Item2Name, .ItemBox.Text)
                    'ITEM2NO of impedance graph data 
                    GetImpGraphData(Imp2Gp, .Item2Name.Text)
                    'ITEM2NO of impedance graph drawing
                    G2.Clear(Color.White)
                    GDraw_e.DrawGraphBox(G2, .Item2G, Imp2Gp)
                    G2.Dispose()
                Case 2
                    Dim G3 As Graphics = .Item3G.CreateGraphics
                    ChangeLabelText(.Item3Name, .ItemBox.Text)
                    'ITEM3NO of impedance graph data 
                    GetImpGraphData(Imp3Gp, .Item3Name.Text)
                    'ITEM3NO of impedance graph drawing
                    G3.Clear(Color.White)
                    GDraw_e.DrawGraphBox(G3, .Item3G, Imp3Gp)
                    G3.Dispose()
            End Select
            ' The attenuation graph depends on all three parts, so it is rebuilt after every
            ' change.
            Dim G4 As Graphics = .AttG.CreateGraphics
            DoAttGraphJob(GetAttGraphData, G4)
            G4.Dispose()

        End With

        CBoxTextEventFlag = True
    End Sub

    Public Shared Sub ChangeEcharLabel()
        With SelbeLio
            ' The label follows the kind box text; any other text leaves the label as it is.
            Select Case .KindBox.Text
                Case "Capacitor"
                    ChangeLabelText(.ECharLabel, "Capacitance")
                Case "Inductor"
                    ChangeLabelText(.ECharLabel, "Inductance")
                Case "Ferrite Bead"
                    ChangeLabelText(.ECharLabel, "Impedance")
            End Select
        End With
    End Sub

#End Region

#Region "Visibility..."

    ''' <summary>
    ''' Sets the part labels, graph titles, copy buttons and positions for the checked circuit type.
    ''' Positions are fixed points plus Ycor. In L type only labels 2 and 3 are moved, and graph 1's
    ''' tools are disabled.
    ''' </summary>
    Public Shared Sub ChangeCircuit()
        With SelbeLio
            If .TButton.Checked = True Then
                'Change Item Label of  use T type filter
                ChangeLabelText(.Item1Label, "L1")
                ChangeLabelText(.Item2Label, "L2")
                ChangeLabelText(.Item3Label, "C")

                ChangeLabelText(.Item1GLabel, "L1 Impedance")
                ChangeLabelText(.Item2GLabel, "L2 Impedance")
                ChangeLabelText(.Item3GLabel, "C Impedance")

                '  Name change of button to syncronize the setting
                .Item1toItem2Button.Text = "=L2"
                ' DoItem1ToItem2 and DoItem2ToItem1 copy parts between positions 1 and 2. Their
                ' button captions and tooltips name the source position of the current circuit.
                .Item2toItem1Button.Text = "=L1"
                .ToolTip1.SetToolTip(.Item1toItem2Button, "Select the same item as L2 for L1.")
                .ToolTip1.SetToolTip(.Item2toItem1Button, "Select the same item as L1 for L2.")

                'Change item position
                .Item1Label.Location = New Point(262, 109 + Ycor)
                .Item2Label.Location = New Point(509, 109 + Ycor)
                .Item3Label.Location = New Point(394, 201 + Ycor)

                .Item1Name.Location = New Point(258, 168 + Ycor)
                .Item2Name.Location = New Point(506, 168 + Ycor)
                .Item3Name.Location = New Point(382, 247 + Ycor)

                .Item1toItem2Button.Location = New Point(299, 196 + Ycor)
                .Item2toItem1Button.Location = New Point(546, 196 + Ycor)

                ' Name labels get a fixed text here. ChangeLabelText later moves each one by half
                ' the difference between its width and the new text width.
                .Item1Name.Text = "XX9999XX999"
                .Item2Name.Text = "XX9999XX999"
                .Item3Name.Text = "XX9999XX999"
                ' Graph 1's expand, save and export controls are enabled again because L type
                ' turns them off.
                .Item1GExpand.Enabled = True
                .Item1GSave.Enabled = True
                .Item1GExport.Enabled = True
            ElseIf .PIButton.Checked = True Then
                'Change Label of  use PI type filter
                ChangeLabelText(.Item1Label, "C1")
                ChangeLabelText(.Item2Label, "C2")
                ChangeLabelText(.Item3Label, "L")

                ChangeLabelText(.Item1GLabel, "C1 Impedance")
                ChangeLabelText(.Item2GLabel, "C2 Impedance")
                ChangeLabelText(.Item3GLabel, "L Impedance")

                '  Name change of button to syncronize the setting
                .Item1toItem2Button.Text = "=C2"
                .Item2toItem1Button.Text = "=C1"
                .ToolTip1.SetToolTip(.Item1toItem2Button, "Select the same item as C2 for C1.")
                .ToolTip1.SetToolTip(.Item2toItem1Button, "Select the same item as C1 for C2.")

                'Change item position
                .Item1Label.Location = New Point(268, 193 + Ycor)
                .Item2Label.Location = New Point(517, 193 + Ycor)
                .Item3Label.Location = New Point(388, 109 + Ycor)

                .Item1Name.Location = New Point(262, 245 + Ycor)
                .Item2Name.Location = New Point(505, 245 + Ycor)
                .Item3Name.Location = New Point(383, 161 + Ycor)

                .Item1toItem2Button.Location = New Point(249, 216 + Ycor)
                .Item2toItem1Button.Location = New Point(491, 216 + Ycor)

                .Item1Name.Text = "XX9999XX999"
                .Item2Name.Text = "XX9999XX999"
                .Item3Name.Text = "XX9999XX999"
                .Item1GExpand.Enabled = True
                .Item1GSave.Enabled = True
                .Item1GExport.Enabled = True
            Else
                'Change Label of  use L type filter
                ChangeLabelText(.Item2Label, "L")
                ChangeLabelText(.Item3Label, "C")

                ChangeLabelText(.Item1GLabel, "Not Available")
                ChangeLabelText(.Item2GLabel, "L Impedance")
                ChangeLabelText(.Item3GLabel, "C Impedance")

                'Change item position
                .Item2Label.Location = New Point(262, 109 + Ycor)
                .Item3Label.Location = New Point(394, 201 + Ycor)

                .Item2Name.Location = New Point(258, 168 + Ycor)
                .Item3Name.Location = New Point(382, 247 + Ycor)

                .Item2Name.Text = "XX9999XX999"
                .Item3Name.Text = "XX9999XX999"
                ' With no first part there is no graph 1, so its expand, save and export controls
                ' are turned off.
                .Item1GExpand.Enabled = False
                .Item1GSave.Enabled = False
                .Item1GExport.Enabled = False
            End If

        End With
    End Sub

    ''' <summary>
    ''' Hides all three circuit pictures and every circuit control, so ShowCircuit only has to turn
    ''' on the ones for the checked type.
    ''' </summary>
    Public Shared Sub HideCircuit()
        'VISIBLE = FALSEとする
        With SelbeLio
            .T_Filter_Pic.Visible = False
            .PI_Filter_Pic.Visible = False
            .L_Filter_Pic.Visible = False
            .R1Label.Visible = False
            .R1Value.Visible = False
            .R1Unit.Visible = False
            .R2Label.Visible = False
            .R2Value.Visible = False
            .R2Unit.Visible = False
            .Item1Label.Visible = False
            .Item2Label.Visible = False
            .Item3Label.Visible = False
            .Item1Name.Visible = False
            .Item2Name.Visible = False
            .Item3Name.Visible = False
            .Item1toItem2Button.Visible = False
            .Item2toItem1Button.Visible = False
            .Item1GNoData.Visible = False
        End With
    End Sub

    Public Shared Sub ShowCircuit()
        With SelbeLio
            ' Only the picture of the checked circuit becomes visible.
            If .TButton.Checked Then
                .T_Filter_Pic.Visible = True
            ElseIf .PIButton.Checked Then
                .PI_Filter_Pic.Visible = True
            Else
                .L_Filter_Pic.Visible = True
            End If
            .R1Label.Visible = True
            .R1Value.Visible = True
            .R1Unit.Visible = True
            .R2Label.Visible = True
            .R2Value.Visible = True
            .R2Unit.Visible = True
            .Item2Label.Visible = True
            .Item3Label.Visible = True
            .Item2Name.Visible = True
            .Item3Name.Visible = True
            ' L type shows the no-data notice for graph 1 instead of the first part's label, name
            ' and copy buttons.
            If .LButton.Checked Then
                .Item1GNoData.Visible = True
            Else
                .Item1Label.Visible = True
                .Item1Name.Visible = True
                .Item1toItem2Button.Visible = True
                .Item2toItem1Button.Visible = True
            End If
        End With
    End Sub
#End Region

#Region "Characteristics..."
    '----(Procedure)抵抗値の反映と判断、グラフの描画----
    Public Shared Sub ReflectTermInput(ByVal TBox As TextBox, ByRef oValue As Double)
        ' Accepts a terminal resistance typed into TBox. Empty text and zero are left as they are,
        ' with no message. Non-numeric, negative, or 1e12-and-above input shows a message and
        ' restores the last accepted value. Any other value is stored in oValue, and the
        ' attenuation graph is recomputed.
        Dim G4 As Graphics
        If TBox.Text <> "" Then
            If Not IsNumeric(TBox.Text) Then
                MsgBox("Input the numerical value.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
                TBox.Text = oValue
            ElseIf CDbl(TBox.Text) <> 0 Then
                If CDbl(TBox.Text) < 0 Then
                    MsgBox("Input the positive value.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
                    TBox.Text = oValue
                ElseIf CDbl(TBox.Text) >= 1000000000000.0 Then
                    MsgBox("Input the value less than 1TOhm.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
                    TBox.Text = oValue
                Else
                    ' Only a value within range is stored, and only then is the attenuation graph
                    ' redrawn.
                    oValue = CDbl(TBox.Text)
                    G4 = SelbeLio.AttG.CreateGraphics
                    DoAttGraphJob(GetAttGraphData, G4)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rejects an empty or zero entry with a message and puts back the last accepted value; any
    ''' other text is left unchanged. CDbl is applied to the text, so it must be numeric by this
    ''' point.
    ''' </summary>
    Public Shared Sub JudgeTextInput(ByVal TBox As TextBox, ByRef oValue As Double)

        If TBox.Text = "" Then
            MsgBox("Input the numerical value.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
            TBox.Text = oValue

        ElseIf (CDbl(TBox.Text) = 0) Then
            MsgBox("Input the positive value.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")
            TBox.Text = oValue
        End If

    End Sub

    ''' <summary>
    ''' Makes position 1 use position 2's part when the two differ. Row i is position 1's old part
    ''' and row n is position 2's part. The saved filter choices are copied, plus the cached lists
    ''' when position 2 has them, so both positions show the same boxes. The graphs are then
    ''' refreshed either through the selection boxes or directly.
    ''' </summary>
    Public Shared Sub DoItem1ToItem2()

        If SelbeLio.Item1Name.Text <> SelbeLio.Item2Name.Text Then
            '新しい値と対応する定数番号を求める
            Dim i, n As Integer
            For i = 0 To UBound(ILTable.Itemname)
                If ILTable.Itemname(i) = SelbeLio.Item1Name.Text Then Exit For
            Next i
            For n = 0 To UBound(ILTable.Itemname)
                If ILTable.Itemname(n) = SelbeLio.Item2Name.Text Then Exit For
            Next n

            'Itemname書き換え
            ChangeLabelText(SelbeLio.Item1Name, SelbeLio.Item2Name.Text)
            'Item1StackにItem2Stackを複写
            With SelbeLio
                ' In T type the target slot is the new part's code minus 2 (0 for an inductor, 1
                ' for a ferrite bead), and the source is position 2's slot. PI type copies C2's
                ' slot 6 into C1's slot 5.
                If .TButton.Checked Then
                    T1 = ILTable.ProdCode(n) - 2
                    sCat(T1) = sCat(T2)
                    sSize(T1) = sSize(T2)
                    sChr(T1) = sChr(T2)
                    sItem(T1) = sItem(T2)
                    ' Cached lists are copied only when the source slot has been loaded; otherwise
                    ' the target keeps its own.
                    If sItemname(T2) <> "" Then
                        sCatItem(T1) = sCatItem(T2)
                        sSizeItem(T1) = sSizeItem(T2)
                        sChrItem(T1) = sChrItem(T2)
                        sItemname(T1) = sItemname(T2)
                    End If
                Else
                    sCat(5) = sCat(6)
                    sSize(5) = sSize(6)
                    sChr(5) = sChr(6)
                    sItem(5) = sItem(6)
                    If sItemname(6) <> "" Then
                        sCatItem(5) = sCatItem(6)
                        sSizeItem(5) = sSizeItem(6)
                        sChrItem(5) = sChrItem(6)
                        sItemname(5) = sItemname(6)
                    End If
                End If
                If .oPartsBox.SelectedIndex = 0 Then  '現在のシンボルを表示してる時は書換え、グラフは不要
                    If ILTable.ProdCode(i) <> ILTable.ProdCode(n) Then
                        ' When the product changes, the kind box switches to the new kind at code
                        ' minus 2. When the product stays the same, a full reload refreshes the
                        ' boxes for the copied slot.
                        .KindBox.SelectedIndex = ILTable.ProdCode(n) - 2
                    Else
                        ReLoadBoxList(CBox_All_Clear)
                    End If
                    .ItemBox.Text = .Item1Name.Text
                Else
                    ' Position 1 is not being edited, so its graph and the attenuation graph are
                    ' redrawn here directly.
                    Dim G1 As Graphics = .Item1G.CreateGraphics
                    '　ITEM1NO　のインピーダンスグラフデータ取得
                    GetImpGraphData(Imp1Gp, .Item1Name.Text)
                    '　ITEM1NO　インピーダンスグラフ描画
                    G1.Clear(Color.White)
                    GDraw_e.DrawGraphBox(G1, .Item1G, Imp1Gp)
                    Dim G4 As Graphics = .AttG.CreateGraphics
                    DoAttGraphJob(GetAttGraphData, G4)
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Mirror of DoItem1ToItem2: position 2 takes position 1's part, its saved choices and, when
    ''' loaded, its cached lists.
    ''' </summary>
    Public Shared Sub DoItem2ToItem1()
        If SelbeLio.Item1Name.Text <> SelbeLio.Item2Name.Text Then
            '新しい値と対応する定数番号を求める
            Dim i, n As Integer
            For i = 0 To UBound(ILTable.Itemname)
                If ILTable.Itemname(i) = SelbeLio.Item1Name.Text Then Exit For
            Next i
            For n = 0 To UBound(ILTable.Itemname)
                If ILTable.Itemname(n) = SelbeLio.Item2Name.Text Then Exit For
            Next n

            'Itemname書き換え
            ChangeLabelText(SelbeLio.Item2Name, SelbeLio.Item1Name.Text)
            'Item2StackにItem1Stackを複写
            With SelbeLio
                If .TButton.Checked Then
                    ' A product code of 2 or 3 already equals the L2 slot number, 2 plus the kind
                    ' index, so no offset is needed. PI type copies slot 5 into slot 6.
                    T2 = ILTable.ProdCode(i)
                    sCat(T2) = sCat(T1)
                    sSize(T2) = sSize(T1)
                    sChr(T2) = sChr(T1)
                    sItem(T2) = sItem(T1)
                    If sItemname(T1) <> "" Then
                        sCatItem(T2) = sCatItem(T1)
                        sSizeItem(T2) = sSizeItem(T1)
                        sChrItem(T2) = sChrItem(T1)
                        sItemname(T2) = sItemname(T1)
                    End If
                Else
                    sCat(6) = sCat(5)
                    sSize(6) = sSize(5)
                    sChr(6) = sChr(5)
                    sItem(6) = sItem(5)
                    If sItemname(5) <> "" Then
                        sCatItem(6) = sCatItem(5)
                        sSizeItem(6) = sSizeItem(5)
                        sChrItem(6) = sChrItem(5)
                        sItemname(6) = sItemname(5)
                    End If
                End If

                If .oPartsBox.SelectedIndex = 1 Then  '現在のシンボルを表示してる時は書換え、グラフは不要
                    If ILTable.ProdCode(i) <> ILTable.ProdCode(n) Then
                        ' The kind index is the copied part's code minus 2.
                        .KindBox.SelectedIndex = ILTable.ProdCode(i) - 2
                    Else
                        ReLoadBoxList(CBox_All_Clear)
                    End If
                    .ItemBox.Text = .Item2Name.Text
                Else
                    Dim G2 As Graphics = .Item2G.CreateGraphics
                    'ITEM2NO of Impeadance graph data 
                    GetImpGraphData(Imp2Gp, .Item2Name.Text)
                    'ITEM2NO of Impeadance graph drawing
                    G2.Clear(Color.White)
                    GDraw_e.DrawGraphBox(G2, .Item2G, Imp2Gp)
                    Dim G4 As Graphics = .AttG.CreateGraphics
                    DoAttGraphJob(GetAttGraphData, G4)
                End If
            End With
        End If
    End Sub
#End Region

#Region "Image..."

    '----(Procedure)Label Changing----
    Public Shared Sub ChangeLabelText(ByVal Lbl As Label, ByVal Txt As String)
        ' The label is hidden so the move and the new text appear together. It shifts by half of
        ' its current width minus the new text width, so a width of 100 and a text 60 wide move it
        ' 20 pixels right.
        Lbl.Visible = False
        Dim TxtLen As Integer
        TxtLen = TextRenderer.MeasureText(Txt, Lbl.Font).Width
        Lbl.Left += (Lbl.Width - TxtLen) / 2
        Lbl.Text = Txt
        Lbl.Visible = True
    End Sub

    '----(Procedure)グラフラベル設定---- 
    Public Shared Sub ChangeGraphLabel()
        ' Redraws every graph. Label modes are set by circuit type and the label checkbox,
        ' impedance data is reloaded for each used position, and the attenuation graph is drawn
        ' only when GetAttGraphData finds a common frequency range.
        With SelbeLio
            Dim G1 As Graphics = .Item1G.CreateGraphics
            Dim G2 As Graphics = .Item2G.CreateGraphics
            Dim G3 As Graphics = .Item3G.CreateGraphics
            Dim G4 As Graphics = .AttG.CreateGraphics
            If Not .PIButton.Checked Then
                If .wLabel.Checked Then
                    Imp1Gp.Labelmode = 2
                    Imp2Gp.Labelmode = 2
                    Imp3Gp.Labelmode = 4
                    AttGp.Labelmode = 4
                Else
                    Imp1Gp.Labelmode = 0
                    Imp2Gp.Labelmode = 0
                    Imp3Gp.Labelmode = 0
                    AttGp.Labelmode = 0
                End If
            Else
                If .wLabel.Checked Then
                    Imp1Gp.Labelmode = 4
                    Imp2Gp.Labelmode = 4
                    Imp3Gp.Labelmode = 2
                    AttGp.Labelmode = 4
                Else
                    Imp1Gp.Labelmode = 0
                    Imp2Gp.Labelmode = 0
                    Imp3Gp.Labelmode = 0
                    AttGp.Labelmode = 0
                End If
            End If

            ' L type has no first part, so graph 1 is skipped.
            If Not .LButton.Checked Then
                GetImpGraphData(Imp1Gp, .Item1Name.Text)
            End If
            GetImpGraphData(Imp2Gp, .Item2Name.Text)
            GetImpGraphData(Imp3Gp, .Item3Name.Text)
            If Not .LButton.Checked Then
                GDraw_e.DrawGraphBox(G1, .Item1G, Imp1Gp)
            End If
            GDraw_e.DrawGraphBox(G2, .Item2G, Imp2Gp)
            GDraw_e.DrawGraphBox(G3, .Item3G, Imp3Gp)
            If GetAttGraphData() Then
                GDraw_e.DrawGraphBox(G4, .AttG, AttGp)
            End If
        End With
    End Sub

    '----(Procedure)インピーダンスグラフデータの取得と判断----
    Public Shared Sub GetImpGraphData(ByRef Gp As GDraw_e.GraphParameters, ByVal Itemname As String)
        ' Loads a part's S-parameters and fills Gp for its impedance graph. Two series (Z, ESR)
        ' from SetCImpGraphParam mean the capacitor layout on log axes. Three series (Z, R, X)
        ' from SetLImpGraphParam mean the inductor layout with a linear y axis. Axis limits,
        ' titles and label mode are set here, so this must run before DrawGraphBox.
        Dim Spara As Touchstone_File_Library.TSData
        Dim Zdata As Math_Function_Library.Complex
        Dim Zmax As Double, ymax As Double, ymin As Double, Lmin As Double, fRes As Double
        Dim i As Integer, n As Integer
        ' Itemname must match a row of ILTable.
        For i = 0 To UBound(ILTable.Itemname)
            If Itemname = ILTable.Itemname(i) Then Exit For
        Next
        Spara = GetSparaData(ILTable, i, DBFile)

        'Assignment of Graph area and Graph Labs
        If UBound(Gp.Dat) = 1 Then
            ' The capacitor layout keeps every sample. The inductor layout drops sample 0 (n = 1),
            ' so its arrays are one shorter and index i - n starts at 0.
            ReDim Gp.Dat(0).x(Spara.NumPoints - 1)
            ReDim Gp.Dat(0).y(Spara.NumPoints - 1)
            ReDim Gp.Dat(1).x(Spara.NumPoints - 1)
            ReDim Gp.Dat(1).y(Spara.NumPoints - 1)
            n = 0
        Else
            ReDim Gp.Dat(0).x(Spara.NumPoints - 2)
            ReDim Gp.Dat(0).y(Spara.NumPoints - 2)
            ReDim Gp.Dat(1).x(Spara.NumPoints - 2)
            ReDim Gp.Dat(1).y(Spara.NumPoints - 2)
            ReDim Gp.Dat(2).x(Spara.NumPoints - 2)
            ReDim Gp.Dat(2).y(Spara.NumPoints - 2)
            n = 1
        End If

        'Assignment Graph Data
        Zmax = 0.0
        ' Zmax is the largest |Z| and ymin the smallest real part, both taken only from samples at
        ' or above 1 MHz to match the 1 MHz clamp on the x axis. fRes starts far above any
        ' frequency, so if no sign change is found the label mode falls to 5.
        ymin = 1.0E+100
        fRes = 1.0E+100
        For i = n To Spara.NumPoints - 1
            Gp.Dat(0).x(i - n) = Spara.FreqArray(i)
            Gp.Dat(1).x(i - n) = Spara.FreqArray(i)
            If UBound(Gp.Dat) = 2 Then
                Gp.Dat(2).x(i - n) = Spara.FreqArray(i)
            End If
            ' Impedance comes from S11 with a 50 Ohm reference through CalcZ_2P_Series. Series 0
            ' holds its magnitude, series 1 the real part and, in the inductor layout, series 2
            ' the imaginary part.
            Zdata = ElectricCalc_Library.CalcZ_2P_Series(Spara.DataArray(i, 1, 1), Math_Function_Library.Complex.Cplex(50.0, 0.0))
            Gp.Dat(0).y(i - n) = Math_Function_Library.Complex.ImAbs(Zdata)
            Gp.Dat(1).y(i - n) = Math_Function_Library.Complex.ImReal(Zdata)
            If UBound(Gp.Dat) = 2 Then
                Gp.Dat(2).y(i - n) = Math_Function_Library.Complex.Imaginary(Zdata)
            End If
            If Gp.Dat(0).x(i - n) >= 1.0 And Gp.Dat(0).y(i - n) > Zmax Then
                Zmax = Gp.Dat(0).y(i - n)
            End If
            If Gp.Dat(0).x(i - n) >= 1.0 And Gp.Dat(1).y(i - n) < ymin Then
                ymin = Gp.Dat(1).y(i - n)
            End If
            ' Capacitor layout only. fRes ends as the frequency of the last sample where Im(S11)
            ' changes sign or touches zero relative to the previous sample.
            If UBound(Gp.Dat) = 1 And i > n Then
                If Math_Function_Library.Complex.Imaginary(Spara.DataArray(i - 1, 1, 1)) * Math_Function_Library.Complex.Imaginary(Spara.DataArray(i, 1, 1)) <= 0.0 Then
                    fRes = Spara.FreqArray(i)
                End If
            End If
        Next
        ' The graph title is the part name.
        Gp.gTitle = Itemname
        If UBound(Gp.Dat) = 2 Then
            ' The linear-scale top is the two leading digits of Zmax plus one, raised to the next
            ' multiple of 5. Zmax = 437 gives 44, then 45, times 10, so 450 Ohm with 90 Ohm
            ' divisions. Zmax = 449 gives 500.
            ymax = Int(Zmax * 10.0 ^ (1 - Int(Math.Log10(Zmax)))) + 1
            ymax = (ymax + 5 - ymax Mod 5) * (10.0 ^ (Int(Math.Log10(Zmax)) - 1))
            ' The x axis starts at the first sample, but not below 1 MHz, and ends at the last
            ' sample.
            Gp.xMin = Gp.Dat(0).x(0)
            If Gp.xMin < 1 Then Gp.xMin = 1
            Gp.xMax = Gp.Dat(0).x(UBound(Gp.Dat(0).x))
            Gp.xLog = True
            Gp.yMin = 0.0
            Gp.yMax = ymax
            Gp.yDiv = ymax / 5
            Gp.yLog = False
            Gp.yTitle = "Z, R, X [Ohm]"
            ' Above 1000 Ohm the axis, divisions and all three series are divided by 1000 and the
            ' title switches to kOhm; SaveImpData checks for this exact title to scale back. For
            ' example, a top of 4500 becomes 4.5 kOhm with 0.9 divisions.
            If Gp.yMax > 1000.0 Then
                Gp.yMax /= 1000.0
                Gp.yDiv /= 1000.0
                Gp.yTitle = "Z, R, X [kOhm]"
                For i = 0 To UBound(Gp.Dat(0).x)
                    Gp.Dat(0).y(i) /= 1000.0
                    Gp.Dat(1).y(i) /= 1000.0
                    Gp.Dat(2).y(i) /= 1000.0
                Next
            End If
            If SelbeLio.wLabel.Checked Then
                Gp.Labelmode = 2
            Else
                Gp.Labelmode = 0
            End If
        Else
            ' Log-scale limits are the decade above Zmax and the decade at or below ymin. Zmax =
            ' 437 gives 1000. ymin = 0.023 gives 0.01, because Int rounds the negative logarithm
            ' -1.64 down to -2.
            ymax = 10.0 ^ (Int(Math.Log10(Zmax) + 1))
            Lmin = 10.0 ^ (Int(Math.Log10(ymin)))
            Gp.xMin = Gp.Dat(0).x(0)
            If Gp.xMin < 1 Then Gp.xMin = 1
            Gp.xMax = Gp.Dat(0).x(UBound(Gp.Dat(0).x))
            ' The capacitor x axis is also capped at 10000 MHz.
            If Gp.xMax > 10000.0 Then Gp.xMax = 10000.0
            Gp.xLog = True
            Gp.yMin = Lmin
            Gp.yMax = ymax
            Gp.yLog = True
            Gp.yTitle = "Z, ESR [Ohm]"
            ' Above 10000 Ohm the limits and both series switch to kOhm, so a top of 100000
            ' becomes 100. SaveImpData checks this title to restore Ohm.
            If Gp.yMax > 10000.0 Then
                Gp.yMax /= 1000.0
                Gp.yMin /= 1000.0
                Gp.yDiv /= 1000.0
                Gp.yTitle = "Z, ESR [kOhm]"
                For i = 0 To UBound(Gp.Dat(0).x)
                    Gp.Dat(0).y(i) /= 1000.0
                    Gp.Dat(1).y(i) /= 1000.0
                Next
            End If
            If SelbeLio.wLabel.Checked Then
                ' The label mode comes from where fRes falls on the log x axis, split at one
                ' quarter and three quarters of the way across.
                If fRes < Gp.xMin ^ 0.75 * Gp.xMax ^ 0.25 Then
                    Gp.Labelmode = 6
                ElseIf fRes >= Gp.xMin ^ 0.75 * Gp.xMax ^ 0.25 And fRes < Gp.xMin ^ 0.25 * Gp.xMax ^ 0.75 Then
                    Gp.Labelmode = 4
                Else
                    Gp.Labelmode = 5
                End If
            Else
                Gp.Labelmode = 0
            End If
        End If

    End Sub

    '----(Procedure)減衰量グラフデータの取得と判断----
    Public Shared Function GetAttGraphData() As Boolean
        ' Computes the attenuation of the whole filter and of its capacitors alone at 401
        ' log-spaced frequencies, and fills AttGp. Each part's S-parameters are interpolated at
        ' the sweep frequency, set in series or shunt, combined in circuit order and wrapped in R1
        ' and R2 sections. Returns False without touching AttGp when the parts share no frequency
        ' range; otherwise sets axes, title and label mode and returns True.
        Dim Spara1, Spara2, Spara3 As Touchstone_File_Library.TSData
        Dim a01, a02, a03, a04, a05, a06 As ElectricCalc_Library.Spara
        Dim freqmin, freqmax, freq, ys, R1, R2, yFloor, xmin As Double
        Dim n0L, n01, n02, n As Integer
        Dim i As Integer
        With SelbeLio
            ' Parts are looked up by the names shown in the three labels. L type has no first
            ' part, so Spara1 is neither loaded nor read.
            If Not .LButton.Checked Then
                For i = 0 To UBound(ILTable.Itemname)
                    If .Item1Name.Text = ILTable.Itemname(i) Then Exit For
                Next i
                Spara1 = GetSparaData(ILTable, i, DBFile)
            End If

            For i = 0 To UBound(ILTable.Itemname)
                If .Item2Name.Text = ILTable.Itemname(i) Then Exit For
            Next i
            Spara2 = GetSparaData(ILTable, i, DBFile)

            For i = 0 To UBound(ILTable.Itemname)
                If .Item3Name.Text = ILTable.Itemname(i) Then Exit For
            Next i
            Spara3 = GetSparaData(ILTable, i, DBFile)
            '　Assignment of frequency range '　Check DC point

        End With
        ' A flag of 1 skips a 0 MHz first sample, so the range and the log interpolation start at
        ' a positive frequency.
        If Not SelbeLio.LButton.Checked Then
            If Spara1.FreqArray(0) = 0 Then n0L = 1 Else n0L = 0
        End If
        If Spara2.FreqArray(0) = 0 Then n01 = 1 Else n01 = 0
        If Spara3.FreqArray(0) = 0 Then n02 = 1 Else n02 = 0
        With SelbeLio
            ' The sweep covers only the overlap of the parts' data: freqmin is the largest first
            ' frequency and freqmax the smallest last frequency. For example, parts spanning 0.1
            ' to 6000, 1 to 3000 and 0.5 to 8000 MHz give 1 to 3000 MHz; L type compares only
            ' parts 2 and 3.
            If .LButton.Checked Then
                If Spara2.FreqArray(n01) > Spara3.FreqArray(n02) Then freqmin = Spara2.FreqArray(n01) Else freqmin = Spara3.FreqArray(n02)
                If Spara2.FreqArray(Spara2.NumPoints - 1) < Spara3.FreqArray(Spara3.NumPoints - 1) Then freqmax = Spara2.FreqArray(Spara2.NumPoints - 1) Else freqmax = Spara3.FreqArray(Spara3.NumPoints - 1)

            Else
                'DC点をもつものの方が大きい値の最初の値
                If Spara1.FreqArray(n0L) > Spara2.FreqArray(n01) Then
                    If Spara1.FreqArray(n0L) > Spara3.FreqArray(n02) Then '次にもう一つのない値との関係
                        freqmin = Spara1.FreqArray(n0L)
                    Else
                        freqmin = Spara3.FreqArray(n02)
                    End If
                Else
                    If Spara2.FreqArray(n01) > Spara3.FreqArray(n02) Then
                        freqmin = Spara2.FreqArray(n01)
                    Else
                        freqmin = Spara3.FreqArray(n02)
                    End If
                End If
                'DC点をもつものの方が小さい値の最後の値

                If Spara1.FreqArray(Spara1.NumPoints - 1) < Spara2.FreqArray(Spara2.NumPoints - 1) Then
                    If Spara1.FreqArray(Spara1.NumPoints - 1) < Spara3.FreqArray(Spara3.NumPoints - 1) Then '次にもう一つのない値との関係
                        freqmax = Spara1.FreqArray(Spara1.NumPoints - 1)
                    Else
                        freqmax = Spara3.FreqArray(Spara3.NumPoints - 1)
                    End If
                Else
                    If Spara2.FreqArray(Spara2.NumPoints - 1) < Spara3.FreqArray(Spara3.NumPoints - 1) Then
                        freqmax = Spara2.FreqArray(Spara2.NumPoints - 1)
                    Else
                        freqmax = Spara3.FreqArray(Spara3.NumPoints - 1)
                    End If
                End If
            End If
        End With

        ' With no overlap there is nothing to draw, and DoAttGraphJob then disables the graph
        ' tools.
        If freqmin >= freqmax Then
            Return (False)
        End If

        'Assignment of attenuation graph

        ReDim a01.S(2, 2)
        ' The matrices are indexed from 1 to 2, so each is dimensioned to 2 and row and column 0
        ' stay unused.
        ReDim a02.S(2, 2)
        ReDim a03.S(2, 2)
        ReDim a04.S(2, 2)
        ReDim a05.S(2, 2)
        ReDim a06.S(2, 2)

        ' R1 and R2 are read from the text boxes by implicit conversion. a05 is the section
        ' between R1 and the 50 Ohm data, built from (50 - R1)/(50 + R1). R1 = 50 gives a plain
        ' through (0, 1, 1, 0); R1 = 25 gives S11 1/3, S12 2/3, S21 4/3 and S22 -1/3.
        R1 = SelbeLio.R1Value.Text
        R2 = SelbeLio.R2Value.Text
        a05.S(1, 1) = (50 - R1) / (50 + R1)
        a05.S(1, 2) = 1 - a05.S(1, 1)
        a05.S(2, 1) = 1 + a05.S(1, 1)
        a05.S(2, 2) = -a05.S(1, 1)

        ' a06 does the same on the output side with the sign reversed, (R2 - 50)/(R2 + 50), so its
        ' ports run from 50 Ohm to R2.
        a06.S(1, 1) = (R2 - 50) / (R2 + 50)
        a06.S(1, 2) = 1 - a06.S(1, 1)
        a06.S(2, 1) = 1 + a06.S(1, 1)
        a06.S(2, 2) = -a06.S(1, 1)
        'Assignment of attenuation graph area
        ReDim AttGp.Dat(0).x(400)
        ' Both curves get 401 points, indexes 0 to 400. ys starts at 0 and tracks the lowest dB
        ' value over both curves, and xmin keeps its frequency.
        ReDim AttGp.Dat(0).y(400)
        ReDim AttGp.Dat(1).x(400)
        ReDim AttGp.Dat(1).y(400)
        ys = 0.0

        For n = 0 To 400
            ' The points are log-spaced: n = 0 gives freqmin, n = 400 gives freqmax and n = 200
            ' their geometric mean, which is 100 MHz for a range of 1 to 10000 MHz.
            freq = freqmin * (freqmax / freqmin) ^ (n / 400)
            AttGp.Dat(0).x(n) = freq
            AttGp.Dat(1).x(n) = freq

            With SelbeLio
                If .LButton.Checked Then
                    ' L type has no first part, so a03 is a through matrix and drops out of the
                    ' combination.
                    a03.S(1, 1) = 0
                    a03.S(1, 2) = 1
                    a03.S(2, 1) = 1
                    a03.S(2, 2) = 0
                Else
                    ' Sample i is used as it is when its frequency equals the sweep frequency.
                    ' Otherwise each entry is interpolated between samples i - 1 and i, linearly
                    ' in log10 of frequency. With samples at 10 and 100 MHz, 31.6 MHz lies about
                    ' halfway and gets roughly the average of the two.
                    i = Touchstone_File_Library.TS_ClipDataPoint(Spara1, freq)
                    If freq = Spara1.FreqArray(i) Then
                        a03.S(1, 1) = Spara1.DataArray(i, 1, 1)
                        a03.S(1, 2) = Spara1.DataArray(i, 1, 2)
                        a03.S(2, 1) = Spara1.DataArray(i, 2, 1)
                        a03.S(2, 2) = Spara1.DataArray(i, 2, 2)
                    Else
                        a03.S(1, 1) = Spara1.DataArray(i - 1, 1, 1) + (Spara1.DataArray(i, 1, 1) - Spara1.DataArray(i - 1, 1, 1)) / (Math.Log10(Spara1.FreqArray(i)) - Math.Log10(Spara1.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara1.FreqArray(i - 1)))
                        a03.S(1, 2) = Spara1.DataArray(i - 1, 1, 2) + (Spara1.DataArray(i, 1, 2) - Spara1.DataArray(i - 1, 1, 2)) / (Math.Log10(Spara1.FreqArray(i)) - Math.Log10(Spara1.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara1.FreqArray(i - 1)))
                        a03.S(2, 1) = Spara1.DataArray(i - 1, 2, 1) + (Spara1.DataArray(i, 2, 1) - Spara1.DataArray(i - 1, 2, 1)) / (Math.Log10(Spara1.FreqArray(i)) - Math.Log10(Spara1.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara1.FreqArray(i - 1)))
                        a03.S(2, 2) = Spara1.DataArray(i - 1, 2, 2) + (Spara1.DataArray(i, 2, 2) - Spara1.DataArray(i - 1, 2, 2)) / (Math.Log10(Spara1.FreqArray(i)) - Math.Log10(Spara1.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara1.FreqArray(i - 1)))
                    End If
                    ' In PI type the first part is a capacitor and takes its shunt form from
                    ' GetShuntSpara.
                    If .PIButton.Checked Then a03 = ElectricCalc_Library.GetShuntSpara(a03)
                End If

                ' The second part goes through the same lookup and interpolation.
                i = Touchstone_File_Library.TS_ClipDataPoint(Spara2, freq)
                If freq = Spara2.FreqArray(i) Then
                    a01.S(1, 1) = Spara2.DataArray(i, 1, 1)
                    a01.S(1, 2) = Spara2.DataArray(i, 1, 2)
                    a01.S(2, 1) = Spara2.DataArray(i, 2, 1)
                    a01.S(2, 2) = Spara2.DataArray(i, 2, 2)
                Else
                    a01.S(1, 1) = Spara2.DataArray(i - 1, 1, 1) + (Spara2.DataArray(i, 1, 1) - Spara2.DataArray(i - 1, 1, 1)) / (Math.Log10(Spara2.FreqArray(i)) - Math.Log10(Spara2.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara2.FreqArray(i - 1)))
                    a01.S(1, 2) = Spara2.DataArray(i - 1, 1, 2) + (Spara2.DataArray(i, 1, 2) - Spara2.DataArray(i - 1, 1, 2)) / (Math.Log10(Spara2.FreqArray(i)) - Math.Log10(Spara2.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara2.FreqArray(i - 1)))
                    a01.S(2, 1) = Spara2.DataArray(i - 1, 2, 1) + (Spara2.DataArray(i, 2, 1) - Spara2.DataArray(i - 1, 2, 1)) / (Math.Log10(Spara2.FreqArray(i)) - Math.Log10(Spara2.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara2.FreqArray(i - 1)))
                    a01.S(2, 2) = Spara2.DataArray(i - 1, 2, 2) + (Spara2.DataArray(i, 2, 2) - Spara2.DataArray(i - 1, 2, 2)) / (Math.Log10(Spara2.FreqArray(i)) - Math.Log10(Spara2.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara2.FreqArray(i - 1)))
                End If

                'Assignment of Attenuation graph

                If .PIButton.Checked Then a01 = ElectricCalc_Library.GetShuntSpara(a01)

                ' The third part is the middle element. It becomes shunt unless the circuit is PI
                ' type, where it is the series inductor.
                i = Touchstone_File_Library.TS_ClipDataPoint(Spara3, freq)
                If freq = Spara3.FreqArray(i) Then
                    a02.S(1, 1) = Spara3.DataArray(i, 1, 1)
                    a02.S(1, 2) = Spara3.DataArray(i, 1, 2)
                    a02.S(2, 1) = Spara3.DataArray(i, 2, 1)
                    a02.S(2, 2) = Spara3.DataArray(i, 2, 2)
                Else
                    a02.S(1, 1) = Spara3.DataArray(i - 1, 1, 1) + (Spara3.DataArray(i, 1, 1) - Spara3.DataArray(i - 1, 1, 1)) / (Math.Log10(Spara3.FreqArray(i)) - Math.Log10(Spara3.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara3.FreqArray(i - 1)))
                    a02.S(1, 2) = Spara3.DataArray(i - 1, 1, 2) + (Spara3.DataArray(i, 1, 2) - Spara3.DataArray(i - 1, 1, 2)) / (Math.Log10(Spara3.FreqArray(i)) - Math.Log10(Spara3.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara3.FreqArray(i - 1)))
                    a02.S(2, 1) = Spara3.DataArray(i - 1, 2, 1) + (Spara3.DataArray(i, 2, 1) - Spara3.DataArray(i - 1, 2, 1)) / (Math.Log10(Spara3.FreqArray(i)) - Math.Log10(Spara3.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara3.FreqArray(i - 1)))
                    a02.S(2, 2) = Spara3.DataArray(i - 1, 2, 2) + (Spara3.DataArray(i, 2, 2) - Spara3.DataArray(i - 1, 2, 2)) / (Math.Log10(Spara3.FreqArray(i)) - Math.Log10(Spara3.FreqArray(i - 1))) * (Math.Log10(freq) - Math.Log10(Spara3.FreqArray(i - 1)))
                End If
                If Not .PIButton.Checked Then a02 = ElectricCalc_Library.GetShuntSpara(a02)
                ' Circuit order is first part, middle part, second part, with the R1 section in
                ' front and the R2 section behind; each pair is combined with ComposeSpara.
                a04 = ElectricCalc_Library.ComposeSpara(a03, ElectricCalc_Library.ComposeSpara(a02, a01))
                a04 = ElectricCalc_Library.ComposeSpara(a05, ElectricCalc_Library.ComposeSpara(a04, a06))

                ' Attenuation in dB is 10 log10 of |S21 times S21 times R1/R2|. With equal
                ' resistances and |S21| = 0.1 this gives -20 dB.
                AttGp.Dat(0).y(n) = 10 * Math.Log10(Math_Function_Library.Complex.ImAbs(a04.S(2, 1) * a04.S(2, 1) * R1 / R2))
                If AttGp.Dat(0).y(n) < ys Then
                    ys = AttGp.Dat(0).y(n)
                    xmin = freq
                End If
                'Assignment of attenuation graph capacitor only

                If Not .PIButton.Checked Then
                    ' The capacitor-only curve uses the single shunt capacitor in T and L type, or
                    ' both shunt capacitors combined in PI type, between the same terminations.
                    a04 = a02
                Else
                    a04 = ElectricCalc_Library.ComposeSpara(a03, a01)
                End If
                a04 = ElectricCalc_Library.ComposeSpara(a05, ElectricCalc_Library.ComposeSpara(a04, a06))

            End With

            AttGp.Dat(1).y(n) = 10 * Math.Log10(Math_Function_Library.Complex.ImAbs(a04.S(2, 1) * a04.S(2, 1) * R1 / R2))
            If AttGp.Dat(1).y(n) < ys Then
                ys = AttGp.Dat(1).y(n)
                xmin = freq
            End If
        Next n
        ' yFloor rounds the lowest value down to the next multiple of 5 in its two leading digits,
        ' stepping one further when the value is already whole. ys = -43.7 gives -44 and then -45,
        ' so the axis spans -45 dB in 9 dB steps. ys = -40 gives -41 and also ends at -45.
        yFloor = ys * 10 ^ (1 - Int(Math.Log10(Math.Abs(ys))))
        If yFloor = Int(yFloor) Then
            yFloor = Int(yFloor) - 1
        Else
            yFloor = Int(yFloor)
        End If
        yFloor = (yFloor - 5 + Math.Abs(yFloor) Mod 5) * (10 ^ (Int(Math.Log10(Math.Abs(ys))) - 1))
        ' The title lists each used position as its label and part name, one per line.
        If SelbeLio.LButton.Checked Then
            AttGp.gTitle = SelbeLio.Item2Label.Text & " : " & SelbeLio.Item2Name.Text & Chr(10) & SelbeLio.Item3Label.Text & " : " & SelbeLio.Item3Name.Text
        Else
            AttGp.gTitle = SelbeLio.Item1Label.Text & " : " & SelbeLio.Item1Name.Text & Chr(10) & SelbeLio.Item2Label.Text & " : " & SelbeLio.Item2Name.Text & Chr(10) & SelbeLio.Item3Label.Text & " : " & SelbeLio.Item3Name.Text
        End If
        ' The x axis spans exactly the sweep.
        AttGp.xMin = AttGp.Dat(0).x(0)
        AttGp.xMax = AttGp.Dat(0).x(UBound(AttGp.Dat(0).x))
        AttGp.xLog = True
        AttGp.yMin = yFloor
        AttGp.yMax = 0
        ' Five equal divisions from yFloor up to 0 dB.
        AttGp.yDiv = Math.Abs(yFloor) / 5
        AttGp.yLog = False
        If SelbeLio.wLabel.Checked Then
            ' The label mode comes from where the deepest attenuation falls on the log x axis,
            ' split at one quarter and three quarters of the way, as for the capacitor impedance
            ' graph.
            If xmin < AttGp.xMin ^ 0.75 * AttGp.xMax ^ 0.25 Then
                AttGp.Labelmode = 6
            ElseIf xmin >= AttGp.xMin ^ 0.75 * AttGp.xMax ^ 0.25 And xmin < AttGp.xMin ^ 0.25 * AttGp.xMax ^ 0.75 Then
                AttGp.Labelmode = 4
            Else
                AttGp.Labelmode = 5
            End If
        Else
            AttGp.Labelmode = 0
        End If

        Return (True)
    End Function

    '----(Procedure)ATTグラフの描画----
    Public Shared Sub DoAttGraphJob(ByVal judge As Boolean, ByRef gAtt As Graphics)
        ' Callers pass GetAttGraphData's result, which is evaluated before this runs, so AttGp is
        ' current when drawn. The graph is always cleared. Only valid data is drawn and enables
        ' the expand, save and export controls; otherwise the graph stays blank and those controls
        ' are disabled.
        gAtt.Clear(Color.White)
        With SelbeLio
            If judge Then
                GDraw_e.DrawGraphBox(gAtt, .AttG, AttGp)
                .AttGExpand.Enabled = True
                .AttGSave.Enabled = True
                .AttGExport.Enabled = True
            Else
                .AttGExpand.Enabled = False
                .AttGSave.Enabled = False
                .AttGExport.Enabled = False
            End If
        End With
    End Sub

    '----(Procedure)コンデンサのインピーダンスグラフ設定----
    Public Shared Sub SetCImpGraphParam(ByRef Gp As GDraw_e.GraphParameters, ByVal LabelFlag As Boolean)
        ' Capacitor impedance layout: two series, Z in blue and ESR in red. GetImpGraphData and
        ' SaveImpData read a count of two series as this layout, and ReDim discards any earlier
        ' series data.
        Gp.spLeft = 45
        Gp.spTop = 40
        Gp.spBottom = 50
        Gp.xTitle = "Frequency [MHz]"
        Gp.yTitle = "Impeadance [Ohm]"
        If LabelFlag Then
            Gp.Labelmode = 4
        Else
            Gp.Labelmode = 0
        End If
        ReDim Gp.Dat(1)
        Gp.Dat(0).gColor = Pens.Blue
        Gp.Dat(1).gColor = Pens.Red
        Gp.Dat(0).gPolyline = True
        Gp.Dat(1).gPolyline = True
        Gp.Dat(0).Labelname = "Z"
        Gp.Dat(1).Labelname = "ESR"
        Gp.Dat(0).lColor = Brushes.Blue
        Gp.Dat(1).lColor = Brushes.Red
    End Sub

    '----(Procedure)インダクターインピーダンスグラフ設定----
    Public Shared Sub SetLImpGraphParam(ByRef Gp As GDraw_e.GraphParameters, ByVal LabelFlag As Boolean)
        ' Inductor impedance layout: three series, Z, R and X. GetImpGraphData and SaveImpData
        ' read a count of three series as this layout.
        Gp.spLeft = 45
        Gp.spTop = 40
        Gp.spBottom = 50
        Gp.xTitle = "Frequency [MHz]"
        Gp.yTitle = "Impeadance [Ohm]"
        If LabelFlag Then
            Gp.Labelmode = 2
        Else
            Gp.Labelmode = 0
        End If
        ReDim Gp.Dat(2)
        Gp.Dat(0).gColor = Pens.Blue
        Gp.Dat(1).gColor = Pens.Red
        Gp.Dat(2).gColor = Pens.Green
        Gp.Dat(0).gPolyline = True
        Gp.Dat(1).gPolyline = True
        Gp.Dat(2).gPolyline = True
        Gp.Dat(0).Labelname = "Z"
        Gp.Dat(1).Labelname = "R"
        Gp.Dat(2).Labelname = "X"
        Gp.Dat(0).lColor = Brushes.Blue
        Gp.Dat(1).lColor = Brushes.Red
        Gp.Dat(2).lColor = Brushes.Green
    End Sub

    '----(Procedure)減衰量グラフ設定----
    Public Shared Sub SetAttGraphParam(ByRef Gp As GDraw_e.GraphParameters, ByVal LabelFlag As Boolean)
        ' Attenuation layout: series 0 is the filter curve and series 1 the capacitor-only curve,
        ' in the order GetAttGraphData fills them.
        Gp.spLeft = 45
        Gp.spTop = 40
        Gp.spBottom = 50
        Gp.xTitle = "Frequency [MHz]"
        Gp.yTitle = "Attenuation [dB]"
        If LabelFlag Then
            Gp.Labelmode = 4
        Else
            Gp.Labelmode = 0
        End If
        ReDim Gp.Dat(1)
        Gp.Dat(0).gColor = Pens.Blue
        Gp.Dat(1).gColor = Pens.Red
        Gp.Dat(0).gPolyline = True
        Gp.Dat(1).gPolyline = True
        Gp.Dat(0).Labelname = "Filter"
        Gp.Dat(1).Labelname = "Capacitor Only"
        Gp.Dat(0).lColor = Brushes.Blue
        Gp.Dat(1).lColor = Brushes.Red
    End Sub

    '----(Procedure)グラフicon template, data save----
    Public Shared Sub SaveImage(ByVal PicBox As PictureBox, ByVal Gp As GDraw_e.GraphParameters)
        ' The graph is drawn again into an off-screen bitmap the size of the picture box on a
        ' white background, so the saved image does not depend on what is on screen.
        Dim BMP As New Bitmap(PicBox.Width, PicBox.Height)
        Dim g As Graphics = Graphics.FromImage(BMP)
        Dim sw As New SaveFileDialog

        sw.Filter = "Image(*.bmp)|*.bmp|Image(*.jpg)|*.jpg"
        sw.Title = "Save Graph Image"
        sw.RestoreDirectory = True

        If sw.ShowDialog() = DialogResult.OK Then
            g.Clear(Color.White)
            GDraw_e.DrawGraphBox(g, PicBox, Gp)
            ' Only a ".bmp" ending, in either case, writes BMP; any other name is written as JPEG.
            If sw.FileName.Substring(Len(sw.FileName) - 4, 4).ToLower() = ".bmp" Then
                BMP.Save(sw.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
            Else
                BMP.Save(sw.FileName, System.Drawing.Imaging.ImageFormat.Jpeg)
            End If

        End If
        g.Dispose()
        BMP.Dispose()

    End Sub

    ''' <summary>
    ''' Writes the plotted impedance data as CSV after comment lines with the part name, with
    ''' columns following the series count. Values shown in kOhm are multiplied by 1000, so the file
    ''' is always in Ohm. Frequencies are the plotted MHz values, so the inductor layout has no
    ''' sample 0.
    ''' </summary>
    Public Shared Sub SaveImpData(ByVal Gp As GDraw_e.GraphParameters, ByVal Itemname As String)
        Dim sw As StreamWriter
        Dim wDialog As New SaveFileDialog
        Dim i As Integer

        wDialog.Filter = "Data(*.csv)|*.csv"
        wDialog.Title = "Save Graph Data"
        wDialog.RestoreDirectory = True

        If wDialog.ShowDialog() = DialogResult.OK Then
            sw = New StreamWriter(wDialog.FileName)
            sw.WriteLine("! Impedance Characteristics")
            sw.WriteLine("! " & Itemname)
            sw.WriteLine()
            If UBound(Gp.Dat) = 2 Then
                sw.WriteLine("Frequency[MHz],Z[Ohm],R[Ohm],X[Ohm]")
            Else
                sw.WriteLine("Frequency[MHz],Z[Ohm],ESR[Ohm]")
            End If
            For i = 0 To UBound(Gp.Dat(0).x)
                If UBound(Gp.Dat) = 2 Then
                    If Gp.yTitle = "Z, R, X [kOhm]" Then
                        sw.WriteLine(Gp.Dat(0).x(i) & "," & Gp.Dat(0).y(i) * 1000.0 & "," & Gp.Dat(1).y(i) * 1000.0 & "," & Gp.Dat(2).y(i) * 1000.0)
                    Else
                        sw.WriteLine(Gp.Dat(0).x(i) & "," & Gp.Dat(0).y(i) & "," & Gp.Dat(1).y(i) & "," & Gp.Dat(2).y(i))
                    End If
                Else
                    If Gp.yTitle = "Z, ESR [kOhm]" Then
                        sw.WriteLine(Gp.Dat(0).x(i) & "," & Gp.Dat(0).y(i) * 1000.0 & "," & Gp.Dat(1).y(i) * 1000.0)
                    Else
                        sw.WriteLine(Gp.Dat(0).x(i) & "," & Gp.Dat(0).y(i) & "," & Gp.Dat(1).y(i))
                    End If
                End If
            Next
            sw.Close()
        End If
    End Sub

    ''' <summary>
    ''' Writes the 401 points of both attenuation curves as CSV. Comment lines first name the
    ''' circuit type, its parts and both terminal resistances as typed.
    ''' </summary>
    Public Shared Sub SaveAttData()
        Dim sw As StreamWriter
        Dim wDialog As New SaveFileDialog
        Dim i As Integer

        wDialog.Filter = "Data(*.csv)|*.csv"
        wDialog.Title = "Save Graph Data"
        wDialog.RestoreDirectory = True
        If wDialog.ShowDialog() = DialogResult.OK Then
            sw = New StreamWriter(wDialog.FileName)
            sw.WriteLine("! Simulation Results generated by BELNERIA GALMERIX Filter Simulator")
            sw.WriteLine("!")
            If SelbeLio.TButton.Checked Then
                sw.WriteLine("! Attenuation Data of T type Filter")
                sw.WriteLine("!")
                sw.WriteLine("! L1 : " & SelbeLio.Item1Name.Text)
                sw.WriteLine("! L2 : " & SelbeLio.Item2Name.Text)
                sw.WriteLine("! C  : " & SelbeLio.Item3Name.Text)
            ElseIf SelbeLio.PIButton.Checked Then
                sw.WriteLine("! Attenuation Data of PI type Filter")
                sw.WriteLine("!")
                sw.WriteLine("! C1 : " & SelbeLio.Item1Name.Text)
                sw.WriteLine("! C2 : " & SelbeLio.Item2Name.Text)
                sw.WriteLine("! L  : " & SelbeLio.Item3Name.Text)
            Else
                sw.WriteLine("! Attenuation Data of L type Filter")
                sw.WriteLine("!")
                sw.WriteLine("! L  : " & SelbeLio.Item2Name.Text)
                sw.WriteLine("! C  : " & SelbeLio.Item3Name.Text)
            End If
            sw.WriteLine("!")
            sw.WriteLine("! R1 : " & SelbeLio.R1Value.Text & " Ohm")
            sw.WriteLine("! R2 : " & SelbeLio.R2Value.Text & " Ohm")
            sw.WriteLine()
            sw.WriteLine("Frequency[MHz],Attenuation(Filter)[dB],Attenuation(Capacitor Only)[dB]")
            For i = 0 To UBound(AttGp.Dat(0).x)
                sw.WriteLine(AttGp.Dat(0).x(i) & "," & AttGp.Dat(0).y(i) & "," & AttGp.Dat(1).y(i))
            Next
            sw.Close()
        End If
    End Sub

    ''' <summary>
    ''' Renders the graph into a new bitmap the size of the picture box, places it on the clipboard
    ''' and confirms with a message.
    ''' </summary>
    Public Shared Sub CopyImage(ByVal PicBox As PictureBox, ByVal Gp As GDraw_e.GraphParameters)
        Dim BMP As New Bitmap(PicBox.Width, PicBox.Height)
        Dim g As Graphics = Graphics.FromImage(BMP)

        g.Clear(Color.White)
        GDraw_e.DrawGraphBox(g, PicBox, Gp)
        g.Dispose()
        Clipboard.SetImage(BMP)
        MsgBox("Copied the graph image to the clipboard.", MsgBoxStyle.OkOnly, "BELNERIA GALMERIX Filter Simulator")

    End Sub
#End Region

End Class
