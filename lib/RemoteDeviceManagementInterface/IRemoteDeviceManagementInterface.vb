''' <summary>
''' Contract of the remotable database manager (022 RemoteDeviceManagementTypeLibClass), served by the
''' database service (038) at ipc://TELLARODbServiceIPCPort/TELLAROServiceBasedDatabaseServer.
''' </summary>
Public Interface IRemoteDeviceManagementInterface

    ''' <summary>
    ''' Calls made through the proxy from the start-stop class cross the IPC channel. Their
    ''' arguments and results must therefore be serializable or remotable.
    ''' </summary>
    Sub DoLog(ByVal fileNameWithoutPath As String)
    Sub DoLogBool(ByVal logisactive As Boolean)
    ''' <summary>
    ''' The start-stop class calls Version right after building the proxy, as its test that the
    ''' server answers.
    ''' </summary>
    Function Version() As Long

    Sub ClearCommonDeviceSpokDictionary()
    ''' <summary>
    ''' ByRef parameters such as Spok are sent back when the remote call returns. The server's value
    ''' then replaces the caller's.
    ''' </summary>
    Function GetCommonDeviceSpok(ByVal DeviceName As String, ByRef Spok As String()) As Boolean
    Function SetCommonDeviceSpok(ByVal DeviceName As String, ByVal Spok As String()) As Boolean

    ''' <summary>
    ''' Reading or setting this property is a remote call each time, just like the methods.
    ''' </summary>
    Property SkipCommunicationCheck As Boolean

    Function GetStoredDatabaseDate(ByVal DatabaseFullName As String, ByRef DatabaseDate As DateTime) As Boolean
    Function GetDatabaseFileDate(ByVal DatabaseFullName As String, ByRef databaseFileDateTime As DateTime) As Boolean

    Function DoLock(ByVal databaseFullName As String, ByVal databaseType As Integer) As Boolean
    Sub DoUnlock(ByVal databaseFullName As String)

    ''' <summary>
    ''' The write and read macros report the lock, encryption and password state through ByRef flags
    ''' alongside the Boolean result. Callers read those flags after the call returns.
    ''' </summary>
    Function Remotable_Write_DATABASE_MACRO_DIRECT(ByVal cleanDatabaseFullName As String, ByVal databaseType As Integer, ByVal databaseDataset As DataSet, ByVal externallyDeclaredAsEncrypted As Boolean, ByVal protectWithPassword As Boolean, ByVal passwordToProtect As String, ByRef isLocked As Boolean, ByRef signatureValue As String, ByRef databaseIsEcncrypted As Boolean, ByRef databaseIspasswordProtected As Boolean) As Boolean

    Function Remotable_Write_DATABASE_MACRO(ByVal cleanDatabaseFullName As String, ByVal databaseType As Integer, ByVal databaseDataset As DataSet, ByVal datasetName As String, ByVal isDeclaredAsEncrypted As Boolean, ByVal VerificaFormaleCampiRichiesta As Boolean, ByVal doProtectWithPassword As Boolean, ByVal passwordToProtect As String, ByRef isLocked As Boolean, ByRef databaseIsEncrypted As Boolean, ByRef databaseIsPasswordProtected As Boolean) As Boolean

    Function Remotable_Read_DATABASE_MACRO(ByVal cleanDatabaseFullName As String, ByVal databaseType As Integer, ByRef databaseDataset As DataSet, ByRef databaseDate As Date, ByRef isLocked As Boolean, ByRef signatureExists As Boolean, ByRef signatureIsOk As Boolean, ByRef signatureValue As String, ByRef databaseisEncrypted As Boolean, ByRef databaseIsPasswordProtected As Boolean, ByVal doUnprotect As Boolean, ByVal passwordToUnprotect As String) As Boolean

    ''' <summary>
    ''' GetDataset and SetDataset carry the same fields in the same order. GetDataset returns them
    ''' as ByRef outputs, while SetDataset takes them as inputs, with fullyDefined and busy added
    ''' after the date.
    ''' </summary>
    Function GetDataset(ByVal cleanDatabaseFullName As String, ByRef databaseType As Integer, ByRef db As DataSet, ByRef databaseDate As DateTime, ByRef signatureExists As Boolean, ByRef signatureIsOk As Boolean, ByRef signatureValue As String, ByRef databaseIsEncrypted As Boolean, ByRef databaseIsPasswordProtected As Boolean) As Boolean
    Sub SetDataset(ByVal cleanDatabaseFullName As String, ByVal databaseType As Integer, ByVal databaseDataset As DataSet, ByVal databaseDate As DateTime, ByVal fullyDefined As Boolean, ByVal busy As Boolean, ByVal signatureExists As Boolean, ByVal signatureIsOk As Boolean, ByVal signatureValue As String, ByVal databaseIsEncrypted As Boolean, ByVal databaseIsPasswordProtected As Boolean)
    Sub ClearDatasetDictionary()

End Interface
