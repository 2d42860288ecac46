Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Controllo_tipo_led
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MyLed = New System.Windows.Forms.PictureBox()
        Me.MyTitle = New System.Windows.Forms.TextBox()
        CType(Me.MyLed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MyLed
        '
        Me.MyLed.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MyLed.BackColor = System.Drawing.Color.White
        Me.MyLed.Location = New System.Drawing.Point(98, 0)
        Me.MyLed.Margin = New System.Windows.Forms.Padding(0)
        Me.MyLed.Name = "MyLed"
        Me.MyLed.Size = New System.Drawing.Size(27, 27)
        Me.MyLed.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.MyLed.TabIndex = 0
        Me.MyLed.TabStop = False
        '
        'MyTitle
        '
        Me.MyTitle.BackColor = System.Drawing.Color.White
        Me.MyTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MyTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.MyTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyTitle.Location = New System.Drawing.Point(0, 3)
        Me.MyTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.MyTitle.Multiline = True
        Me.MyTitle.Name = "MyTitle"
        Me.MyTitle.ReadOnly = True
        Me.MyTitle.ShortcutsEnabled = False
        Me.MyTitle.Size = New System.Drawing.Size(98, 20)
        Me.MyTitle.TabIndex = 14
        Me.MyTitle.TabStop = False
        Me.MyTitle.Visible = False
        Me.MyTitle.WordWrap = False
        '
        'Controllo_tipo_led
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.BackColor = System.Drawing.Color.White
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.MyTitle)
        Me.Controls.Add(Me.MyLed)
        Me.DoubleBuffered = True
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "Controllo_tipo_led"
        Me.Size = New System.Drawing.Size(125, 25)
        CType(Me.MyLed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MyLed As System.Windows.Forms.PictureBox
    Friend WithEvents MyTitle As System.Windows.Forms.TextBox

End Class
End Namespace
