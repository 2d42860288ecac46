Imports LandaVik

Namespace ECTDbClassLibrary
''' <summary>
''' Field type codes of AggiungiCampo (LandaVik.dbELVENODbTypeNumber) under the names the
''' structure checks use.
''' </summary>
Public Enum TipoCampo As Integer
    Booleano = dbELVENODbTypeNumber.Boolean
    Intero = dbELVENODbTypeNumber.Int32
    Stringa = dbELVENODbTypeNumber.String
End Enum

Public Enum FieldTypeEnum As Integer
    NumericInteger = dbELVENODbTypeNumber.Int32
End Enum

Public NotInheritable Class Costanti
    ''' <summary>
    ''' Field type codes of AggiungiCampo; single-precision fields are stored as Double.
    ''' </summary>
    Public Enum ECTFieldType As Integer
        ECTBoolean = dbELVENODbTypeNumber.Boolean
        ECTInt16 = dbELVENODbTypeNumber.Int16
        ECTInt32 = dbELVENODbTypeNumber.Int32
        ECTSingle = dbELVENODbTypeNumber.Double
        ECTString = dbELVENODbTypeNumber.String
    End Enum
End Class

''' <summary>
''' Calibration file categories of the descriptor files: .DES gives .TAB, .LDS .LRN, .CDS .ECF.
''' </summary>
Public NotInheritable Class ECT_Consts
    Public Const ECTFileCategoryTAB As LorneNex.SoftwareCategory = LorneNex.SoftwareCategory.MainCalibration
    Public Const ECTFileCategoryLRN As LorneNex.SoftwareCategory = LorneNex.SoftwareCategory.LearnCalibration
    Public Const ECTFileCategoryECF As LorneNex.SoftwareCategory = LorneNex.SoftwareCategory.SetupCalibration
End Class

''' <summary>
''' Channel type codes (representation in the high byte, data type in the low byte) with their own
''' size rules: text arrays of bytes, and binary channels of 2, 3 or 4 bits.
''' </summary>
Public Enum CHANNEL_ECT_TYPE As Integer
    StringArrayValue = LorneNex.REPRESENTATION_TYPE_HEX_DBNUMBERS.TEXT
    Bit2 = LorneNex.REPRESENTATION_TYPE_HEX_DBNUMBERS.BINARY + 2
    Bit3 = LorneNex.REPRESENTATION_TYPE_HEX_DBNUMBERS.BINARY + 3
    Bit4 = LorneNex.REPRESENTATION_TYPE_HEX_DBNUMBERS.BINARY + 4
End Enum

''' <summary>
''' Where the address map of a device is (DeviceMapClass.AddressMapLocation): 2 the ELF file of an
''' ELF-bound device, 0 not known.
''' </summary>
Public Enum AddressMapLocationStatus As Byte
    AddressMapOnElfFileUnknownLocation = 0
    AddressMapOnElfFile = 2
End Enum

''' <summary>
''' MemoryMap ToDeviceVia of the areas programmed through the new kernel.
''' </summary>
Public Enum VIAEnum As Byte
    NewKernel = LorneNex.ToDeviceVia.ApplicationFromAppProcess
End Enum
End Namespace
