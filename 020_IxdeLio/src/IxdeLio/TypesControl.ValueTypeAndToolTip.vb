Namespace IxdeLio
Partial Class TypesControl

    ''' <summary>
    ''' Field type codes of the descriptor pick list.
    ''' </summary>
    Private Enum Value_Type
        Short_Int = LandaVik.dbELVENODbTypeNumber.Int16
        Stringa = LandaVik.dbELVENODbTypeNumber.String
    End Enum

    Friend Function GetToolTip() As ToolTip
        Return ToolTip1
    End Function
End Class
End Namespace
