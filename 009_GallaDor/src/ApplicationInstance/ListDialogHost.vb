' Holds one shared pick-list form that is reused for every choice. Callers clear it, add captions
' each paired with an extra value, and show it modally. On close, the form records the chosen
' index and that item's extra value, and both stay readable until the next close.
Namespace ApplicationInstance
''' <summary>
''' The pick list the database editor asks a choice from (a new field's type): filled with AddItem,
''' shown modally, then read through SelectedIndex (-1 when cancelled) and SelectedExtraValue.
''' </summary>
Module ListDialogHost
    Public ListContainer As New ListContainerForm

    Public Class ListContainerForm
        Inherits Form

        Private ReadOnly Items As New ListBox With {.Dock = DockStyle.Fill}
        ''' <summary>
        ''' Kept parallel to the list items by position, so an item's index also finds its extra
        ''' value.
        ''' </summary>
        Private ReadOnly ExtraValues As New List(Of Object)
        Public SelectedIndex As Integer = -1
        Public SelectedExtraValue As Object

        Public Sub New()
            Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            Controls.Add(Items)
            Controls.Add(ok)
            AcceptButton = ok
            StartPosition = FormStartPosition.CenterParent
            ' A double-click closes the modal form just as OK does.
            AddHandler Items.DoubleClick, Sub() DialogResult = DialogResult.OK
        End Sub

        Public Sub SetTitle(ByVal title As String)
            Text = title
        End Sub

        Public Sub ClearList()
            Items.Items.Clear()
            ExtraValues.Clear()
        End Sub

        Public Sub AddItem(ByVal text As String, ByVal extraValue As Object)
            Items.Items.Add(text)
            ExtraValues.Add(extraValue)
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            ' The first item is preselected, so pressing OK straight away returns index 0.
            If Items.Items.Count > 0 Then Items.SelectedIndex = 0
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            MyBase.OnFormClosed(e)
            ' Any close other than OK, such as the window's close box, yields -1.
            SelectedIndex = If(DialogResult = DialogResult.OK, Items.SelectedIndex, -1)
            SelectedExtraValue = If(SelectedIndex >= 0, ExtraValues(SelectedIndex), Nothing)
        End Sub
    End Class
End Module
End Namespace
