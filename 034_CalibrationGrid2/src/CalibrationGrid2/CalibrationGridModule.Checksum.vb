' Checks a calibration's objects for validity, reads, displays and rewrites the two-byte table
' checksum, and sets the calibration editor's window title. Every routine addresses one
' calibration through Display_IndexOption, reading and writing ApplicationState.Calibrations and
' ApplicationState.CalibrationEditors at that index. ReadChecksum fills the checksum descriptor
' and the last-known values that WriteChecksum compares before it writes, and ShowChecksumLabel
' renders a value for the same descriptor. Two-byte checksums become integers as first byte plus
' second byte times 256, after an optional reversal driven by the device's LSBMSB setting.
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Text
Imports System.Linq
Imports System.Collections.Generic

Imports LandaVik
Imports GallaNor
Imports ZalreTra
Imports App.State
Imports App.Data
Imports App.Messages
Imports App.Menus
Imports CalibrationGrid

Namespace CalibrationGrid2


Partial Module CalibrationGridModule


    ''' <summary>
    ''' Runs ComputeMonotonicityFlags on each object from 1 to num_oggetti and collects the display
    ''' identifier of every object that fails either the dictionary or the WinPDK presence check.
    ''' Returns True when any fail. A message listing them is shown whenever the list is not empty;
    ''' bShowMsgIfInvalid only adds a Cancel button. blnCancelPressed is only ever set to True here,
    ''' so the caller must clear it beforehand.
    ''' </summary>
    Public Function CollectNonEditableItems(ByVal Display_IndexOption As Integer, ByVal bShowMsgIfInvalid As Boolean, ByRef blnCancelPressed As Boolean) As Boolean
        Dim original_BPModificabileNelVettoreCorrente As Boolean
        ' Saved so the flag can be held at True while the objects are checked and then put back,
        ' leaving the calibration's setting as the caller had it.
        original_BPModificabileNelVettoreCorrente = ApplicationState.Calibrations(Display_IndexOption).BPModificabileNelVettoreCorrente

        ApplicationState.Calibrations(Display_IndexOption).BPModificabileNelVettoreCorrente = True

        Dim InvalidVariables As New System.Collections.Generic.List(Of String)()
        Dim bFoundInvalid As Boolean = False

        For Mem1BasedObjIndex = 1 To ApplicationState.Calibrations(Display_IndexOption).num_oggetti

            Dim sFullId As String
            ' The identifier array is indexed from 1 by language, hence LanguageIndex + 1.
            sFullId = CType(ApplicationState.Calibrations(Display_IndexOption).OGGETTI_ARRAY(Mem1BasedObjIndex), OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)

            Dim bObjectPresentInDict As Boolean = False
            Dim bObjectPresentInWinPDK As Boolean = False

            ' Both ByRef flags are reset to False for each object, so a result from the previous
            ' object cannot mark this one as present.
            GridCalibration.ComputeMonotonicityFlags(Display_IndexOption, Mem1BasedObjIndex, True, bObjectPresentInDict, bObjectPresentInWinPDK)

            If Not bObjectPresentInDict Or Not bObjectPresentInWinPDK Then

                InvalidVariables.Add(sFullId)
                bFoundInvalid = True

            End If
        Next


        ApplicationState.Calibrations(Display_IndexOption).BPModificabileNelVettoreCorrente = original_BPModificabileNelVettoreCorrente


        If InvalidVariables.Count > 0 Then
            Dim sParamList(0) As String
            ' All failing identifiers go into a single message parameter, one per line; for
            ' example A and B become A, CRLF, B.
            sParamList(0) = String.Join(vbCrLf, InvalidVariables)
            Dim msgBoxType As MsgBoxStyle
            msgBoxType = MsgBoxStyle.OkOnly

            If bShowMsgIfInvalid Then

                msgBoxType = MsgBoxStyle.OkCancel

            End If

            ' Message 53 is looked up in the resource tables for the current language and receives
            ' the joined list as its parameter.
            Dim response As MsgBoxResult = GeneralUtilities.GetErrMsgWinDic_MSGBOX(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, msgBoxType, 53, sParamList)

            ' With OkOnly the response cannot be Cancel, so blnCancelPressed can change only when
            ' bShowMsgIfInvalid is True.
            If response = MsgBoxResult.Cancel Then
                blnCancelPressed = True
            End If

        End If


        CollectNonEditableItems = bFoundInvalid

    End Function

    ''' <summary>
    ''' Produces the decimal text of the byte, right-aligned with spaces to padSize characters. For
    ''' example, 7 with padSize 3 gives two spaces and then 7. 200 with padSize 2 stays 200, because
    ''' PadLeft never truncates.
    ''' </summary>
    Public Function HexByte2StringFormat(ByVal bvalue As Byte, ByVal padSize As Integer) As String
        HexByte2StringFormat = bvalue.ToString().PadLeft(padSize, " "c)
    End Function


