<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TarafList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.ListObject = New System.Windows.Forms.DataGridView()
        Me.txtField = New System.Windows.Forms.TextBox()
        Me.Mn_Text = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Mn_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.Mn_Adres = New System.Windows.Forms.ToolStripMenuItem()
        Me.Mn_Tel = New System.Windows.Forms.ToolStripMenuItem()
        Me.Hover = New System.Windows.Forms.Panel()
        Me.cmbField = New System.Windows.Forms.ComboBox()
        CType(Me.ListObject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Mn_Text.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListObject
        '
        Me.ListObject.AllowUserToAddRows = False
        Me.ListObject.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListObject.Location = New System.Drawing.Point(0, 0)
        Me.ListObject.MultiSelect = False
        Me.ListObject.Name = "ListObject"
        Me.ListObject.Size = New System.Drawing.Size(240, 150)
        Me.ListObject.TabIndex = 0
        Me.ListObject.Visible = False
        '
        'txtField
        '
        Me.txtField.ContextMenuStrip = Me.Mn_Text
        Me.txtField.Location = New System.Drawing.Point(246, 28)
        Me.txtField.Name = "txtField"
        Me.txtField.ShortcutsEnabled = False
        Me.txtField.Size = New System.Drawing.Size(100, 20)
        Me.txtField.TabIndex = 1
        Me.txtField.Visible = False
        '
        'Mn_Text
        '
        Me.Mn_Text.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_Copy, Me.Mn_Adres, Me.Mn_Tel})
        Me.Mn_Text.Name = "Mn_Text"
        Me.Mn_Text.Size = New System.Drawing.Size(231, 70)
        '
        'Mn_Copy
        '
        Me.Mn_Copy.Name = "Mn_Copy"
        Me.Mn_Copy.Size = New System.Drawing.Size(230, 22)
        Me.Mn_Copy.Text = "Kopyala"
        '
        'Mn_Adres
        '
        Me.Mn_Adres.Name = "Mn_Adres"
        Me.Mn_Adres.Size = New System.Drawing.Size(230, 22)
        Me.Mn_Adres.Text = "Belgelerde Bu Adresi Kullan"
        Me.Mn_Adres.Visible = False
        '
        'Mn_Tel
        '
        Me.Mn_Tel.Name = "Mn_Tel"
        Me.Mn_Tel.Size = New System.Drawing.Size(230, 22)
        Me.Mn_Tel.Text = "Belgelerde Bu Telefonu Kullan"
        Me.Mn_Tel.Visible = False
        '
        'Hover
        '
        Me.Hover.BackColor = System.Drawing.SystemColors.Control
        Me.Hover.Location = New System.Drawing.Point(274, 90)
        Me.Hover.Margin = New System.Windows.Forms.Padding(0)
        Me.Hover.Name = "Hover"
        Me.Hover.Size = New System.Drawing.Size(200, 48)
        Me.Hover.TabIndex = 4
        Me.Hover.Visible = False
        '
        'cmbField
        '
        Me.cmbField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField.FormattingEnabled = True
        Me.cmbField.Location = New System.Drawing.Point(246, 54)
        Me.cmbField.Name = "cmbField"
        Me.cmbField.Size = New System.Drawing.Size(100, 22)
        Me.cmbField.TabIndex = 5
        Me.cmbField.Visible = False
        '
        'TarafList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScroll = True
        Me.AutoScrollMargin = New System.Drawing.Size(3, 3)
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.Controls.Add(Me.cmbField)
        Me.Controls.Add(Me.Hover)
        Me.Controls.Add(Me.txtField)
        Me.Controls.Add(Me.ListObject)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Name = "TarafList"
        Me.Size = New System.Drawing.Size(677, 217)
        CType(Me.ListObject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Mn_Text.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListObject As System.Windows.Forms.DataGridView
    Friend WithEvents txtField As System.Windows.Forms.TextBox
    Friend WithEvents Hover As System.Windows.Forms.Panel
    Friend WithEvents Mn_Text As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Mn_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Mn_Adres As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Mn_Tel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbField As System.Windows.Forms.ComboBox

End Class
