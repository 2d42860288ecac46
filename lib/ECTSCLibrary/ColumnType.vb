''' <summary>
''' Column types passed to CommonModuleAC.AggiungiCampo: the values are the database type numbers of
''' LandaVik.dbELVENODbTypeNumber (1 Boolean, 4 Int32, 10 String).
''' </summary>
Public Enum ColumnType
    BooleanType = 1
    NumberType = 4
    stringa = 10
    AsciiType = 10
End Enum
