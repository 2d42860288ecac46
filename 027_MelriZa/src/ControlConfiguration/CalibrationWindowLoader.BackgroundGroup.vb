Imports System.IO
Imports AppState
Imports App.Devices
Imports DisplayLogging

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader

    ''' <summary>The controls of a window's background group (all its controls) lose their selection.</summary>
    Public Sub DeselectBackgroundGroup(ByVal windowIndex As Integer)
        If Not DisplayState.ControlCache.ContainsKey(windowIndex) Then Exit Sub
        For Each ctrl As VallaLin.CtrlWinClass In DisplayState.ControlCache(windowIndex).Values
            ctrl.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' After a change of a window's controls their background (polling) group is built again: the
    ''' controls are enabled for communication and get their device slots, as when the window opens.
    ''' </summary>
    Public Sub RefreshBackgroundGroup(ByVal windowIndex As Integer)
        EnableControlsCommunication(windowIndex)
        RefreshCommunicationSlots(windowIndex)
    End Sub

    ''' <summary>The properties editor shows the window's current control again, when it is open.</summary>
    Public Sub RedrawWindowProperties(ByVal windowIndex As Integer)
        If MdiController.PropertiesForm Is Nothing OrElse Not MdiController.PropertiesForm.Visible Then Exit Sub
        If DisplayControl.DisplayWindowManager.CurrentWindow Is Nothing Then Exit Sub
        MdiController.PropertiesForm.Aggiorna_interfaccia_properties_da_controdamodificare(windowIndex, False)
    End Sub

    ''' <summary>The log slots of the displays start again from the first.</summary>
    Public Sub ResetLogIndex()
        Array.Clear(LogManager.LogSlotIndexes, 0, LogManager.LogSlotIndexes.Length)
    End Sub

    ''' <summary>The calibration hand-over of every control of a window is reset.</summary>
    Public Sub ClearPendingActivities(ByVal windowIndex As Integer)
        If Not DisplayState.ControlCache.ContainsKey(windowIndex) Then Exit Sub
        For Each ctrl As VallaLin.CtrlWinClass In DisplayState.ControlCache(windowIndex).Values
            AzzeraPresetCalibrazione(ctrl)
        Next
    End Sub

    ''' <summary>The content of every loaded window is drawn again after a device refresh.</summary>
    Public Sub ResetDisplayAreas()
        For i As Integer = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(i).Loaded Then DisplayState.DisplayForms(i).RefreshVisibleContent(False)
        Next
    End Sub

    ''' <summary>
    ''' At the end of the start-up: the windows restored at start read their files' channels again
    ''' and their strip charts take their channels.
    ''' </summary>
    Public Sub RetriveFilesOnMainAppStartUp_And_LinkingFilesToZoomsDuringRetriveFilesOnMainAppStartUp()
        For i As Integer = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(i).Loaded AndAlso DisplayState.DisplayForms(i) IsNot Nothing Then
                If DisplayState.DisplayForms(i).RealTimeStripChartObject IsNot Nothing Then DisplayState.DisplayForms(i).RealTimeStripChartObject.LoadChannels()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The picture of the display is kept in its .WDBX file (table DisplayImage, Base64) when the
    ''' file is plain XML; an encrypted file keeps only its data.
    ''' </summary>
    Public Sub SaveDisplayImageToWdbx(ByVal image As Bitmap, ByVal fileName As String)
        If Not File.Exists(fileName) OrElse Not File.ReadAllText(fileName).TrimStart().StartsWith("<") Then Exit Sub
        Dim ds As New DataSet
        ds.ReadXml(fileName, XmlReadMode.ReadSchema)
        If ds.Tables.Contains("DisplayImage") Then ds.Tables.Remove("DisplayImage")
        Dim t As DataTable = ds.Tables.Add("DisplayImage")
        t.Columns.Add("Image", GetType(String))
        t.Rows.Add(ImageToBase64(image))
        ds.WriteXml(fileName, XmlWriteMode.WriteSchema)
    End Sub

End Module
End Namespace
