<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImzaFrm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImzaFrm))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.BtnChooseFile = New System.Windows.Forms.ToolStripButton()
        Me.BtnRemove = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnReset = New System.Windows.Forms.ToolStripButton()
        Me.BtnCrop = New System.Windows.Forms.ToolStripButton()
        Me.BtnSetUp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnSave = New System.Windows.Forms.ToolStripButton()
        Me.BtnClose = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnToolGeneral = New System.Windows.Forms.ToolStripButton()
        Me.BtnToolSelect = New System.Windows.Forms.ToolStripButton()
        Me.BtnToolPencil = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnToolPickIn = New System.Windows.Forms.ToolStripButton()
        Me.BtnToolPickOut = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnUndo = New System.Windows.Forms.ToolStripButton()
        Me.BtnRedo = New System.Windows.Forms.ToolStripButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PSquare = New System.Windows.Forms.PictureBox()
        Me.PCircle = New System.Windows.Forms.PictureBox()
        Me.LC = New System.Windows.Forms.Panel()
        Me.LW = New System.Windows.Forms.NumericUpDown()
        Me.Percent = New System.Windows.Forms.NumericUpDown()
        Me.ImzamOriginal = New System.Windows.Forms.PictureBox()
        Me.Imzam = New System.Windows.Forms.PictureBox()
        Me.ToolStrip1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.PSquare, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PCircle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LW, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Percent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImzamOriginal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Imzam, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackgroundImage = CType(resources.GetObject("ToolStrip1.BackgroundImage"), System.Drawing.Image)
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnChooseFile, Me.BtnRemove, Me.ToolStripSeparator1, Me.BtnReset, Me.BtnCrop, Me.BtnSetUp, Me.ToolStripSeparator3, Me.BtnSave, Me.BtnClose, Me.ToolStripSeparator4, Me.BtnToolGeneral, Me.BtnToolSelect, Me.BtnToolPencil, Me.ToolStripSeparator2, Me.BtnToolPickIn, Me.BtnToolPickOut, Me.ToolStripSeparator6, Me.BtnUndo, Me.BtnRedo})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(984, 54)
        Me.ToolStrip1.TabIndex = 79
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'BtnChooseFile
        '
        Me.BtnChooseFile.Image = CType(resources.GetObject("BtnChooseFile.Image"), System.Drawing.Image)
        Me.BtnChooseFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnChooseFile.Name = "BtnChooseFile"
        Me.BtnChooseFile.Size = New System.Drawing.Size(57, 51)
        Me.BtnChooseFile.Text = "İmza Seç"
        Me.BtnChooseFile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnChooseFile.ToolTipText = "İmza düzenlemek için görsel seçiniz."
        '
        'BtnRemove
        '
        Me.BtnRemove.Image = CType(resources.GetObject("BtnRemove.Image"), System.Drawing.Image)
        Me.BtnRemove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnRemove.Name = "BtnRemove"
        Me.BtnRemove.Size = New System.Drawing.Size(41, 51)
        Me.BtnRemove.Text = "Kaldır"
        Me.BtnRemove.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnRemove.ToolTipText = "Açık olan görseli kaldır."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 54)
        '
        'BtnReset
        '
        Me.BtnReset.Image = CType(resources.GetObject("BtnReset.Image"), System.Drawing.Image)
        Me.BtnReset.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnReset.Name = "BtnReset"
        Me.BtnReset.Size = New System.Drawing.Size(40, 51)
        Me.BtnReset.Text = "Sıfırla"
        Me.BtnReset.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnReset.ToolTipText = "Görseli ilk durumuna sıfırlar."
        '
        'BtnCrop
        '
        Me.BtnCrop.Image = CType(resources.GetObject("BtnCrop.Image"), System.Drawing.Image)
        Me.BtnCrop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnCrop.Name = "BtnCrop"
        Me.BtnCrop.Size = New System.Drawing.Size(36, 51)
        Me.BtnCrop.Text = "Kırp"
        Me.BtnCrop.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnCrop.ToolTipText = "Görsel üzerinde seçilen alan kadar kırpma işlemi yapar."
        '
        'BtnSetUp
        '
        Me.BtnSetUp.Image = CType(resources.GetObject("BtnSetUp.Image"), System.Drawing.Image)
        Me.BtnSetUp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSetUp.Name = "BtnSetUp"
        Me.BtnSetUp.Size = New System.Drawing.Size(42, 51)
        Me.BtnSetUp.Text = "Boyut"
        Me.BtnSetUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnSetUp.ToolTipText = "Görseli olması gereken imza boyutuna ayarlar."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 54)
        '
        'BtnSave
        '
        Me.BtnSave.Image = CType(resources.GetObject("BtnSave.Image"), System.Drawing.Image)
        Me.BtnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(47, 51)
        Me.BtnSave.Text = "Kaydet"
        Me.BtnSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnSave.ToolTipText = "Görseli imzanız olarak kaydeder."
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(41, 51)
        Me.BtnClose.Text = "Kapat"
        Me.BtnClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 54)
        '
        'BtnToolGeneral
        '
        Me.BtnToolGeneral.Checked = True
        Me.BtnToolGeneral.CheckOnClick = True
        Me.BtnToolGeneral.CheckState = System.Windows.Forms.CheckState.Checked
        Me.BtnToolGeneral.Image = CType(resources.GetObject("BtnToolGeneral.Image"), System.Drawing.Image)
        Me.BtnToolGeneral.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnToolGeneral.Name = "BtnToolGeneral"
        Me.BtnToolGeneral.Size = New System.Drawing.Size(36, 51)
        Me.BtnToolGeneral.Text = "Seç"
        Me.BtnToolGeneral.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'BtnToolSelect
        '
        Me.BtnToolSelect.CheckOnClick = True
        Me.BtnToolSelect.Image = CType(resources.GetObject("BtnToolSelect.Image"), System.Drawing.Image)
        Me.BtnToolSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnToolSelect.Name = "BtnToolSelect"
        Me.BtnToolSelect.Size = New System.Drawing.Size(43, 51)
        Me.BtnToolSelect.Text = "Seçim"
        Me.BtnToolSelect.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'BtnToolPencil
        '
        Me.BtnToolPencil.CheckOnClick = True
        Me.BtnToolPencil.Image = CType(resources.GetObject("BtnToolPencil.Image"), System.Drawing.Image)
        Me.BtnToolPencil.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnToolPencil.Name = "BtnToolPencil"
        Me.BtnToolPencil.Size = New System.Drawing.Size(44, 51)
        Me.BtnToolPencil.Text = "Kalem"
        Me.BtnToolPencil.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 54)
        '
        'BtnToolPickIn
        '
        Me.BtnToolPickIn.CheckOnClick = True
        Me.BtnToolPickIn.Image = CType(resources.GetObject("BtnToolPickIn.Image"), System.Drawing.Image)
        Me.BtnToolPickIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnToolPickIn.Name = "BtnToolPickIn"
        Me.BtnToolPickIn.Size = New System.Drawing.Size(62, 51)
        Me.BtnToolPickIn.Text = "İçini Boya"
        Me.BtnToolPickIn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnToolPickIn.ToolTipText = "Seçtiğiniz renkleri, belirlediğiniz renk ile değiştirebilirsiniz."
        '
        'BtnToolPickOut
        '
        Me.BtnToolPickOut.Image = CType(resources.GetObject("BtnToolPickOut.Image"), System.Drawing.Image)
        Me.BtnToolPickOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnToolPickOut.Name = "BtnToolPickOut"
        Me.BtnToolPickOut.Size = New System.Drawing.Size(69, 51)
        Me.BtnToolPickOut.Text = "Dışını Boya"
        Me.BtnToolPickOut.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnToolPickOut.ToolTipText = "Seçtiğiniz renkten farklı olan renkleri, belirlediğiniz renk ile değiştirebilirsin" & _
    "iz."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 54)
        '
        'BtnUndo
        '
        Me.BtnUndo.Image = CType(resources.GetObject("BtnUndo.Image"), System.Drawing.Image)
        Me.BtnUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnUndo.Name = "BtnUndo"
        Me.BtnUndo.Size = New System.Drawing.Size(36, 51)
        Me.BtnUndo.Text = "Geri"
        Me.BtnUndo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'BtnRedo
        '
        Me.BtnRedo.Image = CType(resources.GetObject("BtnRedo.Image"), System.Drawing.Image)
        Me.BtnRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnRedo.Name = "BtnRedo"
        Me.BtnRedo.Size = New System.Drawing.Size(36, 51)
        Me.BtnRedo.Text = "İleri"
        Me.BtnRedo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.PSquare)
        Me.Panel2.Controls.Add(Me.PCircle)
        Me.Panel2.Controls.Add(Me.LC)
        Me.Panel2.Controls.Add(Me.LW)
        Me.Panel2.Location = New System.Drawing.Point(713, 13)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(131, 26)
        Me.Panel2.TabIndex = 82
        Me.Panel2.Visible = False
        '
        'PSquare
        '
        Me.PSquare.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PSquare.ErrorImage = Nothing
        Me.PSquare.Image = CType(resources.GetObject("PSquare.Image"), System.Drawing.Image)
        Me.PSquare.InitialImage = Nothing
        Me.PSquare.Location = New System.Drawing.Point(29, 3)
        Me.PSquare.Name = "PSquare"
        Me.PSquare.Size = New System.Drawing.Size(20, 20)
        Me.PSquare.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PSquare.TabIndex = 86
        Me.PSquare.TabStop = False
        '
        'PCircle
        '
        Me.PCircle.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PCircle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PCircle.ErrorImage = Nothing
        Me.PCircle.Image = CType(resources.GetObject("PCircle.Image"), System.Drawing.Image)
        Me.PCircle.InitialImage = Nothing
        Me.PCircle.Location = New System.Drawing.Point(3, 3)
        Me.PCircle.Name = "PCircle"
        Me.PCircle.Size = New System.Drawing.Size(20, 20)
        Me.PCircle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PCircle.TabIndex = 85
        Me.PCircle.TabStop = False
        '
        'LC
        '
        Me.LC.BackColor = System.Drawing.Color.White
        Me.LC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LC.Location = New System.Drawing.Point(108, 3)
        Me.LC.Name = "LC"
        Me.LC.Size = New System.Drawing.Size(20, 20)
        Me.LC.TabIndex = 84
        '
        'LW
        '
        Me.LW.Location = New System.Drawing.Point(58, 3)
        Me.LW.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.LW.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.LW.Name = "LW"
        Me.LW.Size = New System.Drawing.Size(41, 20)
        Me.LW.TabIndex = 0
        Me.LW.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.LW.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Percent
        '
        Me.Percent.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Percent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Percent.Increment = New Decimal(New Integer() {25, 0, 0, 0})
        Me.Percent.Location = New System.Drawing.Point(916, 16)
        Me.Percent.Maximum = New Decimal(New Integer() {2000, 0, 0, 0})
        Me.Percent.Minimum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.Percent.Name = "Percent"
        Me.Percent.Size = New System.Drawing.Size(56, 20)
        Me.Percent.TabIndex = 86
        Me.Percent.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Percent.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'ImzamOriginal
        '
        Me.ImzamOriginal.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ImzamOriginal.ErrorImage = Nothing
        Me.ImzamOriginal.InitialImage = Nothing
        Me.ImzamOriginal.Location = New System.Drawing.Point(868, 9)
        Me.ImzamOriginal.Name = "ImzamOriginal"
        Me.ImzamOriginal.Size = New System.Drawing.Size(16, 16)
        Me.ImzamOriginal.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.ImzamOriginal.TabIndex = 88
        Me.ImzamOriginal.TabStop = False
        Me.ImzamOriginal.Visible = False
        '
        'Imzam
        '
        Me.Imzam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Imzam.Location = New System.Drawing.Point(0, 54)
        Me.Imzam.Name = "Imzam"
        Me.Imzam.Size = New System.Drawing.Size(984, 507)
        Me.Imzam.TabIndex = 89
        Me.Imzam.TabStop = False
        '
        'ImzaFrm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(984, 561)
        Me.Controls.Add(Me.Imzam)
        Me.Controls.Add(Me.ImzamOriginal)
        Me.Controls.Add(Me.Percent)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.MinimumSize = New System.Drawing.Size(1000, 600)
        Me.Name = "ImzaFrm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "İmza Görselinizi Hazırlayın..."
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        CType(Me.PSquare, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PCircle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LW, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Percent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImzamOriginal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Imzam, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents BtnChooseFile As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnRemove As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BtnCrop As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnSetUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnToolPencil As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BtnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnToolGeneral As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnToolSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnReset As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LW As System.Windows.Forms.NumericUpDown
    Friend WithEvents LC As System.Windows.Forms.Panel
    Friend WithEvents PSquare As System.Windows.Forms.PictureBox
    Friend WithEvents PCircle As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BtnToolPickIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Percent As System.Windows.Forms.NumericUpDown
    Friend WithEvents BtnUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnRedo As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnToolPickOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImzamOriginal As System.Windows.Forms.PictureBox
    Friend WithEvents Imzam As System.Windows.Forms.PictureBox

End Class
