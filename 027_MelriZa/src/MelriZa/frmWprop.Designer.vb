Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWprop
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWprop))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Value2Label = New System.Windows.Forms.Label()
        Me.Value1Label = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Value0Label = New System.Windows.Forms.Label()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 31.62544!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 68.37456!))
        Me.TableLayoutPanel1.Controls.Add(Me.Value2Label, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Value1Label, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Value0Label, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(13, 12)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 0.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 162.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(604, 303)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Value2Label
        '
        Me.Value2Label.AutoSize = True
        Me.Value2Label.BackColor = System.Drawing.Color.White
        Me.Value2Label.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Value2Label.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value2Label.Location = New System.Drawing.Point(194, 141)
        Me.Value2Label.Name = "val2"
        Me.Value2Label.Size = New System.Drawing.Size(407, 162)
        Me.Value2Label.TabIndex = 7
        Me.Value2Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Value1Label
        '
        Me.Value1Label.AutoSize = True
        Me.Value1Label.BackColor = System.Drawing.Color.White
        Me.Value1Label.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Value1Label.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value1Label.Location = New System.Drawing.Point(194, 141)
        Me.Value1Label.Name = "val1"
        Me.Value1Label.Size = New System.Drawing.Size(407, 1)
        Me.Value1Label.TabIndex = 6
        Me.Value1Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Location = New System.Drawing.Point(3, 141)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(185, 162)
        Me.Label5.TabIndex = 4
        Me.Label5.Tag = "TXT2"
        Me.Label5.Text = "TXT2"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(3, 141)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(185, 1)
        Me.Label3.TabIndex = 2
        Me.Label3.Tag = "TXT1"
        Me.Label3.Text = "TXT1"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(185, 141)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "TXT0"
        Me.Label1.Text = "TXT0"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Value0Label
        '
        Me.Value0Label.AutoSize = True
        Me.Value0Label.BackColor = System.Drawing.Color.White
        Me.Value0Label.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Value0Label.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value0Label.Location = New System.Drawing.Point(194, 0)
        Me.Value0Label.Name = "val0"
        Me.Value0Label.Size = New System.Drawing.Size(407, 141)
        Me.Value0Label.TabIndex = 5
        Me.Value0Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(253, 321)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(128, 28)
        Me.ButtonOk.TabIndex = 2
        Me.ButtonOk.Tag = "CMD0"
        Me.ButtonOk.Text = "ok"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Enabled = True
        Me.RefreshTimer.Interval = 500
        '
        'frmWprop
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(630, 358)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWprop"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmWprop"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents Value2Label As Label
    Friend WithEvents Value1Label As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Value0Label As Label
    Friend WithEvents RefreshTimer As Timer
End Class
End Namespace
