Namespace IxneLor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BarForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BarForm))
        Me.MyLayOut = New System.Windows.Forms.TableLayoutPanel()
        Me.MyNumber = New System.Windows.Forms.Label()
        Me.MyMessage = New System.Windows.Forms.Label()
        Me.ProgressPanel = New System.Windows.Forms.Panel()
        Me.MainTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.MyLayOut.SuspendLayout()
        Me.MainTableLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MyLayOut
        '
        Me.MyLayOut.BackColor = System.Drawing.Color.White
        Me.MyLayOut.ColumnCount = 1
        Me.MyLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MyLayOut.Controls.Add(Me.MyNumber, 0, 1)
        Me.MyLayOut.Controls.Add(Me.MyMessage, 0, 0)
        Me.MyLayOut.Controls.Add(Me.ProgressPanel, 0, 2)
        Me.MyLayOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyLayOut.Location = New System.Drawing.Point(6, 6)
        Me.MyLayOut.Margin = New System.Windows.Forms.Padding(0)
        Me.MyLayOut.Name = "MyLayOut"
        Me.MyLayOut.RowCount = 3
        Me.MyLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 75.0!))
        Me.MyLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.MyLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.MyLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MyLayOut.Size = New System.Drawing.Size(656, 189)
        Me.MyLayOut.TabIndex = 6
        '
        'MyNumber
        '
        Me.MyNumber.BackColor = System.Drawing.Color.White
        Me.MyNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyNumber.Location = New System.Drawing.Point(4, 118)
        Me.MyNumber.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MyNumber.Name = "MyNumber"
        Me.MyNumber.Size = New System.Drawing.Size(648, 39)
        Me.MyNumber.TabIndex = 4
        Me.MyNumber.Text = " "
        Me.MyNumber.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.MyNumber.UseWaitCursor = True
        '
        'MyMessage
        '
        Me.MyMessage.BackColor = System.Drawing.Color.White
        Me.MyMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyMessage.Location = New System.Drawing.Point(4, 0)
        Me.MyMessage.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MyMessage.Name = "MyMessage"
        Me.MyMessage.Size = New System.Drawing.Size(648, 118)
        Me.MyMessage.TabIndex = 2
        Me.MyMessage.Text = " "
        Me.MyMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgressPanel
        '
        Me.ProgressPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProgressPanel.Location = New System.Drawing.Point(4, 161)
        Me.ProgressPanel.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressPanel.Name = "ProgressPanel"
        Me.ProgressPanel.Size = New System.Drawing.Size(648, 24)
        Me.ProgressPanel.TabIndex = 5
        '
        'MainTableLayoutPanel
        '
        Me.MainTableLayoutPanel.ColumnCount = 3
        Me.MainTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 6.0!))
        Me.MainTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 6.0!))
        Me.MainTableLayoutPanel.Controls.Add(Me.MyLayOut, 1, 1)
        Me.MainTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainTableLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainTableLayoutPanel.Margin = New System.Windows.Forms.Padding(4)
        Me.MainTableLayoutPanel.Name = "MainTableLayoutPanel"
        Me.MainTableLayoutPanel.RowCount = 3
        Me.MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 6.0!))
        Me.MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 6.0!))
        Me.MainTableLayoutPanel.Size = New System.Drawing.Size(668, 201)
        Me.MainTableLayoutPanel.TabIndex = 7
        '
        'BarForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.BackColor = System.Drawing.Color.Orange
        Me.ClientSize = New System.Drawing.Size(668, 201)
        Me.ControlBox = False
        Me.Controls.Add(Me.MainTableLayoutPanel)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BarForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.MyLayOut.ResumeLayout(False)
        Me.MainTableLayoutPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MyLayOut As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MyNumber As System.Windows.Forms.Label
    Friend WithEvents MyMessage As System.Windows.Forms.Label
    Friend WithEvents ProgressPanel As System.Windows.Forms.Panel
    Friend WithEvents MainTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
End Class
End Namespace
