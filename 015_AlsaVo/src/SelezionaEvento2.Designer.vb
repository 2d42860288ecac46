<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SelezionaEvento2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As ToolTip
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cbNameInEvent As System.Windows.Forms.ComboBox
    Public WithEvents cmdDeleteEvent As System.Windows.Forms.Button
    Public WithEvents cmdNewEvent As System.Windows.Forms.Button
    Public WithEvents cmdSelEvent As System.Windows.Forms.Button
    Public WithEvents lstEvents As System.Windows.Forms.CheckedListBox
    Public WithEvents lblEvents As System.Windows.Forms.Label
    Public WithEvents lblSuggest As System.Windows.Forms.Label
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cbNameInEvent = New System.Windows.Forms.ComboBox()
        Me.cmdDeleteEvent = New System.Windows.Forms.Button()
        Me.cmdNewEvent = New System.Windows.Forms.Button()
        Me.cmdSelEvent = New System.Windows.Forms.Button()
        Me.lstEvents = New System.Windows.Forms.CheckedListBox()
        Me.lblEvents = New System.Windows.Forms.Label()
        Me.lblSuggest = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(350, 307)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(112, 25)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Annulla"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cbNameInEvent
        '
        Me.cbNameInEvent.BackColor = System.Drawing.SystemColors.Window
        Me.cbNameInEvent.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbNameInEvent.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbNameInEvent.Location = New System.Drawing.Point(17, 338)
        Me.cbNameInEvent.Name = "cbNameInEvent"
        Me.cbNameInEvent.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbNameInEvent.Size = New System.Drawing.Size(317, 21)
        Me.cbNameInEvent.TabIndex = 6
        '
        'cmdDeleteEvent
        '
        Me.cmdDeleteEvent.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDeleteEvent.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDeleteEvent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDeleteEvent.Location = New System.Drawing.Point(350, 71)
        Me.cmdDeleteEvent.Name = "cmdDeleteEvent"
        Me.cmdDeleteEvent.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDeleteEvent.Size = New System.Drawing.Size(112, 25)
        Me.cmdDeleteEvent.TabIndex = 3
        Me.cmdDeleteEvent.Text = "Cancella Evento"
        Me.cmdDeleteEvent.UseVisualStyleBackColor = False
        '
        'cmdNewEvent
        '
        Me.cmdNewEvent.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNewEvent.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNewEvent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNewEvent.Location = New System.Drawing.Point(350, 31)
        Me.cmdNewEvent.Name = "cmdNewEvent"
        Me.cmdNewEvent.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNewEvent.Size = New System.Drawing.Size(112, 25)
        Me.cmdNewEvent.TabIndex = 2
        Me.cmdNewEvent.Text = "Nuovo Evento"
        Me.cmdNewEvent.UseVisualStyleBackColor = False
        '
        'cmdSelEvent
        '
        Me.cmdSelEvent.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSelEvent.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSelEvent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSelEvent.Location = New System.Drawing.Point(350, 338)
        Me.cmdSelEvent.Name = "cmdSelEvent"
        Me.cmdSelEvent.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSelEvent.Size = New System.Drawing.Size(112, 25)
        Me.cmdSelEvent.TabIndex = 1
        Me.cmdSelEvent.Text = "OK"
        Me.cmdSelEvent.UseVisualStyleBackColor = False
        '
        'lstEvents
        '
        Me.lstEvents.BackColor = System.Drawing.SystemColors.Window
        Me.lstEvents.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstEvents.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstEvents.Location = New System.Drawing.Point(17, 31)
        Me.lstEvents.Name = "lstEvents"
        Me.lstEvents.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstEvents.Size = New System.Drawing.Size(317, 259)
        Me.lstEvents.TabIndex = 0
        '
        'lblEvents
        '
        Me.lblEvents.BackColor = System.Drawing.SystemColors.Control
        Me.lblEvents.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEvents.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEvents.Location = New System.Drawing.Point(17, 16)
        Me.lblEvents.Name = "lblEvents"
        Me.lblEvents.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEvents.Size = New System.Drawing.Size(70, 17)
        Me.lblEvents.TabIndex = 5
        Me.lblEvents.Text = "Eventi:"
        '
        'lblSuggest
        '
        Me.lblSuggest.BackColor = System.Drawing.SystemColors.Control
        Me.lblSuggest.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSuggest.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSuggest.Location = New System.Drawing.Point(17, 315)
        Me.lblSuggest.Name = "lblSuggest"
        Me.lblSuggest.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSuggest.Size = New System.Drawing.Size(121, 17)
        Me.lblSuggest.TabIndex = 4
        Me.lblSuggest.Text = "Nome:"
        '
        'SelezionaEvento2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(467, 368)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cbNameInEvent)
        Me.Controls.Add(Me.cmdDeleteEvent)
        Me.Controls.Add(Me.cmdNewEvent)
        Me.Controls.Add(Me.cmdSelEvent)
        Me.Controls.Add(Me.lstEvents)
        Me.Controls.Add(Me.lblEvents)
        Me.Controls.Add(Me.lblSuggest)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelezionaEvento2"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
End Class
