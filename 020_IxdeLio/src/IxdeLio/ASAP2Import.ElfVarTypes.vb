Imports GallaNor

Namespace IxdeLio
Partial Public Module ASAP2Import

    ''' <summary>
    ''' The ELF variable type and sign of an A2L value's .NET type: floating types are FLOAT, the
    ''' signed integers SIGNED, the others UNSIGNED.
    ''' </summary>
    Private Sub ElfVarTypeFromType(ByVal valueType As System.Type, ByRef varType As CommonModuleAC.ELFVarTypeS, ByRef signed As Boolean)
        Select Case System.Type.GetTypeCode(valueType)
            Case TypeCode.Single, TypeCode.Double
                varType = CommonModuleAC.ELFVarTypeS.FLOAT
                signed = True
            Case TypeCode.SByte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                varType = CommonModuleAC.ELFVarTypeS.SIGNED
                signed = True
            Case Else
                varType = CommonModuleAC.ELFVarTypeS.UNSIGNED
                signed = False
        End Select
    End Sub

    ''' <summary>
    ''' The same for an A2L DATA_TYPE.
    ''' </summary>
    Private Sub ElfVarTypeFromDataType(ByVal dataType As bravelia.Helpers.DATA_TYPE, ByRef varType As CommonModuleAC.ELFVarTypeS, ByRef signed As Boolean)
        Select Case dataType
            Case bravelia.Helpers.DATA_TYPE.FLOAT32_IEEE, bravelia.Helpers.DATA_TYPE.FLOAT64_IEEE
                ElfVarTypeFromType(GetType(Double), varType, signed)
            Case bravelia.Helpers.DATA_TYPE.SBYTE, bravelia.Helpers.DATA_TYPE.SWORD, bravelia.Helpers.DATA_TYPE.SLONG, bravelia.Helpers.DATA_TYPE.A_INT64
                ElfVarTypeFromType(GetType(Integer), varType, signed)
            Case Else
                ElfVarTypeFromType(GetType(UInteger), varType, signed)
        End Select
    End Sub
End Module
End Namespace
