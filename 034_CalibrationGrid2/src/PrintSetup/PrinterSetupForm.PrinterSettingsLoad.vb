' Fills the printer-setup controls and fields from values returned by
' DeviceXmlStore.Carica_SingoloSettaggio for the current device under the "Printer Setup" section.
' Missing or unusable values are replaced with fallbacks: output option 0, at least one identifier
' checkbox, existing directories, and default file names. The six resolved path and file values
' are then passed back through Salva_Settaggi. ClampColumnWidth runs last, after Colonne has its
' text.
Imports System.Xml
Imports LandaVik
Imports LandaVik.LorneNex

Imports ECTCommLibrary.MTGComm
Imports System.IO

Imports LandaVik.APIECTSBLibray32

Imports ECTCommLibrary.WiModule
Imports GallaNor
Imports App.Data.StartupModule
Imports DeviceHelpers

Namespace PrintSetup
Partial Friend Class PrinterSetupForm

    Inherits Form

    Public Sub LoadPrinterSettings()
        Dim TmpVal As Integer = 0

        ' A value that can't convert to Integer throws here, and the Catch falls back to
        ' _Option1_0, the same result as an out-of-range number such as 3.
        Try
            TmpVal = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "OutputOption", False)
            Select Case TmpVal
                Case 0
                    _Option1_0.Checked = True
                Case 1
                    _Option1_1.Checked = True
                Case 2
                    _Option1_2.Checked = True
                Case Else
                    _Option1_0.Checked = True
            End Select

        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            _Option1_0.Checked = True
        End Try

        Try
            ' Val turns a missing or non-numeric value into 0, so only a value that parses as 1
            ' checks the box; for example, "" gives 0 and leaves it unchecked.
            id_description.Checked = Val(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "ID_Description", False)) = 1
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

        Try
            id_displayid.Checked = Val(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "ID_DisplayIdentifier", False)) = 1
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

        Try
            id_factoryname.Checked = Val(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "ID_FactoryName", False)) = 1
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

        ' Keeps at least one identifier selected. If all three values load as 0, description is
        ' forced on and "1" is passed to Salva_Settaggi, so the next load gets the same choice.
        If id_description.Checked = False And id_displayid.Checked = False And id_factoryname.Checked = False Then
            id_description.Checked = True
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "ID_Description", "1", False, False)
        End If

        ' These five assignments have no Try, so an exception here ends the method before the
        ' directory fallbacks and the Salva_Settaggi calls run.
        TOP_MARG.Text = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "Top margin", False)
        BOTTOM_MARG.Text = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "Bottom margin", False)
        LEFT_MARG.Text = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "Left margin", False)
        RIGHT_MARG.Text = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "Right margin", False)
        Colonne.Text = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "Columns", False)

        _fontNameText = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "PRTDirectory", False)
        _xmlDirectory = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "XMLDirectory", False)
        _xsltDirectory = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "XSLTDirectory", False)

        _printFile = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "PRTFile", False)
        _lastFileName = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "XMLFile", False)
        _separatorText = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "XSLTFile", False)

        ' DirectoryExists returns False for an empty string, so a blank PRTDirectory also falls
        ' back to GET_Directory_Data_ECT("").
        If My.Computer.FileSystem.DirectoryExists(_fontNameText) = False Then _fontNameText = Folders.GET_Directory_Data_ECT("")
        If _printFile = "" Then _printFile = "DEFAULT.PRT"

        If My.Computer.FileSystem.DirectoryExists(_xmlDirectory) = False Then _xmlDirectory = Folders.GET_Directory_Data_ECT("")
        If _lastFileName = "" Then _lastFileName = "DEFAULT.XML"

        ' If the XSLT folder is missing, both the folder and the file name are reset, so a stored
        ' file name from the old folder is dropped.
        If My.Computer.FileSystem.DirectoryExists(_xsltDirectory) = False Then
            _xsltDirectory = IO.Path.Combine(Folders.GET_Directory_Installation_ECT(""), "templates")
            ' CalibrationTemplate.XSLT is preferred when it exists in the installation templates
            ' folder, and DEFAULT.XSLT is used otherwise.
            If File.Exists(IO.Path.Combine(Folders.GET_Directory_Installation_ECT(""), "templates", "CalibrationTemplate.XSLT")) Then
                _separatorText = "CalibrationTemplate.XSLT"
            Else
                _separatorText = "DEFAULT.XSLT"
            End If
        End If
        ' This also covers an existing folder that lacks the named file. VB's Or evaluates both
        ' sides, and Path.Combine with "" yields the folder itself, which File.Exists reports as
        ' False. The fallback name is chosen from the installation templates folder, not from
        ' _xsltDirectory.
        If _separatorText = "" Or Not File.Exists(IO.Path.Combine(_xsltDirectory, _separatorText)) Then
            If File.Exists(IO.Path.Combine(Folders.GET_Directory_Installation_ECT(""), "templates", "CalibrationTemplate.XSLT")) Then
                _separatorText = "CalibrationTemplate.XSLT"
            Else
                _separatorText = "DEFAULT.XSLT"
            End If
        End If

        ' Passing the resolved values back means fallbacks chosen above, such as the data
        ' directory or DEFAULT.PRT, replace blank or invalid stored entries.
        DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "PRTDirectory", _fontNameText, False, False)
        DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "XMLDirectory", _xmlDirectory, False, False)
        DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "XSLTDirectory", _xsltDirectory, False, False)

        DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "PRTFile", _printFile, False, False)
        DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "XMLFile", _lastFileName, False, False)
        DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "Printer Setup", "XSLTFile", _separatorText, False, False)

        ' Runs after the margins and Colonne.Text have been filled from the loaded values.
        ClampColumnWidth()

    End Sub

End Class
End Namespace
