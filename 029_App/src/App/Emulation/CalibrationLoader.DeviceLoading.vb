' Loads a device's calibration setup from its device database DataSet into CurrentDevice.
' EnableCalibration links a calibration category to its memory-map row and to descriptor rows that
' own named variables, and marks the category enabled. It must run before LoadCalibrations, which
' relies on that row, those descriptors and the Enabled flag. LoadChannels fills
' channelsDictionary with address, size, scaling and limits per named channel. LoadCalibrations
' resolves addresses, checks access, picks a descriptor, downloads two memory images through
' DownloadMemoryBlock and DownloadInChunks, and registers calibration items; failures are reported
' by clearing the ByRef m_LoginOk flag.
Imports Asap3ClassLibrary
Imports VallaLin
Imports LandaVik
Imports LandaVik.ProcessAndWindowModule
Namespace App.Emulation
Partial Module CalibrationLoader
    ''' <summary>
    ''' Mode text shared across this partial module; LoadCalibrations turns it into the sign type
    ''' passed to CheckEuroCondition through GetMapDcpOrLegacyDefault.
    ''' </summary>
    Private MapDcpMode As String

    ''' <summary>
    ''' Returns True only when the category has both a MemoryMap row and at least one
    ''' CalibrationTypes row whose ID is referenced by a row with a non-empty ASAPName in some table
    ''' named "Calibration…" that has an ASAPName column; Enabled is set only in that case.
    ''' </summary>
    Public Function EnableCalibration(ByVal m_DevDB As DataSet, ByVal m_CalibrCategory As Integer) As Boolean
        Dim foundMapRow As Boolean = False
        Dim foundDescriptor As Boolean = False

        ' The first MemoryMap row with a matching CalibrationType wins; later matches are ignored.
        For Each MemoryMapRow As DataRow In m_DevDB.Tables("MemoryMap").Rows
            If CInt(MemoryMapRow("CalibrationType")) = m_CalibrCategory Then
                CurrentDevice.Calibration(m_CalibrCategory).CalibrationMemoryMapRow = MemoryMapRow
                foundMapRow = True
                Exit For
            End If
        Next
        ' No map row means the category stays disabled and descriptors are not scanned.
        If Not foundMapRow Then
            Return foundDescriptor
        End If

        Dim mydevDesc As DataRow
        ' Every CalibrationTypes row of this category is checked, so several descriptors can be
        ' collected and LoadCalibrations will then ask the user to choose one.
        For Each mydevDesc In m_DevDB.Tables("CalibrationTypes").Rows
            If CInt(mydevDesc("Category")) = m_CalibrCategory Then
                For Each TabDati As DataTable In m_DevDB.Tables
                    If TabDati.TableName.StartsWith("Calibration") And TabDati.Columns.Contains("ASAPName") Then 'CI SONO VARIABILI
                        ' The filter compares CalibrationTypeID as a quoted string against the
                        ' descriptor ID.
                        Dim tmpDvDesc As DataRow() = TabDati.Select("CalibrationTypeID = '" & CStr(mydevDesc("ID")) & "'")
                        For nd As Integer = 0 To tmpDvDesc.Length - 1
                            ' One row with a non-empty ASAPName is enough to accept the
                            ' descriptor.
                            If StringModule.StringaNonNull(tmpDvDesc(nd)("ASAPName")) <> "" Then
                                CurrentDevice.Calibration(m_CalibrCategory).AsapDescriptors.Add(mydevDesc)
                                foundDescriptor = True
                                Exit For
                            End If
                        Next
                        ' Once the descriptor is added, the remaining tables are skipped so the
                        ' same descriptor row is never added twice.
                        If CurrentDevice.Calibration(m_CalibrCategory).AsapDescriptors.Contains(mydevDesc) Then
                            Exit For
                        End If
                    End If
                Next
            End If
        Next

        If foundDescriptor Then
            CurrentDevice.Calibration(m_CalibrCategory).Enabled = True
        End If

        Return foundDescriptor
    End Function

    ''' <summary>
    ''' Adds one Asap3Channel per Channels row with a non-empty ASAPName, keyed by that name, and
    ''' does nothing when the device key is not known to the server node's DevIDVAR.
    ''' </summary>
    Public Sub LoadChannels(ByVal m_DevDB As DataSet, ByVal m_devID As String, ByRef m_varcount As Integer, ByRef m_LoginOk As Boolean)
        Dim dtC As DataTable = m_DevDB.Tables("Channels")
        Dim aDevDescr() As DataRow
        Dim deviceKey As String = CurrentDevice.DeviceKey

        Dim numBytes As Integer

        Dim myvarTypo As MyVarAddressAndSize
        Dim f2bstartAddress As UInt64
        Dim bytelunghezza As Integer

        Dim varTypo As Short
        Dim varSigned As Boolean
        Dim varIsFloat As Boolean

        Dim MaxInterTableCalc As ULong
        Dim MinInterTableCalc As ULong
        Dim maxValue As Double, minValue As Double
        Dim myRangeCorrection As Single
        Dim myChannel As Asap3Channel
        Dim factoryName As String
        Dim tabindex As Integer
        Dim unitDescriptor As String
        Dim formatDescriptor As String

        Dim dyScalX As GallaNor.ScaleConverter
        '---------------------------------------------------------------------------------------------------
        'Inserisco gli elementi del catalogo (Variabili, ecc...) nella collezione
        '---------------------------------------------------------------------------------------------------
        If Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR.ContainsKey(deviceKey) Then
            aDevDescr = dtC.Select("ASAPName <> ''")
            ' The count includes rows whose name is already in channelsDictionary and is skipped
            ' below.
            m_varcount += aDevDescr.Length

            For Each DevDes As DataRow In aDevDescr
                Dim asapName As String
                asapName = CType(DevDes("ASAPName"), String)
                ' Existing entries are kept; a repeated name in the table does not replace the
                ' first loaded channel.
                If Not CurrentDevice.channelsDictionary.ContainsKey(asapName) Then
                    factoryName = ""
                    tabindex = -1

                    ' ELF-oriented devices are addressed by FactoryName, others by the TabAdr
                    ' table index; a missing or unreadable column is swallowed and leaves "" or
                    ' -1.
                    If Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR(m_devID).ElfOriented Then
                        Try
                            factoryName = DevDes("FactoryName")
                        Catch
                        End Try
                    Else
                        Try
                            tabindex = Val(DevDes("TabAdr"))
                        Catch
                        End Try
                    End If

                    unitDescriptor = ""
                    Try
                        unitDescriptor = DevDes("Unit")
                    Catch
                    End Try

                    formatDescriptor = ""
                    Try
                        formatDescriptor = DevDes("Format")
                    Catch
                    End Try
                    ' Starts from a fixed default converter, which GetScalingParameters then fills
                    ' from the CalibrationScalings row referenced by Channel_ScalingID.
                    dyScalX = New GallaNor.ScaleConverter(0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0)

                    GallaNor.EvneZa.GetScalingParameters(DevDes, m_DevDB.Tables("CalibrationScalings"), "Channel_ScalingID", dyScalX)

                    myvarTypo = New MyVarAddressAndSize

                    If Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).ElfOriented Then
                        myvarTypo.VarSource.FactoryName = factoryName
                        myvarTypo.VarSource.Type = LandaVik.LorneNex.AddressType.Factory
                    Else
                        myvarTypo.VarSource.StaticTableIndex = tabindex
                        myvarTypo.VarSource.Type = LandaVik.LorneNex.AddressType.StaticTableIndex
                    End If

                    ' Address and size are resolved here from the source type set just above, so
                    ' VarSource must be filled before this call.
                    myvarTypo.RicalcolaIndirizzoASize(Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj, deviceKey, True)

                    f2bstartAddress = myvarTypo.VarSource.FullAddressProperty(Asap3App.Asap3MainModule.IsServerConnected).ReadOnlyAddressValue
                    bytelunghezza = myvarTypo.VarSource.VariableDesignedSize(Asap3App.Asap3MainModule.IsServerConnected)

                    ' A bad address or zero size only clears m_LoginOk; the channel is still built
                    ' and added.
                    If Not myvarTypo.VarSource.FullAddressProperty _
                        (Asap3App.Asap3MainModule.IsServerConnected).IsOK Or bytelunghezza = 0 Then
                        m_LoginOk = False
                    End If

                    GallaNor.MathModule.MAXINTERO(myvarTypo.VarSource.VariableDesignedSize(Asap3App.Asap3MainModule.IsServerConnected))

                    varTypo = Val(DevDes("Type"))
                    varSigned = DevDes("signed")
                    varIsFloat = GallaNor.EvneZa.IsFloat(DevDes("ELFVarType"))

                    If Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).ElfOriented Then
                        ' ELF devices give the per-value byte count directly.
                        numBytes = DevDes("NByteSingleValue")
                    Else
                        ' For these four type codes a value is one byte; any other type uses the
                        ' whole variable size.
                        Select Case varTypo
                            Case 512, 768, 1024, 1280
                                numBytes = 1
                            Case Else
                                numBytes = bytelunghezza
                        End Select
                    End If

                    MaxInterTableCalc = 0
                    MinInterTableCalc = 0
                    ' Computes the engineering maxValue and minValue for a numBytes-wide raw value
                    ' under this scaling, sign and float setting.
                    GallaNor.EvneZa.MinMaxIngCalcolato(dyScalX, numBytes, 0, varSigned, varIsFloat, maxValue, minValue, MaxInterTableCalc, MinInterTableCalc)

                    ' Engineering difference between raw 1 and raw 0, the size of one raw step;
                    ' with a linear factor 0.5 and offset 10 this gives 10.5 - 10 = 0.5.
                    myRangeCorrection = dyScalX.BintoingDouble_X(1, myvarTypo.VarSource.VariableDesignedSize(Asap3App.Asap3MainModule.IsServerConnected), varSigned) _
                        - dyScalX.BintoingDouble_X(0, myvarTypo.VarSource.VariableDesignedSize(Asap3App.Asap3MainModule.IsServerConnected), varSigned)
                    myChannel = New Asap3Channel(asapName, unitDescriptor, f2bstartAddress, bytelunghezza, numBytes, varSigned,
                                                 varIsFloat, dyScalX, maxValue, minValue, myRangeCorrection, formatDescriptor)
                    CurrentDevice.channelsDictionary.Add(asapName, myChannel)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each enabled calibration, resolves its addresses and size, runs the access check,
    ''' chooses a descriptor, downloads the two memory images and registers its named objects. Any
    ''' failure clears m_LoginOk and leaves the whole sub, so later calibrations are not processed,
    ''' while earlier ones stay loaded.
    ''' </summary>
    Public Sub LoadCalibrations(ByVal m_form As Form, ByVal m_DevDB As DataSet, ByVal m_devID As String, ByRef m_signalsCount As Integer, ByRef m_LoginOk As Boolean, ByRef m_MappaApertaLettura As Boolean)
        Dim intSignType As Integer
        Dim pauseFlag As Boolean
        Dim passwordChanged As Boolean
        If Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR.ContainsKey(CurrentDevice.DeviceKey) Then
            ' Slot 0 of Calibration is never processed.
            For CalibwIndex As Integer = 1 To CurrentDevice.Calibration.Length - 1
                If CurrentDevice.Calibration(CalibwIndex).Enabled Then
                    CurrentDevice.Calibration(CalibwIndex).e4startAddress = Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress _
                        (Asap3App.Asap3MainModule.IsServerConnected, m_devID, _
                         CurrentDevice.Calibration(CalibwIndex).CalibrationMemoryMapRow, "XA_AMMStartAddress")

                    If Not CurrentDevice.Calibration(CalibwIndex).e4startAddress.IsOK Then
                        m_LoginOk = False
                        Exit Sub
                    End If

                    Dim bytelunghezza As Integer = 0
                    Dim lengthFlag As Boolean = False
                    ' Reads the table length into bytelunghezza from the start, stop and size
                    ' fields of the memory-map row; this same length later sizes both downloads.
                    If Not Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.GetLunghezzaTabella _
                        (Asap3App.Asap3MainModule.IsServerConnected, CurrentDevice.Calibration(CalibwIndex).CalibrationMemoryMapRow, m_devID, "XA_AMMStartAddress", _
                        "XA_AMMStopAddress", "XAV_SizeValue", bytelunghezza, lengthFlag) Then
                        m_LoginOk = False
                        Exit Sub
                    End If
                    CurrentDevice.Calibration(CalibwIndex).CalibrationSize = bytelunghezza

                    CurrentDevice.Calibration(CalibwIndex).DD_PageSize = ECTDbClassLibrary.ZenbeDor.PageSizeFromOpenedDatabase(CurrentDevice.Calibration(CalibwIndex).CalibrationMemoryMapRow, "", pauseFlag)
                    CurrentDevice.Calibration(CalibwIndex).PausaFlag = pauseFlag
                    CurrentDevice.Calibration(CalibwIndex).MaxDownloadBuffer = CurrentDevice.Calibration(CalibwIndex).CalibrationMemoryMapRow("MaxDownloadBuffer")
                    ' A memory map without a ReadOnly column is treated as writable.
                    If CurrentDevice.Calibration(CalibwIndex).CalibrationMemoryMapRow.Table.Columns.Contains("ReadOnly") Then
                        CurrentDevice.Calibration(CalibwIndex).ReadOnlyFlag = CurrentDevice.Calibration(CalibwIndex).CalibrationMemoryMapRow("ReadOnly")
                    Else
                        CurrentDevice.Calibration(CalibwIndex).ReadOnlyFlag = False
                    End If
                    CurrentDevice.Calibration(CalibwIndex).DD_ByteUpdateDelay = ECTDbClassLibrary.ZenbeDor.ByteUpdateDelayFromOpenedDatabase(CurrentDevice.Calibration(CalibwIndex).CalibrationMemoryMapRow, "")

                    Dim PSWADDR_INSPECT As New GallaNor.AddressS
                    intSignType = GallaNor.EvneZa.GetMapDcpOrLegacyDefault(MapDcpMode)
                    Dim ritorno As Boolean
                    Dim offset As Long
                    ' When this returns False, the address error and the password/map-opening step
                    ' below are both skipped.
                    ritorno = Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.CheckEuroCondition _
                        (CurrentDevice.Calibration(CalibwIndex).CalibrationMemoryMapRow, m_devID, _
                         intSignType, PSWADDR_INSPECT)
                    If ritorno Then
                        ' A required inspect address that could not be resolved is reported with
                        ' message 32.
                        If Not PSWADDR_INSPECT.IsOK Then
                            Dim Stringhe_automatico(-1) As String
                            DialogHelpers.MessageDialog.ShowErrorDialog(m_form, Asap3App.Asap3MainModule.MenuDataSet, Asap3App.Asap3MainModule.CommonMenuDataSet, Asap3App.Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 32, Stringhe_automatico)
                            m_LoginOk = False
                            Exit Sub
                        Else
                            offset = CLng(CurrentDevice.Calibration(CalibwIndex).e4startAddress.ReadOnlyAddressValue) _
                           - CLng(PSWADDR_INSPECT.ReadOnlyAddressValue)
                        End If
                    End If

                    If ritorno Then
                        Dim Cond As Boolean
                        Cond = False
                        ' The password check runs at the inspect address; only on success is the
                        ' map opened, and a changed password is then announced to the manager
                        ' window.
                        If Asap3App.Asap3MainModule.CalibrationModifier.Check_Parola_Tabelle((CType(My.Forms.Asap3MainForm, Form)).Text, _
                                                                 Asap3App.Asap3MainModule.IsServerConnected, _
                                                                 Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj, m_devID, _
                                                                  PSWADDR_INSPECT.ReadOnlyAddressValue, 1, Asap3App.Asap3MainModule.CommonMenuDataSet, _
                                                                  Asap3App.Asap3MainModule.LanguageCode, False, Cond, passwordChanged, m_MappaApertaLettura) Then
                            Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.ApriMappa(m_devID, MapSwitchContent, 1, Asap3App.Asap3MainModule.IsServerConnected)
                            If passwordChanged Then
                                CalibrationPasswordHasChanged(LandaVik.LorneNex.SoftwareCategory.Asap3, 1, ConfigServices.WindowMessaging.GetAsap3ManagerName())
                            End If
                        Else
                            m_LoginOk = False
                            Exit Sub
                        End If
                    End If
                    Dim calibrationDescriptorID As String = ""
                    Dim calibrationStartAddress As ULong = 0
                    ' With several descriptors the user picks one from a single-select list
                    ' showing ID and Address; with one it is taken directly; with none, message 43
                    ' is shown and loading fails.
                    If CurrentDevice.Calibration(CalibwIndex).AsapDescriptors.Count > 1 Then
                        Dim listaStringhe As New IxneLor.FrmListaStringhePlain
                        IxneLor.FormAndControlModule.Carico_lingua_form(Asap3App.Asap3MainModule.MenuDataSet, Asap3App.Asap3MainModule.LanguageCode, listaStringhe, "frmListaStringhePlain", False)
                        listaStringhe.My_MultiSelectFlag = False
                        listaStringhe.My_RecordsCount = 0
                        listaStringhe.My_Record = Nothing
                        listaStringhe.My_List = New DataTable
                        listaStringhe.My_Rowfilter = ""
                        listaStringhe.My_List.Columns.Clear()
                        listaStringhe.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("ID", 10, Nothing))
                        listaStringhe.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Address", 10, Nothing))
                        listaStringhe.Text = Asap3App.Asap3MainModule.GetLocalizedText("frmWinEditor", "DESCRIPTOR_NAME", Nothing)
                        For ind As Integer = 0 To CurrentDevice.Calibration(CalibwIndex).AsapDescriptors.Count - 1
                            Dim row As DataRow
                            row = listaStringhe.My_List.NewRow
                            row("ID") = CurrentDevice.Calibration(CalibwIndex).AsapDescriptors(ind)("ID")
                            row("Address") = CurrentDevice.Calibration(CalibwIndex).AsapDescriptors(ind)("Address")
                            listaStringhe.My_List.Rows.Add(row)
                        Next
                        listaStringhe.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
                        listaStringhe.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID"
                        listaStringhe.My_ColumnNamesToShowInTheVariableList(0, 1) = "ID"
                        listaStringhe.CaricaValori()
                        listaStringhe.ShowDialog(CType(My.Forms.Asap3MainForm, IWin32Window))
                        ' Closing the list without a choice leaves My_Record Nothing and aborts
                        ' the load.
                        If Not listaStringhe.My_Record Is Nothing Then
                            calibrationDescriptorID = listaStringhe.My_Record(0)("ID")

                            Dim myStArl As String = listaStringhe.My_Record(0)("Address")
                            ' The descriptor's Address column is a text value converted by
                            ' StringModule.ValEsa.
                            calibrationStartAddress = StringModule.ValEsa(myStArl)
                        Else
                            listaStringhe.Dispose()
                            m_LoginOk = False
                            Exit Sub
                        End If
                        listaStringhe.Dispose()

                    ElseIf CurrentDevice.Calibration(CalibwIndex).AsapDescriptors.Count = 1 Then
                        calibrationDescriptorID = CurrentDevice.Calibration(CalibwIndex).AsapDescriptors(0)("ID")
                        calibrationStartAddress = StringModule.ValEsa(CStr(CurrentDevice.Calibration(CalibwIndex).AsapDescriptors(0)("Address")))
                    Else
                        Dim Stringhe_automatico(-1) As String
                        DialogHelpers.MessageDialog.ShowErrorDialog(m_form, Asap3App.Asap3MainModule.MenuDataSet, Asap3App.Asap3MainModule.CommonMenuDataSet, Asap3App.Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 43, Stringhe_automatico)
                        m_LoginOk = False
                        Exit Sub
                    End If

                    ' The chosen descriptor's address becomes the RAM image start.
                    CurrentDevice.Calibration(CalibwIndex).ramstartAddress.SetAddress(calibrationStartAddress)

                    ' Both images are read as bytelunghezza bytes starting at offset 0, the first
                    ' from the e4 start address into e4Data, the second from the RAM start into
                    ' ramData.
                    If Not (DownloadMemoryBlock(m_devID, CurrentDevice.Calibration(CalibwIndex).e4startAddress.ReadOnlyAddressValue, CurrentDevice.Calibration(CalibwIndex).CalibrationSize, _
                        0, bytelunghezza - 1, CurrentDevice.Calibration(CalibwIndex).MaxDownloadBuffer, CurrentDevice.Calibration(CalibwIndex).e4Data)) Then
                        m_LoginOk = False
                        Exit Sub
                    End If

                    If Not (DownloadMemoryBlock(m_devID, CurrentDevice.Calibration(CalibwIndex).ramstartAddress.ReadOnlyAddressValue, CurrentDevice.Calibration(CalibwIndex).CalibrationSize, _
                        0, bytelunghezza - 1, CurrentDevice.Calibration(CalibwIndex).MaxDownloadBuffer, CurrentDevice.Calibration(CalibwIndex).ramData)) Then
                        m_LoginOk = False
                        Exit Sub
                    End If

                    ' Fills OGGETTI_ARRAY for the chosen descriptor, which the loop below walks.
                    If Not LoadCalibrationObjects(My.Forms.Asap3MainForm, m_devID, m_DevDB, _
                                       calibrationDescriptorID, CalibwIndex) Then
                        m_LoginOk = False
                        Exit Sub
                    End If

                    ' Element 0 is skipped; only objects with a non-empty ASAPName become items.
                    For indice As Integer = 1 To CurrentDevice.Calibration(CalibwIndex).OGGETTI_ARRAY.Length - 1

                        If CType(CurrentDevice.Calibration(CalibwIndex).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).ASAPName <> "" Then
                            m_signalsCount += 1

                            ' Each item is anchored to the e4 start address, not the RAM address.
                            Dim calibrationItem = New Asap3CalibrationItem(CalibwIndex, CurrentDevice.Calibration(CalibwIndex).e4startAddress.ReadOnlyAddressValue, CurrentDevice.Calibration(CalibwIndex).OGGETTI_ARRAY(indice))

                            ' On a duplicate name the first item is kept and a warning is shown;
                            ' m_signalsCount has already counted the duplicate.
                            If Not CurrentDevice.calibrationItemsDictionary.ContainsKey(CType(CurrentDevice.Calibration(CalibwIndex).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).ASAPName) Then
                                CurrentDevice.calibrationItemsDictionary.Add(CType(CurrentDevice.Calibration(CalibwIndex).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).ASAPName, calibrationItem)
                            Else
                                DialogHelpers.MessageDialog.ShowMessage(My.Forms.Asap3MainForm, String.Format("The key {0} is duplicated!", CType(CurrentDevice.Calibration(CalibwIndex).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).ASAPName), MsgBoxStyle.Exclamation, "")
                            End If
                        End If
                    Next

                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads the bytes from offset m_offset to m_endOffset inclusive, starting at m_startAddress as
    ''' given, into m_data. m_blockSize only chooses the default piece size.
    ''' </summary>
    Public Function DownloadMemoryBlock(ByVal m_devID As String, ByVal m_startAddress As UInt64, _
                              ByVal m_blockSize As Integer, ByVal m_offset As Long, ByVal m_endOffset As Long, _
                              ByVal m_DDMaxDownloadBuffer As Integer, ByRef m_data As Byte()) As Boolean

        Dim DownloadSize As Integer
        ' Inclusive range: offsets 0 to 99 give 100 bytes; an empty range returns True and leaves
        ' m_data untouched.
        DownloadSize = m_endOffset - m_offset + 1
        If DownloadSize = 0 Then
            Return True
        End If
        ' With no usable buffer limit, blocks above 4096 bytes are read in one piece and smaller
        ' ones in 128-byte pieces, e.g. 1000 bytes become seven 128-byte reads plus one of 104.
        If m_DDMaxDownloadBuffer <= 0 Then
            If m_blockSize > 4096 Then
                m_DDMaxDownloadBuffer = DownloadSize
            Else
                m_DDMaxDownloadBuffer = 128
            End If
        End If
        Return DownloadInChunks(m_devID, m_startAddress, DownloadSize, m_DDMaxDownloadBuffer, True, m_data)

    End Function

    ''' <summary>
    ''' Resizes TB to blockSize, reads whole pieces of blockPieceSize bytes followed by one shorter
    ''' remainder piece, and copies each piece into place. It returns False on the first failed or
    ''' short read, leaving TB only partly filled.
    ''' </summary>
    Public Function DownloadInChunks(ByVal m_devID As String, ByVal m_startAddress As UInt64, _
                              ByVal blockSize As Integer, ByVal blockPieceSize As Integer, ByVal Readonly_Memory As Boolean, ByRef TB() As Byte) As Boolean
        Dim DownloadOK As Boolean
        Dim sizeroutput As Integer
        Dim tempTB(-1) As Byte
        Dim readsize As Integer
        Dim NPagine As Integer
        Dim ULTIMASIZE As Integer
        Dim contatorit As Integer
        Dim currentposition As Integer
        Dim ritorno As Boolean = False

        ' Resizing happens before validation, so even a rejected call leaves TB with the new
        ' length.
        ReDim Preserve TB(blockSize - 1)

        If blockPieceSize = 0 OrElse (m_startAddress < 0 Or blockSize <= 0) Then
            Return ritorno
        End If

        readsize = blockPieceSize
        ' Number of full pieces and the remainder, e.g. 1000 / 128 gives NPagine 7 and ULTIMASIZE
        ' 1000 - 896 = 104.
        NPagine = CInt(Int(blockSize / readsize))
        ULTIMASIZE = blockSize - readsize * NPagine

        For contatorit = 1 To NPagine

            ' The server call signals success by returning 1.
            DownloadOK = Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base0_Buffer _
                (Readonly_Memory, m_devID, m_startAddress, readsize, tempTB) = 1

            If Not DownloadOK Then
                Return False
            End If
            sizeroutput = tempTB.Length
            ' A piece shorter or longer than requested is treated as failure, which keeps the copy
            ' offsets aligned with the device addresses.
            If Not (sizeroutput = readsize) Then
                Return False
            End If

            Array.ConstrainedCopy(tempTB, 0, TB, currentposition, sizeroutput)

            currentposition += sizeroutput

            ' The device address advances in step with currentposition, which starts at 0.
            m_startAddress += readsize

        Next
        ' Reads the tail that does not fill a whole piece; it is skipped when blockSize is an
        ' exact multiple.
        If ULTIMASIZE > 0 Then

            DownloadOK = Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base0_Buffer _
                 (Readonly_Memory, m_devID, m_startAddress, ULTIMASIZE, tempTB) = 1

            If Not DownloadOK Then
                Return False
            End If
            sizeroutput = tempTB.Length

            If Not (sizeroutput = ULTIMASIZE) Then
                Return False
            End If

            Array.ConstrainedCopy(tempTB, 0, TB, currentposition, sizeroutput)

        End If

        ' Here DownloadOK holds the last read's result; blockSize > 0 guarantees at least one read
        ' happened.
        Return DownloadOK

    End Function


End Module
End Namespace
