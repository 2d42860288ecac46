Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class IndefiniteProgress
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.MyCircularProgress = New DevComponents.DotNetBar.Controls.CircularProgress()
        Me.SuspendLayout()
        '
        'MyCircularProgress
        '
        Me.MyCircularProgress.AnimationSpeed = 10
        Me.MyCircularProgress.BackColor = System.Drawing.Color.White
        Me.MyCircularProgress.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.MyCircularProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyCircularProgress.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyCircularProgress.Location = New System.Drawing.Point(0, 0)
        Me.MyCircularProgress.Margin = New System.Windows.Forms.Padding(2)
        Me.MyCircularProgress.Name = "MyCircularProgress"
        Me.MyCircularProgress.Padding = New System.Windows.Forms.Padding(3)
        Me.MyCircularProgress.ProgressTextColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.MyCircularProgress.Size = New System.Drawing.Size(200, 200)
        Me.MyCircularProgress.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.MyCircularProgress.TabIndex = 0
        '
        'IndefiniteProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DimGray
        Me.ClientSize = New System.Drawing.Size(200, 200)
        Me.Controls.Add(Me.MyCircularProgress)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "IndefiniteProgress"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IndefiniteProgress"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MyCircularProgress As DevComponents.DotNetBar.Controls.CircularProgress
End Class
End Namespace
