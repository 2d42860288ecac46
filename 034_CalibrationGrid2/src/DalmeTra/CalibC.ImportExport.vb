' The code exports the calibration shown in this window, or a chosen subset of its elements, to
' ECSX or CDFX files, or hands it to an external plausibility-check program. It also imports
' values back from those sources. ExportCode and ImportCalibrationFile both branch on the
' Executable string: the markers "|ECSX|" and "|CDFX|" select a file format, and any other value
' is used as the path of an external program that exchanges data through a temporary file. The
' tree-menu handlers fill the shared CalibrationGridModule.GroupIds list with the element indexes
' to use, then either export them or transfer them to the comparison window.
Imports System.IO
Imports DevComponents.AdvTree
Imports LandaVik
Imports ECTBaseClassLibrary.Calibration
Imports GallaNor
Imports ZalreTra
Imports Nevron.Chart
Imports Nevron.Chart.Windows
Imports Nevron.GraphicsCore
Imports App.State
Imports App.Data
Imports App.Messages
Imports App.Menus
Imports AppOptions
Imports BpGridLayout
Imports CalibrationExport
Imports CalibrationGrid2
Imports CalibrationTreeView
Imports Calibration.Conversion

Namespace DalmeTra
Partial Public Class CalibC
  Inherits System.Windows.Forms.UserControl

