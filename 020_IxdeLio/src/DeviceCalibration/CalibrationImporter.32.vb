Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports IxdeLio
Imports GallaNor.CommonModuleAC

Namespace DeviceCalibration
''' <summary>
''' The members of the editor's function module that its callers use and the other pieces lack.
''' </summary>
Partial Module CalibrationImporter

    ''' <summary>
    ''' The CAN ids of the CAN_Id table: base ids PC to ECU and ECU to PC, of the application and
    ''' of the kernel. The other names are the same four ids as the form's code calls them.
    ''' </summary>
    Public Enum CanIdKind
        ToEcu_App_CAN_Id = 0
        ToEcu_Kernel_CAN_Id = 1
        App_CAN_Id = 2
        Kernel_CAN_Id = 3
        AppBaseToEcu = ToEcu_App_CAN_Id
        BaseToEcuApp = ToEcu_App_CAN_Id
        EcuApp = ToEcu_App_CAN_Id
        App_PhysicalCanIdToEcu = ToEcu_App_CAN_Id
        BaseToEcuKernel = ToEcu_Kernel_CAN_Id
        EcuKernel = ToEcu_Kernel_CAN_Id
        Kernel_Base_TxToEcu_CAN_Id = ToEcu_Kernel_CAN_Id
        Local_Can_Id = ToEcu_Kernel_CAN_Id
        AppCanBaseIdToPc = App_CAN_Id
        AppBaseToPc = App_CAN_Id
        BaseToPcApp = App_CAN_Id
        App_PhysicalCanIdToPc = App_CAN_Id
        Kernel = App_CAN_Id
        BaseToPcKernel = Kernel_CAN_Id
        PcKernel = Kernel_CAN_Id
        Kernel_Base_RxToPC_CAN_Id = Kernel_CAN_Id
        End_To_End_Destination_Id = Kernel_CAN_Id
        KernelId = Kernel_CAN_Id
    End Enum

End Module
End Namespace
