' Loads and normalises the communication line settings stored in a device DataSet and returns them
' through ByRef outputs; it also provides two readers of the stored lines and a device-name
' helper. Carica_BitRate first sets every output to the ECTC line string and a rate of 1000. It
' then migrates a legacy CANLineSettings table and rebuilds Short-typed rate columns. After that
' it either seeds a single row when the table is empty, or reads row 0 and adds any missing column
' with the current default. A stored line name is kept only if the remote agent reports it
' available, and GetLine_App and GetLine_Kernel read the same row 0 that Carica_BitRate maintains.
Imports LandaVik
Imports LandaVik.LorneNex
Imports Remotable32AgentInterface
Imports GallaNor

Namespace ECTDbClassLibrary
Partial Public Class JalvaNo

    ''' <summary>
    ''' Every output is overwritten on entry, so values passed in are ignored.
    ''' CommunicationLineSettings is read and written only at row 0, and modified comes back True
    ''' whenever a table, column or cell of devdataset was changed.
    ''' </summary>
    Public Sub Carica_BitRate(ByVal MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface, ByRef devdataset As DataSet, ByRef BitRate_Application As Integer, ByRef DataBitRate_Application As Integer, ByRef BitRate_Kernel As Integer, ByRef DataBitRate_Kernel As Integer, _
                           ByRef LineString_Application As String, ByRef LineString_Kernel As String, ByRef Applied_BitRate_Application As Integer, ByRef Applied_BitRate_Kernel As Integer, _
                           ByRef modified As Boolean)
        Dim NewRow As DataRow
        Dim BRsh, BRsh_K As Int32
        Dim LineStr, LineStr_K As String

        ' Cleared here and set only beside a change to devdataset, so False means the DataSet was
        ' left as it came in.
        modified = False

        ' These are the defaults used when nothing in the DataSet overrides them: both lines start
        ' as the ECTC line string, and all six rates start at 1000.
        LineString_Application = CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.ECTC)
        LineString_Kernel = CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.ECTC)

        BitRate_Application = 1000
        DataBitRate_Application = 1000
        BitRate_Kernel = 1000
        DataBitRate_Kernel = 1000

        Applied_BitRate_Application = 1000
        Applied_BitRate_Kernel = 1000


        'Converto vecchio formato in nuovo se è rimasto qualche file
        If (Not devdataset.Tables.Contains("CommunicationLineSettings")) Then
            ' The legacy table is migrated only when the new table is absent, and the legacy table
            ' itself stays in the DataSet.
            If (devdataset.Tables.Contains("CANLineSettings")) Then
                'Trovo il file in formato vecchio se c'è
                'copia 1:1 del datatable
                Dim dt As DataTable = devdataset.Tables("CANLineSettings").Copy()

                ' Copy keeps the source name, and the DataSet already holds a table called
                ' CANLineSettings, so the rename must happen before Add or Add would reject the
                ' duplicate name.
                dt.TableName = "CommunicationLineSettings"

                LandaVik.DataSetUtilitiesModule.CopyTables(devdataset.Tables("CANLineSettings"), _
                             dt, "")

                devdataset.Tables.Add(dt)

                modified = True
            End If
        End If

        ' A Short-typed BitRate column is replaced by one built through
        ' CommonModuleAC.AggiungiCampo.
        If (devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate")) AndAlso _
            (devdataset.Tables("CommunicationLineSettings").Columns("BitRate").DataType Is GetType(Short)) Then

            ' Removing a column drops its values, so the Short value of row 0, if any, is read first and
            ' written back into the rebuilt column. Only row 0 is carried over.
            If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then BRsh = CType(devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate"), Integer)
            devdataset.Tables("CommunicationLineSettings").Columns.Remove("BitRate")
            devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("BitRate", 4, Nothing))
            If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate") = CInt(BRsh)

            modified = True
        End If
        ' This is the kernel counterpart of the step above, with its own holder BRsh_K carrying
        ' row 0's value across the Remove and Add.
        If (devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel")) AndAlso _
           (devdataset.Tables("CommunicationLineSettings").Columns("BitRate_Kernel").DataType Is GetType(Short)) Then

            If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then BRsh_K = CType(devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel"), Integer)
            devdataset.Tables("CommunicationLineSettings").Columns.Remove("BitRate_Kernel")
            devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("BitRate_Kernel", 4, Nothing))
            If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel") = CInt(BRsh_K)

            modified = True
        End If

        ' When the table is empty, a fresh row is built from the defaults, or from
        ' PrgProgrammerHeader's BitRate when that column exists, and the method returns without
        ' the line availability checks below. For example, a header BitRate of 500 sets all six
        ' rate outputs to 500 and stores "500" in every rate cell of the new row.
        If devdataset.Tables("CommunicationLineSettings").Rows.Count = 0 Then

            If devdataset.Tables.Contains("PrgProgrammerHeader") AndAlso _
                devdataset.Tables("PrgProgrammerHeader").Columns.Contains("BitRate") Then

                ' This expects the header table to hold a row; only row 0 is read, and its value
                ' is copied to both the application and the kernel rates.
                BitRate_Application = CInt((devdataset.Tables("PrgProgrammerHeader").Rows(0)("BitRate")))
                Applied_BitRate_Application = BitRate_Application
                DataBitRate_Application = BitRate_Application
                BitRate_Kernel = BitRate_Application
                DataBitRate_Kernel = BitRate_Application
                Applied_BitRate_Kernel = BitRate_Application
            End If

            ' The row's cells are assigned only after all eight columns below have been ensured,
            ' so each named column exists when it is written.
            NewRow = devdataset.Tables("CommunicationLineSettings").NewRow

            'BitRate
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("BitRate", 4, Nothing))
            End If

            'DataBitRate
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("DataBitRate") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("DataBitRate", 4, Nothing))
            End If

            'BitRate_Kernel
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("BitRate_Kernel", 4, Nothing))
            End If

            'DataBitRate_Kernel
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("DataBitRate_Kernel") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("DataBitRate_Kernel", 4, Nothing))
            End If

            'Line
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Line", 10, Nothing))
            End If

            'Line_Kernel
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Line_Kernel", 10, Nothing))
            End If

            'Applied_BitRate
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Applied_BitRate", 4, Nothing))
            Else
                ' An existing Short-typed Applied column is swapped for a rebuilt one, as for the
                ' rate columns above, before the new row is filled.
                If devdataset.Tables("CommunicationLineSettings").Columns("Applied_BitRate").DataType Is GetType(Short) Then
                    Dim AppliedBitRateSent As Integer

                    If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then AppliedBitRateSent = CType(devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate"), Integer)
                    devdataset.Tables("CommunicationLineSettings").Columns.Remove("Applied_BitRate")
                    devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Applied_BitRate", 4, Nothing))
                    If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate") = AppliedBitRateSent
                End If
            End If

            'Applied_BitRate_Kernel
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate_Kernel") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Applied_BitRate_Kernel", 4, Nothing))
            Else
                If devdataset.Tables("CommunicationLineSettings").Columns("Applied_BitRate_Kernel").DataType Is GetType(Short) Then
                    Dim AppliedBitRateKernelSent As Integer

                    If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then AppliedBitRateKernelSent = CType(devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel"), Integer)
                    devdataset.Tables("CommunicationLineSettings").Columns.Remove("Applied_BitRate_Kernel")
                    devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Applied_BitRate_Kernel", 4, Nothing))
                    If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel") = AppliedBitRateKernelSent
                End If
            End If

            ' Rates are written as strings, and the DataRow converts each one to its column's type
            ' on assignment. The Applied cells here copy the plain bit rates, with no call to the
            ' Applied_*_Calculation methods used further down.
            NewRow("BitRate") = CStr(BitRate_Application)
            NewRow("DataBitRate") = CStr(DataBitRate_Application)
            NewRow("BitRate_Kernel") = CStr(BitRate_Kernel)
            NewRow("DataBitRate_Kernel") = CStr(DataBitRate_Kernel)
            NewRow("Line") = LineString_Application
            NewRow("Line_Kernel") = LineString_Kernel
            NewRow("Applied_BitRate") = CStr(BitRate_Application)
            NewRow("Applied_BitRate_Kernel") = CStr(BitRate_Kernel)

            devdataset.Tables("CommunicationLineSettings").Rows.Add(NewRow)

            modified = True

            ' Everything below runs only when the table already had rows, so Rows(0) is always
            ' present there.
            Exit Sub
        End If

        'Cerco la linea
        If Not (devdataset.Tables("CommunicationLineSettings").Columns.Contains("Line")) Then
            ' A missing Line column is added, and row 0 gets the default line with no availability
            ' check.
            devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Line", 10, Nothing))
            devdataset.Tables("CommunicationLineSettings").Rows(0)("Line") = LineString_Application

            modified = True
        Else
            ' The stored line is kept only when the agent's IsLineAvailable accepts it. Otherwise
            ' the cell is overwritten with the ECTC default, which is also what
            ' LineString_Application returns.
            LineStr = CStr(devdataset.Tables("CommunicationLineSettings").Rows(0)("Line"))

            If (MyRemotable32AgentInterfaceObj.IsLineAvailable(LineStr)) Then
                LineString_Application = LineStr
            Else
                devdataset.Tables("CommunicationLineSettings").Rows(0)("Line") = LineString_Application

                modified = True
            End If

        End If

        'Cerco la linea Kernel
        If Not (devdataset.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel")) Then
            devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Line_Kernel", 10, Nothing))
            devdataset.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel") = LineString_Kernel

            modified = True
        Else
            ' The kernel line follows the same rule as the application line but is checked
            ' separately, so the two outputs can end up holding different lines.
            LineStr_K = CStr(devdataset.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel"))

            If (MyRemotable32AgentInterfaceObj.IsLineAvailable(LineStr_K)) Then
                LineString_Kernel = LineStr_K
            Else
                devdataset.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel") = LineString_Kernel

                modified = True
            End If

        End If

        'Cerco la bit_rate
        If Not (devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate")) Then
            ' Each rate below follows one pattern: a missing column is added and row 0 gets the
            ' still-unchanged default of 1000; otherwise the stored value replaces the output.
            devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("BitRate", 4, Nothing))

            devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate") = CStr(BitRate_Application)

            modified = True
        Else
            ' CInt accepts both numeric cells and numeric strings such as "500", the form written
            ' by the CStr assignments in this method.
            BitRate_Application = CInt((devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate")))
        End If

        If Not (devdataset.Tables("CommunicationLineSettings").Columns.Contains("DataBitRate")) Then

            devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("DataBitRate", 4, Nothing))
            devdataset.Tables("CommunicationLineSettings").Rows(0)("DataBitRate") = CStr(DataBitRate_Application)

            modified = True
        Else
            DataBitRate_Application = CInt((devdataset.Tables("CommunicationLineSettings").Rows(0)("DataBitRate")))
        End If

        If Not (devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel")) Then
            devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("BitRate_Kernel", 4, Nothing))
            devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel") = CStr(BitRate_Kernel)

            modified = True
        Else
            BitRate_Kernel = CInt((devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel")))
        End If

        If Not (devdataset.Tables("CommunicationLineSettings").Columns.Contains("DataBitRate_Kernel")) Then
            devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("DataBitRate_Kernel", 4, Nothing))
            devdataset.Tables("CommunicationLineSettings").Rows(0)("DataBitRate_Kernel") = CStr(DataBitRate_Kernel)

            modified = True
        Else
            DataBitRate_Kernel = CInt((devdataset.Tables("CommunicationLineSettings").Rows(0)("DataBitRate_Kernel")))
        End If

        ' The Applied outputs start equal to the rates just read, and are replaced below whenever
        ' the Applied columns exist.
        Applied_BitRate_Application = BitRate_Application
        Applied_BitRate_Kernel = BitRate_Kernel

        'Applied_BitRate
        If Not (devdataset.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate")) Then
            devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Applied_BitRate", 4, Nothing))
            ' A missing Applied column is filled from Applied_BitRate_Application_Calculation,
            ' while the output keeps the plain bit rate set above.
            devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate") = CStr(Applied_BitRate_Application_Calculation(BitRate_Application))

            modified = True
        Else
            ' The value is read before any rebuild, because Remove drops the column's data; it is
            ' then written back to row 0 of the new column.
            Applied_BitRate_Application = CInt((devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate")))
            If (devdataset.Tables("CommunicationLineSettings").Columns("Applied_BitRate").DataType Is GetType(Short)) Then
                devdataset.Tables("CommunicationLineSettings").Columns.Remove("Applied_BitRate")
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Applied_BitRate", 4, Nothing))
                devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate") = Applied_BitRate_Application

                modified = True
            End If
        End If

        'Applied_BitRate_Kernel
        If Not (devdataset.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate_Kernel")) Then
            devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Applied_BitRate_Kernel", 4, Nothing))
            ' This is the kernel counterpart, using Applied_BitRate_Kernel_Calculation when the
            ' column is missing.
            devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel") = CStr(Applied_BitRate_Kernel_Calculation(BitRate_Kernel))

            modified = True
        Else
            Applied_BitRate_Kernel = CInt((devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel")))
            If (devdataset.Tables("CommunicationLineSettings").Columns("Applied_BitRate_Kernel").DataType Is GetType(Short)) Then
                devdataset.Tables("CommunicationLineSettings").Columns.Remove("Applied_BitRate_Kernel")
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CommonModuleAC.AggiungiCampo("Applied_BitRate_Kernel", 4, Nothing))
                devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel") = Applied_BitRate_Kernel

                modified = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns row 0's Line, or the ECTC default when the column is absent. It expects the
    ''' CommunicationLineSettings table with at least one row, which is how Carica_BitRate leaves
    ''' it.
    ''' </summary>
    Public Function GetLine_App(ByVal MyDataSet As DataSet) As String
        If MyDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
            Return CStr(MyDataSet.Tables("CommunicationLineSettings").Rows(0)("Line"))
        End If
        Return CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.ECTC)
    End Function

    ''' <summary>
    ''' This is the kernel counterpart of GetLine_App and reads Line_Kernel instead.
    ''' </summary>
    Public Function GetLine_Kernel(ByVal MyDataSet As DataSet) As String
        If MyDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
            Return CStr(MyDataSet.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel"))
        End If
        Return CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.ECTC)
    End Function

    'Metodo fasullo per mantenere il codice chiaro
    Public Function F_CANK_Id(ByVal stringaInDb As String) As String
        ' Returns its argument unchanged.
        Return stringaInDb
    End Function

    Public Function ExtractPureDeviceNameWithoutPathAndWithoutExtensionAndWithoutELFName_FromDeviceFileNameInAnyForm( _
            ByVal databaseFileName_WithOrWithoutPath_WithOrWithoutExternsion_WithOrWithoutELFName As String) As String


        ' GetFileNameWithoutExtension drops any directory and only the last extension, so
        ' "C:\dev\Motor.App.db" becomes "Motor.App".
        Dim deviceWithOrWithouPath As String = System.IO.Path.GetFileNameWithoutExtension(databaseFileName_WithOrWithoutPath_WithOrWithoutExternsion_WithOrWithoutELFName)

        Dim ArraySt() As String = Split(deviceWithOrWithouPath, ".")

        Dim retString As String

        ' With at least two dot-separated parts whose first two are non-empty, only the first part
        ' is kept, so "Motor.App" gives "MOTOR". A single part, or an empty first or second part,
        ' keeps the whole name: "Motor" gives "MOTOR" and ".App" gives ".APP".
        If (ArraySt.Length > 1) Then
            If (ArraySt(0).Length > 0 And ArraySt(1).Length > 0) Then
                retString = ArraySt(0).ToUpper
            Else
                retString = deviceWithOrWithouPath.ToUpper
            End If
        Else
            retString = deviceWithOrWithouPath.ToUpper
        End If
        Return retString
    End Function
End Class
End Namespace
