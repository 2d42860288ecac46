Namespace DalmeTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StartHost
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StartHost))
        Me.Start1 = New DalmeTra.Start()
        Me.SuspendLayout()
        '
        'Start1
        '
        Me.Start1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Start1.Location = New System.Drawing.Point(0, 0)
        Me.Start1.Name = "Start1"
        Me.Start1.Size = New System.Drawing.Size(984, 561)
        Me.Start1.TabIndex = 0
        '
        'StartHost
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(984, 561)
        Me.Controls.Add(Me.Start1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 500)
        Me.Name = "StartHost"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Start1 As DalmeTra.Start
End Class
End Namespace