#Region "CHECKSUM window"

    ''' <summary>
    ''' With no descriptor, both checksum labels are hidden and the text is cleared. Otherwise the
    ''' value is shown in hex with a 0x prefix, followed by its FORMATTA_VALORE decimal text in
    ''' parentheses. For example, 4660 starts with 0x1234.
    ''' </summary>
    Public Sub ShowChecksumLabel(ByVal Display_IndexOption As Integer, ByVal pOggetto As OggettoDescrittoreClassFromDatabase, ByVal chksVal As Integer)
        If pOggetto Is Nothing Then
            ApplicationState.CalibrationEditors(Display_IndexOption).CHECKSUM_LABEL.Text = ""
            ApplicationState.CalibrationEditors(Display_IndexOption).CHECKSUM_LABEL0.Visible = False
            ApplicationState.CalibrationEditors(Display_IndexOption).CHECKSUM_LABEL.Visible = False
        Else
            Dim sCksmValue As String
            sCksmValue = "0x" & Hex(chksVal) & " (" & FORMATTA_VALORE(chksVal, "####0") & ")"
            ApplicationState.CalibrationEditors(Display_IndexOption).CHECKSUM_LABEL.Text = sCksmValue
            ApplicationState.CalibrationEditors(Display_IndexOption).CHECKSUM_LABEL0.Visible = True
            ApplicationState.CalibrationEditors(Display_IndexOption).CHECKSUM_LABEL.Visible = True
        End If

    End Sub

    Public Sub ReadChecksum(ByVal Display_IndexOption As Integer, ByRef pDescOggetto As OggettoDescrittoreClassFromDatabase, ByRef cksum_device_last_known_value As Integer, ByRef cksum_file_last_known_value As Integer, Optional ByVal bCheckValueFromDeviceInBufFile As Boolean = False)
        ' pDescOggetto is overwritten even when the lookup returns Nothing; in that case no other
        ' output changes.
        pDescOggetto = FindType10Object(Display_IndexOption)
        If Not pDescOggetto Is Nothing Then

            ' Works on a copy of the first num_bytes_tabella bytes of the calibration array. That
            ' copy is the source for both the stored checksum and the recalculated one.
            Dim calibrationTempView_as_0based_Array(ApplicationState.Calibrations(Display_IndexOption).BasicCalibrationInfo.num_bytes_tabella - 1) As Byte
            For i = 0 To ApplicationState.Calibrations(Display_IndexOption).BasicCalibrationInfo.num_bytes_tabella - 1
                calibrationTempView_as_0based_Array(i) = ApplicationState.Calibrations(Display_IndexOption).Calibration_0based_Array(i)
            Next

            Dim cksumRawValue_buf_0based(pDescOggetto.lunghezza_in_bytes.QByte - 1) As Byte
            ' legge il checksum dal buffer perche il device potrebbe non aver risopopsto
            ECTCalibrationMethods.LeggiCheckSumBufferTabella(calibrationTempView_as_0based_Array, cksumRawValue_buf_0based, pDescOggetto.lunghezza_in_bytes.QByte, pDescOggetto.byte_inizio.QByte)
            ' When the device is not LSBMSB the stored bytes are reversed, so the conversion below
            ' can treat byte 0 as the low byte.
            If Not ApplicationState.Calibrations(Display_IndexOption).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(Display_IndexOption).BasicCalibrationInfo.Devicename).LSBMSB Then Array.Reverse(cksumRawValue_buf_0based)

            If cksumRawValue_buf_0based.Length = 2 Then
                ' Only a two-byte checksum is converted; for example, bytes 34h and 12h give 52 +
                ' 18 * 256 = 4660. Any other length leaves the caller's value unchanged.
                cksum_file_last_known_value = cksumRawValue_buf_0based(0) + cksumRawValue_buf_0based(1) * 256
            End If

            ' Starts empty, so the length test below passes only if CalculateCheckSum fills it
            ' with two bytes.
            Dim cksumRawValue_device_as_0based_Array(-1) As Byte
            Dim cksum As New CheckSum
            Dim cksumDev As Integer

            ' The value named for the device is the checksum recalculated from the table copy
            ' using the descriptor's SubType. Unlike the stored bytes, it is converted without the
            ' LSBMSB reversal.
            If cksum.CalculateCheckSum(CType(pDescOggetto.SubType, CheckSum.SolteViaSumTypeId), calibrationTempView_as_0based_Array, pDescOggetto.byte_inizio.QByte, cksumRawValue_device_as_0based_Array, cksumDev) Then

                If cksumRawValue_device_as_0based_Array.Length = 2 Then
                    cksum_device_last_known_value = cksumRawValue_device_as_0based_Array(0) + cksumRawValue_device_as_0based_Array(1) * 256
                End If

                ' Both values go through Str, which prefixes non-negative numbers with a space,
                ' and become the parameters of message 96.
                If bCheckValueFromDeviceInBufFile And (cksum_device_last_known_value <> cksum_file_last_known_value) Then

                    GeneralUtilities.GetErrMsgWinDic_MSGBOX(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, _
  MsgBoxStyle.OkOnly, 96, _
  Str(cksum_device_last_known_value), Str(cksum_file_last_known_value))

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Does nothing without a descriptor, or when cksum_last_known_value already equals
    ''' cksum_device_last_known_value. Otherwise it recalculates the checksum from a copy of the
    ''' table and writes two bytes back at byte_inizio.QByte.
    ''' </summary>
    Public Sub WriteChecksum(ByVal Display_IndexOption As Integer, ByVal pDescOggetto As OggettoDescrittoreClassFromDatabase, ByVal cksum_last_known_value As Integer, ByRef cksum_device_last_known_value As Integer)

        If Not pDescOggetto Is Nothing Then
            If cksum_last_known_value <> cksum_device_last_known_value Then
                Dim calibrationTempView_as_0based_Array(ApplicationState.Calibrations(Display_IndexOption).BasicCalibrationInfo.num_bytes_tabella - 1) As Byte
                For i = 0 To ApplicationState.Calibrations(Display_IndexOption).BasicCalibrationInfo.num_bytes_tabella - 1
                    calibrationTempView_as_0based_Array(i) = ApplicationState.Calibrations(Display_IndexOption).Calibration_0based_Array(i)
                Next
                Dim cksum As New CheckSum
                Dim cksumRawValue_Dict_0Based(-1) As Byte
                Dim cksumDev As Integer
                If cksum.CalculateCheckSum(CType(pDescOggetto.SubType, CheckSum.SolteViaSumTypeId), calibrationTempView_as_0based_Array, pDescOggetto.byte_inizio.QByte, cksumRawValue_Dict_0Based, cksumDev) Then

                    ' Taken before the byte-order reversal, which matches how ReadChecksum
                    ' converts the recalculated value, so the two stay comparable on later calls.
                    ' Two bytes are indexed directly, so CalculateCheckSum must return at least
                    ' two.
                    Dim ChksCalculKnwnValue = cksumRawValue_Dict_0Based(0) + cksumRawValue_Dict_0Based(1) * 256

                    ' The reversal affects only the bytes sent for writing, putting them in the
                    ' device's byte order.
                    If Not ApplicationState.Calibrations(Display_IndexOption).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(Display_IndexOption).BasicCalibrationInfo.Devicename).LSBMSB Then Array.Reverse(cksumRawValue_Dict_0Based)

                    Dim bsJustSave = True


                    ' Only the first two bytes are written, whatever length CalculateCheckSum
                    ' returned.
                    Dim cksumToDevRawBuf(1) As Byte
                    cksumToDevRawBuf(0) = cksumRawValue_Dict_0Based(0)
                    cksumToDevRawBuf(1) = cksumRawValue_Dict_0Based(1)


                    If WriteCalibrationBytes(Display_IndexOption, pDescOggetto.byte_inizio.QByte, cksumToDevRawBuf, 2, bsJustSave, ApplicationState.Calibrations(Display_IndexOption).BasicCalibrationInfo.DD_PageSize) Then
                        ' This value is updated only when WriteCalibrationBytes succeeds, so the
                        ' next call compares against the newly computed checksum or writes again.
                        cksum_device_last_known_value = ChksCalculKnwnValue
                    End If
                End If
            End If

        End If

    End Sub