#Region "SUBROUTINES GESTIONE MULTI-WINDOW MULTI-DEVICE"

  ''' <summary>
  ''' givenElementList limits the export to those element indexes, and Nothing exports the whole
  ''' calibration. Each format branch writes only after the user picks a name in the save dialog.
  ''' </summary>
  Public Sub ExportCode(ByVal Executable As String, Optional ByVal givenElementList As List(Of Integer) = Nothing)
    Dim id As Integer
    Dim filename As String
    Dim idx As Integer
    Dim elementlist As List(Of Integer) = Nothing
    Dim myarrayindex As Integer

    ' The caller's list is copied into a new list, so indexes added by CollectSharedAxisIndexes go
    ' only into the copy.
    If givenElementList IsNot Nothing Then
      elementlist = New List(Of Integer)
      elementlist.AddRange(givenElementList)
      ' A VB For bound is evaluated once, so indexes appended inside the loop are never visited
      ' themselves. For example, with 3 given indexes only items 0 to 2 are passed on, however
      ' many are added.
      For idx = 0 To elementlist.Count - 1
        myarrayindex = elementlist.Item(idx)
        CalibrationReportWriter.CollectSharedAxisIndexes(ApplicationState.Calibrations(myWindowIndex).OGGETTI_ARRAY(myarrayindex), elementlist)
      Next
    End If

    If Executable = "|ECSX|" Then
      'EXPORT ECSX
      id = myWindowIndex
      With ApplicationState.Calibrations(id)
        filename = .NomeInCalibrazione  'scelta nome file da utilizzare nella form di scelta
        Dim dir As String = ""
        ' The dialog reopens while the chosen path has no file-name part. Cancelling the dialog
        ' leaves the loop without exporting.
        Do
          If DialogModule.SalvaFile(My.Forms.MainForm, dir, MenuTextHelper.GetOpenFileCommandText("SAVE_ECSX_TITLE", "STANDARD_SAVE"), "", "ECSX", "", StartupModule.GpSettings.GetGeneralSetting("XMLExportDirectory", "").settingValue, True) Then
            If Path.GetFileNameWithoutExtension(dir) <> "" Then
              ' The chosen folder is stored so the next ECSX save dialog opens there.
              StartupModule.GpSettings.SetGeneralSetting("XMLExportDirectory", New AppLevelECTSetting(Path.GetDirectoryName(dir)))
              If CalibrationReportWriter.ExportCalibrationToXml(myWindowIndex, dir, "", True, False, False, True, True, True, True, False, Nothing, -1, elementlist, False, False) Then
                ' The message depends on the outcome and the scope: 240 or 245 for a
                ' whole-calibration export, 241 or 246 when an element list was given.
                If elementlist Is Nothing Then
                  GeneralUtilities.viewModelessMsgBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 240, Nothing)
                Else
                  GeneralUtilities.viewModelessMsgBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 241, Nothing)
                End If
              Else
                If elementlist Is Nothing Then
                  GeneralUtilities.viewModelessMsgBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 245, Nothing)
                Else
                  GeneralUtilities.viewModelessMsgBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 246, Nothing)
                End If
              End If
              ' The loop ends once a usable name was chosen, whether or not the export succeeded,
              ' so a failed export does not reopen the dialog.
              Exit Do
            End If
          Else
            Exit Do
          End If
        Loop While Path.GetFileNameWithoutExtension(dir) = ""
      End With
    ElseIf Executable = "|CDFX|" Then
      'EXPORT CDFX
      id = myWindowIndex
      With ApplicationState.Calibrations(id)
        Dim FILE_NAME As String = .NomeInCalibrazione  'scelta nome file da utilizzare nella form di scelta
        Dim dir As String = ""
        Do
          If DialogModule.SalvaFile(My.Forms.MainForm, dir, MenuTextHelper.GetOpenFileCommandText("SAVE_CDFX_TITLE", "STANDARD_SAVE"), "", "CDFX", "", StartupModule.GpSettings.GetGeneralSetting("CDFXExportDirectory", "").settingValue, True) Then
            If Path.GetFileNameWithoutExtension(dir) <> "" Then
              StartupModule.GpSettings.SetGeneralSetting("CDFXExportDirectory", New AppLevelECTSetting(Path.GetDirectoryName(dir)))
              ' Any existing file at the target path is deleted before the new CDFX is written.
              If File.Exists(dir) Then
                File.Delete(dir)
              End If
              ' The calibration table is copied byte by byte into a new array of num_bytes_tabella
              ' bytes (indexes 0 to n-1). The checksum patch below then changes only this copy,
              ' not the live calibration.
              Dim bytearray(ApplicationState.Calibrations(myWindowIndex).BasicCalibrationInfo.num_bytes_tabella - 1) As Byte
              For idx = 0 To ApplicationState.Calibrations(myWindowIndex).BasicCalibrationInfo.num_bytes_tabella - 1
                bytearray(idx) = ApplicationState.Calibrations(myWindowIndex).Calibration_0based_Array(idx)
              Next
              Dim outputfilename As String = ApplicationState.Calibrations(myWindowIndex).NomeInCalibrazione
              Dim outputdata As String = ApplicationState.Calibrations(myWindowIndex).DataInCalibrazione
              Dim outputtime As String = ApplicationState.Calibrations(myWindowIndex).OraInCalibrazione
              Dim CKSMValue As Integer = 0
              Dim CKSMPosition() As Byte = {}
              ' If no checksum descriptor is found, CKSMValue stays 0 and the table bytes are
              ' written unchanged.
              Dim ChecksumObj As OggettoDescrittoreClassFromDatabase = CalibrationGridModule.FindType10Object(myWindowIndex)

              If Not ChecksumObj Is Nothing Then
                Dim myCheckSum As New CheckSum
                Dim somma As Integer
                If myCheckSum.CalculateCheckSum(ChecksumObj.SubType, bytearray, ChecksumObj.byte_inizio.QByte, CKSMPosition, somma) Then
                  ' The two checksum bytes are combined low byte first. For example, {52, 18}
                  ' gives 52 + 18*256 = 4660.
                  CKSMValue = CKSMPosition(0) + CKSMPosition(1) * 256
                  ' When the device is not LSB-first, the bytes are reversed before they are
                  ' patched in. CKSMValue was already computed above, so the reversal does not
                  ' change it.
                  If Not ApplicationState.Calibrations(myWindowIndex).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(myWindowIndex).BasicCalibrationInfo.Devicename).LSBMSB Then
                    Array.Reverse(CKSMPosition)
                  End If
                  ' This writes the checksum bytes into the copied buffer at the descriptor's
                  ' start byte.
                  ECTCalibrationMethods.AggiornaCheckSumBufferTabella(bytearray, CKSMPosition, ChecksumObj.lunghezza_in_bytes.QByte, ChecksumObj.byte_inizio.QByte)
                End If
              End If

              ' WriteCdfFile receives the calibration's name, date and time as header fields,
              ' together with the checksum value and the patched bytes.
              If CalibrationGridModule.WriteCdfFile(myWindowIndex, dir, outputfilename, outputdata, outputtime, CKSMValue, bytearray, False, elementlist) Then
                If elementlist Is Nothing Then
                  GeneralUtilities.viewModelessMsgBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 240, Nothing)
                Else
                  GeneralUtilities.viewModelessMsgBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 241, Nothing)
                End If
              Else
                If elementlist Is Nothing Then
                  GeneralUtilities.viewModelessMsgBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 245, Nothing)
                Else
                  GeneralUtilities.viewModelessMsgBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 246, Nothing)
                End If
              End If
              Exit Do
            End If
          Else
            Exit Do
          End If
        Loop While Path.GetFileNameWithoutExtension(dir) = ""
      End With
    Else
      'EXPORT PLAUSIBILITY CHECK EXTERNAL PROGRAM
      Dim FileName1 As String = System.IO.Path.GetTempFileName
      ' The external check reads an XML export written to a temporary file with the same options
      ' as the ECSX export. The program is run only if both the executable and the temp file
      ' exist, and the temp file is deleted afterwards.
      If CalibrationReportWriter.ExportCalibrationToXml(myWindowIndex, FileName1, "", True, False, False, True, True, True, True, False, Nothing, -1, elementlist, False, False) Then
        If File.Exists(Executable) And File.Exists(FileName1) Then
          LandaVik.ProcessAndWindowModule.ExecProcess(Executable, FileName1, True)
          If File.Exists(FileName1) Then File.Delete(FileName1)
        End If
      End If

    End If
  End Sub

  ''' <summary>
  ''' Values are read from one or more chosen files, or from a CSV produced by an external program,
  ''' and applied to this window's calibration. keyField is passed on only in the ECSX branch; the
  ''' CDFX branch uses ApplicationState.PrimaryKeyField instead.
  ''' </summary>
  Private Sub ImportCalibrationFile(ByVal keyField As KeyFieldEnum, ByVal Executable As String)
    Dim setDefaultButtonCtrls As Boolean
    If Executable = "|ECSX|" Then
      'IMPORT ECSX
      Dim FILE_NAME As String = ""  'scelta nome file da utilizzare nella form di scelta
      ' The array starts empty and is filled by the open dialog with every selected file.
      Dim dir(-1) As String
      Dim elemcount As Integer = 0
      If DialogModule.ApriFile(My.Forms.MainForm, dir, MenuTextHelper.GetOpenFileCommandText("OPEN_ECSX_TITLE", "STANDARD_OPEN"), FILE_NAME, "ECSX", StartupModule.GpSettings.GetGeneralSetting("ECSXImportDirectory", "").settingValue, "", True) Then
        If dir.Length > 0 Then
          ' Only the folder of the first selected file is remembered for the next dialog.
          StartupModule.GpSettings.SetGeneralSetting("ECSXImportDirectory", New AppLevelECTSetting(Path.GetDirectoryName(dir(0))))
          For Each filenameElement As String In dir
            ' The count reported to the user is the sum of the values returned for each file.
            elemcount = elemcount + CalibrationManager.ApplyCalibrationValues(myWindowIndex, filenameElement, keyField)
          Next

          ' For message 242, the imported count and the format name are passed as its arguments.
          Dim info() As String = {elemcount.ToString, "ECSX"}
          GeneralUtilities.viewModelessMsgBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 242, info)
        End If
      End If
    ElseIf Executable = "|CDFX|" Then
      'IMPORT CDFX
      Dim FILE_NAME As String = ""  'scelta nome file da utilizzare nella form di scelta
      Dim dir(-1) As String
      Dim elemcount As Integer = 0
      If DialogModule.ApriFile(My.Forms.MainForm, dir, MenuTextHelper.GetOpenFileCommandText("OPEN_CDFX_TITLE", "STANDARD_OPEN"), FILE_NAME, "CDFX", StartupModule.GpSettings.GetGeneralSetting("CDFXImportDirectory", "").settingValue, "", True) Then
        If dir.Length > 0 Then
          StartupModule.GpSettings.SetGeneralSetting("CDFXImportDirectory", New AppLevelECTSetting(Path.GetDirectoryName(dir(0))))

          'inizio dell'import......
          Dim tmpdata As New DataSet
          Dim addressBus As Boolean = False
          Dim dataBusHeight As Boolean = False
          Dim dimensioneVe As String = ""
          Dim deviceFlagA As Boolean = False
          Dim deviceFlagB As Boolean = False
          ' The device macro data is read once for all files. If the read fails, no file is parsed
          ' and a count of 0 is still reported.
          If StartupModule.DeviceXmlStore.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, tmpdata, ECTDeviceFunctions.CleanMultiDeviceSuffix(ApplicationState.Calibrations(myWindowIndex).Device_selezionato_fullPathDeviceName), setDefaultButtonCtrls, addressBus, dataBusHeight, dimensioneVe, False, deviceFlagA, deviceFlagB, False, True) Then
            For Each filename As String In dir
              Dim MaskDest As Integer = 0
              Dim MaskSrc As Integer = 0
              Dim MaskType As Integer = 0
              Dim AbilitationN As Integer = 0
              Dim maskScaleN As Integer = 0
              Dim cdfxbuf As Byte() = {}
              Try
                ' If a file cannot be read, the exception is swallowed and the buffer stays empty,
                ' and that empty buffer is passed to ReadCdfx.
                cdfxbuf = File.ReadAllBytes(filename)
              Catch ex As Exception

              End Try
              If ApplicationState.Calibrations(myWindowIndex).ReadCdfx(False, True, My.Forms.MainForm, ApplicationState.CalibrationEditors(myWindowIndex).tutti.Text, myWindowIndex, tmpdata, cdfxbuf, False, ApplicationState.PrimaryKeyField, MaskDest, MaskSrc, MaskType, maskScaleN, AbilitationN) Then
                ' MaskDest, as filled in by ReadCdfx, is added to the count of imported elements.
                elemcount = elemcount + MaskDest
              End If
            Next
          End If
          Dim info() As String = {elemcount.ToString, "CDFX"}
          GeneralUtilities.viewModelessMsgBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 242, info)
        End If
      End If
    Else
      'IMPORT PLAUSIBILITY CHECK EXTERNAL PROGRAM
      Dim CSVFILE_NAME As String = System.IO.Path.GetTempFileName

      ' The external program gets the temp path as its argument. GetTempFileName has already
      ' created that path as an empty file, so the CSV is applied even when the executable is
      ' missing.
      If File.Exists(Executable) Then LandaVik.ProcessAndWindowModule.ExecProcess(Executable, CSVFILE_NAME, True)

      Dim elemcount As Integer = CalibrationManager.ApplyCalibrationValues(myWindowIndex, CSVFILE_NAME, Nothing)
      If File.Exists(CSVFILE_NAME) Then
        File.Delete(CSVFILE_NAME)
      End If
      ' Here the message gets only the count, with no format name.
      Dim info() As String = {elemcount.ToString}
      GeneralUtilities.viewModelessMsgBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 242, info)
    End If

    ' These refreshes run after every branch, including when a dialog was cancelled. They go in
    ' order: object descriptors, group tree, grid view, export targets, then comparison menus.
    CalibrationCommands.RefreshObjectDescriptor(myWindowIndex)
    CalibrationTreeBuilder.RebuildGroupTree(myWindowIndex)
    CalibrationGridModule.SetArrayCalibrationView(myWindowIndex, False)
    CalibrationGridModule.RefreshExportTargets()
    ComparisonModule.RefreshCalibrationMenus(False)
  End Sub
#End Region

#Region "grafica"
  ''' <summary>
  ''' The 3D chart gets a panel selector and trackball tool for interaction, and its left wall and
  ''' floor are hidden.
  ''' </summary>
  Public Sub InizializzazioniGeneraliDelChart3d()

    Chart3d.Settings.ShapeRenderingMode = ShapeRenderingMode.None
    Chart3d.Controller.Tools.Add(New NPanelSelectorTool)
    Chart3d.Controller.Tools.Add(New NTrackballTool)
    Chart3d.Charts(0).Wall(ChartWallType.Left).Visible = False
    Chart3d.Charts(0).Wall(ChartWallType.Floor).Visible = False
  End Sub

  ''' <summary>
  ''' The elements under the selected tree node are exported with the format or program stored in
  ''' the clicked menu item's Tag.
  ''' </summary>
  Public Sub ExportSelectedElementsDEV(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim id As Integer = myWindowIndex
    ' The shared lists are cleared first so that indexes from an earlier selection are not
    ' exported again.
    CalibrationGridModule.GroupIds.Clear()
    CalibrationGridModule.SelectedKeys.Clear()
    If _selectedNode Is Nothing Then Exit Sub
    Dim mdat = CType(_selectedNode.DataKey, CalibrationTreeBuilder.NodeTag)

    ' A free node exports every value beneath it. Otherwise the whole tree is walked from its
    ' first root to collect the selected elements.
    If mdat.Tipo = CalibrationTreeBuilder.NodeKind.FLAG_NODALIBERO Then
      CollectAllCalibrationValues(id, _selectedNode)
    Else
      If ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
        CollectSelectedCalibrationValues(id, ElencoGruppiEOggettiTreeDEV.Nodes(0))
      End If
    End If

    If CalibrationGridModule.GroupIds.Count > 0 Then
      ' DirectCast requires the sender to be a ToolStripItem. Its Tag holds either a format marker
      ' or an executable path for ExportCode.
      Dim item As ToolStripItem = DirectCast(sender, ToolStripItem)
      Try
        Dim ExeFileName As String = CStr(item.Tag)
        ExportCode(ExeFileName, CalibrationGridModule.GroupIds)

      Catch ex As Exception
        ' Export exceptions are only written to the debug output and are not shown to the user.
        CommonModuleAC.SuperDebugPrint(ex.Message)
      End Try
    End If
  End Sub

  ''' <summary>
  ''' The target window is this calibration's finestra_confronto. Element selection works the same
  ''' way as in ExportSelectedElementsDEV.
  ''' </summary>
  Public Sub CloneSelectedOrGroupElementsDEV(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim id As Integer = myWindowIndex
    Dim mywindow As Integer = ApplicationState.Calibrations(id).finestra_confronto
    CalibrationGridModule.GroupIds.Clear()
    CalibrationGridModule.SelectedKeys.Clear()
    If _selectedNode Is Nothing Then Exit Sub
    Dim mdat = CType(_selectedNode.DataKey, CalibrationTreeBuilder.NodeTag)

    If mdat.Tipo = CalibrationTreeBuilder.NodeKind.FLAG_NODALIBERO Then
      CollectAllCalibrationValues(id, _selectedNode)
    Else
      If ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
        CollectSelectedCalibrationValues(id, ElencoGruppiEOggettiTreeDEV.Nodes(0))
      End If
    End If
    ' The table is transferred only when at least one element index was collected.
    If CalibrationGridModule.GroupIds.Count > 0 Then
      ComparisonModule.TransferCalibrationTable(id, mywindow)
    End If
  End Sub

#End Region

End Class
End Namespace
