Option Compare Text

Namespace UserProfiles
Partial Module ProfileManagement

    ''' <summary>
    ''' Modifies a profile archive: the user picks a .XIP archive, then the files to add to it
    ''' (starting in the data folder); they are appended to the archive in place.
    ''' </summary>
    Public Sub EditXipFiles()
        Dim archivePath As String = ShowOpenProfileDialog()
        If IO.Path.GetExtension(archivePath) <> ".XIP" Then Exit Sub
        Using dialog As New OpenFileDialog With {.Multiselect = True, .InitialDirectory = LandaVik.Folders.GET_Directory_Data_ECT(""), .Title = IO.Path.GetFileName(archivePath)}
            If dialog.ShowDialog(MainMenuForm) <> DialogResult.OK Then Exit Sub
            Dim archive As New CompressionP.ZipFile(archivePath, IO.FileMode.Open, IO.FileAccess.ReadWrite, False)
            Try
                If archive.Valid Then
                    For Each fileName As String In dialog.FileNames
                        archive.Add(fileName)
                    Next
                End If
            Finally
                archive.Close()
            End Try
        End Using
    End Sub

End Module
End Namespace
