' Guards and forwards requests to save or delete a named setting, given by section and element,
' for one user through a remote device management interface and an alter-device parameter. A
' shared flag, exposed as a property, can switch saving off; deletion ignores it.
Imports System.Threading
Imports System.Xml
Imports ECTDbClassLibrary.File.ECTAgentsClass
Imports LandaVik
Imports LandaVik.LorneNex


Imports IxneLor
Imports TorriRix
Imports LorneDor
Imports RemoteDeviceManagementInterface
Imports System.IO
Imports NetSerializer
Imports ECTSCUILibraryAC
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography


Namespace ECTDbClassLibrary

  Partial Public Class JalvaNo
  Implements IDisposable

#Region "EVENTS"
#End Region

#Region "Properties"
#End Region

#Region "Public Properties"
#End Region

#Region "Variables"
#End Region

#Region "Var Private............."

    ''' <summary>
    ''' While True, Salva_Settaggi returns before writing, leaving Trovato False.
    ''' </summary>
    Public Property DisableSettingWriteProperty As Boolean
        Get
            Return _disableSettingWrite
        End Get
        Set(value As Boolean)
            _disableSettingWrite = value
        End Set
    End Property
#End Region

#Region "Metodi"
#End Region

#Region "Public Metodi"

#Region "XML SETTINGS"
    Public Sub Salva_Settaggi(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, AlterParameter As AlterDeviceEnum, ByVal username As String, ByVal Sezione As String, ByVal Elemento As String, ByVal DATO As String, Optional ByRef Trovato As Boolean = False, Optional ByVal AllowZeroValue As Boolean = False)
      ' Reset first, so any early exit below reports False to the caller.
      Trovato = False
      ' VB treats Nothing as equal to "", so a Nothing value also exits; with AllowZeroValue True
      ' an empty value is passed on to the write.
      If DATO = "" And AllowZeroValue = False Then Exit Sub
      If Trim(username) = "" Then Exit Sub
      If _disableSettingWrite = True Then Exit Sub
      Trovato = WriteSettingValue(MyRemotableDatabaseManagementInterfaceObj, AlterParameter, username, Sezione, Elemento, DATO)
    End Sub

    ''' <summary>
    ''' Deletion does not check DisableSettingWriteProperty.
    ''' </summary>
    Public Sub Cancella_Settaggi(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, AlterParameter As AlterDeviceEnum, ByVal username As String, ByVal Sezione As String, ByVal Elemento As String, Optional ByRef trovato As Boolean = False)
      ' trovato is not reset, so on a blank or Nothing username the caller's value is left
      ' unchanged.
      If Trim(username) = "" Then Exit Sub
      trovato = DeleteSettingValue(MyRemotableDatabaseManagementInterfaceObj, AlterParameter, username, Sezione, Elemento)
    End Sub

#End Region

#End Region

#Region "Private Metodi"
#End Region

#Region "Male"
#End Region

#Region "File / Dir"
#End Region

#Region "Procedure and Functions"

#End Region

#Region "ToString..."
#End Region

#Region "FUNCTION MULTI THREAD"
#End Region

#Region "PDF"
#End Region


#Region "Aziende"
#End Region

#Region "DataTable"
#End Region
  End Class


#Region "Events"

#End Region

End Namespace
