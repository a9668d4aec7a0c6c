<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelbeLio
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelbeLio))
        Me.TButton = New System.Windows.Forms.RadioButton()
        Me.PIButton = New System.Windows.Forms.RadioButton()
        Me.LButton = New System.Windows.Forms.RadioButton()
        Me.PartsLabel = New System.Windows.Forms.Label()
        Me.oPartsBox = New System.Windows.Forms.ComboBox()
        Me.KindBox = New System.Windows.Forms.ComboBox()
        Me.CatLabel = New System.Windows.Forms.Label()
        Me.CatBox = New System.Windows.Forms.ComboBox()
        Me.SizeLabel = New System.Windows.Forms.Label()
        Me.SizeBox = New System.Windows.Forms.ComboBox()
        Me.ECharLabel = New System.Windows.Forms.Label()
        Me.ECharBox = New System.Windows.Forms.ComboBox()
        Me.ItemLabel = New System.Windows.Forms.Label()
        Me.ItemBox = New System.Windows.Forms.ComboBox()
        Me.T_Filter_Pic = New System.Windows.Forms.PictureBox()
        Me.PI_Filter_Pic = New System.Windows.Forms.PictureBox()
        Me.L_Filter_Pic = New System.Windows.Forms.PictureBox()
        Me.Item1Label = New System.Windows.Forms.Label()
        Me.Item2Label = New System.Windows.Forms.Label()
        Me.Item3Label = New System.Windows.Forms.Label()
        Me.Item1Name = New System.Windows.Forms.Label()
        Me.Item2Name = New System.Windows.Forms.Label()
        Me.Item3Name = New System.Windows.Forms.Label()
        Me.Item1toItem2Button = New System.Windows.Forms.Button()
        Me.Item2toItem1Button = New System.Windows.Forms.Button()
        Me.R1Label = New System.Windows.Forms.Label()
        Me.R1Value = New System.Windows.Forms.TextBox()
        Me.R1Unit = New System.Windows.Forms.Label()
        Me.R2Label = New System.Windows.Forms.Label()
        Me.R2Value = New System.Windows.Forms.TextBox()
        Me.R2Unit = New System.Windows.Forms.Label()
        Me.SparaButton = New System.Windows.Forms.Button()
        Me.SpiceButton = New System.Windows.Forms.Button()
        Me.DescButton = New System.Windows.Forms.Button()
        Me.wLabel = New System.Windows.Forms.CheckBox()
        Me.Item1GNoData = New System.Windows.Forms.Label()
        Me.Item1GLabel = New System.Windows.Forms.Label()
        Me.Item1G = New System.Windows.Forms.PictureBox()
        Me.Item1GExpand = New System.Windows.Forms.Button()
        Me.Item1GSave = New System.Windows.Forms.Button()
        Me.Item1GExport = New System.Windows.Forms.Button()
        Me.Item2GLabel = New System.Windows.Forms.Label()
        Me.Item2G = New System.Windows.Forms.PictureBox()
        Me.Item2GExpand = New System.Windows.Forms.Button()
        Me.Item2GSave = New System.Windows.Forms.Button()
        Me.Item2GExport = New System.Windows.Forms.Button()
        Me.Item3GLabel = New System.Windows.Forms.Label()
        Me.Item3G = New System.Windows.Forms.PictureBox()
        Me.Item3GExpand = New System.Windows.Forms.Button()
        Me.Item3GSave = New System.Windows.Forms.Button()
        Me.Item3GExport = New System.Windows.Forms.Button()
        Me.AttGLabel = New System.Windows.Forms.Label()
        Me.AttG = New System.Windows.Forms.PictureBox()
        Me.AttGExpand = New System.Windows.Forms.Button()
        Me.AttGSave = New System.Windows.Forms.Button()
        Me.AttGExport = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.T_Filter_Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PI_Filter_Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.L_Filter_Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Item1G, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Item2G, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Item3G, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AttG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TButton
        '
        Me.TButton.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.TButton.Location = New System.Drawing.Point(15, 15)
        Me.TButton.Name = "TButton"
        Me.TButton.Size = New System.Drawing.Size(90, 20)
        Me.TButton.TabIndex = 0
        Me.TButton.Text = "T type"
        Me.TButton.UseVisualStyleBackColor = True
        '
        'PIButton
        '
        Me.PIButton.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.PIButton.Location = New System.Drawing.Point(15, 40)
        Me.PIButton.Name = "PIButton"
        Me.PIButton.Size = New System.Drawing.Size(90, 20)
        Me.PIButton.TabIndex = 1
        Me.PIButton.Text = "PI type"
        Me.PIButton.UseVisualStyleBackColor = True
        '
        'LButton
        '
        Me.LButton.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.LButton.Location = New System.Drawing.Point(15, 65)
        Me.LButton.Name = "LButton"
        Me.LButton.Size = New System.Drawing.Size(90, 20)
        Me.LButton.TabIndex = 2
        Me.LButton.Text = "L type"
        Me.LButton.UseVisualStyleBackColor = True
        '
        'PartsLabel
        '
        Me.PartsLabel.AutoSize = True
        Me.PartsLabel.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.PartsLabel.Location = New System.Drawing.Point(15, 100)
        Me.PartsLabel.Name = "PartsLabel"
        Me.PartsLabel.TabIndex = 3
        Me.PartsLabel.Text = "Parts"
        '
        'oPartsBox
        '
        Me.oPartsBox.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.oPartsBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.oPartsBox.Location = New System.Drawing.Point(15, 118)
        Me.oPartsBox.Name = "oPartsBox"
        Me.oPartsBox.Size = New System.Drawing.Size(90, 23)
        Me.oPartsBox.TabIndex = 4
        '
        'KindBox
        '
        Me.KindBox.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.KindBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KindBox.Location = New System.Drawing.Point(115, 118)
        Me.KindBox.Name = "KindBox"
        Me.KindBox.Size = New System.Drawing.Size(120, 23)
        Me.KindBox.TabIndex = 5
        '
        'CatLabel
        '
        Me.CatLabel.AutoSize = True
        Me.CatLabel.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.CatLabel.Location = New System.Drawing.Point(15, 150)
        Me.CatLabel.Name = "CatLabel"
        Me.CatLabel.TabIndex = 6
        Me.CatLabel.Text = "Category"
        '
        'CatBox
        '
        Me.CatBox.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.CatBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CatBox.Location = New System.Drawing.Point(15, 168)
        Me.CatBox.Name = "CatBox"
        Me.CatBox.Size = New System.Drawing.Size(220, 23)
        Me.CatBox.TabIndex = 7
        '
        'SizeLabel
        '
        Me.SizeLabel.AutoSize = True
        Me.SizeLabel.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.SizeLabel.Location = New System.Drawing.Point(15, 198)
        Me.SizeLabel.Name = "SizeLabel"
        Me.SizeLabel.TabIndex = 8
        Me.SizeLabel.Text = "Size [mm]"
        '
        'SizeBox
        '
        Me.SizeBox.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.SizeBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.SizeBox.Location = New System.Drawing.Point(15, 216)
        Me.SizeBox.Name = "SizeBox"
        Me.SizeBox.Size = New System.Drawing.Size(220, 23)
        Me.SizeBox.TabIndex = 9
        '
        'ECharLabel
        '
        Me.ECharLabel.AutoSize = True
        Me.ECharLabel.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.ECharLabel.Location = New System.Drawing.Point(15, 246)
        Me.ECharLabel.Name = "ECharLabel"
        Me.ECharLabel.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.ECharLabel.TabIndex = 10
        Me.ECharLabel.Text = "Inductance"
        '
        'ECharBox
        '
        Me.ECharBox.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.ECharBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ECharBox.Location = New System.Drawing.Point(15, 264)
        Me.ECharBox.Name = "ECharBox"
        Me.ECharBox.Size = New System.Drawing.Size(220, 23)
        Me.ECharBox.TabIndex = 11
        '
        'ItemLabel
        '
        Me.ItemLabel.AutoSize = True
        Me.ItemLabel.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.ItemLabel.Location = New System.Drawing.Point(15, 294)
        Me.ItemLabel.Name = "ItemLabel"
        Me.ItemLabel.TabIndex = 12
        Me.ItemLabel.Text = "Item"
        '
        'ItemBox
        '
        Me.ItemBox.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.ItemBox.Location = New System.Drawing.Point(15, 312)
        Me.ItemBox.Name = "ItemBox"
        Me.ItemBox.Size = New System.Drawing.Size(220, 23)
        Me.ItemBox.TabIndex = 13
        '
        'T_Filter_Pic
        '
        Me.T_Filter_Pic.Image = CType(resources.GetObject("T_Filter_Pic.Image"), System.Drawing.Image)
        Me.T_Filter_Pic.Location = New System.Drawing.Point(250, 100)
        Me.T_Filter_Pic.Name = "T_Filter_Pic"
        Me.T_Filter_Pic.Size = New System.Drawing.Size(350, 180)
        Me.T_Filter_Pic.TabIndex = 14
        Me.T_Filter_Pic.TabStop = False
        '
        'PI_Filter_Pic
        '
        Me.PI_Filter_Pic.Image = CType(resources.GetObject("PI_Filter_Pic.Image"), System.Drawing.Image)
        Me.PI_Filter_Pic.Location = New System.Drawing.Point(250, 100)
        Me.PI_Filter_Pic.Name = "PI_Filter_Pic"
        Me.PI_Filter_Pic.Size = New System.Drawing.Size(350, 180)
        Me.PI_Filter_Pic.TabIndex = 15
        Me.PI_Filter_Pic.TabStop = False
        '
        'L_Filter_Pic
        '
        Me.L_Filter_Pic.Image = CType(resources.GetObject("L_Filter_Pic.Image"), System.Drawing.Image)
        Me.L_Filter_Pic.Location = New System.Drawing.Point(250, 100)
        Me.L_Filter_Pic.Name = "L_Filter_Pic"
        Me.L_Filter_Pic.Size = New System.Drawing.Size(350, 180)
        Me.L_Filter_Pic.TabIndex = 16
        Me.L_Filter_Pic.TabStop = False
        '
        'Item1Label
        '
        Me.Item1Label.AutoSize = True
        Me.Item1Label.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item1Label.Location = New System.Drawing.Point(262, 109)
        Me.Item1Label.Name = "Item1Label"
        Me.Item1Label.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.Item1Label.TabIndex = 17
        Me.Item1Label.Text = "L1"
        '
        'Item2Label
        '
        Me.Item2Label.AutoSize = True
        Me.Item2Label.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item2Label.Location = New System.Drawing.Point(509, 109)
        Me.Item2Label.Name = "Item2Label"
        Me.Item2Label.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.Item2Label.TabIndex = 18
        Me.Item2Label.Text = "L2"
        '
        'Item3Label
        '
        Me.Item3Label.AutoSize = True
        Me.Item3Label.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item3Label.Location = New System.Drawing.Point(394, 201)
        Me.Item3Label.Name = "Item3Label"
        Me.Item3Label.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.Item3Label.TabIndex = 19
        Me.Item3Label.Text = "C"
        '
        'Item1Name
        '
        Me.Item1Name.AutoSize = True
        Me.Item1Name.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item1Name.Location = New System.Drawing.Point(258, 168)
        Me.Item1Name.Name = "Item1Name"
        Me.Item1Name.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.Item1Name.TabIndex = 20
        Me.Item1Name.Text = "XX9999XX999"
        '
        'Item2Name
        '
        Me.Item2Name.AutoSize = True
        Me.Item2Name.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item2Name.Location = New System.Drawing.Point(506, 168)
        Me.Item2Name.Name = "Item2Name"
        Me.Item2Name.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.Item2Name.TabIndex = 21
        Me.Item2Name.Text = "XX9999XX999"
        '
        'Item3Name
        '
        Me.Item3Name.AutoSize = True
        Me.Item3Name.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item3Name.Location = New System.Drawing.Point(382, 247)
        Me.Item3Name.Name = "Item3Name"
        Me.Item3Name.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.Item3Name.TabIndex = 22
        Me.Item3Name.Text = "XX9999XX999"
        '
        'Item1toItem2Button
        '
        Me.Item1toItem2Button.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item1toItem2Button.Location = New System.Drawing.Point(299, 196)
        Me.Item1toItem2Button.Name = "Item1toItem2Button"
        Me.Item1toItem2Button.Size = New System.Drawing.Size(40, 23)
        Me.Item1toItem2Button.TabIndex = 23
        Me.Item1toItem2Button.Text = "=L2"
        Me.ToolTip1.SetToolTip(Me.Item1toItem2Button, "Select the same item as L2 for L1.")
        Me.Item1toItem2Button.UseVisualStyleBackColor = True
        '
        'Item2toItem1Button
        '
        Me.Item2toItem1Button.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item2toItem1Button.Location = New System.Drawing.Point(546, 196)
        Me.Item2toItem1Button.Name = "Item2toItem1Button"
        Me.Item2toItem1Button.Size = New System.Drawing.Size(40, 23)
        Me.Item2toItem1Button.TabIndex = 24
        Me.Item2toItem1Button.Text = "=L1"
        Me.ToolTip1.SetToolTip(Me.Item2toItem1Button, "Select the same item as L1 for L2.")
        Me.Item2toItem1Button.UseVisualStyleBackColor = True
        '
        'R1Label
        '
        Me.R1Label.AutoSize = True
        Me.R1Label.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.R1Label.Location = New System.Drawing.Point(250, 293)
        Me.R1Label.Name = "R1Label"
        Me.R1Label.TabIndex = 25
        Me.R1Label.Text = "R1"
        '
        'R1Value
        '
        Me.R1Value.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.R1Value.Location = New System.Drawing.Point(275, 290)
        Me.R1Value.Name = "R1Value"
        Me.R1Value.Size = New System.Drawing.Size(60, 21)
        Me.R1Value.TabIndex = 26
        '
        'R1Unit
        '
        Me.R1Unit.AutoSize = True
        Me.R1Unit.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.R1Unit.Location = New System.Drawing.Point(340, 293)
        Me.R1Unit.Name = "R1Unit"
        Me.R1Unit.TabIndex = 27
        Me.R1Unit.Text = "Ohm"
        '
        'R2Label
        '
        Me.R2Label.AutoSize = True
        Me.R2Label.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.R2Label.Location = New System.Drawing.Point(470, 293)
        Me.R2Label.Name = "R2Label"
        Me.R2Label.TabIndex = 28
        Me.R2Label.Text = "R2"
        '
        'R2Value
        '
        Me.R2Value.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.R2Value.Location = New System.Drawing.Point(495, 290)
        Me.R2Value.Name = "R2Value"
        Me.R2Value.Size = New System.Drawing.Size(60, 21)
        Me.R2Value.TabIndex = 29
        '
        'R2Unit
        '
        Me.R2Unit.AutoSize = True
        Me.R2Unit.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.R2Unit.Location = New System.Drawing.Point(560, 293)
        Me.R2Unit.Name = "R2Unit"
        Me.R2Unit.TabIndex = 30
        Me.R2Unit.Text = "Ohm"
        '
        'SparaButton
        '
        Me.SparaButton.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.SparaButton.Location = New System.Drawing.Point(640, 100)
        Me.SparaButton.Name = "SparaButton"
        Me.SparaButton.Size = New System.Drawing.Size(160, 30)
        Me.SparaButton.TabIndex = 31
        Me.SparaButton.Text = "Save S-parameters"
        Me.ToolTip1.SetToolTip(Me.SparaButton, "Save the S-parameters of the shown parts to Touchstone files.")
        Me.SparaButton.UseVisualStyleBackColor = True
        '
        'SpiceButton
        '
        Me.SpiceButton.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.SpiceButton.Location = New System.Drawing.Point(640, 140)
        Me.SpiceButton.Name = "SpiceButton"
        Me.SpiceButton.Size = New System.Drawing.Size(160, 30)
        Me.SpiceButton.TabIndex = 32
        Me.SpiceButton.Text = "Save SPICE models"
        Me.ToolTip1.SetToolTip(Me.SpiceButton, "Save the SPICE models of the shown parts to subcircuit files.")
        Me.SpiceButton.UseVisualStyleBackColor = True
        '
        'DescButton
        '
        Me.DescButton.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.DescButton.Location = New System.Drawing.Point(640, 180)
        Me.DescButton.Name = "DescButton"
        Me.DescButton.Size = New System.Drawing.Size(160, 30)
        Me.DescButton.TabIndex = 33
        Me.DescButton.Text = "Description"
        Me.ToolTip1.SetToolTip(Me.DescButton, "Show the description of the shown parts.")
        Me.DescButton.UseVisualStyleBackColor = True
        '
        'wLabel
        '
        Me.wLabel.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.wLabel.Location = New System.Drawing.Point(640, 220)
        Me.wLabel.Name = "wLabel"
        Me.wLabel.Size = New System.Drawing.Size(160, 20)
        Me.wLabel.TabIndex = 34
        Me.wLabel.Text = "Graph labels"
        Me.ToolTip1.SetToolTip(Me.wLabel, "Show the labels of the graph lines.")
        Me.wLabel.UseVisualStyleBackColor = True
        '
        'Item1GNoData
        '
        Me.Item1GNoData.AutoSize = True
        Me.Item1GNoData.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item1GNoData.Location = New System.Drawing.Point(100, 465)
        Me.Item1GNoData.Name = "Item1GNoData"
        Me.Item1GNoData.TabIndex = 35
        Me.Item1GNoData.Text = "No Data"
        '
        'Item1GLabel
        '
        Me.Item1GLabel.AutoSize = True
        Me.Item1GLabel.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item1GLabel.Location = New System.Drawing.Point(15, 340)
        Me.Item1GLabel.Name = "Item1GLabel"
        Me.Item1GLabel.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.Item1GLabel.TabIndex = 36
        Me.Item1GLabel.Text = "L1 Impedance"
        '
        'Item1G
        '
        Me.Item1G.BackColor = System.Drawing.Color.White
        Me.Item1G.Location = New System.Drawing.Point(15, 360)
        Me.Item1G.Name = "Item1G"
        Me.Item1G.Size = New System.Drawing.Size(230, 230)
        Me.Item1G.TabIndex = 37
        Me.Item1G.TabStop = False
        '
        'Item1GExpand
        '
        Me.Item1GExpand.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item1GExpand.Location = New System.Drawing.Point(15, 597)
        Me.Item1GExpand.Name = "Item1GExpand"
        Me.Item1GExpand.Size = New System.Drawing.Size(74, 26)
        Me.Item1GExpand.TabIndex = 38
        Me.Item1GExpand.Text = "Expand"
        Me.ToolTip1.SetToolTip(Me.Item1GExpand, "Show the graph in a larger window.")
        Me.Item1GExpand.UseVisualStyleBackColor = True
        '
        'Item1GSave
        '
        Me.Item1GSave.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item1GSave.Location = New System.Drawing.Point(93, 597)
        Me.Item1GSave.Name = "Item1GSave"
        Me.Item1GSave.Size = New System.Drawing.Size(74, 26)
        Me.Item1GSave.TabIndex = 39
        Me.Item1GSave.Text = "Save"
        Me.ToolTip1.SetToolTip(Me.Item1GSave, "Save the graph image to the bmp/jpeg file.")
        Me.Item1GSave.UseVisualStyleBackColor = True
        '
        'Item1GExport
        '
        Me.Item1GExport.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item1GExport.Location = New System.Drawing.Point(171, 597)
        Me.Item1GExport.Name = "Item1GExport"
        Me.Item1GExport.Size = New System.Drawing.Size(74, 26)
        Me.Item1GExport.TabIndex = 40
        Me.Item1GExport.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.Item1GExport, "Save the graph data to the csv file.")
        Me.Item1GExport.UseVisualStyleBackColor = True
        '
        'Item2GLabel
        '
        Me.Item2GLabel.AutoSize = True
        Me.Item2GLabel.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item2GLabel.Location = New System.Drawing.Point(260, 340)
        Me.Item2GLabel.Name = "Item2GLabel"
        Me.Item2GLabel.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.Item2GLabel.TabIndex = 41
        Me.Item2GLabel.Text = "L2 Impedance"
        '
        'Item2G
        '
        Me.Item2G.BackColor = System.Drawing.Color.White
        Me.Item2G.Location = New System.Drawing.Point(260, 360)
        Me.Item2G.Name = "Item2G"
        Me.Item2G.Size = New System.Drawing.Size(230, 230)
        Me.Item2G.TabIndex = 42
        Me.Item2G.TabStop = False
        '
        'Item2GExpand
        '
        Me.Item2GExpand.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item2GExpand.Location = New System.Drawing.Point(260, 597)
        Me.Item2GExpand.Name = "Item2GExpand"
        Me.Item2GExpand.Size = New System.Drawing.Size(74, 26)
        Me.Item2GExpand.TabIndex = 43
        Me.Item2GExpand.Text = "Expand"
        Me.ToolTip1.SetToolTip(Me.Item2GExpand, "Show the graph in a larger window.")
        Me.Item2GExpand.UseVisualStyleBackColor = True
        '
        'Item2GSave
        '
        Me.Item2GSave.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item2GSave.Location = New System.Drawing.Point(338, 597)
        Me.Item2GSave.Name = "Item2GSave"
        Me.Item2GSave.Size = New System.Drawing.Size(74, 26)
        Me.Item2GSave.TabIndex = 44
        Me.Item2GSave.Text = "Save"
        Me.ToolTip1.SetToolTip(Me.Item2GSave, "Save the graph image to the bmp/jpeg file.")
        Me.Item2GSave.UseVisualStyleBackColor = True
        '
        'Item2GExport
        '
        Me.Item2GExport.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item2GExport.Location = New System.Drawing.Point(416, 597)
        Me.Item2GExport.Name = "Item2GExport"
        Me.Item2GExport.Size = New System.Drawing.Size(74, 26)
        Me.Item2GExport.TabIndex = 45
        Me.Item2GExport.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.Item2GExport, "Save the graph data to the csv file.")
        Me.Item2GExport.UseVisualStyleBackColor = True
        '
        'Item3GLabel
        '
        Me.Item3GLabel.AutoSize = True
        Me.Item3GLabel.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item3GLabel.Location = New System.Drawing.Point(505, 340)
        Me.Item3GLabel.Name = "Item3GLabel"
        Me.Item3GLabel.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.Item3GLabel.TabIndex = 46
        Me.Item3GLabel.Text = "C Impedance"
        '
        'Item3G
        '
        Me.Item3G.BackColor = System.Drawing.Color.White
        Me.Item3G.Location = New System.Drawing.Point(505, 360)
        Me.Item3G.Name = "Item3G"
        Me.Item3G.Size = New System.Drawing.Size(230, 230)
        Me.Item3G.TabIndex = 47
        Me.Item3G.TabStop = False
        '
        'Item3GExpand
        '
        Me.Item3GExpand.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item3GExpand.Location = New System.Drawing.Point(505, 597)
        Me.Item3GExpand.Name = "Item3GExpand"
        Me.Item3GExpand.Size = New System.Drawing.Size(74, 26)
        Me.Item3GExpand.TabIndex = 48
        Me.Item3GExpand.Text = "Expand"
        Me.ToolTip1.SetToolTip(Me.Item3GExpand, "Show the graph in a larger window.")
        Me.Item3GExpand.UseVisualStyleBackColor = True
        '
        'Item3GSave
        '
        Me.Item3GSave.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item3GSave.Location = New System.Drawing.Point(583, 597)
        Me.Item3GSave.Name = "Item3GSave"
        Me.Item3GSave.Size = New System.Drawing.Size(74, 26)
        Me.Item3GSave.TabIndex = 49
        Me.Item3GSave.Text = "Save"
        Me.ToolTip1.SetToolTip(Me.Item3GSave, "Save the graph image to the bmp/jpeg file.")
        Me.Item3GSave.UseVisualStyleBackColor = True
        '
        'Item3GExport
        '
        Me.Item3GExport.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Item3GExport.Location = New System.Drawing.Point(661, 597)
        Me.Item3GExport.Name = "Item3GExport"
        Me.Item3GExport.Size = New System.Drawing.Size(74, 26)
        Me.Item3GExport.TabIndex = 50
        Me.Item3GExport.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.Item3GExport, "Save the graph data to the csv file.")
        Me.Item3GExport.UseVisualStyleBackColor = True
        '
        'AttGLabel
        '
        Me.AttGLabel.AutoSize = True
        Me.AttGLabel.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.AttGLabel.Location = New System.Drawing.Point(750, 340)
        Me.AttGLabel.Name = "AttGLabel"
        Me.AttGLabel.TabIndex = 51
        Me.AttGLabel.Text = "Attenuation"
        '
        'AttG
        '
        Me.AttG.BackColor = System.Drawing.Color.White
        Me.AttG.Location = New System.Drawing.Point(750, 360)
        Me.AttG.Name = "AttG"
        Me.AttG.Size = New System.Drawing.Size(230, 230)
        Me.AttG.TabIndex = 52
        Me.AttG.TabStop = False
        '
        'AttGExpand
        '
        Me.AttGExpand.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.AttGExpand.Location = New System.Drawing.Point(750, 597)
        Me.AttGExpand.Name = "AttGExpand"
        Me.AttGExpand.Size = New System.Drawing.Size(74, 26)
        Me.AttGExpand.TabIndex = 53
        Me.AttGExpand.Text = "Expand"
        Me.ToolTip1.SetToolTip(Me.AttGExpand, "Show the graph in a larger window.")
        Me.AttGExpand.UseVisualStyleBackColor = True
        '
        'AttGSave
        '
        Me.AttGSave.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.AttGSave.Location = New System.Drawing.Point(828, 597)
        Me.AttGSave.Name = "AttGSave"
        Me.AttGSave.Size = New System.Drawing.Size(74, 26)
        Me.AttGSave.TabIndex = 54
        Me.AttGSave.Text = "Save"
        Me.ToolTip1.SetToolTip(Me.AttGSave, "Save the graph image to the bmp/jpeg file.")
        Me.AttGSave.UseVisualStyleBackColor = True
        '
        'AttGExport
        '
        Me.AttGExport.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.AttGExport.Location = New System.Drawing.Point(906, 597)
        Me.AttGExport.Name = "AttGExport"
        Me.AttGExport.Size = New System.Drawing.Size(74, 26)
        Me.AttGExport.TabIndex = 55
        Me.AttGExport.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.AttGExport, "Save the graph data to the csv file.")
        Me.AttGExport.UseVisualStyleBackColor = True
        '
        'SelbeLio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(995, 640)
        Me.Controls.Add(Me.TButton)
        Me.Controls.Add(Me.PIButton)
        Me.Controls.Add(Me.LButton)
        Me.Controls.Add(Me.PartsLabel)
        Me.Controls.Add(Me.oPartsBox)
        Me.Controls.Add(Me.KindBox)
        Me.Controls.Add(Me.CatLabel)
        Me.Controls.Add(Me.CatBox)
        Me.Controls.Add(Me.SizeLabel)
        Me.Controls.Add(Me.SizeBox)
        Me.Controls.Add(Me.ECharLabel)
        Me.Controls.Add(Me.ECharBox)
        Me.Controls.Add(Me.ItemLabel)
        Me.Controls.Add(Me.ItemBox)
        Me.Controls.Add(Me.Item1Label)
        Me.Controls.Add(Me.Item2Label)
        Me.Controls.Add(Me.Item3Label)
        Me.Controls.Add(Me.Item1Name)
        Me.Controls.Add(Me.Item2Name)
        Me.Controls.Add(Me.Item3Name)
        Me.Controls.Add(Me.Item1toItem2Button)
        Me.Controls.Add(Me.Item2toItem1Button)
        Me.Controls.Add(Me.R1Label)
        Me.Controls.Add(Me.R1Value)
        Me.Controls.Add(Me.R1Unit)
        Me.Controls.Add(Me.R2Label)
        Me.Controls.Add(Me.R2Value)
        Me.Controls.Add(Me.R2Unit)
        Me.Controls.Add(Me.SparaButton)
        Me.Controls.Add(Me.SpiceButton)
        Me.Controls.Add(Me.DescButton)
        Me.Controls.Add(Me.wLabel)
        Me.Controls.Add(Me.Item1GNoData)
        Me.Controls.Add(Me.Item1GLabel)
        Me.Controls.Add(Me.Item1GExpand)
        Me.Controls.Add(Me.Item1GSave)
        Me.Controls.Add(Me.Item1GExport)
        Me.Controls.Add(Me.Item2GLabel)
        Me.Controls.Add(Me.Item2GExpand)
        Me.Controls.Add(Me.Item2GSave)
        Me.Controls.Add(Me.Item2GExport)
        Me.Controls.Add(Me.Item3GLabel)
        Me.Controls.Add(Me.Item3GExpand)
        Me.Controls.Add(Me.Item3GSave)
        Me.Controls.Add(Me.Item3GExport)
        Me.Controls.Add(Me.AttGLabel)
        Me.Controls.Add(Me.AttGExpand)
        Me.Controls.Add(Me.AttGSave)
        Me.Controls.Add(Me.AttGExport)
        Me.Controls.Add(Me.T_Filter_Pic)
        Me.Controls.Add(Me.PI_Filter_Pic)
        Me.Controls.Add(Me.L_Filter_Pic)
        Me.Controls.Add(Me.Item1G)
        Me.Controls.Add(Me.Item2G)
        Me.Controls.Add(Me.Item3G)
        Me.Controls.Add(Me.AttG)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "SelbeLio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BELNERIA GALMERIX Filter Simulator"
        CType(Me.T_Filter_Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PI_Filter_Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.L_Filter_Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Item1G, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Item2G, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Item3G, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AttG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TButton As System.Windows.Forms.RadioButton
    Friend WithEvents PIButton As System.Windows.Forms.RadioButton
    Friend WithEvents LButton As System.Windows.Forms.RadioButton
    Friend WithEvents PartsLabel As System.Windows.Forms.Label
    Friend WithEvents oPartsBox As System.Windows.Forms.ComboBox
    Friend WithEvents KindBox As System.Windows.Forms.ComboBox
    Friend WithEvents CatLabel As System.Windows.Forms.Label
    Friend WithEvents CatBox As System.Windows.Forms.ComboBox
    Friend WithEvents SizeLabel As System.Windows.Forms.Label
    Friend WithEvents SizeBox As System.Windows.Forms.ComboBox
    Friend WithEvents ECharLabel As System.Windows.Forms.Label
    Friend WithEvents ECharBox As System.Windows.Forms.ComboBox
    Friend WithEvents ItemLabel As System.Windows.Forms.Label
    Friend WithEvents ItemBox As System.Windows.Forms.ComboBox
    Friend WithEvents T_Filter_Pic As System.Windows.Forms.PictureBox
    Friend WithEvents PI_Filter_Pic As System.Windows.Forms.PictureBox
    Friend WithEvents L_Filter_Pic As System.Windows.Forms.PictureBox
    Friend WithEvents Item1Label As System.Windows.Forms.Label
    Friend WithEvents Item2Label As System.Windows.Forms.Label
    Friend WithEvents Item3Label As System.Windows.Forms.Label
    Friend WithEvents Item1Name As System.Windows.Forms.Label
    Friend WithEvents Item2Name As System.Windows.Forms.Label
    Friend WithEvents Item3Name As System.Windows.Forms.Label
    Friend WithEvents Item1toItem2Button As System.Windows.Forms.Button
    Friend WithEvents Item2toItem1Button As System.Windows.Forms.Button
    Friend WithEvents R1Label As System.Windows.Forms.Label
    Friend WithEvents R1Value As System.Windows.Forms.TextBox
    Friend WithEvents R1Unit As System.Windows.Forms.Label
    Friend WithEvents R2Label As System.Windows.Forms.Label
    Friend WithEvents R2Value As System.Windows.Forms.TextBox
    Friend WithEvents R2Unit As System.Windows.Forms.Label
    Friend WithEvents SparaButton As System.Windows.Forms.Button
    Friend WithEvents SpiceButton As System.Windows.Forms.Button
    Friend WithEvents DescButton As System.Windows.Forms.Button
    Friend WithEvents wLabel As System.Windows.Forms.CheckBox
    Friend WithEvents Item1GNoData As System.Windows.Forms.Label
    Friend WithEvents Item1GLabel As System.Windows.Forms.Label
    Friend WithEvents Item1G As System.Windows.Forms.PictureBox
    Friend WithEvents Item1GExpand As System.Windows.Forms.Button
    Friend WithEvents Item1GSave As System.Windows.Forms.Button
    Friend WithEvents Item1GExport As System.Windows.Forms.Button
    Friend WithEvents Item2GLabel As System.Windows.Forms.Label
    Friend WithEvents Item2G As System.Windows.Forms.PictureBox
    Friend WithEvents Item2GExpand As System.Windows.Forms.Button
    Friend WithEvents Item2GSave As System.Windows.Forms.Button
    Friend WithEvents Item2GExport As System.Windows.Forms.Button
    Friend WithEvents Item3GLabel As System.Windows.Forms.Label
    Friend WithEvents Item3G As System.Windows.Forms.PictureBox
    Friend WithEvents Item3GExpand As System.Windows.Forms.Button
    Friend WithEvents Item3GSave As System.Windows.Forms.Button
    Friend WithEvents Item3GExport As System.Windows.Forms.Button
    Friend WithEvents AttGLabel As System.Windows.Forms.Label
    Friend WithEvents AttG As System.Windows.Forms.PictureBox
    Friend WithEvents AttGExpand As System.Windows.Forms.Button
    Friend WithEvents AttGSave As System.Windows.Forms.Button
    Friend WithEvents AttGExport As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