#End Region


    ''' <summary>
    ''' Sets the editor caption only once FormLoaded is set. A loaded table of TabelType 1 gets the
    ''' localized online title for its requested category, followed by Str of its memory-map index,
    ''' which adds a leading space. A loaded table of any other type shows its file name without
    ''' extension. Before loading, type 1 gets the same title followed by a dash. Other types use
    ''' the main form's matching new-map menu text for the default category.
    ''' </summary>
    Public Sub SetCalibrationWindowNameSetup(ByVal Display_IndexOption As Integer)

        If ApplicationState.Calibrations(Display_IndexOption).FormLoaded Then
            If ApplicationState.Calibrations(Display_IndexOption).CalibrazioneCaricata Then
                If ApplicationState.Calibrations(Display_IndexOption).BasicCalibrationInfo.TabelType = 1 Then

                    Select Case (ApplicationState.Calibrations(Display_IndexOption).Requested_Calibration_Category)
                        Case LandaVik.LorneNex.SoftwareCategory.MAIN_ECT_SOFT_CAT
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_MAIN", Nothing) & Str(ApplicationState.Calibrations(Display_IndexOption).ProgressiveMemoryMapCalibration1BasedIndex)
                        Case LandaVik.LorneNex.SoftwareCategory.SET_UP_ECT_SOFT_CAT
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_SETUP", Nothing) & Str(ApplicationState.Calibrations(Display_IndexOption).ProgressiveMemoryMapCalibration1BasedIndex)
                        Case LandaVik.LorneNex.SoftwareCategory.STATISTICAL_ECT_SOFT_CAT
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_LEARN", Nothing) & Str(ApplicationState.Calibrations(Display_IndexOption).ProgressiveMemoryMapCalibration1BasedIndex)
                        Case LandaVik.LorneNex.SoftwareCategory.CUSTOM_ECT_SOFT_CAT
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_CUSTOM", Nothing) & Str(ApplicationState.Calibrations(Display_IndexOption).ProgressiveMemoryMapCalibration1BasedIndex)
                    End Select
                Else
                    ApplicationState.CalibrationEditors(Display_IndexOption).Text = GetFileNameWithoutExtension_WithEmptyStringCheck(ApplicationState.Calibrations(Display_IndexOption).file_tabella)

                End If

            Else

                If ApplicationState.Calibrations(Display_IndexOption).BasicCalibrationInfo.TabelType = 1 Then

                    Select Case (ApplicationState.Calibrations(Display_IndexOption).Requested_Calibration_Category)
                        Case LandaVik.LorneNex.SoftwareCategory.MAIN_ECT_SOFT_CAT
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_MAIN", Nothing) & "-"
                        Case LandaVik.LorneNex.SoftwareCategory.SET_UP_ECT_SOFT_CAT
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_SETUP", Nothing) & "-"
                        Case LandaVik.LorneNex.SoftwareCategory.STATISTICAL_ECT_SOFT_CAT
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_LEARN", Nothing) & "-"
                        Case LandaVik.LorneNex.SoftwareCategory.CUSTOM_ECT_SOFT_CAT
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_Custom", Nothing) & "-"

                    End Select
                Else

                    ' A category not listed here leaves the caption as it was; the same holds for
                    ' the other Select blocks above.
                    Select Case (ApplicationState.Calibrations(Display_IndexOption).default_Calibration_Category)
                        Case LandaVik.LorneNex.SoftwareCategory.MAIN_ECT_SOFT_CAT
                            ' Ampersands mark menu access keys and would otherwise show literally
                            ' in the window caption, so they are removed.
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = My.Forms.MainForm.Newmapenginemenu2.Text.Replace("&", "")
                        Case LandaVik.LorneNex.SoftwareCategory.STATISTICAL_ECT_SOFT_CAT
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = My.Forms.MainForm.newmaplearnmenu2.Text.Replace("&", "")
                        Case LandaVik.LorneNex.SoftwareCategory.SET_UP_ECT_SOFT_CAT
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = My.Forms.MainForm.newmapsetupmenu2.Text.Replace("&", "")
                        Case LandaVik.LorneNex.SoftwareCategory.CUSTOM_ECT_SOFT_CAT
                            ApplicationState.CalibrationEditors(Display_IndexOption).Text = My.Forms.MainForm.newmapcustommenu2.Text.Replace("&", "")
                    End Select

                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Appends the contents of s to m_strb and ends the line with CRLF.
    ''' </summary>
    Public Sub AppendLine(ByRef m_strb As StringBuilder, ByVal s As StringBuilder)
        m_strb.Append(s)
        m_strb.Append(ControlChars.CrLf)
    End Sub

End Module

End Namespace
