Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Controllo_tipo_misura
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
        Me.MyTitle = New System.Windows.Forms.TextBox()
        Me.MyAuxiliaryText = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'MyTitle
        '
        Me.MyTitle.BackColor = System.Drawing.Color.White
        Me.MyTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MyTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.MyTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyTitle.Location = New System.Drawing.Point(0, 0)
        Me.MyTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.MyTitle.Multiline = True
        Me.MyTitle.Name = "MyTitle"
        Me.MyTitle.ReadOnly = True
        Me.MyTitle.ShortcutsEnabled = False
        Me.MyTitle.Size = New System.Drawing.Size(18, 20)
        Me.MyTitle.TabIndex = 13
        Me.MyTitle.TabStop = False
        Me.MyTitle.Visible = False
        Me.MyTitle.WordWrap = False
        '
        'MyAuxiliaryText
        '
        Me.MyAuxiliaryText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MyAuxiliaryText.BackColor = System.Drawing.Color.White
        Me.MyAuxiliaryText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MyAuxiliaryText.Cursor = System.Windows.Forms.Cursors.Default
        Me.MyAuxiliaryText.Location = New System.Drawing.Point(156, 0)
        Me.MyAuxiliaryText.Margin = New System.Windows.Forms.Padding(0)
        Me.MyAuxiliaryText.Multiline = True
        Me.MyAuxiliaryText.Name = "MyAuxiliaryText"
        Me.MyAuxiliaryText.ReadOnly = True
        Me.MyAuxiliaryText.ShortcutsEnabled = False
        Me.MyAuxiliaryText.Size = New System.Drawing.Size(43, 20)
        Me.MyAuxiliaryText.TabIndex = 15
        Me.MyAuxiliaryText.TabStop = False
        Me.MyAuxiliaryText.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.MyAuxiliaryText.Visible = False
        Me.MyAuxiliaryText.WordWrap = False
        '
        'Controllo_tipo_misura
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.MyTitle)
        Me.Controls.Add(Me.MyAuxiliaryText)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "Controllo_tipo_misura"
        Me.Size = New System.Drawing.Size(199, 39)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MyTitle As System.Windows.Forms.TextBox
    Friend WithEvents MyAuxiliaryText As System.Windows.Forms.TextBox
    Public WithEvents MyValue As MelriZa.Controllo_tipo_TextBox

End Class
End Namespace
