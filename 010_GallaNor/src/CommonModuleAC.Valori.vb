Partial Public Module CommonModuleAC

    ' Field type codes of AggiungiCampo and DBMsTypeName under the names the device database
    ' code uses.
    Public Const Valore_BOOLEAN As Integer = LandaVik.dbELVENODbTypeNumber.Boolean
    Public Const Valore_INTEGER As Integer = LandaVik.dbELVENODbTypeNumber.Int32
    Public Const Valore_DOUBLE As Integer = LandaVik.dbELVENODbTypeNumber.Double
    Public Const Valore_STRING As Integer = LandaVik.dbELVENODbTypeNumber.String

End Module
