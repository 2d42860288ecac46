' Holds session-wide state for the library's helper modules: the active form, the user and
' language choice, the loaded menu data sets, remote interface objects and feature flags. It is a
' set of public fields with no logic. Callers pass one instance to functions such as
' Filtered_Gestione_InputBox, which read its fields and change them for a while.
Imports GallaNor.ECTLicenseObjectsAC
Imports GallaNor.ECTCommonObjectsAC
Imports RemoteDeviceManagementInterface
Imports Remotable32AgentInterface

Namespace ECTDbClassLibrary
Public Class IxdeLioSharedVariablesClass
    Public CurrentForm As System.Windows.Forms.Form = Nothing
    Public extern_UserName As String = ""
    Public Extern_LinguaSel As String = ""
    ''' <summary>
    ''' Assigning Nothing to an Integer gives 0, so both language indices start at 0.
    ''' </summary>
    Public extern_Selected_Language As Integer = Nothing
    Public extern_UltimoIndicelingua As Integer = Nothing
    ''' <summary>
    ''' The upper bound is 10, so the array holds eleven names at indices 0 to 10.
    ''' </summary>
    Public LanguageNames(10) As String
    Public ApplicationMenu As DataSet = Nothing
    Public CommonMenu As DataSet = Nothing
    Public extern_DialogIsActive As Boolean = False
    Public JalvaNoObj As JalvaNo = Nothing
    Public MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface = Nothing
    Public MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface = Nothing
    Public MyAlterParameter As LandaVik.LorneNex.AlterDeviceEnum = LandaVik.LorneNex.AlterDeviceEnum.DeviceMfcEdit
    Public extern_INCACompatibilityFlag As Boolean = False
    Public extern_XMLBeautyMirrorEnable As Boolean = False
    Public extern_CheckELFDateEnable As Boolean = False
    ''' <summary>
    ''' Of the Boolean flags, only this one starts True.
    ''' </summary>
    Public AutomaticValidationIsEnabledDuringCurrentSessionFlag As Boolean = True
    Public extern_TraslationsAreCollapsed As Boolean = False
    Public extern_ListaErroriAbilitata As Boolean = False
    Public SlaveMode As Boolean = False

    Public Sub New()
        MyBase.New()

    End Sub

End Class
End Namespace
