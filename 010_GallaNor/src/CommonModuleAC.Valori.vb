Partial Public Module CommonModuleAC

    ' Field type codes of AggiungiCampo and DBMsTypeName under the names the device database
    ' code uses.
    Public Const Valore_BOOLEAN As Integer = LandaVik.dbELVENODbTypeNumber.Boolean
    Public Const Valore_INTEGER As Integer = LandaVik.dbELVENODbTypeNumber.Int32
    Public Const Valore_DOUBLE As Integer = LandaVik.dbELVENODbTypeNumber.Double
    Public Const Valore_STRING As Integer = LandaVik.dbELVENODbTypeNumber.String

    ''' <summary>
    ''' The size a field of a text table database gets by default for its type code (as the empty
    ''' database's header lists them): Boolean and Byte 1, Int16 2, Int32 4, Double 8, text 255.
    ''' </summary>
    Public Function DBEFIDefaultSize(ByVal tipo As Integer) As Integer
        Select Case tipo
            Case LandaVik.dbELVENODbTypeNumber.Boolean, LandaVik.dbELVENODbTypeNumber.Byte : Return 1
            Case LandaVik.dbELVENODbTypeNumber.Int16 : Return 2
            Case LandaVik.dbELVENODbTypeNumber.Int32 : Return 4
            Case LandaVik.dbELVENODbTypeNumber.Double : Return 8
            Case Else : Return 255
        End Select
    End Function

End Module
