Namespace DalmeTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Start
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Start))
        Me.SelectionLayout = New System.Windows.Forms.TableLayoutPanel
        Me.ButtonMain = New System.Windows.Forms.Button
        Me.ButtonSetup = New System.Windows.Forms.Button
        Me.ButtonLearn = New System.Windows.Forms.Button
        Me.DataGridViewMain = New System.Windows.Forms.DataGridView
        Me.DataGridViewSetup = New System.Windows.Forms.DataGridView
        Me.DataGridViewLearn = New System.Windows.Forms.DataGridView
        Me.ButtonCustom = New System.Windows.Forms.Button
        Me.DataGridViewCustom = New System.Windows.Forms.DataGridView
        Me.SuperTooltip1 = New DevComponents.DotNetBar.SuperTooltip
        Me.SelectionLayout.SuspendLayout()
        CType(Me.DataGridViewMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridViewSetup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridViewLearn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridViewCustom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SelectionLayout
        '
        Me.SelectionLayout.ColumnCount = 3
        Me.SelectionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.SelectionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SelectionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.SelectionLayout.Controls.Add(Me.ButtonMain, 1, 1)
        Me.SelectionLayout.Controls.Add(Me.ButtonSetup, 1, 3)
        Me.SelectionLayout.Controls.Add(Me.ButtonLearn, 1, 5)
        Me.SelectionLayout.Controls.Add(Me.DataGridViewMain, 1, 2)
        Me.SelectionLayout.Controls.Add(Me.DataGridViewSetup, 1, 4)
        Me.SelectionLayout.Controls.Add(Me.DataGridViewLearn, 1, 6)
        Me.SelectionLayout.Controls.Add(Me.ButtonCustom, 1, 7)
        Me.SelectionLayout.Controls.Add(Me.DataGridViewCustom, 1, 8)
        Me.SelectionLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SelectionLayout.Location = New System.Drawing.Point(0, 0)
        Me.SelectionLayout.Name = "SelectionLayout"
        Me.SelectionLayout.RowCount = 10
        Me.SelectionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.SelectionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.SelectionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.SelectionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.SelectionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.SelectionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.SelectionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.SelectionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.SelectionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.SelectionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.SelectionLayout.Size = New System.Drawing.Size(593, 422)
        Me.SelectionLayout.TabIndex = 0
        '
        'ButtonMain
        '
        Me.ButtonMain.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonMain.Image = CType(resources.GetObject("ButtonMain.Image"), System.Drawing.Image)
        Me.ButtonMain.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ButtonMain.Location = New System.Drawing.Point(8, 8)
        Me.ButtonMain.Name = "ButtonMain"
        Me.ButtonMain.Size = New System.Drawing.Size(577, 44)
        Me.ButtonMain.TabIndex = 0
        Me.ButtonMain.Text = "Main Calibration"
        Me.ButtonMain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonMain.UseVisualStyleBackColor = False
        '
        'ButtonSetup
        '
        Me.ButtonSetup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonSetup.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonSetup.Image = CType(resources.GetObject("ButtonSetup.Image"), System.Drawing.Image)
        Me.ButtonSetup.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ButtonSetup.Location = New System.Drawing.Point(8, 111)
        Me.ButtonSetup.Name = "ButtonSetup"
        Me.ButtonSetup.Size = New System.Drawing.Size(577, 44)
        Me.ButtonSetup.TabIndex = 2
        Me.ButtonSetup.Text = "Setup Calibration"
        Me.ButtonSetup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonSetup.UseVisualStyleBackColor = False
        '
        'ButtonLearn
        '
        Me.ButtonLearn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonLearn.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonLearn.Image = CType(resources.GetObject("ButtonLearn.Image"), System.Drawing.Image)
        Me.ButtonLearn.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ButtonLearn.Location = New System.Drawing.Point(8, 214)
        Me.ButtonLearn.Name = "ButtonLearn"
        Me.ButtonLearn.Size = New System.Drawing.Size(577, 44)
        Me.ButtonLearn.TabIndex = 4
        Me.ButtonLearn.Text = "Learn Calibration"
        Me.ButtonLearn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonLearn.UseVisualStyleBackColor = False
        '
        'DataGridViewMain
        '
        Me.DataGridViewMain.AllowUserToAddRows = False
        Me.DataGridViewMain.AllowUserToDeleteRows = False
        Me.DataGridViewMain.AllowUserToResizeRows = False
        Me.DataGridViewMain.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DataGridViewMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewMain.EnableHeadersVisualStyles = False
        Me.DataGridViewMain.Location = New System.Drawing.Point(8, 58)
        Me.DataGridViewMain.Name = "DataGridViewMain"
        Me.DataGridViewMain.ReadOnly = True
        Me.DataGridViewMain.RowHeadersVisible = False
        Me.DataGridViewMain.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewMain.Size = New System.Drawing.Size(577, 47)
        Me.DataGridViewMain.StandardTab = True
        Me.DataGridViewMain.TabIndex = 1
        '
        'DataGridViewSetup
        '
        Me.DataGridViewSetup.AllowUserToAddRows = False
        Me.DataGridViewSetup.AllowUserToDeleteRows = False
        Me.DataGridViewSetup.AllowUserToResizeRows = False
        Me.DataGridViewSetup.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DataGridViewSetup.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewSetup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewSetup.EnableHeadersVisualStyles = False
        Me.DataGridViewSetup.Location = New System.Drawing.Point(8, 161)
        Me.DataGridViewSetup.Name = "DataGridViewSetup"
        Me.DataGridViewSetup.ReadOnly = True
        Me.DataGridViewSetup.RowHeadersVisible = False
        Me.DataGridViewSetup.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewSetup.Size = New System.Drawing.Size(577, 47)
        Me.DataGridViewSetup.StandardTab = True
        Me.DataGridViewSetup.TabIndex = 3
        '
        'DataGridViewLearn
        '
        Me.DataGridViewLearn.AllowUserToAddRows = False
        Me.DataGridViewLearn.AllowUserToDeleteRows = False
        Me.DataGridViewLearn.AllowUserToResizeRows = False
        Me.DataGridViewLearn.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DataGridViewLearn.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewLearn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewLearn.EnableHeadersVisualStyles = False
        Me.DataGridViewLearn.Location = New System.Drawing.Point(8, 264)
        Me.DataGridViewLearn.Name = "DataGridViewLearn"
        Me.DataGridViewLearn.ReadOnly = True
        Me.DataGridViewLearn.RowHeadersVisible = False
        Me.DataGridViewLearn.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewLearn.Size = New System.Drawing.Size(577, 47)
        Me.DataGridViewLearn.StandardTab = True
        Me.DataGridViewLearn.TabIndex = 5
        '
        'ButtonCustom
        '
        Me.ButtonCustom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonCustom.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCustom.Image = CType(resources.GetObject("ButtonCustom.Image"), System.Drawing.Image)
        Me.ButtonCustom.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ButtonCustom.Location = New System.Drawing.Point(8, 317)
        Me.ButtonCustom.Name = "ButtonCustom"
        Me.ButtonCustom.Size = New System.Drawing.Size(577, 44)
        Me.ButtonCustom.TabIndex = 6
        Me.ButtonCustom.Text = "Custom Calibration"
        Me.ButtonCustom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCustom.UseVisualStyleBackColor = False
        '
        'DataGridViewCustom
        '
        Me.DataGridViewCustom.AllowUserToAddRows = False
        Me.DataGridViewCustom.AllowUserToDeleteRows = False
        Me.DataGridViewCustom.AllowUserToResizeRows = False
        Me.DataGridViewCustom.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DataGridViewCustom.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewCustom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewCustom.Location = New System.Drawing.Point(8, 367)
        Me.DataGridViewCustom.Name = "DataGridViewCustom"
        Me.DataGridViewCustom.ReadOnly = True
        Me.DataGridViewCustom.RowHeadersVisible = False
        Me.DataGridViewCustom.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewCustom.Size = New System.Drawing.Size(577, 47)
        Me.DataGridViewCustom.StandardTab = True
        Me.DataGridViewCustom.TabIndex = 7
        '
        'SuperTooltip1
        '
        Me.SuperTooltip1.DefaultTooltipSettings = New DevComponents.DotNetBar.SuperTooltipInfo("", "", "", Nothing, Nothing, CType(17, DevComponents.DotNetBar.eTooltipColor))
        Me.SuperTooltip1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.SuperTooltip1.PositionBelowControl = False
        '
        'Start
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SelectionLayout)
        Me.Name = "Start"
        Me.Size = New System.Drawing.Size(593, 422)
        Me.SelectionLayout.ResumeLayout(False)
        CType(Me.DataGridViewMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridViewSetup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridViewLearn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridViewCustom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SelectionLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonMain As System.Windows.Forms.Button
    Friend WithEvents ButtonSetup As System.Windows.Forms.Button
    Friend WithEvents ButtonLearn As System.Windows.Forms.Button
    Friend WithEvents DataGridViewMain As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewSetup As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewLearn As System.Windows.Forms.DataGridView
    Friend WithEvents SuperTooltip1 As DevComponents.DotNetBar.SuperTooltip
    Friend WithEvents ButtonCustom As System.Windows.Forms.Button
    Friend WithEvents DataGridViewCustom As System.Windows.Forms.DataGridView

End Class
End Namespace
