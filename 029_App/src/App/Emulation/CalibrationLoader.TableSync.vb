' Mirrors three shared ASAP3 lists in Asap3Shared (channels to write, calibration items read in a
' loop, calibration items to write) into dictionaries keyed by item name. The rest of the module
' can then look up each item's latest value, time, validity flag and emulatorLUN by name. Each
' sync method follows the same pattern. It clears its dictionary when the dictionary holds more
' entries than the source list, then walks the list. On first sight of a name it creates an entry
' with a descriptor built from CurrentDevice; after that it refreshes only the changing fields.
' ChannelEntry and AsapTreeReading are structures, so every update copies an entry out, edits it
' and writes it back.
Namespace App.Emulation
Partial Module CalibrationLoader

    '*************************************************************************************************
    '2024.02.22
    '**************************************************************************************************
    ' 20240206 https://www.epochconverter.com Unix Time to Current Local Time
    ' 1707231206      corrispondono a       2024-02-06 11:33:26 GMT   (2024 feb 6 11:33:26)
    '---------------------------------------------------------------------------
    ''' <summary>
    ''' Data di uno specifico canale.
    ''' Non e' necessario sincronizzare l'accesso perche'
    ''' viene letto solo dal thread di Main e scritto soltanto da altri thread.
    ''' </summary>
    ''' <remarks>20 02 10</remarks>
    Private Structure ChannelEntry
        ''' <summary>
        ''' Set only when the entry is created (1 in SyncWriteChannels); later refreshes leave it
        ''' unchanged.
        ''' </summary>
        Dim State As ChannelState
        ''' <summary>
        ''' Value, LastUpdated, IsActive and StatusCode are overwritten from the shared write list
        ''' on every sync; StatusCode takes the channel's emulatorLUN.
        ''' </summary>
        Dim Value As Double
        Dim LastUpdated As Date
        Dim IsActive As Boolean
        Dim StatusCode As Integer
        ''' <summary>
        ''' Descriptor is built once at creation, from CurrentDevice.channelsDictionary or as a
        ''' placeholder when the name is unknown, and is kept by later syncs.
        ''' </summary>
        Dim Channel As Asap3ClassLibrary.Asap3Channel
    End Structure


    ''' <summary>
    ''' 20 02 28
    ''' </summary>
    Private Sub SyncWriteChannels()
        Dim channel As Asap3ClassLibrary.Asap3Shared.AsapChannelType
        Dim elementoWorking As ChannelEntry
        Dim iSenderChannel As Integer

        ' The dictionary is only ever emptied here, when the write list now holds fewer channels
        ' than the dictionary has entries. With 5 entries and 3 channels, everything is cleared
        ' and the loop re-adds 3. With 2 entries and 3 channels, both are kept and the loop adds
        ' any name not yet present. Without this step, channels dropped from the list would stay
        ' in the dictionary.
        If ChannelEntriesAlt.Values.Count > Asap3ClassLibrary.Asap3Shared.WriteAsapChannels.Count Then
            ChannelEntriesAlt.Clear()
        End If

        ' 20240220
        ' ma volendo MTR PC puo' diventare Sender anche dell'ECU
        ' ma ad esempio mandando in vL array uno ZERO
        ' allora MTR PC non puo' piu' diventare sender dell'ECU
        ' a quel punto:
        ' - si puo' svuotare il dizionario
        ' - oppure si deve ricordare lista vuota e va ripulita appena il nuovo valore e' nuovo lista LETTURA
        For iSenderChannel = 0 To Asap3ClassLibrary.Asap3Shared.WriteAsapChannels.Count - 1
            channel = Asap3ClassLibrary.Asap3Shared.WriteAsapChannels(iSenderChannel)
            ' ContainsKey guards the Add below. A name that appears twice in the list is added on
            ' its first occurrence and refreshed on its second, instead of raising a duplicate-key
            ' error.
            If Not ChannelEntriesAlt.ContainsKey(channel.channelname) Then
                ' elementoWorking is reused across iterations, but this block assigns every field,
                ' so nothing carries over from the previous channel.
                With elementoWorking
                    .State = 1
                    .Value = channel.value
                    .LastUpdated = channel.readWriteTime
                    .IsActive = channel.validValue
                    .StatusCode = channel.emulatorLUN
                    ' Names known to the current device get a descriptor filled from the matching
                    ' channelsDictionary entry: name, unit, address, sizes, sign and float flags,
                    ' scaling, limits, increment and format.
                    If CurrentDevice.channelsDictionary.ContainsKey(channel.channelname) Then
                        .Channel = New Asap3ClassLibrary.Asap3Channel(
                                                                         CurrentDevice.channelsDictionary(channel.channelname).AsapName,
                                                                         CurrentDevice.channelsDictionary(channel.channelname).Unit,
                                                                         CurrentDevice.channelsDictionary(channel.channelname).Address,
                                                                         CurrentDevice.channelsDictionary(channel.channelname).Size,
                                                                         CurrentDevice.channelsDictionary(channel.channelname).NByteSingleValue,
                                                                         CurrentDevice.channelsDictionary(channel.channelname).IsSigned,
                                                                         CurrentDevice.channelsDictionary(channel.channelname).IsFloat,
                                                                         CurrentDevice.channelsDictionary(channel.channelname).Scaling,
                                                                         CurrentDevice.channelsDictionary(channel.channelname).MinimunValue,
                                                                         CurrentDevice.channelsDictionary(channel.channelname).MaximunValue,
                                                                         CurrentDevice.channelsDictionary(channel.channelname).MinimumIncrement,
                                                                         CurrentDevice.channelsDictionary(channel.channelname).Format)
                    Else
                        ' Unknown names still get an entry, so every channel in the list ends up
                        ' in the dictionary. Its descriptor shows the name followed by " ???",
                        ' with an empty unit, zero address and sizes, a new default ScaleConverter
                        ' and format "0.#".
                        .Channel = New Asap3ClassLibrary.Asap3Channel(channel.channelname + " " + "???", "", 0, 0, 0, False, False, New GallaNor.ScaleConverter, 0, 0, 0, "0.#")
                    End If
                End With
                ChannelEntriesAlt.Add(channel.channelname, elementoWorking)
            Else
                ' ChannelEntry is a structure, so this reads a copy, and only the assignment back
                ' at the end of the branch stores the new values. State and Channel are left as
                ' they were set at creation.
                elementoWorking = ChannelEntriesAlt(channel.channelname)
                elementoWorking.Value = channel.value
                elementoWorking.LastUpdated = channel.readWriteTime
                elementoWorking.IsActive = channel.validValue
                elementoWorking.StatusCode = channel.emulatorLUN
                ChannelEntriesAlt(channel.channelname) = elementoWorking
            End If
        Next

    End Sub


    '****************************************************************
    ''' <summary>
    ''' Data di una specifica calibration item.
    ''' Non e' necessario sincronizzare l'accesso perche'
    ''' viene letto solo dal thread di Main e scritto soltanto da altri thread.
    ''' </summary>
    Private Structure AsapTreeReading
        ''' <summary>
        ''' Set only at creation: 0 for entries made by SyncLoopReadingCalibrations and 1 for
        ''' entries made by SyncWriteCalibrations.
        ''' </summary>
        Dim Mode As ChannelState
        ''' <summary>
        ''' Taken from the item's FormattedStringValuesMatrix and replaced on each sync, together
        ''' with Timestamp, IsValid and Index (the item's emulatorLUN).
        ''' </summary>
        Dim ValueTable As String(,)
        Dim Timestamp As Date
        Dim IsValid As Boolean
        Dim Index As Integer
        ''' <summary>
        ''' Built once at creation, from CurrentDevice.calibrationItemsDictionary or as an empty
        ''' placeholder, and never refreshed afterwards.
        ''' </summary>
        Dim CalibrationItem As Asap3ClassLibrary.Asap3CalibrationItem

    End Structure

    '**************************************************************************************************************************


    ''' <summary>
    ''' 2024 02 10
    ''' 20 02 28
    ''' </summary>
    Private Sub SyncLoopReadingCalibrations()
        Dim calibrationItem As Asap3ClassLibrary.Asap3Shared.AsapCalibrationItemType
        Dim elementoWorking As AsapTreeReading
        ' --------------------------------------
        Dim iCalibrationitem As Integer

        ' Same shrink rule as SyncWriteChannels, applied to DeviceEntries and the loop-reading
        ' list. A shorter list empties the dictionary, and the loop then rebuilds it.
        If DeviceEntries.Values.Count > Asap3ClassLibrary.Asap3Shared.LoopReadingAsapCalibrationItems.Count Then
            DeviceEntries.Clear()
        End If

        For iCalibrationitem = 0 To Asap3ClassLibrary.Asap3Shared.LoopReadingAsapCalibrationItems.Count - 1
            calibrationItem = Asap3ClassLibrary.Asap3Shared.LoopReadingAsapCalibrationItems(iCalibrationitem)

            ' The first sighting of a name creates the entry with Mode 0. Later sightings go to
            ' the Else branch and update only the changing fields.
            If Not DeviceEntries.ContainsKey(calibrationItem.calibrationitemname) Then
                With elementoWorking
                    .Mode = 0
                    .ValueTable = calibrationItem.FormattedStringValuesMatrix
                    .Timestamp = calibrationItem.readWriteTime
                    .IsValid = calibrationItem.validValue
                    .Index = calibrationItem.emulatorLUN
                    ' Known items get a descriptor from the device definition's
                    ' CalibrationTypeIndex, FullAddress and DescriptorItem.
                    If CurrentDevice.calibrationItemsDictionary.ContainsKey(calibrationItem.calibrationitemname) Then
                        .CalibrationItem = New Asap3ClassLibrary.Asap3CalibrationItem(
                                                                                 CurrentDevice.calibrationItemsDictionary(calibrationItem.calibrationitemname).CalibrationTypeIndex,
                                                                                 CurrentDevice.calibrationItemsDictionary(calibrationItem.calibrationitemname).FullAddress,
                                                                                 CurrentDevice.calibrationItemsDictionary(calibrationItem.calibrationitemname).DescriptorItem)
                    Else
                        ' Unknown items get a placeholder with type index 0, address 0 and a new
                        ' descriptor object. Unlike the channel placeholder, it carries no trace
                        ' of the item name, so only the dictionary key identifies it.
                        .CalibrationItem = New Asap3ClassLibrary.Asap3CalibrationItem(0, 0, New GallaNor.OggettoDescrittoreClassFromDatabase)
                    End If
                End With
                DeviceEntries.Add(calibrationItem.calibrationitemname, elementoWorking)
            Else
                ' Copy, edit and write back, as for channels; without the assignment back into
                ' DeviceEntries the new values would be lost. Mode and CalibrationItem keep their
                ' values from creation.
                elementoWorking = DeviceEntries(calibrationItem.calibrationitemname)
                elementoWorking.ValueTable = calibrationItem.FormattedStringValuesMatrix
                elementoWorking.Timestamp = calibrationItem.readWriteTime
                elementoWorking.IsValid = calibrationItem.validValue
                elementoWorking.Index = calibrationItem.emulatorLUN
                DeviceEntries(calibrationItem.calibrationitemname) = elementoWorking
            End If
        Next
    End Sub


    '**************************************************************************************************************************

    ''' <summary>
    ''' 2024 02 10
    ''' </summary>
    Private Sub SyncWriteCalibrations()
        Dim calibrationItem As Asap3ClassLibrary.Asap3Shared.AsapCalibrationItemType
        Dim elementoWorking As AsapTreeReading
        ' --------------------------------------
        Dim iCalibrationitem As Integer

        ' Repeats the loop-reading logic with DeviceEntriesAlt, the write list and Mode 1. A
        ' change to either method usually needs the same change in the other.
        If DeviceEntriesAlt.Values.Count > Asap3ClassLibrary.Asap3Shared.WriteAsapCalibrationItems.Count Then
            DeviceEntriesAlt.Clear()
        End If

        For iCalibrationitem = 0 To Asap3ClassLibrary.Asap3Shared.WriteAsapCalibrationItems.Count - 1
            calibrationItem = Asap3ClassLibrary.Asap3Shared.WriteAsapCalibrationItems(iCalibrationitem)
            If Not DeviceEntriesAlt.ContainsKey(calibrationItem.calibrationitemname) Then
                With elementoWorking
                    ' Mode 1 separates these entries from the loop-reading ones, which use the
                    ' same structure with Mode 0.
                    .Mode = 1
                    .ValueTable = calibrationItem.FormattedStringValuesMatrix
                    .Timestamp = calibrationItem.readWriteTime
                    .IsValid = calibrationItem.validValue
                    .Index = calibrationItem.emulatorLUN
                    If CurrentDevice.calibrationItemsDictionary.ContainsKey(calibrationItem.calibrationitemname) Then
                        .CalibrationItem = New Asap3ClassLibrary.Asap3CalibrationItem(
                                                                                 CurrentDevice.calibrationItemsDictionary(calibrationItem.calibrationitemname).CalibrationTypeIndex,
                                                                                 CurrentDevice.calibrationItemsDictionary(calibrationItem.calibrationitemname).FullAddress,
                                                                                 CurrentDevice.calibrationItemsDictionary(calibrationItem.calibrationitemname).DescriptorItem)
                    Else
                        ' Same placeholder as for loop-read items with unknown names: type index
                        ' 0, address 0 and a new descriptor object.
                        .CalibrationItem = New Asap3ClassLibrary.Asap3CalibrationItem(0, 0, New GallaNor.OggettoDescrittoreClassFromDatabase)
                    End If
                End With
                DeviceEntriesAlt.Add(calibrationItem.calibrationitemname, elementoWorking)
            Else
                ' The structure is copied out here. The assignment back into DeviceEntriesAlt at
                ' the end of the branch is what stores the refreshed matrix, time, validity and
                ' emulatorLUN.
                elementoWorking = DeviceEntriesAlt(calibrationItem.calibrationitemname)
                elementoWorking.ValueTable = calibrationItem.FormattedStringValuesMatrix
                elementoWorking.Timestamp = calibrationItem.readWriteTime
                elementoWorking.IsValid = calibrationItem.validValue
                elementoWorking.Index = calibrationItem.emulatorLUN
                DeviceEntriesAlt(calibrationItem.calibrationitemname) = elementoWorking
            End If
        Next
    End Sub


End Module

End Namespace
