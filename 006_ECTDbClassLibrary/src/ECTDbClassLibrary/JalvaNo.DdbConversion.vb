' Converts a device's DDB database into its XML form and queries device XML databases.
' TentaConversioneDeviceDaDDBAXML_SeXMLNonEsiste starts from a target XML path and looks for the
' DDB with the same folder and base name. When that DDB is missing, it tries to recover one from
' an .Mdb file through the external efidtbconv tool or from an .EBK file, then hands it to
' ConvertDDBToXML. ConvertDDBToXML opens the DDB through ELVENODbModule, loads it into a DataSet,
' patches several tables and writes the result with MyWrite_GENERAL_MACRO as a device XML
' database. TableExistsInDeviceDatabase reads such a database with MyRead_GENERAL_MACRO after
' mapping its path through Xmlforce.
Imports ECTDbClassLibrary
Imports LandaVik
Imports LorneDor
Imports IxneLor
Imports ECTSCUILibraryAC
Imports TorriRix
Imports GallaNor
Imports RemoteDeviceManagementInterface
Imports Remotable32AgentInterface

Imports NetSerializer
Imports AlreTec

Imports System.Windows.Forms.Control
Imports System.IO
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Xml.Serialization


Namespace ECTDbClassLibrary
Partial Public Class JalvaNo
    Implements IDisposable

    ''' <summary>
    ''' Works only from the XML path: the DDB, Mdb and EBK candidates are all built as folder, "\",
    ''' base name and a new extension, so the XML and its source must share folder and base name.
    ''' </summary>
    Public Sub TentaConversioneDeviceDaDDBAXML_SeXMLNonEsiste(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, ByVal MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface, ByVal filoneXML As String)

        Dim mp, fl, ext As String
        mp = "" : fl = "" : ext = ""

        '28/10/2019
        If Trim(filoneXML) = "" Then Exit Sub

        ' Split_FileName_Into_Parts fills mp, fl and ext by reference; the joins below add "\"
        ' themselves, so they rely on mp having no trailing separator.
        FileModule.Split_FileName_Into_Parts(filoneXML, mp, fl, ext)

        'Se il device non esiste mi mollo anche l'XML
        Try
            ' An empty folder, or one whose listing throws (missing folder, no access, malformed
            ' path), ends the method without logging anything.
            If Directory.GetFiles(mp).Length = 0 Then Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try

        Dim filoneDDB As String
        filoneDDB = mp & "\" & fl & ".DDB"
        If IO.File.Exists(filoneDDB) Then
            ' A zero-length DDB is logged and skipped rather than opened, so no XML is produced
            ' for it.
            If FileLen(filoneDDB) > 0 Then
                ConvertDDBToXML(MyRemotableDatabaseManagementInterfaceObj, MyRemotable32AgentInterfaceObj, filoneDDB, filoneXML)
            Else
                InstantErrorLog("DDB is 0 bytes length. Can't be converted to XML:" & filoneDDB, True)
            End If
        Else
            If IO.File.Exists(mp & "\" & fl & ".Mdb") Then  ' Treniamo salvati come MDB
                If IO.File.Exists(_installDirectory & "\Tools\efidtbconv\efidtbconv.exe") Then
                    ' The tool gets the .Mdb path as its argument. Whether it actually produced a
                    ' DDB is checked only later, by the File.Exists test after the recovery
                    ' branches.
                    LandaVik.ProcessAndWindowModule.ExecProcess(_installDirectory & "\Tools\efidtbconv\efidtbconv.exe", mp & "\" & fl & ".Mdb", True)
                    SuperDebugPrint("Recupero da MDB: " & fl)
                Else
                    SuperDebugPrint("Recupero da MDB IMPOSSIBILE a causa mancanza efidtbconv.exe: " & fl)
                End If
            Else
                'Veicoli
                Dim estesione1 As String
                estesione1 = "EBK"
                If IO.File.Exists(mp & "\" & fl & "." & estesione1) Then
                    ' RenameFile takes only a new name, so the .EBK file is renamed in place to
                    ' the DDB name and no longer exists under its old extension.
                    My.Computer.FileSystem.RenameFile(mp & "\" & fl & "." & estesione1, Path.GetFileName(filoneDDB))
                    SuperDebugPrint("Recupero da " & estesione1 & ": " & fl)
                Else
                    SuperDebugPrint("Recupero IMPOSSIBILE: " & fl)
                End If
            End If

            ' Reached after either recovery attempt; conversion runs only if a DDB now exists, so
            ' a failed recovery produces no XML.
            If IO.File.Exists(filoneDDB) Then
                ConvertDDBToXML(MyRemotableDatabaseManagementInterfaceObj, MyRemotable32AgentInterfaceObj, filoneDDB, filoneXML)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Loads the DDB with an empty table list and converts only when CAN_Id, TabCan and Channels
    ''' are all present; otherwise a message box reports the DDB as corrupted.
    ''' </summary>
    Public Function ConvertDDBToXML(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, ByVal MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface, ByVal NomeCompletoDDB As String, ByVal NomeCompletoXML As String) As Boolean
        Dim EsitoScrittura As Boolean
        Dim dt As DataSet
        Dim tbELVENO As EFITBaseNET
        Dim mp As String
        Dim fl As String
        Dim ext As String
        Dim CRCDaAggiornare As Boolean

        ConvertDDBToXML = True

        CRCDaAggiornare = False
        tbELVENO = New EFITBaseNET
        mp = "" : fl = "" : ext = ""
        FileModule.Split_FileName_Into_Parts(NomeCompletoDDB, mp, fl, ext)
        ELVENODbModule.ELVENODbOpen(tbELVENO, NomeCompletoDDB, CRCDaAggiornare, "", False, False)

        dt = New DataSet
        dt.DataSetName = fl
        Try

        '20/01/2021
        Dim TabelleDaCaricare(-1) As String
        ELVENODbModule.CaricaDatabaseTestoInDataSet(tbELVENO, TabelleDaCaricare, dt)
        ' AcceptChanges marks every loaded row Unchanged, so only the value edits made below leave
        ' rows Modified.
        dt.AcceptChanges()
        If dt.Tables.Contains("CAN_Id") _
            And dt.Tables.Contains("TabCan") _
                And dt.Tables.Contains("Channels") Then

            '11/03/2020
            'Se in NTD c'è il campo TestIdDevice e non c'è nell'XML, lo aggiungo...
            If dt.Tables("TabCan").Columns.Contains("TestIdDevice") AndAlso dt.Tables("TabCan").Rows.Count > 0 Then

                Dim SignatureTestIdDevice As Boolean

                ' The first TabCan row's flag is copied into the other
                ' tables.
                SignatureTestIdDevice = CBool(dt.Tables("TabCan").Rows(0)("TestIdDevice"))

                ' TabCanFW gets the column only when it lacks one, and then every row receives the
                ' TabCan flag; a table that already has the column keeps its values.
                If dt.Tables.Contains("TabCanFW") Then
                    If dt.Tables("TabCanFW").Columns.Contains("TestIdDevice") = False Then
                        'E lo aggiungo con il medesimo nome 
                        dt.Tables("TabCanFW").Columns.Add(AggiungiCampoXML("TestIdDevice", 1, Nothing))
                        Dim rTabCanFW As DataRow
                        For Each rTabCanFW In dt.Tables("TabCanFW").Rows
                            rTabCanFW("TestIdDevice") = SignatureTestIdDevice
                        Next
                    End If
                End If

                If dt.Tables.Contains("TabCanMap") Then
                    If dt.Tables("TabCanMap").Columns.Contains("TestIdDevice") = False Then
                        'E lo aggiungo con il medesimo nome 
                        dt.Tables("TabCanMap").Columns.Add(AggiungiCampoXML("TestIdDevice", 1, Nothing))
                        ' Only TabCanMap rows with MapInsideFW = 2 get the flag. Other rows keep
                        ' the new column's initial value, and when MapInsideFW is absent no row is
                        ' set.
                        If dt.Tables("TabCanMap").Columns.Contains("MapInsideFW") = True Then
                            Dim rTabCanMapArray() As DataRow
                            rTabCanMapArray = dt.Tables("TabCanMap").Select("MapInsideFW=2")
                            Dim i As Integer
                            For i = 0 To rTabCanMapArray.Length - 1
                                rTabCanMapArray(i)("TestIdDevice") = SignatureTestIdDevice
                            Next
                        End If
                    End If
                End If

                If dt.Tables.Contains("MemoryMap") Then
                    ' Unlike the two tables above, MemoryMap is never given the column: rows are
                    ' updated only when both TestIdDevice and ToDeviceVia already exist.
                    If dt.Tables("MemoryMap").Columns.Contains("TestIdDevice") = True _
                        And dt.Tables("MemoryMap").Columns.Contains("ToDeviceVia") = True Then
                        Dim rTabMemMapArray() As DataRow
                        ' Str puts a leading space before positive numbers, so the filter reads
                        ' "ToDeviceVia= 1", which DataTable.Select still parses as the number 1.
                        rTabMemMapArray = dt.Tables("MemoryMap").Select("ToDeviceVia=" & Str(CByte(1)))
                        Dim i As Integer
                        For i = 0 To rTabMemMapArray.Length - 1
                            rTabMemMapArray(i)("TestIdDevice") = SignatureTestIdDevice
                        Next
                    End If
                End If

            End If

            ' An empty target path falls back to the DDB's folder and base name with .XML; only
            ' the local ByVal copy changes.
            If NomeCompletoXML = "" Then
                NomeCompletoXML = mp & "\" & fl & ".XML"
            End If

            'Aggiustiamo la faccenda Gateway
            If dt.Tables("TabCan").Columns.Contains("CanAdr") AndAlso dt.Tables("TabCan").Rows.Count > 0 Then

                ' Only the first TabCan row is examined. The Microchip patch needs CanAdr equal to
                ' 127, a EURO1 hint and a Yes from the user.
                If CInt(dt.Tables("TabCan").Rows(0)("CanAdr")) = 127 Then

                    Dim descrString As String
                    descrString = CStr(dt.Tables("TabCan").Rows(0)("Descrizione"))

                    ' The hints match case-insensitively: "EURO1" in the DDB base name, or
                    ' "EURO1", "EURO-1" or "E1" in Descrizione. "E1" is a substring test, so a
                    ' description such as "ABE12" also triggers the prompt.
                    If (FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(NomeCompletoDDB).ToUpper.Contains("EURO1") Or _
                        descrString.ToUpper.Contains("EURO1") = True Or _
                        descrString.ToUpper.Contains("EURO-1") = True Or _
                        descrString.ToUpper.Contains("E1") = True) Then

                        ' The modal prompt blocks the conversion until answered; No leaves any
                        ' Microchip table exactly as loaded.
                        If MsgBox("Does the device" & vbCrLf & FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(NomeCompletoDDB) & vbCrLf & "belong to the EURO1 family?", MsgBoxStyle.YesNo, "?") = MsgBoxResult.Yes Then
                            ' If the DDB already holds a Microchip table, it is
                            ' reused.
                            If Not dt.Tables.Contains("Microchip") Then dt.Tables.Add("Microchip")
                            With dt.Tables("Microchip")
                                ' Missing flag columns are added as Boolean; columns that already
                                ' exist keep their own type.
                                If Not .Columns.Contains("MC_LSBMSB") Then .Columns.Add("MC_LSBMSB", Type.GetType("System.Boolean"))
                                If Not .Columns.Contains("MC_ForceTSAddressToMSBLSB") Then .Columns.Add("MC_ForceTSAddressToMSBLSB", Type.GetType("System.Boolean"))
                                ' An empty table gets one row. The first row gets both flags True.
                                If .Rows.Count = 0 Then .Rows.Add(1)
                                .Rows(0)("MC_LSBMSB") = True
                                .Rows(0)("MC_ForceTSAddressToMSBLSB") = True
                            End With
                        End If
                    End If

                End If

            End If

            '29/10/2020
            If dt.Tables.Contains("PrgProgrammerHeader") Then
                ' KernelID survives a header with rows unless the first CAN_Id row's
                ' ToEcu_Kernel_CAN_Id, converted by StringModule.ValEsa, is strictly between 80
                ' and 90. For example, 85 removes the column while 80 or 90 keeps it; a missing
                ' CAN_Id table or column also keeps it.
                If dt.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") Then
                    If dt.Tables("PrgProgrammerHeader").Rows.Count > 0 Then
                        '01/06/2022
                        If dt.Tables.Contains("CAN_Id") AndAlso dt.Tables("CAN_Id").Rows.Count > 0 Then
                            If dt.Tables("CAN_Id").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                                Dim ToEcu_Kernel_CAN_Id As ULong
                                ToEcu_Kernel_CAN_Id = StringModule.ValEsa(CStr(dt.Tables("CAN_Id").Rows(0)("ToEcu_Kernel_CAN_Id")))
                                If ToEcu_Kernel_CAN_Id > 80 And ToEcu_Kernel_CAN_Id < 90 Then '10/10/2022
                                    Try
                                        ' DataColumnCollection.Remove throws when the column
                                        ' cannot be removed, for example when a constraint uses
                                        ' it; the error is only printed and the column stays.
                                        dt.Tables("PrgProgrammerHeader").Columns.Remove("KernelID")
                                    Catch ex As Exception
                                        SuperDebugPrint("catch: " & ex.Message)
                                    End Try
                                End If
                            End If
                        End If
                    Else
                        '30/07/2021
                        Try
                            ' A header table with no rows always tries to drop KernelID, whatever
                            ' CAN_Id holds.
                            dt.Tables("PrgProgrammerHeader").Columns.Remove("KernelID")
                        Catch ex As Exception
                            SuperDebugPrint("catch: " & ex.Message)
                        End Try
                    End If
                End If
            End If


            '06/08/2019
            Dim SbiancaMemoryGateWayFlag As Boolean

            ' The memory-map and field checks run after every patch above, so they see the final
            ' tables. The write that follows uses NomeCompletoXML, including the fallback path
            ' chosen earlier.
            VerificaMemoryMap(dt, SbiancaMemoryGateWayFlag)

            '11/05/2020
            VerificaFormaleCampiDelleTabelleDelDataset(dt)

            '13/06/2019
            MyWrite_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, dt, LorneNex.DatabaseTypeEnum.TIPO_DATABASE_DEVICE_XML, NomeCompletoXML, EsitoScrittura)

        Else
            ' Nothing is written in this branch; the message names the target XML path rather than
            ' the DDB.
            MsgBox("DDB is corrupted or incomplete." & vbCrLf & "Can't be converted to XML:" & NomeCompletoXML, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
        End If


        Finally
        ' With no Catch, an exception from loading, patching or writing still reaches the caller,
        ' but the DataSet and tbELVENO are disposed first.
        dt.Dispose()

        tbELVENO.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the XML form of filone, so passing a DDB path queries its converted XML, not the DDB
    ''' itself. The three flags are passed as False.
    ''' </summary>
    Public Function TableExistsInDeviceDatabase(ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, ByVal filone As String, ByVal Nometabella As String) As Boolean

        Dim SbiancaMemoryGateWayFlag, VerificaChecksumFileGateway, AggiustaPercorsoAutoreLanguageIdFlag As Boolean
        Dim dt As DataSet

        SbiancaMemoryGateWayFlag = False
        VerificaChecksumFileGateway = False
        AggiustaPercorsoAutoreLanguageIdFlag = False
        filone = Xmlforce(filone)

        dt = New DataSet

        MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, LorneNex.DatabaseTypeEnum.TIPO_DATABASE_DEVICE_XML, 1, dt, filone, SbiancaMemoryGateWayFlag, VerificaChecksumFileGateway, AggiustaPercorsoAutoreLanguageIdFlag)

        ' The answer comes from the DataSet as read, after MyRead_GENERAL_MACRO has applied
        ' whatever processing it does.
        TableExistsInDeviceDatabase = dt.Tables.Contains(Nometabella)

        dt.Dispose()

    End Function

    ''' <summary>
    ''' Returns the path in upper case below the data folder (as DevicePathInUpperCase), with any
    ''' non-XML extension replaced. For example <data>\dev\a.ddb becomes <data>\DEV\A.XML.
    ''' </summary>
    Public Function Xmlforce(ByVal NomeCompleto As String) As String

        Dim fl As String
        Dim mp As String
        Dim ext As String
        Dim Tmp As String

        fl = ""
        mp = ""
        ext = ""

        Tmp = NomeCompleto
        FileModule.Split_FileName_Into_Parts(Tmp, mp, fl, ext)
        ' The comparison ignores case, so .xml, .Xml and .XML all keep the original path. Any
        ' other extension, or none at all, is replaced by .XML.
        If UCase(ext) <> "XML" Then
            Xmlforce = DevicePathInUpperCase(mp & "\" & fl & ".XML")
        Else
            Xmlforce = DevicePathInUpperCase(NomeCompleto)
        End If

    End Function

End Class
End Namespace
