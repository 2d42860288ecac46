Namespace ArchiveUi
''' <summary>
''' The replace choices of the extraction under way: Enabled once "replace all" was accepted,
''' FilesToCome the files still to come after the current one.
''' </summary>
Friend Module ConfigurationOptions
    Friend ReadOnly Options As New ReplaceOptions

    Friend Class ReplaceOptions
        Public Enabled As Boolean
        Public FilesToCome As Integer
    End Class
End Module
End Namespace
