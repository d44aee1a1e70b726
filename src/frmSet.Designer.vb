<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSet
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
        Me.lvIcons = New System.Windows.Forms.ListView()
        Me.colIcon = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colRegistry = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colOpenWith = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colEditWith = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.imlIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdReset = New System.Windows.Forms.Button()
        Me.pnlSet = New System.Windows.Forms.TableLayoutPanel()
        Me.grpEdit = New System.Windows.Forms.GroupBox()
        Me.pnlEditWith = New System.Windows.Forms.TableLayoutPanel()
        Me.txtEditWith = New System.Windows.Forms.TextBox()
        Me.cmdEditWith = New System.Windows.Forms.Button()
        Me.chkEditWith = New System.Windows.Forms.CheckBox()
        Me.chkAll = New System.Windows.Forms.CheckBox()
        Me.grpOpen = New System.Windows.Forms.GroupBox()
        Me.pnlOpenWith = New System.Windows.Forms.TableLayoutPanel()
        Me.txtOpenWith = New System.Windows.Forms.TextBox()
        Me.cmdOpenWith = New System.Windows.Forms.Button()
        Me.chkOpenWith = New System.Windows.Forms.CheckBox()
        Me.pnlSet.SuspendLayout()
        Me.grpEdit.SuspendLayout()
        Me.pnlEditWith.SuspendLayout()
        Me.grpOpen.SuspendLayout()
        Me.pnlOpenWith.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvIcons
        '
        Me.lvIcons.CheckBoxes = True
        Me.lvIcons.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colIcon, Me.colRegistry, Me.colOpenWith, Me.colEditWith})
        Me.pnlSet.SetColumnSpan(Me.lvIcons, 2)
        Me.lvIcons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvIcons.FullRowSelect = True
        Me.lvIcons.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvIcons.Location = New System.Drawing.Point(3, 27)
        Me.lvIcons.Name = "lvIcons"
        Me.lvIcons.Size = New System.Drawing.Size(318, 115)
        Me.lvIcons.SmallImageList = Me.imlIcons
        Me.lvIcons.TabIndex = 0
        Me.lvIcons.UseCompatibleStateImageBehavior = False
        Me.lvIcons.View = System.Windows.Forms.View.Details
        '
        'colIcon
        '
        Me.colIcon.Text = "Icon"
        Me.colIcon.Width = 78
        '
        'colRegistry
        '
        Me.colRegistry.Text = "Registry"
        Me.colRegistry.Width = 85
        '
        'colOpenWith
        '
        Me.colOpenWith.Text = "Open With..."
        Me.colOpenWith.Width = 75
        '
        'colEditWith
        '
        Me.colEditWith.Text = "Edit With..."
        Me.colEditWith.Width = 75
        '
        'imlIcons
        '
        Me.imlIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.imlIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.imlIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdApply.Location = New System.Drawing.Point(43, 260)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(75, 23)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = True
        '
        'cmdReset
        '
        Me.cmdReset.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdReset.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdReset.Location = New System.Drawing.Point(205, 260)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(75, 23)
        Me.cmdReset.TabIndex = 2
        Me.cmdReset.Text = "Reset"
        Me.cmdReset.UseVisualStyleBackColor = True
        '
        'pnlSet
        '
        Me.pnlSet.ColumnCount = 2
        Me.pnlSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlSet.Controls.Add(Me.grpEdit, 0, 3)
        Me.pnlSet.Controls.Add(Me.cmdApply, 0, 4)
        Me.pnlSet.Controls.Add(Me.lvIcons, 0, 1)
        Me.pnlSet.Controls.Add(Me.cmdReset, 1, 4)
        Me.pnlSet.Controls.Add(Me.chkAll, 0, 0)
        Me.pnlSet.Controls.Add(Me.grpOpen, 0, 2)
        Me.pnlSet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSet.Location = New System.Drawing.Point(0, 0)
        Me.pnlSet.Name = "pnlSet"
        Me.pnlSet.RowCount = 5
        Me.pnlSet.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlSet.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSet.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSet.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSet.Size = New System.Drawing.Size(324, 286)
        Me.pnlSet.TabIndex = 3
        '
        'grpEdit
        '
        Me.grpEdit.AutoSize = True
        Me.grpEdit.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlSet.SetColumnSpan(Me.grpEdit, 2)
        Me.grpEdit.Controls.Add(Me.pnlEditWith)
        Me.grpEdit.Controls.Add(Me.chkEditWith)
        Me.grpEdit.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpEdit.Location = New System.Drawing.Point(3, 204)
        Me.grpEdit.Name = "grpEdit"
        Me.grpEdit.Size = New System.Drawing.Size(318, 50)
        Me.grpEdit.TabIndex = 0
        Me.grpEdit.TabStop = False
        '
        'pnlEditWith
        '
        Me.pnlEditWith.AutoSize = True
        Me.pnlEditWith.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlEditWith.ColumnCount = 2
        Me.pnlEditWith.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlEditWith.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.pnlEditWith.Controls.Add(Me.txtEditWith, 0, 0)
        Me.pnlEditWith.Controls.Add(Me.cmdEditWith, 1, 0)
        Me.pnlEditWith.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlEditWith.Location = New System.Drawing.Point(3, 16)
        Me.pnlEditWith.Name = "pnlEditWith"
        Me.pnlEditWith.RowCount = 1
        Me.pnlEditWith.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlEditWith.Size = New System.Drawing.Size(312, 31)
        Me.pnlEditWith.TabIndex = 2
        '
        'txtEditWith
        '
        Me.txtEditWith.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEditWith.Enabled = False
        Me.txtEditWith.Location = New System.Drawing.Point(3, 5)
        Me.txtEditWith.Name = "txtEditWith"
        Me.txtEditWith.Size = New System.Drawing.Size(225, 20)
        Me.txtEditWith.TabIndex = 0
        '
        'cmdEditWith
        '
        Me.cmdEditWith.Enabled = False
        Me.cmdEditWith.Location = New System.Drawing.Point(234, 3)
        Me.cmdEditWith.Name = "cmdEditWith"
        Me.cmdEditWith.Size = New System.Drawing.Size(75, 25)
        Me.cmdEditWith.TabIndex = 1
        Me.cmdEditWith.Text = "Browse..."
        Me.cmdEditWith.UseVisualStyleBackColor = True
        '
        'chkEditWith
        '
        Me.chkEditWith.AutoSize = True
        Me.chkEditWith.Enabled = False
        Me.chkEditWith.Location = New System.Drawing.Point(6, 1)
        Me.chkEditWith.Name = "chkEditWith"
        Me.chkEditWith.Size = New System.Drawing.Size(69, 17)
        Me.chkEditWith.TabIndex = 0
        Me.chkEditWith.Text = "Edit With"
        Me.chkEditWith.UseVisualStyleBackColor = True
        '
        'chkAll
        '
        Me.chkAll.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkAll.AutoSize = True
        Me.pnlSet.SetColumnSpan(Me.chkAll, 2)
        Me.chkAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkAll.Location = New System.Drawing.Point(9, 3)
        Me.chkAll.Margin = New System.Windows.Forms.Padding(9, 3, 3, 3)
        Me.chkAll.Name = "chkAll"
        Me.chkAll.Size = New System.Drawing.Size(76, 18)
        Me.chkAll.TabIndex = 3
        Me.chkAll.Text = "Select All"
        Me.chkAll.UseVisualStyleBackColor = True
        '
        'grpOpen
        '
        Me.grpOpen.AutoSize = True
        Me.grpOpen.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlSet.SetColumnSpan(Me.grpOpen, 2)
        Me.grpOpen.Controls.Add(Me.pnlOpenWith)
        Me.grpOpen.Controls.Add(Me.chkOpenWith)
        Me.grpOpen.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpOpen.Location = New System.Drawing.Point(3, 148)
        Me.grpOpen.Name = "grpOpen"
        Me.grpOpen.Size = New System.Drawing.Size(318, 50)
        Me.grpOpen.TabIndex = 4
        Me.grpOpen.TabStop = False
        '
        'pnlOpenWith
        '
        Me.pnlOpenWith.AutoSize = True
        Me.pnlOpenWith.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlOpenWith.ColumnCount = 2
        Me.pnlOpenWith.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlOpenWith.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.pnlOpenWith.Controls.Add(Me.txtOpenWith, 0, 0)
        Me.pnlOpenWith.Controls.Add(Me.cmdOpenWith, 1, 0)
        Me.pnlOpenWith.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlOpenWith.Location = New System.Drawing.Point(3, 16)
        Me.pnlOpenWith.Name = "pnlOpenWith"
        Me.pnlOpenWith.RowCount = 1
        Me.pnlOpenWith.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlOpenWith.Size = New System.Drawing.Size(312, 31)
        Me.pnlOpenWith.TabIndex = 1
        '
        'txtOpenWith
        '
        Me.txtOpenWith.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOpenWith.Enabled = False
        Me.txtOpenWith.Location = New System.Drawing.Point(3, 5)
        Me.txtOpenWith.Name = "txtOpenWith"
        Me.txtOpenWith.Size = New System.Drawing.Size(225, 20)
        Me.txtOpenWith.TabIndex = 0
        '
        'cmdOpenWith
        '
        Me.cmdOpenWith.Enabled = False
        Me.cmdOpenWith.Location = New System.Drawing.Point(234, 3)
        Me.cmdOpenWith.Name = "cmdOpenWith"
        Me.cmdOpenWith.Size = New System.Drawing.Size(75, 25)
        Me.cmdOpenWith.TabIndex = 1
        Me.cmdOpenWith.Text = "Browse..."
        Me.cmdOpenWith.UseVisualStyleBackColor = True
        '
        'chkOpenWith
        '
        Me.chkOpenWith.AutoSize = True
        Me.chkOpenWith.Enabled = False
        Me.chkOpenWith.Location = New System.Drawing.Point(5, 1)
        Me.chkOpenWith.Name = "chkOpenWith"
        Me.chkOpenWith.Size = New System.Drawing.Size(77, 17)
        Me.chkOpenWith.TabIndex = 0
        Me.chkOpenWith.Text = "Open With"
        Me.chkOpenWith.UseVisualStyleBackColor = True
        '
        'frmSet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(324, 286)
        Me.Controls.Add(Me.pnlSet)
        Me.Icon = Global.ScriptFileIcons.My.Resources.Resources.ico
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(340, 225)
        Me.Name = "frmSet"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Script File Icons"
        Me.pnlSet.ResumeLayout(False)
        Me.pnlSet.PerformLayout()
        Me.grpEdit.ResumeLayout(False)
        Me.grpEdit.PerformLayout()
        Me.pnlEditWith.ResumeLayout(False)
        Me.pnlEditWith.PerformLayout()
        Me.grpOpen.ResumeLayout(False)
        Me.grpOpen.PerformLayout()
        Me.pnlOpenWith.ResumeLayout(False)
        Me.pnlOpenWith.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvIcons As System.Windows.Forms.ListView
    Friend WithEvents pnlSet As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents imlIcons As System.Windows.Forms.ImageList
    Friend WithEvents colIcon As System.Windows.Forms.ColumnHeader
    Friend WithEvents colRegistry As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkAll As System.Windows.Forms.CheckBox
    Friend WithEvents colOpenWith As System.Windows.Forms.ColumnHeader
    Friend WithEvents colEditWith As System.Windows.Forms.ColumnHeader
    Friend WithEvents grpEdit As System.Windows.Forms.GroupBox
    Friend WithEvents chkEditWith As System.Windows.Forms.CheckBox
    Friend WithEvents grpOpen As System.Windows.Forms.GroupBox
    Friend WithEvents chkOpenWith As System.Windows.Forms.CheckBox
    Friend WithEvents pnlOpenWith As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtOpenWith As System.Windows.Forms.TextBox
    Friend WithEvents cmdOpenWith As System.Windows.Forms.Button
    Friend WithEvents pnlEditWith As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtEditWith As System.Windows.Forms.TextBox
    Friend WithEvents cmdEditWith As System.Windows.Forms.Button
End Class
