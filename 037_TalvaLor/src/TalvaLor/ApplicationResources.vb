Namespace TalvaLor
''' <summary>
''' The host services under the names the programming code reads them by: ProgramInfoSource is the
''' application (My.Application), SystemServices the computer (My.Computer: clock, file system).
''' </summary>
Friend Module ApplicationResources

    Friend Class HostServices
        Public ReadOnly Property ProgramInfoSource As ApplicationServices.ApplicationBase
            Get
                Return My.Application
            End Get
        End Property

        Public ReadOnly Property SystemServices As Devices.Computer
            Get
                Return My.Computer
            End Get
        End Property
    End Class

    Friend ReadOnly Host As New HostServices

End Module

''' <summary>
''' The column types of the selection lists, as the data-type codes AggiungiCampo takes.
''' </summary>
Friend Enum DataTypeEnum
    dbInteger = LandaVik.dbELVENODbTypeNumber.Int16
    dbDouble = LandaVik.dbELVENODbTypeNumber.Double
    dbText = LandaVik.dbELVENODbTypeNumber.String
End Enum

Friend Enum FieldTypes
    FldINTEGER = LandaVik.dbELVENODbTypeNumber.Int16
    FldTESTO = LandaVik.dbELVENODbTypeNumber.String
End Enum

''' <summary>
''' Ids of the common messages the ECU reset reports (rows "MSG" + id of the common menu's MsgBox
''' table).
''' </summary>
Friend Module ECTLingue
    Friend Enum ID As Short
        UNABLE_TO_DISPLAY_THE_UPLOAD_DIAL = 300
        RESET_ADDRESS_COLUMN_DOES_NOT_EXIST = 301
        RESET_ADDRESS_NOT_SPECIFIED = 302
        RESET_DONE = 303
        UNABLE_TO_RESET_THE_ECU = 304
    End Enum
End Module
End Namespace
