' Saves and restores the main MDI window's geometry through small XML files in the application
' workspace directory. ExportPage builds a DataSet with two tables. One holds the window state,
' edges and online flag. The other holds a page string. It writes them through the device-setup
' XML writer to "~Export_" plus ToolId. ImportWindowState reads a different file, "~Import_" plus
' ToolId, if it exists, and applies the saved geometry back to frmMDI. ClearTransferFiles deletes
' both files and resets TransferPending.
Imports System.IO
Imports GallaNor
Imports LandaVik

Namespace MemoryInterfaceIO

Module WorkspaceTransfer

#Region "Variables"

  ''' <summary>
  ''' Reset to False by ClearTransferFiles.
  ''' </summary>
  Public TransferPending as Boolean
  ''' <summary>
  ''' Suffix of both transfer file names, giving "~Export_MemoryInterface" and
  ''' "~Import_MemoryInterface" in the workspace directory.
  ''' </summary>
  Private ToolId as String = "MemoryInterface"

#End Region

#Region "Tool Exit Procedures"

  ' ********************************************************************************************
  ' Procedure:	Sub ExportPage
  '
  ' Purpose:		Writes the Current Tool Settings to the Application Workspace Database
  '							and puts a file in the workspace to let the next time the Tool opens
  '							that it has to read the Settings
  '
  ' Execution:	Call ExportPage(page)
  ' ********************************************************************************************
  Public Sub ExportPage( e as String )
    Dim writeStatus                As Boolean
    Dim exportPath                 As String
    Dim workspace                  As DataSet
    Dim row                        As DataRow

    ' If the workspace directory does not exist, the whole export is skipped without any message.
    exportPath = Folders.GetWorkspaceDirectory("")

    If Directory.Exists(exportPath) = True Then

      exportPath = exportPath & "\" & "~Export_" & ToolId

      'Create Workspace
      workspace = New DataSet
      workspace.DataSetName = "MemoryInterface_WorkSpace"

      'Tools
      workspace.Tables.Add("Tools")
      ' Geometry is stored as edges (Right, Bottom) rather than size, and ImportWindowState
      ' converts them back into Width and Height.
      With workspace.Tables("Tools")
        .Columns.Add("ID", GetType(String))
        .Columns.Add("OnLine", GetType(Boolean))
        .Columns.Add("WindowState", GetType(Integer))
        .Columns.Add("Left", GetType(Integer))
        .Columns.Add("Top", GetType(Integer))
        .Columns.Add("Right", GetType(Integer))
        .Columns.Add("Bottom", GetType(Integer))
      End With

      'MemoryInterface
      workspace.Tables.Add("MemoryInterfaceContents")

      workspace.Tables("MemoryInterfaceContents").Columns.Add("Page", GetType(String))

      'Write Values
      With workspace.Tables("Tools")
        .Rows.Clear()

        'Add Row
        .Rows.Add(1)
        row = .Rows(.Rows.Count - 1)

        row.Item("ID") = "MemoryInterface"
        row.Item("OnLine") = EcuInterfaceControl.MainFormHelper.IsOnlineMode
        ' The WindowState enum is turned into a number by a helper so it fits the Integer column,
        ' and ImportWindowState reverses this with NumeroInWindowState.
        row.Item("WindowState") = GallaNor.ProcessAndWindowModule.WindowStateInNumero(My.Forms.frmMDI.WindowState)
        row.Item("Left") = My.Forms.frmMDI.Left
        ' For a form, Right equals Left plus Width, so Left 100 and Width 800 store Right 900.
        row.Item("Right") = My.Forms.frmMDI.Right
        row.Item("Top") = My.Forms.frmMDI.Top
        row.Item("Bottom") = My.Forms.frmMDI.Bottom

      End With

      With workspace.Tables("MemoryInterfaceContents")
        .Rows.Clear()

        'Add Row
        .Rows.Add(1)
        row = .Rows(.Rows.Count - 1)
        ' The page string becomes the single row of the contents table, and ImportWindowState
        ' never reads this table.
        row.Item("Page") = e

      End With

      ' Writes the DataSet as an XML file at exportPath, which has no extension, and the outcome
      ' comes back through writeStatus.
      AppSession.DeviceSetupModule.DevicesXml.MyWrite_GENERAL_MACRO(AppSession.DeviceSetupModule.RemoteDevice, workspace, LorneNex.DatabaseTypeEnum.XML_FILE, exportPath, writeStatus)

      workspace.Dispose()

    End If

  End Sub
  ' ********************************************************************************************
  ' Procedure:	Sub ImportWindowState
  '
  ' Purpose:		Checks if there is a File containing the Tooll Last Settings. If present
  '							Tool Settigns are restored
  '
  ' Execution:	Call ImportWindowState()
  ' ********************************************************************************************
  Public Sub ImportWindowState()
    Dim isLocked                   As Boolean = False
    Dim dbIsEncrypted              As Boolean = False
    Dim isPasswordProtected        As Boolean = False
    Dim workspaceDir               As String
    Dim importPath                 As String
    Dim workspace                  As DataSet

    workspaceDir = Folders.GetWorkspaceDirectory("")

    If Directory.Exists(workspaceDir) = True Then

      ' Reads the "~Import_" file, not the "~Export_" file that ExportPage writes.
      importPath = workspaceDir & "\" & "~Import_" & ToolId

      If File.Exists(importPath) = True Then

        workspace = New DataSet
        ' Geometry is restored only when the read returns True, but the DataSet is disposed either
        ' way.
        If AppSession.DeviceSetupModule.DevicesXml.MyRead_GENERAL_MACRO(AppSession.DeviceSetupModule.RemoteDevice, 5, AppSession.DeviceSetupModule.AlterDevice, workspace, importPath, isLocked, dbIsEncrypted, isPasswordProtected) = True Then
          Try
            'Tools Settings
            If workspace.Tables.Contains("Tools") = True AndAlso workspace.Tables("Tools").Rows.Count > 0 Then
              With workspace.Tables("Tools")
                For Each toolRow As DataRow In .Rows

                  ' Only the first row whose ID is "MemoryInterface" is applied, and Exit For
                  ' skips any later duplicates.
                  If CStr(toolRow.Item("ID")) = "MemoryInterface" Then
                    My.Forms.frmMDI.WindowState = GallaNor.ProcessAndWindowModule.NumeroInWindowState(CShort(toolRow.Item("WindowState")))

                    My.Forms.frmMDI.Left = CInt(toolRow.Item("Left"))
                    ' Width is rebuilt from the stored edges, so Right 900 minus Left 100 gives
                    ' 800, and Height is rebuilt the same way.
                    My.Forms.frmMDI.Width = CInt(toolRow.Item("Right")) - CInt(toolRow.Item("Left"))
                    My.Forms.frmMDI.Top = CInt(toolRow.Item("Top"))
                    My.Forms.frmMDI.Height = CInt(toolRow.Item("Bottom")) - CInt(toolRow.Item("Top"))

                    Exit For
                  End If
                Next
              End With
            End If
          Catch ex As Exception
            ' A failed conversion, such as a DBNull cell or a missing column, lands here, and any
            ' properties already set before the failure keep their new values.
            Call SuperDebugPrint(ex.Message)
          End Try
        End If

        workspace.Dispose()

      End If

    End If

  End Sub
  ' ********************************************************************************************
  ' Procedure:	Sub ClearTransferFiles
  '
  ' Purpose:		Removes File containign Tooll Last Settings - if present
  '
  ' Execution:	Call ClearTransferFiles()
  ' ********************************************************************************************
  Public Sub ClearTransferFiles()
    Dim workspaceDir               As String
    Dim filePath                   As String

    ' The flag is cleared even when the workspace directory is missing and no file is deleted.
    TransferPending = False

    workspaceDir = Folders.GetWorkspaceDirectory("")

    If Directory.Exists(workspaceDir) = True Then

      filePath = workspaceDir & "\" & "~Export_" & ToolId

      If File.Exists(filePath) = True Then
        File.Delete(filePath)
      End If

      filePath = workspaceDir & "\" & "~Import_" & ToolId

      If File.Exists(filePath) = True Then
        File.Delete(filePath)
      End If
    End If

  End Sub

#End Region

End Module

End Namespace
