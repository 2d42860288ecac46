' Helpers for the device calibration editor that share module-level state and read the active
' device through CurrentDevice and the editor's bound navigators. There are four kinds of helper:
' conversion-option lists loaded from menu resources, rate/code converters, status updates on an
' ArrayContainerControl's ArrayBar, and gathering of factory names from the calibration tables.
' Several readers that take the current channel row write defaults back into DBNull cells. Because
' of this, calling them can modify the bound data. Every channel-based reader first goes through
' GetCurrentChannelRow and treats a Nothing row as "no channel".
Imports DeviceContext.ActiveDevice
Imports DeviceEditorControlRegistry
Imports IxdeLio
Imports GallaNor.CommonModuleAC
Imports GallaNor.EvneZa
Imports GallaNor.BriraLix
Imports LandaVik.LorneNex
Imports LandaVik.StringModule
Namespace DeviceCalibration
Partial Module CalibrationImporter
    Private _showDetails As Boolean
    Public LanguageOptions As List(Of Tuple(Of String, Integer)) = New List(Of Tuple(Of String, Integer))()
    Public IsChanging As Boolean = False
    Public SelectedIndex As Integer = -1
    Public IsRefreshPending As Boolean = False
    Public IsDeviceOpen As Boolean = False
    Public IsSuspended As Boolean = False
    Public IsReadOnly As Boolean = False
    Public IsCalibrating As Boolean = False
    Public IsImporting As Boolean = False
    Public IsAutoScaling As Boolean = False
    Public InitStep As Integer = 0
    Public ItemCount As Integer = 0
    Public ActiveGrid As Object
    Public ActiveName As String
    Public IsBusy As Boolean
    ''' <summary>
    ''' New Integer(5) allocates indices 0 to 5, so this holds six codes. That is the same as the
    ''' six-entry limit in LoadLanguageOptions.
    ''' </summary>
    Public ConversionCodes() As Integer = New Integer(5) {}
    Public IsValidated As Boolean
    Public UseSharedAxes As Boolean
    Public IsExported As Boolean
    Public RetryCount As Integer
    Public VarTypeCode As Byte
    Public ActiveDeviceName As String
    Public IsConnected As Boolean
    Public CurrentMode As DisplayMode
    Public LanguageCode As String
    Public ChannelRecords As List(Of CellRange) = New List(Of CellRange)()
    Public IsFirstRun As Boolean
    Public IsNavigating As Boolean
    Public IsPopulating As Boolean
    Public CalibrationNames As List(Of String) = New List(Of String)()
    Public FactoryNames As List(Of String) = New List(Of String)()
    Public ImportedNames As List(Of String) = New List(Of String)()
    Public Property ShowDetails As Boolean
        Get
            Return _showDetails
        End Get
        Set(ByVal value As Boolean)
            _showDetails = value
        End Set
    End Property
    ''' <summary>
    ''' Maps a rate to its range code 0 to 7, and returns -1 for any rate outside the set. CInt
    ''' rounds to the nearest integer before matching, so 9.6 becomes 10 and gives 1, and 7.2
    ''' becomes 7 and gives -1. The ByRef argument is only read.
    ''' </summary>
    Public Function ToRangeCode(ByRef rate As Single) As Int16
        Dim value = rate
        Select Case CInt(value)
            Case 5
                Return 0
            Case 10
                Return 1
            Case 20
                Return 2
            Case 40
                Return 3
            Case 80
                Return 4
            Case 160
                Return 5
            Case 320
                Return 6
            Case 640
                Return 7
            Case Else
                Return -1
        End Select
    End Function
    ''' <summary>
    ''' Does the reverse of ToRangeCode. A code outside 0 to 7 matches no case, so the function
    ''' falls through and returns the Int16 default of 0.
    ''' </summary>
    Public Function FromRangeCode(ByRef code As Int16) As Int16
        Dim value = code
        Select Case value
            Case 0
                Return 5
            Case 1
                Return 10
            Case 2
                Return 20
            Case 3
                Return 40
            Case 4
                Return 80
            Case 5
                Return 160
            Case 6
                Return 320
            Case 7
                Return 640
        End Select
    End Function
    ''' <summary>
    ''' Builds (label, index) pairs from the menu entries "LISTCONV0", "LISTCONV1" and so on. It
    ''' stops at the first entry that the lookup reports as missing through res. It also stops after
    ''' index 5, so at most six options are returned. Each pair's index is the position of its
    ''' entry.
    ''' </summary>
    Public Function LoadLanguageOptions() As List(Of Tuple(Of String, Integer))
        Dim list As List(Of Tuple(Of String, Integer)) = New List(Of Tuple(Of String, Integer))()
        list.Clear()
        Dim index As Integer = CShort(0)
        Dim text As String = ""
        Dim res As Boolean = False
        text = PULISCI_STRINGA(GallaNor.EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTCONV" & CStr(index).Trim(), "", Nothing, res), False, False)
        While res
            list.Add(New Tuple(Of String, Integer)(text, index))
            index = CShort(index + CShort(1))
            ' This cap is checked before the next lookup, so "LISTCONV6" is never requested.
            If index = 6 Then Exit While
            text = PULISCI_STRINGA(GallaNor.EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTCONV" & CStr(index).Trim(), "", Nothing, res), False, False)
        End While
        Return list
    End Function
    ''' <summary>
    ''' Returns the option labels in list order, for example to fill a combo box whose positions
    ''' line up with the options list.
    ''' </summary>
    Public Function ExtractLabels(ByVal options As List(Of Tuple(Of String, Integer))) As List(Of String)
        Dim list As List(Of String) = New List(Of String)()
        For i As Integer = 0 To options.Count - 1
            list.Add(options(i).Item1)
        Next

        Return list
    End Function
    ''' <summary>
    ''' The first option whose label matches exactly supplies the enum value. If no label matches,
    ''' the result is value 0.
    ''' </summary>
    Public Function FindRepresentationType(ByVal options As List(Of Tuple(Of String, Integer)), ByVal label As String) As REPRESENTATION_TYPE_INDEXLIST
        For i As Integer = 0 To options.Count - 1
            If options(i).Item1 = label Then Return CType(CShort(options(i).Item2), REPRESENTATION_TYPE_INDEXLIST)
        Next

        Return CType(0, REPRESENTATION_TYPE_INDEXLIST)
    End Function
    ''' <summary>
    ''' The stored index is narrowed to Int16 before the comparison. An Item2 outside the Int16
    ''' range would therefore throw rather than return False.
    ''' </summary>
    Public Function ContainsIndex(ByVal options As List(Of Tuple(Of String, Integer)), ByVal index As Integer) As Boolean
        For i As Integer = 0 To options.Count - 1
            If CShort(options(i).Item2) = index Then Return True
        Next

        Return False
    End Function
    ''' <summary>
    ''' Sets ArrayBar item 12 to "0", "1" or "2" from the current row's Type. An empty list gives
    ''' "0". So does an ELF-oriented device whose row has an empty Address.
    ''' </summary>
    Public Sub UpdateAddressStatus(ByVal navigator As BindingNavigator, ByVal container As ArrayContainerControl)
        If navigator.BindingSource.List.Count = 0 Then
            container.ArrayBar.ChangeItem(12, Nothing, "0", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Return
        End If

        Dim dataRow As DataRow = CType(navigator.BindingSource.Current, DataRowView).Row
        If CurrentDevice.ElfOriented And StringaNonNull(dataRow, "Address") = "" Then
            container.ArrayBar.ChangeItem(12, Nothing, "0", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Return
        End If

        Dim item As Integer = CInt(dataRow("Type"))
        Select Case item
            ' For example, Type 4 gives "2", Type 7 gives "1", and any Type not listed here gives
            ' "0".
            Case 2, 3, 7, 8
                container.ArrayBar.ChangeItem(12, Nothing, "1", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Case 4, 5
                container.ArrayBar.ChangeItem(12, Nothing, "2", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Case Else
                container.ArrayBar.ChangeItem(12, Nothing, "0", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End Select
    End Sub
    ''' <summary>
    ''' Compares the size computed from the row's layout with the stored NByte. It shows the
    ''' computed size on item 11 and sets or clears the error flag on item 5. An empty list compares
    ''' 0 with 0, so the flag is cleared.
    ''' </summary>
    Public Sub UpdateArraySize(ByVal navigator As BindingNavigator, ByVal tableName As String, ByVal container As ArrayContainerControl)
        Dim calculatedSize As Integer
        Dim storedSize As Integer
        If navigator.BindingSource.List.Count = 0 Then
            calculatedSize = 0
            storedSize = 0
        Else
            ' Reads the row at Position in List, not BindingSource.Current.
            Dim dataRow As DataRow = CType(navigator.BindingSource.List(navigator.BindingSource.Position), DataRowView).Row
            Dim typeCode As Integer = CInt(dataRow("Type"))
            Dim bp1Count As Integer = CShort(0)
            Dim bp2Count As Integer = CShort(0)
            Dim bp3Flag As Integer = CShort(0)
            ' A breakpoint count stays 0 when the table has no such column. A table without
            ' BreakPoint2 columns therefore sizes as a single-axis layout.
            If CurrentDevice.DeviceDataSet.Tables(tableName).Columns.Contains("BreakPoint1_Count") Then bp1Count = CurrentDevice.GetBpCount(dataRow, "BreakPoint1_")
            If CurrentDevice.DeviceDataSet.Tables(tableName).Columns.Contains("BreakPoint2_Count") Then bp2Count = CurrentDevice.GetBpCount(dataRow, "BreakPoint2_")
            ' The third breakpoint contributes only a 0/1 flag, based on whether its label column
            ' exists, not a count.
            If CurrentDevice.DeviceDataSet.Tables(tableName).Columns.Contains("BreakPoint3_Label") Then bp3Flag = CShort(1)
            Dim equiSpaced As Boolean
            If CurrentDevice.DeviceDataSet.Tables(tableName).Columns.Contains("EquiSpaced") Then
                equiSpaced = CBool(dataRow("EquiSpaced"))
            Else
                equiSpaced = False
            End If

            calculatedSize = CurrentDevice.DbCalculatedOverallSize(bp1Count, bp2Count, bp3Flag, CInt(dataRow("NByteSingleValue")), equiSpaced, typeCode)
            storedSize = CInt(dataRow("NByte"))
        End If

        container.ArrayBar.ChangeItem(11, Nothing, Trim(Str(calculatedSize)), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        If calculatedSize <> storedSize Then
            container.ArrayBar.SetItemIsInError(5, True)
        Else
            container.ArrayBar.SetItemIsInError(5, False)
        End If
    End Sub
    ''' <summary>
    ''' Both flags are cleared first, so a device that is not ELF-oriented, or an ELF file that is
    ''' not found, never keeps results from an earlier check.
    ''' </summary>
    Public Sub CheckElfFileStatus()
        CurrentDevice.SameElfNameButNewer = False
        CurrentDevice.SameElfNameButOlder = False
        If Not CurrentDevice.ElfOriented Then Return
        Dim elfDate As DateTime
        Dim isDiskELFOlder As Boolean
        Dim completoELFESTNameAndData As String = CurrentDevice.GetCompletoELFESTNameAndData(elfDate)
        If ELFExists(completoELFESTNameAndData, elfDate, isDiskELFOlder, Generico.SharedVars.extern_CheckELFDateEnable) Then
            ' The file's disk timestamp is compared with the date recorded for the device. "Newer"
            ' is set only when the disk file is at least one second later.
            If DateDiff(DateInterval.Second, elfDate, FileDateTime(completoELFESTNameAndData)) > 0L Then
                CurrentDevice.SameElfNameButNewer = True
            End If
        ElseIf isDiskELFOlder Then
            CurrentDevice.SameElfNameButOlder = True
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the ELF symbol's byte span differs from the row's Size column, and passes
    ''' the span out through elfSize. When the sizes match, elfSize is left unchanged. A device that
    ''' is not ELF-oriented always returns False.
    ''' </summary>
    Public Function CalibrationSizeDoesNotFit(ByVal row As DataRow, ByRef elfSize As Long) As Boolean
        Dim result As Boolean = False
        If Not CurrentDevice.ElfOriented Then Return result
        Dim startAddress As Long
        Dim endAddress As Long
        Dim found As Boolean
        GetElfSymbolRange(CStr(row("ID")), startAddress, endAddress, found)
        ' The end address is inclusive. Start &H100 and end &H10F give 16 bytes. A symbol that is
        ' not found counts as size 0, so any non-zero Size is reported as not fitting.
        Dim size As Long = CLng(If(found, endAddress - startAddress + CLng(1), CLng(0)))
        Dim sizeText = row("Size").ToString()
        Dim res = False
        ' Size text is parsed leniently by ValTollerante_BinEsaDecSeparatori. The success flag res
        ' is not consulted, and the returned value is compared as-is.
        If Not size = ValTollerante_BinEsaDecSeparatori(sizeText, res) Then
            elfSize = size
            result = True
        End If

        Return result
    End Function
    ''' <summary>
    ''' Duplicates and row order are kept. Use AddUniqueFactoryNames when only distinct names are
    ''' needed.
    ''' </summary>
    Public Function GetFactoryNames(ByVal table As DataTable, Optional ByVal stripBrackets As Boolean = False) As List(Of String)
        Dim list As List(Of String) = New List(Of String)()
        Dim rows As DataRow()
        If table.TableName.StartsWith("Calibration") Then
            ' Tables named Calibration* are limited to rows for the active device type. Single
            ' quotes in the name are doubled so that the DataTable filter literal stays well
            ' formed.
            rows = table.Select("CalibrationTypeID = '" & Replace(CurrentDevice.NomeDesAttivo, "'", "''") & "'")
        Else
            rows = table.Select()
        End If

        For Each dataRow As DataRow In rows
            If stripBrackets Then
                list.Add(StripBracketedText(CStr(dataRow("FactoryName"))))
            Else
                list.Add(CStr(dataRow("FactoryName")))
            End If
        Next

        Return list
    End Function
    ''' <summary>
    ''' Uses the dictionary as a set of names. The values are always empty strings. A name already
    ''' present, whether from an earlier table or an earlier call, is skipped.
    ''' </summary>
    Public Sub AddUniqueFactoryNames(ByRef names As Dictionary(Of String, String), ByVal table As DataTable, Optional ByVal stripBrackets As Boolean = False)
        Dim rows As DataRow()
        If table.TableName.StartsWith("Calibration") Then
            rows = table.Select("CalibrationTypeID = '" & Replace(CurrentDevice.NomeDesAttivo, "'", "''") & "'")
        Else
            rows = table.Select()
        End If

        For Each dataRow As DataRow In rows
            If stripBrackets Then
                Dim key As String = StripBracketedText(CStr(dataRow("FactoryName")))
                If Not names.ContainsKey(key) Then names.Add(key, "")
            Else
                Dim factoryName As String = CStr(dataRow("FactoryName"))
                If Not names.ContainsKey(factoryName) Then names.Add(factoryName, "")
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes bracketed segments one at a time until the extraction helper reports a left position
    ''' of zero or less. Replace removes every copy of the found "[inner]", so "A[x]B[x]" loses both
    ''' segments in one pass.
    ''' </summary>
    Public Function StripBracketedText(ByVal text As String) As String
        Dim inner As String = ""
        Dim estremoSinistro As Integer
        Dim estremoDestro As Integer
        While True
            EstrapolaStringaFraDelimitatori(1, text, "[", "]", inner, estremoSinistro, estremoDestro, StringComparison.Ordinal)
            If estremoSinistro <= 0 Then Exit While
            text = text.Replace("[" & inner & "]", "")
        End While

        Return text
    End Function
    ''' <summary>
    ''' Appends to the caller's list without clearing it. The order is Limits, Values, Curves,
    ''' SharedAxes, Maps, then Cuboids.
    ''' </summary>
    Public Sub LoadAllCalibrationNames(ByRef names As List(Of String), Optional ByVal stripBrackets As Boolean = False)
        Dim list As List(Of String) = GetFactoryNames(CurrentDevice.DeviceDataSet.Tables("CalibrationLimits"), stripBrackets)
        names.AddRange(list)
        list = GetFactoryNames(CurrentDevice.DeviceDataSet.Tables("CalibrationValues"), stripBrackets)
        names.AddRange(list)
        list = GetFactoryNames(CurrentDevice.DeviceDataSet.Tables("CalibrationCurves"), stripBrackets)
        names.AddRange(list)
        ' SharedAxes names are included only when that table exists and the device is
        ' ELF-oriented.
        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationSharedAxes") And CurrentDevice.ElfOriented Then
            list = GetFactoryNames(CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes"), stripBrackets)
            names.AddRange(list)
        End If

        list = GetFactoryNames(CurrentDevice.DeviceDataSet.Tables("CalibrationMaps"), stripBrackets)
        names.AddRange(list)
        list = GetFactoryNames(CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids"), stripBrackets)
        names.AddRange(list)
    End Sub
    ''' <summary>
    ''' Returns True only when ELFVarType is 3. A missing column or a missing row gives False.
    ''' </summary>
    Public Function IsCurrentChannelFloat() As Boolean
        Dim dataRow As DataRow = GetCurrentChannelRow()
        If dataRow Is Nothing Then Return False
        Dim vt As Byte = 0
        If CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("ELFVarType") Then
            If IsDBNull(dataRow("ELFVarType")) Then
                vt = 0
                ' A DBNull type is stored back as 0, so a read has the side effect of changing the
                ' bound row.
                dataRow("ELFVarType") = vt
            Else
                vt = CByte(dataRow("ELFVarType"))
            End If
        End If

        Return vt = 3
    End Function
    ''' <summary>
    ''' Starts from the row's Signed column, with a DBNull cell written back as False. Any non-zero
    ''' ELFVarType overrides that flag with the device's own signedness for the type.
    ''' </summary>
    Public Function IsCurrentChannelSigned() As Boolean
        Dim dataRow As DataRow = GetCurrentChannelRow()
        If dataRow Is Nothing Then Return False
        If IsDBNull(dataRow("Signed")) Then dataRow("Signed") = False
        Dim flag As Boolean = CBool(dataRow("Signed"))
        If CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("ELFVarType") Then
            Dim varType As ELFVarTypeS
            If IsDBNull(dataRow("ELFVarType")) Then
                varType = CType(0, ELFVarTypeS)
                dataRow("ELFVarType") = CByte(varType)
            Else
                varType = CType(CByte(dataRow("ELFVarType")), ELFVarTypeS)
            End If

            If varType <> 0 Then flag = CurrentDevice.IsELFVarSigned(CByte(varType))
        End If

        Return flag
    End Function
    ''' <summary>
    ''' Compares the row's Type, read through GetRepresentationIndex_WITHOUTPOTFLAG, with value 1.
    ''' </summary>
    Public Function IsCurrentTypeOne() As Boolean
        Return CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(GetCurrentChannelRow(), "Type") = CType(1, REPRESENTATION_TYPE_INDEXLIST)
    End Function
    ''' <summary>
    ''' BitConverter follows machine byte order, and element 0 is the low byte on little-endian
    ''' hosts. For example, Type 258 (&amp;H0102) gives 2. A Type outside 0 to 65535 makes CUShort
    ''' throw OverflowException.
    ''' </summary>
    Public Function GetCurrentTypeLowByte() As Integer
        Dim dataRow As DataRow = GetCurrentChannelRow()
        If dataRow Is Nothing Then Return 0
        Dim bytes = BitConverter.GetBytes(CUShort(Val(dataRow("Type"))))
        Return bytes(0)
    End Function
    ''' <summary>
    ''' Val parses the cell text leniently. CShort then rounds the result and throws if it falls
    ''' outside the Int16 range.
    ''' </summary>
    Public Function GetCurrentTypeCode() As Int16
        Dim dataRow As DataRow = GetCurrentChannelRow()
        If dataRow Is Nothing Then Return 0
        Return CShort(Val(dataRow("Type")))
    End Function
    ''' <summary>
    ''' Returns Nothing when the channels grid is unbound, has no binding source, or has no rows.
    ''' Callers rely on this check so that they never cast a missing Current.
    ''' </summary>
    Public Function GetCurrentChannelRow() As DataRow
        If Not ControlRegistry.EditorFlagChannelsBound Then Return Nothing
        If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource Is Nothing Then Return Nothing
        If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count = 0 Then Return Nothing
        Return CType(ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Current, DataRowView).Row
    End Function
    ''' <summary>
    ''' Uses the same three checks as GetCurrentChannelRow, applied to the virtual-channels
    ''' navigator.
    ''' </summary>
    Public Function GetCurrentVirtualChannelRow() As DataRow
        If Not ControlRegistry.EditorFlagVirtualChannelsBound Then Return Nothing
        If ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource Is Nothing Then Return Nothing
        If ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource.List.Count = 0 Then Return Nothing
        Return CType(ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource.Current, DataRowView).Row
    End Function
End Module
End Namespace
