''' <summary>
''' The editor's menu texts. Its files import both GallaNor and ECTDbClassLibrary, whose modules
''' hold a VoceDiDatabaseMenu each; the editor's calls (with its shared variables) are those of
''' ECTDbClassLibrary, which this module, in the outermost namespace, hands them to.
''' </summary>
Module MenuText
    Public Function VoceDiDatabaseMenu(ByVal ShaderVars As ECTDbClassLibrary.IxdeLioSharedVariablesClass, ByVal TABELLA As String, ByVal VOCE As String, Optional ByVal arg() As String = Nothing) As String
        Return ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(ShaderVars, TABELLA, VOCE, arg)
    End Function
End Module
