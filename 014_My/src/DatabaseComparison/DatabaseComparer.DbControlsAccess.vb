Namespace DatabaseComparison
    Partial Friend Module DatabaseComparer

        ''' <summary>
        ''' The two database panels (index 0 and 1), as the main form reads and sets them.
        ''' </summary>
        Public Function GetDbControls() As ValnoLin.GallaDorArray
            Return DbControls
        End Function

        Public Sub SetDbControls(ByVal controls As ValnoLin.GallaDorArray)
            DbControls = controls
        End Sub

    End Module
End Namespace
