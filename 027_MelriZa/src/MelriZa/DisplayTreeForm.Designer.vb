Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DisplayTreeForm
    Inherits DevComponents.DotNetBar.Metro.MetroForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DisplayTreeForm))
        Me.DisplayTree = New DevComponents.AdvTree.AdvTree()
        Me.MyRoot = New DevComponents.AdvTree.Node()
        Me.NodeConnector1 = New DevComponents.AdvTree.NodeConnector()
        Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle()
        Me.DisplayTreeSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.treelayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SearchLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SearchPicturebox = New System.Windows.Forms.PictureBox()
        Me.SearchText = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.DisplayPreview = New MelriZa.MyPictureBox()
        CType(Me.DisplayTree, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DisplayTreeSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DisplayTreeSplitContainer.Panel1.SuspendLayout()
        Me.DisplayTreeSplitContainer.Panel2.SuspendLayout()
        Me.DisplayTreeSplitContainer.SuspendLayout()
        Me.treelayout.SuspendLayout()
        Me.SearchLayout.SuspendLayout()
        CType(Me.SearchPicturebox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DisplayPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DisplayTree
        '
        Me.DisplayTree.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.DisplayTree.BackColor = System.Drawing.Color.White
        Me.DisplayTree.BackgroundStyle.Class = "TreeBorderKey"
        Me.DisplayTree.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.DisplayTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DisplayTree.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DisplayTree.ForeColor = System.Drawing.Color.Black
        Me.DisplayTree.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.DisplayTree.Location = New System.Drawing.Point(0, 26)
        Me.DisplayTree.Margin = New System.Windows.Forms.Padding(0)
        Me.DisplayTree.Name = "DisplayTree"
        Me.DisplayTree.Nodes.AddRange(New DevComponents.AdvTree.Node() {Me.MyRoot})
        Me.DisplayTree.NodesConnector = Me.NodeConnector1
        Me.DisplayTree.NodeStyle = Me.ElementStyle1
        Me.DisplayTree.PathSeparator = ";"
        Me.DisplayTree.Size = New System.Drawing.Size(484, 435)
        Me.DisplayTree.Styles.Add(Me.ElementStyle1)
        Me.DisplayTree.TabIndex = 1
        Me.DisplayTree.Text = "DisplayTree"
        '
        'MyRoot
        '
        Me.MyRoot.Name = "MyRoot"
        Me.MyRoot.Text = "MyRoot"
        Me.MyRoot.Visible = False
        '
        'NodeConnector1
        '
        Me.NodeConnector1.LineColor = System.Drawing.SystemColors.ControlText
        '
        'ElementStyle1
        '
        Me.ElementStyle1.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle1.Name = "ElementStyle1"
        Me.ElementStyle1.TextColor = System.Drawing.SystemColors.ControlText
        '
        'DisplayTreeSplitContainer
        '
        Me.DisplayTreeSplitContainer.BackColor = System.Drawing.Color.White
        Me.DisplayTreeSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DisplayTreeSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.DisplayTreeSplitContainer.Name = "DisplayTreeSplitContainer"
        '
        'DisplayTreeSplitContainer.Panel1
        '
        Me.DisplayTreeSplitContainer.Panel1.Controls.Add(Me.treelayout)
        '
        'DisplayTreeSplitContainer.Panel2
        '
        Me.DisplayTreeSplitContainer.Panel2.Controls.Add(Me.DisplayPreview)
        Me.DisplayTreeSplitContainer.Panel2Collapsed = True
        Me.DisplayTreeSplitContainer.Size = New System.Drawing.Size(484, 461)
        Me.DisplayTreeSplitContainer.SplitterDistance = 374
        Me.DisplayTreeSplitContainer.TabIndex = 1
        '
        'treelayout
        '
        Me.treelayout.BackColor = System.Drawing.Color.White
        Me.treelayout.ColumnCount = 1
        Me.treelayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.treelayout.Controls.Add(Me.DisplayTree, 0, 1)
        Me.treelayout.Controls.Add(Me.SearchLayout, 0, 0)
        Me.treelayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treelayout.Location = New System.Drawing.Point(0, 0)
        Me.treelayout.Name = "treelayout"
        Me.treelayout.RowCount = 2
        Me.treelayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.treelayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.treelayout.Size = New System.Drawing.Size(484, 461)
        Me.treelayout.TabIndex = 1
        '
        'SearchLayout
        '
        Me.SearchLayout.BackColor = System.Drawing.Color.White
        Me.SearchLayout.ColumnCount = 2
        Me.SearchLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.SearchLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchLayout.Controls.Add(Me.SearchPicturebox, 0, 0)
        Me.SearchLayout.Controls.Add(Me.SearchText, 1, 0)
        Me.SearchLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchLayout.Location = New System.Drawing.Point(0, 0)
        Me.SearchLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchLayout.Name = "SearchLayout"
        Me.SearchLayout.RowCount = 1
        Me.SearchLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchLayout.Size = New System.Drawing.Size(484, 26)
        Me.SearchLayout.TabIndex = 0
        '
        'SearchPicturebox
        '
        Me.SearchPicturebox.BackColor = System.Drawing.Color.White
        Me.SearchPicturebox.Dock = System.Windows.Forms.DockStyle.Top
        Me.SearchPicturebox.Image = My.Resources.Resources.Filter16
        Me.SearchPicturebox.Location = New System.Drawing.Point(0, 0)
        Me.SearchPicturebox.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchPicturebox.Name = "SearchPicturebox"
        Me.SearchPicturebox.Size = New System.Drawing.Size(24, 20)
        Me.SearchPicturebox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.SearchPicturebox.TabIndex = 0
        Me.SearchPicturebox.TabStop = False
        '
        'SearchText
        '
        Me.SearchText.BackColor = System.Drawing.Color.White
        Me.SearchText.Border.Class = "TextBoxBorder"
        Me.SearchText.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.SearchText.DisabledBackColor = System.Drawing.Color.White
        Me.SearchText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchText.ForeColor = System.Drawing.Color.Black
        Me.SearchText.Location = New System.Drawing.Point(24, 0)
        Me.SearchText.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchText.Name = "SearchText"
        Me.SearchText.PreventEnterBeep = True
        Me.SearchText.Size = New System.Drawing.Size(460, 29)
        Me.SearchText.TabIndex = 0
        '
        'DisplayPreview
        '
        Me.DisplayPreview.BackColor = System.Drawing.Color.White
        Me.DisplayPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DisplayPreview.Location = New System.Drawing.Point(0, 0)
        Me.DisplayPreview.Name = "DisplayPreview"
        Me.DisplayPreview.Size = New System.Drawing.Size(96, 100)
        Me.DisplayPreview.TabIndex = 0
        Me.DisplayPreview.TabStop = False
        '
        'DisplayTreeForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(484, 461)
        Me.Controls.Add(Me.DisplayTreeSplitContainer)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 500)
        Me.Name = "DisplayTreeForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        CType(Me.DisplayTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DisplayTreeSplitContainer.Panel1.ResumeLayout(False)
        Me.DisplayTreeSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.DisplayTreeSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DisplayTreeSplitContainer.ResumeLayout(False)
        Me.treelayout.ResumeLayout(False)
        Me.SearchLayout.ResumeLayout(False)
        CType(Me.SearchPicturebox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DisplayPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MyRoot As DevComponents.AdvTree.Node
    Friend WithEvents NodeConnector1 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle1 As DevComponents.DotNetBar.ElementStyle
    Public WithEvents DisplayTree As DevComponents.AdvTree.AdvTree
    Friend WithEvents DisplayPreview As MelriZa.MyPictureBox
    Public WithEvents DisplayTreeSplitContainer As SplitContainer
    Friend WithEvents treelayout As TableLayoutPanel
    Friend WithEvents SearchLayout As TableLayoutPanel
    Friend WithEvents SearchPicturebox As PictureBox
    Friend WithEvents SearchText As DevComponents.DotNetBar.Controls.TextBoxX
End Class
End Namespace
