Namespace ECTMainMenu
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Disclaimer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Disclaimer))
        Me.DisclaimerRichTextBox = New System.Windows.Forms.RichTextBox
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel
        Me.layoutImmagine = New System.Windows.Forms.TableLayoutPanel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.BottomtLayout = New System.Windows.Forms.TableLayoutPanel
        Me.ButtonDecline = New System.Windows.Forms.Button
        Me.ButtonAccept = New System.Windows.Forms.Button
        Me.NeverMore = New System.Windows.Forms.CheckBox
        Me.MainLayout.SuspendLayout()
        Me.layoutImmagine.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomtLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'DisclaimerRichTextBox
        '
        Me.DisclaimerRichTextBox.BackColor = System.Drawing.Color.White
        Me.DisclaimerRichTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DisclaimerRichTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DisclaimerRichTextBox.Location = New System.Drawing.Point(3, 63)
        Me.DisclaimerRichTextBox.Name = "DisclaimerRichTextBox"
        Me.DisclaimerRichTextBox.ReadOnly = True
        Me.DisclaimerRichTextBox.Size = New System.Drawing.Size(778, 420)
        Me.DisclaimerRichTextBox.TabIndex = 0
        Me.DisclaimerRichTextBox.TabStop = False
        Me.DisclaimerRichTextBox.Text = ""
        '
        'MainLayout
        '
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Controls.Add(Me.DisclaimerRichTextBox, 0, 2)
        Me.MainLayout.Controls.Add(Me.layoutImmagine, 0, 1)
        Me.MainLayout.Controls.Add(Me.BottomtLayout, 0, 3)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 4
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MainLayout.Size = New System.Drawing.Size(784, 526)
        Me.MainLayout.TabIndex = 0
        '
        'layoutImmagine
        '
        Me.layoutImmagine.ColumnCount = 3
        Me.layoutImmagine.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.layoutImmagine.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.layoutImmagine.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.layoutImmagine.Controls.Add(Me.PictureBox1, 1, 0)
        Me.layoutImmagine.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutImmagine.Location = New System.Drawing.Point(0, 10)
        Me.layoutImmagine.Margin = New System.Windows.Forms.Padding(0)
        Me.layoutImmagine.Name = "layoutImmagine"
        Me.layoutImmagine.RowCount = 1
        Me.layoutImmagine.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutImmagine.Size = New System.Drawing.Size(784, 50)
        Me.layoutImmagine.TabIndex = 2
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Image = My.Resources.Resources.disclaimer_100
        Me.PictureBox1.Location = New System.Drawing.Point(342, 0)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 50)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'BottomtLayout
        '
        Me.BottomtLayout.ColumnCount = 3
        Me.BottomtLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BottomtLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.BottomtLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.BottomtLayout.Controls.Add(Me.ButtonDecline, 2, 0)
        Me.BottomtLayout.Controls.Add(Me.ButtonAccept, 1, 0)
        Me.BottomtLayout.Controls.Add(Me.NeverMore, 0, 0)
        Me.BottomtLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BottomtLayout.Location = New System.Drawing.Point(3, 489)
        Me.BottomtLayout.Name = "BottomtLayout"
        Me.BottomtLayout.RowCount = 1
        Me.BottomtLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BottomtLayout.Size = New System.Drawing.Size(778, 34)
        Me.BottomtLayout.TabIndex = 3
        '
        'ButtonDecline
        '
        Me.ButtonDecline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonDecline.Location = New System.Drawing.Point(681, 3)
        Me.ButtonDecline.Name = "ButtonDecline"
        Me.ButtonDecline.Size = New System.Drawing.Size(94, 28)
        Me.ButtonDecline.TabIndex = 0
        Me.ButtonDecline.Text = "I decline"
        Me.ButtonDecline.UseVisualStyleBackColor = True
        '
        'ButtonAccept
        '
        Me.ButtonAccept.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonAccept.Enabled = False
        Me.ButtonAccept.Location = New System.Drawing.Point(581, 3)
        Me.ButtonAccept.Name = "ButtonAccept"
        Me.ButtonAccept.Size = New System.Drawing.Size(94, 28)
        Me.ButtonAccept.TabIndex = 1
        Me.ButtonAccept.Text = "I accept "
        Me.ButtonAccept.UseVisualStyleBackColor = True
        '
        'NeverMore
        '
        Me.NeverMore.AutoSize = True
        Me.NeverMore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NeverMore.Enabled = False
        Me.NeverMore.Location = New System.Drawing.Point(3, 3)
        Me.NeverMore.Name = "NeverMore"
        Me.NeverMore.Size = New System.Drawing.Size(572, 28)
        Me.NeverMore.TabIndex = 2
        Me.NeverMore.Text = "Do not show this warning again. / Non mostrare più questo avvertimento."
        Me.NeverMore.UseVisualStyleBackColor = True
        '
        'Disclaimer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(784, 526)
        Me.ControlBox = False
        Me.Controls.Add(Me.MainLayout)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(650, 500)
        Me.Name = "Disclaimer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DISCLAIMER"
        Me.MainLayout.ResumeLayout(False)
        Me.layoutImmagine.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomtLayout.ResumeLayout(False)
        Me.BottomtLayout.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DisclaimerRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonAccept As System.Windows.Forms.Button
    Friend WithEvents layoutImmagine As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents BottomtLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonDecline As System.Windows.Forms.Button
    Friend WithEvents NeverMore As System.Windows.Forms.CheckBox
End Class
End Namespace
