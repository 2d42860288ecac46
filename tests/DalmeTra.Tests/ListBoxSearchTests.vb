''' <summary>A text searched among a list box's items (App.Messages.GeneralUtilities.FindListBoxItem).</summary>
Public Class ListBoxSearchTests

    <Fact>
    Public Sub AMissingTextIsToldApartFromTheFirstItem()
        Using list As New ListBox
            list.Items.AddRange({"IDLE_SPEED", "MAX_LOAD"})
            ' The search is expected to ignore surrounding spaces and letter case, so " idle_speed
            ' " finds index 0.
            Assert.Equal(0, App.Messages.GeneralUtilities.FindListBoxItem(list, " idle_speed "))
            ' A missing text gives -1, never 0.
            Assert.Equal(-1, App.Messages.GeneralUtilities.FindListBoxItem(list, "FUEL_MAP"))
        End Using
    End Sub
End Class
