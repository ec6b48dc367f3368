<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImgFrm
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImgFrm))
    Me.Panel1 = New System.Windows.Forms.Panel
    Me.Mn_Imza = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.Mn_Delete = New System.Windows.Forms.ToolStripMenuItem
    Me.Mn_AddImza = New System.Windows.Forms.ToolStripMenuItem
    Me.ToolStrip2 = New System.Windows.Forms.ToolStrip
    Me.BtnSave = New System.Windows.Forms.ToolStripButton
    Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
    Me.BtnClose = New System.Windows.Forms.ToolStripButton
    Me.TxtPath = New System.Windows.Forms.TextBox
    Me.BtnPath = New System.Windows.Forms.Button
    Me.Mn_Imza.SuspendLayout()
    Me.ToolStrip2.SuspendLayout()
    Me.SuspendLayout()
    '
    'Panel1
    '
    Me.Panel1.AutoScroll = True
    Me.Panel1.AutoScrollMargin = New System.Drawing.Size(10, 10)
    Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel1.Location = New System.Drawing.Point(0, 31)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(800, 419)
    Me.Panel1.TabIndex = 0
    Me.Panel1.TabStop = True
    '
    'Mn_Imza
    '
    Me.Mn_Imza.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_Delete, Me.Mn_AddImza})
    Me.Mn_Imza.Name = "Mn_Imza"
    Me.Mn_Imza.Size = New System.Drawing.Size(167, 48)
    '
    'Mn_Delete
    '
    Me.Mn_Delete.Name = "Mn_Delete"
    Me.Mn_Delete.Size = New System.Drawing.Size(166, 22)
    Me.Mn_Delete.Text = "Sil"
    '
    'Mn_AddImza
    '
    Me.Mn_AddImza.Name = "Mn_AddImza"
    Me.Mn_AddImza.Size = New System.Drawing.Size(166, 22)
    Me.Mn_AddImza.Text = "İmzanızı ekleyin..."
    '
    'ToolStrip2
    '
    Me.ToolStrip2.BackColor = System.Drawing.SystemColors.ControlLight
    Me.ToolStrip2.BackgroundImage = CType(resources.GetObject("ToolStrip2.BackgroundImage"), System.Drawing.Image)
    Me.ToolStrip2.ImageScalingSize = New System.Drawing.Size(24, 24)
    Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnSave, Me.ToolStripSeparator4, Me.BtnClose})
    Me.ToolStrip2.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
    Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
    Me.ToolStrip2.Name = "ToolStrip2"
    Me.ToolStrip2.Size = New System.Drawing.Size(800, 31)
    Me.ToolStrip2.Stretch = True
    Me.ToolStrip2.TabIndex = 80
    Me.ToolStrip2.Text = "ToolStrip2"
    '
    'BtnSave
    '
    Me.BtnSave.AutoSize = False
    Me.BtnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.BtnSave.Image = CType(resources.GetObject("BtnSave.Image"), System.Drawing.Image)
    Me.BtnSave.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.BtnSave.Name = "BtnSave"
    Me.BtnSave.Size = New System.Drawing.Size(28, 28)
    Me.BtnSave.Text = "Kaydet"
    Me.BtnSave.ToolTipText = "Belgeyi kaydet"
    '
    'ToolStripSeparator4
    '
    Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
    Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 31)
    '
    'BtnClose
    '
    Me.BtnClose.AutoSize = False
    Me.BtnClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
    Me.BtnClose.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.BtnClose.Name = "BtnClose"
    Me.BtnClose.Size = New System.Drawing.Size(28, 28)
    Me.BtnClose.Text = "Kapat"
    '
    'TxtPath
    '
    Me.TxtPath.BackColor = System.Drawing.SystemColors.ControlLight
    Me.TxtPath.Location = New System.Drawing.Point(108, 5)
    Me.TxtPath.Name = "TxtPath"
    Me.TxtPath.ReadOnly = True
    Me.TxtPath.Size = New System.Drawing.Size(100, 20)
    Me.TxtPath.TabIndex = 1
    Me.TxtPath.TabStop = False
    '
    'BtnPath
    '
    Me.BtnPath.BackColor = System.Drawing.Color.Gainsboro
    Me.BtnPath.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
    Me.BtnPath.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
    Me.BtnPath.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
    Me.BtnPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.BtnPath.Font = New System.Drawing.Font("Arial", 8.25!)
    Me.BtnPath.Location = New System.Drawing.Point(209, 7)
    Me.BtnPath.Margin = New System.Windows.Forms.Padding(0)
    Me.BtnPath.Name = "BtnPath"
    Me.BtnPath.Size = New System.Drawing.Size(24, 18)
    Me.BtnPath.TabIndex = 2
    Me.BtnPath.TabStop = False
    Me.BtnPath.Text = "..."
    Me.BtnPath.UseCompatibleTextRendering = True
    Me.BtnPath.UseVisualStyleBackColor = False
    '
    'ImgFrm
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.AutoScroll = True
    Me.AutoScrollMargin = New System.Drawing.Size(10, 10)
    Me.AutoScrollMinSize = New System.Drawing.Size(0, 35)
    Me.BackColor = System.Drawing.SystemColors.ScrollBar
    Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
    Me.ClientSize = New System.Drawing.Size(800, 450)
    Me.ControlBox = False
    Me.Controls.Add(Me.BtnPath)
    Me.Controls.Add(Me.TxtPath)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.ToolStrip2)
    Me.Name = "ImgFrm"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Belge..."
    Me.Mn_Imza.ResumeLayout(False)
    Me.ToolStrip2.ResumeLayout(False)
    Me.ToolStrip2.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents Mn_Imza As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents Mn_Delete As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents Mn_AddImza As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
  Friend WithEvents BtnSave As System.Windows.Forms.ToolStripButton
  Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents BtnClose As System.Windows.Forms.ToolStripButton
  Friend WithEvents TxtPath As System.Windows.Forms.TextBox
  Friend WithEvents BtnPath As System.Windows.Forms.Button
End Class
