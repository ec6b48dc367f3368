<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DosyaList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DosyaList))
        Me.picRowNormal = New System.Windows.Forms.Panel()
        Me.picRowHover = New System.Windows.Forms.Panel()
        Me.picRowSelect = New System.Windows.Forms.Panel()
        Me.ListObject = New System.Windows.Forms.DataGridView()
        Me.Hover = New System.Windows.Forms.Panel()
        CType(Me.ListObject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picRowNormal
        '
        Me.picRowNormal.AutoSize = True
        Me.picRowNormal.BackgroundImage = CType(resources.GetObject("picRowNormal.BackgroundImage"), System.Drawing.Image)
        Me.picRowNormal.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picRowNormal.Location = New System.Drawing.Point(6, 3)
        Me.picRowNormal.Name = "picRowNormal"
        Me.picRowNormal.Size = New System.Drawing.Size(1149, 99)
        Me.picRowNormal.TabIndex = 0
        Me.picRowNormal.Visible = False
        '
        'picRowHover
        '
        Me.picRowHover.BackgroundImage = CType(resources.GetObject("picRowHover.BackgroundImage"), System.Drawing.Image)
        Me.picRowHover.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picRowHover.Location = New System.Drawing.Point(6, 110)
        Me.picRowHover.Name = "picRowHover"
        Me.picRowHover.Size = New System.Drawing.Size(1149, 99)
        Me.picRowHover.TabIndex = 1
        Me.picRowHover.Visible = False
        '
        'picRowSelect
        '
        Me.picRowSelect.BackgroundImage = CType(resources.GetObject("picRowSelect.BackgroundImage"), System.Drawing.Image)
        Me.picRowSelect.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picRowSelect.Location = New System.Drawing.Point(6, 217)
        Me.picRowSelect.Name = "picRowSelect"
        Me.picRowSelect.Size = New System.Drawing.Size(1149, 99)
        Me.picRowSelect.TabIndex = 1
        Me.picRowSelect.Visible = False
        '
        'ListObject
        '
        Me.ListObject.AllowUserToAddRows = False
        Me.ListObject.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListObject.Location = New System.Drawing.Point(6, 335)
        Me.ListObject.MultiSelect = False
        Me.ListObject.Name = "ListObject"
        Me.ListObject.Size = New System.Drawing.Size(424, 150)
        Me.ListObject.TabIndex = 2
        Me.ListObject.Visible = False
        '
        'Hover
        '
        Me.Hover.BackColor = System.Drawing.SystemColors.Control
        Me.Hover.Location = New System.Drawing.Point(510, 357)
        Me.Hover.Margin = New System.Windows.Forms.Padding(0)
        Me.Hover.Name = "Hover"
        Me.Hover.Size = New System.Drawing.Size(200, 48)
        Me.Hover.TabIndex = 3
        Me.Hover.Visible = False
        '
        'DosyaList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScroll = True
        Me.AutoScrollMargin = New System.Drawing.Size(3, 3)
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.Controls.Add(Me.ListObject)
        Me.Controls.Add(Me.picRowHover)
        Me.Controls.Add(Me.picRowSelect)
        Me.Controls.Add(Me.picRowNormal)
        Me.Controls.Add(Me.Hover)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Name = "DosyaList"
        Me.Size = New System.Drawing.Size(1193, 485)
        CType(Me.ListObject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picRowNormal As System.Windows.Forms.Panel
    Friend WithEvents picRowHover As System.Windows.Forms.Panel
    Friend WithEvents picRowSelect As System.Windows.Forms.Panel
    Friend WithEvents ListObject As System.Windows.Forms.DataGridView
    Friend WithEvents Hover As System.Windows.Forms.Panel
End Class
