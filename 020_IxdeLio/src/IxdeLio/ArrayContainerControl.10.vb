Namespace IxdeLio
Partial Class ArrayContainerControl

    Friend Sub SetToolTip(value As ToolTip)
        toolTip = value
    End Sub

    Friend Function GetImageList() As ImageList
        Return _arrayImages
    End Function

    Friend Sub SetImageList(value As ImageList)
        _arrayImages = value
    End Sub

    Friend Sub SetTabSchemeProvider(value As SMcMaster.TabSchemeProvider)
        tabSchemeProvider = value
    End Sub

    Friend Sub SetSchemeProvider(value As SMcMaster.TabSchemeProvider)
        tabSchemeProviderSecondary = value
    End Sub
End Class
End Namespace
