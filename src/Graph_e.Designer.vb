<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Graph_e
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドして、コンポーネントの一覧をクリーンアップします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Graph_e))
        Me.ExpandedPic = New System.Windows.Forms.PictureBox
        Me.ExpandedSave = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ExpandedClose = New System.Windows.Forms.Button
        CType(Me.ExpandedPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ExpandedPic
        '
        Me.ExpandedPic.Location = New System.Drawing.Point(20, 20)
        Me.ExpandedPic.Name = "ExpandedPic"
        Me.ExpandedPic.Size = New System.Drawing.Size(452, 452)
        Me.ExpandedPic.TabIndex = 0
        Me.ExpandedPic.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ExpandedPic, "Copy the graph image to the clipboard by the right click on the mouse.")
        '
        'ExpandedSave
        '
        Me.ExpandedSave.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExpandedSave.Location = New System.Drawing.Point(176, 487)
        Me.ExpandedSave.Name = "ExpandedSave"
        Me.ExpandedSave.Size = New System.Drawing.Size(60, 30)
        Me.ExpandedSave.TabIndex = 1
        Me.ExpandedSave.Text = "Save"
        Me.ToolTip1.SetToolTip(Me.ExpandedSave, "Save the graph image to the bmp/jpeg file.")
        Me.ExpandedSave.UseVisualStyleBackColor = True
        '
        'ExpandedClose
        '
        Me.ExpandedClose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExpandedClose.Location = New System.Drawing.Point(255, 487)
        Me.ExpandedClose.Name = "ExpandedClose"
        Me.ExpandedClose.Size = New System.Drawing.Size(60, 30)
        Me.ExpandedClose.TabIndex = 2
        Me.ExpandedClose.Text = "Close"
        Me.ToolTip1.SetToolTip(Me.ExpandedClose, "Close this window.")
        Me.ExpandedClose.UseVisualStyleBackColor = True
        '
        'Graph_e
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 545)
        Me.Controls.Add(Me.ExpandedClose)
        Me.Controls.Add(Me.ExpandedSave)
        Me.Controls.Add(Me.ExpandedPic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Graph_e"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BELNERIA GALMERIX Filter Simulator"
        CType(Me.ExpandedPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ExpandedPic As System.Windows.Forms.PictureBox
    Friend WithEvents ExpandedSave As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ExpandedClose As System.Windows.Forms.Button
End Class
