' Forwards database and data-set requests to a remote device management interface and returns its
' results and ByRef outputs unchanged to the caller. Every file name goes through ServerName
' before it reaches the remote side. The three macro calls first wrap the name in a
' TemporaryLocalFile, pass its TemporaryLocalFileName and dispose the wrapper after the call
' returns. The data-set and date calls instead use GetTempFilePath to move names with a non-zero
' GetPathType into the _ECTTemp folder under the system temp path.
Option Strict On
Option Explicit On
Imports LandaVik.FileAndDirectoryModule

Imports LandaVik.PathModule

Imports ECTDbClassLibrary

Namespace RemoteDatabaseHelpers
Module RemoteDatabaseTransfer

    Public Function ReadDatabaseMacro(remote As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, fileName As String, mode As Integer, ByRef data As System.Data.DataSet, ByRef databaseDate As Date, ByRef flag1 As Boolean, ByRef flag2 As Boolean, ByRef flag3 As Boolean, ByRef message As String, ByRef flag4 As Boolean, ByRef flag5 As Boolean, option1 As Boolean, text As String) As Boolean
        ' The remote side receives the wrapper's name, not fileName; the wrapper is disposed only
        ' after the call has filled data and the other ByRef values.
        Dim localFile As New ECTDbClassLibrary.TemporaryLocalFile(fileName)
        Dim result As Boolean = remote.Remotable_Read_DATABASE_MACRO(ServerName(localFile.TemporaryLocalFileName), mode, data, databaseDate, flag1, flag2, flag3, message, flag4, flag5, option1, text)
        localFile.Dispose()
        Return result
    End Function

    Public Function WriteDatabaseMacro(remote As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, fileName As String, mode As Integer, data As System.Data.DataSet, text As String, flag1 As Boolean, flag2 As Boolean, flag3 As Boolean, message As String, ByRef result1 As Boolean, ByRef result2 As Boolean, ByRef result3 As Boolean) As Boolean
        Dim localFile As New ECTDbClassLibrary.TemporaryLocalFile(fileName)
        ' Same pattern as ReadDatabaseMacro; message and the flags only go out, and the three
        ' result values come back ByRef.
        Dim result As Boolean = remote.Remotable_Write_DATABASE_MACRO(ServerName(localFile.TemporaryLocalFileName), mode, data, text, flag1, flag2, flag3, message, result1, result2, result3)
        localFile.Dispose()
        Return result
    End Function

    Public Function WriteDatabaseMacroDirect(remote As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, fileName As String, mode As Integer, data As System.Data.DataSet, flag1 As Boolean, flag2 As Boolean, text As String, ByRef result1 As Boolean, ByRef message As String, ByRef result2 As Boolean, ByRef result3 As Boolean) As Boolean
        Dim localFile As New ECTDbClassLibrary.TemporaryLocalFile(fileName)
        ' Here message is ByRef, unlike in WriteDatabaseMacro, so the remote call can return it
        ' along with the three results.
        Dim result As Boolean = remote.Remotable_Write_DATABASE_MACRO_DIRECT(ServerName(localFile.TemporaryLocalFileName), mode, data, flag1, flag2, text, result1, message, result2, result3)
        localFile.Dispose()
        Return result
    End Function

    Public Function LoadDataset(remote As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, fileName As String, ByRef mode As Integer, ByRef data As System.Data.DataSet, ByRef databaseDate As Date, ByRef flag1 As Boolean, ByRef flag2 As Boolean, ByRef message As String, ByRef flag3 As Boolean, ByRef flag4 As Boolean) As Boolean
        ' Only the file name part survives the redirect: with a non-zero path type,
        ' "C:\data\dev.db" becomes "<temp>\_ECTTemp\dev.db". If the temp folder can't be created,
        ' the name becomes empty.
        If LandaVik.FileModule.GetPathType(fileName) <> 0 Then fileName = GetTempFilePath(fileName)
        ' mode is ByRef here, so the remote call can change it along with the data set and the
        ' date.
        Return remote.GetDataset(ServerName(fileName), mode, data, databaseDate, flag1, flag2, message, flag3, flag4)
    End Function

    Public Sub SaveDataset(remote As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, fileName As String, mode As Integer, data As System.Data.DataSet, databaseDate As Date, flag1 As Boolean, flag2 As Boolean, flag3 As Boolean, flag4 As Boolean, text As String, flag5 As Boolean, flag6 As Boolean)
        ' Same redirect as LoadDataset, so a save and a later load of the same name reach the same
        ' temp file.
        If LandaVik.FileModule.GetPathType(fileName) <> 0 Then fileName = GetTempFilePath(fileName)
        remote.SetDataset(ServerName(fileName), mode, data, databaseDate, flag1, flag2, flag3, flag4, text, flag5, flag6)
    End Sub

    Public Function ReadStoredDatabaseDate(remote As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, fileName As String, ByRef databaseDate As Date) As Boolean
        If LandaVik.FileModule.GetPathType(fileName) <> 0 Then fileName = GetTempFilePath(fileName)
        ' Gets the date the remote side holds for the name and passes its Boolean result on
        ' unchanged.
        Return remote.GetStoredDatabaseDate(ServerName(fileName), databaseDate)
    End Function

    ''' <summary>
    ''' FileDateTime gives the last-write time. Any failure, such as a missing file, returns False
    ''' and leaves fileDate as it was.
    ''' </summary>
    ''' <summary>
    ''' The server keys its cache by the file name. A name built with "\" under a data folder
    ''' written with "/" is handed over with one separator, so every caller reaches the same entry.
    ''' </summary>
    Private Function ServerName(fileName As String) As String
        ' On Windows DirectorySeparatorChar is '\', so the name is unchanged; where it is '/',
        ' "data/dev\a.db" becomes "data/dev/a.db".
        Return fileName.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
    End Function

    Public Function TryGetFileDateTime(fileName As String, ByRef fileDate As Date) As Boolean
        Try
            fileDate = FileDateTime(fileName)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Maps any path to a file with the same name inside &lt;temp&gt;\_ECTTemp and creates the
    ''' folder on first use; two inputs with the same file name in different folders map to the same
    ''' path.
    ''' </summary>
    Public Function GetTempFilePath(fileName As String) As String
        Dim tempFolder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "_ECTTemp")
        If Not (System.IO.Directory.Exists(tempFolder)) Then
            Try
                System.IO.Directory.CreateDirectory(tempFolder)
            Catch ex As Exception
                ' Returns an empty string instead of throwing when the folder can't be created, so
                ' callers then pass on an empty name.
                Return ""
            End Try
        End If

        ' Rebuilds the path from its parts instead of reusing tempFolder; the folder is the same.
        Return System.IO.Path.Combine(System.IO.Path.GetTempPath(), "_ECTTemp", System.IO.Path.GetFileName(fileName))
    End Function

End Module
End Namespace
