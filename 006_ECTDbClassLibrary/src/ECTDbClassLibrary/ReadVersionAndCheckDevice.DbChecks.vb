' Brings the device's in-memory DataSet (_device.DeviceDataSet) to the table and column layout the
' current code expects, as part of the ReadVersionAndCheckDevice class. Each function checks
' tables and columns by name, then removes obsolete ones or adds missing ones. Every change is
' recorded by setting _device.ModificaInizialeStruttura to True and appending a line to
' _device.ModificaInizialeStruttura_string. Each function returns True only when it altered the
' DataSet. Some steps depend on _device.FileVers, _device.SignatureIsOk and _device.ElfOriented.
' The CalibrationGroups-to-Groups rename in RemoveObsoleteTablesAndColumns must run before
' AddMissingColumns if the renamed table is to receive its Notes column.
#Region "Imports"

Imports System.Data.OleDb
Imports System.Text
Imports DorroLio.LogModule
Imports GallaNor.CommonModuleAC
Imports TorriRix.StabHwSwConfigurationLibrary
Imports ECTSCUILibraryAC
Imports LandaVik.VersionModule
Imports AlreTec

#End Region

Namespace ECTDbClassLibrary
	Partial Public Class ReadVersionAndCheckDevice

		#Region "Declarations"

#End Region

		#Region "DbChecks"

		''' <summary>
		''' Drops tables and columns that are no longer used. Each drop sits behind a Contains
		''' check, so a DataSet that was already migrated passes through untouched and the function
		''' returns False. DataTableCollection.Remove and DataColumnCollection.Remove throw when the
		''' item still takes part in a relation or constraint, so any such link to these tables or
		''' columns has to be gone before this runs.
		''' </summary>
		Private Function RemoveObsoleteTablesAndColumns() As Boolean
			' Starts False and is set True by any step that changes the DataSet; it is never
			' reset, so a single change is enough for the function to return True.
			Dim updateDevice As Boolean = False

			If _device.DeviceDataSet.Tables.Contains("StackLevels") Then
				'elimina la tabella stacklevels
				_device.DeviceDataSet.Tables.Remove("StackLevels")
				updateDevice = True
				_device.ModificaInizialeStruttura = True
				' Each entry is prefixed with vbNewLine, so removing StackLevels and then
				' TabCan.ID appends the two lines " remove table StackLevels" and " remove field
				' ID" to whatever text the string already held.
				_device.ModificaInizialeStruttura_string += vbNewLine + " remove table StackLevels"
			End If

			If _device.DeviceDataSet.Tables.Contains("StackUnits") Then
				'elimina la tabella StackUnits
				_device.DeviceDataSet.Tables.Remove("StackUnits")
				updateDevice = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string += vbNewLine + " remove table StackUnits"
			End If

			If _device.DeviceDataSet.Tables.Contains("PrgKernelHeader") Then
				'elimina la tabella PrgKernelHeader
				_device.DeviceDataSet.Tables.Remove("PrgKernelHeader")
				updateDevice = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string += vbNewLine + " remove table PrgKernelHeader"
			End If

			If _device.DeviceDataSet.Tables.Contains("TabCanFW") Then
				'elimina la tabella TabCanFW
				_device.DeviceDataSet.Tables.Remove("TabCanFW")
				updateDevice = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string += vbNewLine + " remove table TabCanFW"
			End If

			If _device.DeviceDataSet.Tables.Contains("TabCanMap") Then
				'elimina la tabella TabCanMap
				_device.DeviceDataSet.Tables.Remove("TabCanMap")
				updateDevice = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string += vbNewLine + " remove table TabCanMap"
			End If

			If _device.DeviceDataSet.Tables.Contains("TabLearn") Then
				'elimina la tabella TabLearn
				_device.DeviceDataSet.Tables.Remove("TabLearn")
				updateDevice = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string += vbNewLine + " remove table TabLearn"
			End If

			If _device.DeviceDataSet.Tables.Contains("TabConfig") Then
				'elimina la tabella TabConfig
				_device.DeviceDataSet.Tables.Remove("TabConfig")
				updateDevice = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string += vbNewLine + " remove table TabConfig"
			End If

			' The TabCan columns are checked one by one, so a table that has lost only some of
			' them still has the rest removed; nothing happens when TabCan itself is missing.
			If _device.DeviceDataSet.Tables.Contains("TabCan") Then
				If _device.DeviceDataSet.Tables("TabCan").Columns.Contains("OLD_CanAdrProg") Then
					'elimina il campo OLD_CanAdrProg
					_device.DeviceDataSet.Tables("TabCan").Columns.Remove("OLD_CanAdrProg")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field OLD_CanAdrProg"
				End If
				If _device.DeviceDataSet.Tables("TabCan").Columns.Contains("ID") Then
					'elimina il campo ID
					_device.DeviceDataSet.Tables("TabCan").Columns.Remove("ID")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field ID"
				End If
				If _device.DeviceDataSet.Tables("TabCan").Columns.Contains("CanAdrProg") Then
					'elimina il campo CanAdrProg
					_device.DeviceDataSet.Tables("TabCan").Columns.Remove("CanAdrProg")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field CanAdrProg"
				End If
				If _device.DeviceDataSet.Tables("TabCan").Columns.Contains("TestIdDevice") Then
					'elimina il campo TestIdDevice
					_device.DeviceDataSet.Tables("TabCan").Columns.Remove("TestIdDevice")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field TestIdDevice"
				End If
				If _device.DeviceDataSet.Tables("TabCan").Columns.Contains("MapSwitch") Then
					'elimina il campo MapSwitch
					_device.DeviceDataSet.Tables("TabCan").Columns.Remove("MapSwitch")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field MapSwitch"
				End If
				If _device.DeviceDataSet.Tables("TabCan").Columns.Contains("MapDcp") Then
					'elimina il campo MapDcp
					_device.DeviceDataSet.Tables("TabCan").Columns.Remove("MapDcp")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field MapDcp"
				End If
			End If

			' Same per-column pattern for TabDownloadAddresses; AddDownloadAddressColumns later
			' adds a different set of columns to this same table.
			If _device.DeviceDataSet.Tables.Contains("TabDownloadAddresses") Then
				If _device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Contains("StStartAddress") Then
					'elimina il campo StStartAddress
					_device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Remove("StStartAddress")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field StStartAddress"
				End If
				If _device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Contains("StartAddress") Then
					'elimina il campo StartAddress
					_device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Remove("StartAddress")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field StartAddress"
				End If

				If _device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Contains("MaxSingleReadBytes") Then
					'elimina il campo MaxSingleReadBytes
					_device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Remove("MaxSingleReadBytes")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field MaxSingleReadBytes"
				End If
			End If

			' Removes the eight Stack* columns from Channels, each one independently and only when
			' present.
			If _device.DeviceDataSet.Tables.Contains("Channels") Then
				If _device.DeviceDataSet.Tables("Channels").Columns.Contains("StackName") Then
					'elimina il campo StackName
					_device.DeviceDataSet.Tables("Channels").Columns.Remove("StackName")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field StackName"
				End If
				If _device.DeviceDataSet.Tables("Channels").Columns.Contains("StackChNumber") Then
					'elimina il campo StackChNumber
					_device.DeviceDataSet.Tables("Channels").Columns.Remove("StackChNumber")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field StackChNumber"
				End If
				If _device.DeviceDataSet.Tables("Channels").Columns.Contains("StackUnitsCode") Then
					'elimina il campo StackUnitsCode
					_device.DeviceDataSet.Tables("Channels").Columns.Remove("StackUnitsCode")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field StackUnitsCode"
				End If
				If _device.DeviceDataSet.Tables("Channels").Columns.Contains("StackUserLevel") Then
					'elimina il campo StackUserLevel
					_device.DeviceDataSet.Tables("Channels").Columns.Remove("StackUserLevel")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field StackUserLevel"
				End If

				If _device.DeviceDataSet.Tables("Channels").Columns.Contains("StackG1") Then
					'elimina il campo StackG1
					_device.DeviceDataSet.Tables("Channels").Columns.Remove("StackG1")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field StackG1"
				End If

				If _device.DeviceDataSet.Tables("Channels").Columns.Contains("StackO1") Then
					'elimina il campo StackO1
					_device.DeviceDataSet.Tables("Channels").Columns.Remove("StackO1")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field StackO1"
				End If

				If _device.DeviceDataSet.Tables("Channels").Columns.Contains("StackG2") Then
					'elimina il campo StackG2
					_device.DeviceDataSet.Tables("Channels").Columns.Remove("StackG2")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field StackG2"
				End If

				If _device.DeviceDataSet.Tables("Channels").Columns.Contains("StackO2") Then
					'elimina il campo StackO2
					_device.DeviceDataSet.Tables("Channels").Columns.Remove("StackO2")
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove field StackO2"
				End If
			End If

			Dim BRISATIXVer As New BRISATIXVersion With {.Major = 4, .Minor = 8, .Build = 14, .Revision = 0}
			' Or evaluates both operands, so VersioneMinore_COMPLETA is called even when the
			' signature alone would decide. AndAlso then short-circuits, so Tables("MemoryMap") is
			' indexed only after Contains has confirmed the table exists.
			If (VersioneMinore_COMPLETA(_device.FileVers, BRISATIXVer) Or (Not _device.SignatureIsOk)) AndAlso _
				_device.DeviceDataSet.Tables.Contains("MemoryMap") AndAlso _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("EcuInfo") Then
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Remove("EcuInfo")
				updateDevice = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string += vbNewLine + "MemoryMap remove field EcuInfo"
			End If

			' The same BRISATIXVer instance is reused and reset to 4.11.12.0. The first comparison
			' has already run, so overwriting its fields does not affect that check.
			BRISATIXVer.Major = 4
			BRISATIXVer.Minor = 11
			BRISATIXVer.Build = 12
			BRISATIXVer.Revision = 0
			' Uses a different comparison helper from the EcuInfo check,
			' VersioneMinoreOUguale_COMPLETA, against 4.11.12.0. A failed signature again forces
			' this step whenever CalibrationGroups exists.
			If (VersioneMinoreOUguale_COMPLETA(_device.FileVers, BRISATIXVer) Or (Not _device.SignatureIsOk)) AndAlso _
				_device.DeviceDataSet.Tables.Contains("CalibrationGroups") Then
				'11/12/2014 in questa versione abbiamo cambiato il nome della tabella da CalibrationGroups a Groups: se sul device c'è ancora CalibrationGroups, la rinomino in Groups, e,
				'se non ci stava ancora, anche il campo CalibrationTypeID va eliminato
				updateDevice = True
				' There are two outcomes. When no Groups table exists, CalibrationGroups is
				' renamed in place, so its rows and remaining columns carry over under the new
				' name, and CalibrationTypeID is then removed from it. When Groups already exists,
				' Groups is kept as it is and CalibrationGroups is dropped together with its rows.
				' Either way the DataSet ends with exactly one of the two tables, named Groups.
				If _device.DeviceDataSet.Tables.Contains("Groups") = False Then
					' Renaming through TableName keeps the same DataTable object, so the lookup by
					' "Groups" just below finds it.
					_device.DeviceDataSet.Tables("CalibrationGroups").TableName = "Groups"
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " rename table CalibrationGroups to Groups"
					'elimino il campo CalibrationTypeID, perché c'è ancora un legame con la tabella CalibrationTypes
					If _device.DeviceDataSet.Tables("Groups").Columns.Contains("CalibrationTypeID") Then
						_device.DeviceDataSet.Tables("Groups").Columns.Remove("CalibrationTypeID")
						_device.ModificaInizialeStruttura = True
						_device.ModificaInizialeStruttura_string += vbNewLine + " remove fiels CalibrationTypeID"
					End If
				Else
					'se avevo sia CalibrationGroups che Groups, allora avevo messo per errore Groups nel db, però non cancello Groups, perché forse contiene
					'cose anche già customizzate, e forse recenti!!
					'cancello solo CalibrationGroups
					_device.DeviceDataSet.Tables.Remove("CalibrationGroups")
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + " remove table CalibrationGroups"
				End If

			End If

			' True when at least one table or column was removed or renamed.
			Return updateDevice
		End Function

		''' <summary>
		''' Adds columns that newer code expects and never touches existing ones. Each addition is
		''' guarded by Columns.Contains, so running the function twice adds nothing the second time.
		''' AggiungiCampo builds each DataColumn from a name, a numeric argument and a default, all
		''' passed through unchanged from here.
		''' </summary>
		Private Function AddMissingColumns() As Boolean
			Dim updateDevice As Boolean = False

			' Set True here and never changed in this method, so the checks on it below reduce to
			' the _device.ElfOriented test.
			Dim ElfOrientedDevice As Boolean = True
			For Each Tab As DataTable In _device.DeviceDataSet.Tables
				' Only tables whose names start with Calibration and contain neither Limits nor
				' Cuboids qualify. For example, CalibrationValues qualifies and CalibrationLimits
				' does not. Within those, only tables that have an OffsetByte column get the ASAP
				' columns.
				If Tab.TableName.StartsWith("Calibration") And Not Tab.TableName.Contains("Limits") And Not Tab.TableName.Contains("Cuboids") Then
					'l'aggiunta dei campi ASAPName e ASAP3UsesELFAddress va fatta solo sui db relativi a concetti ELF: tutti i db fatti allo stesso tempo, ma solo un deploy
					'contiene il concetto, quello di aprile2015
					'I db ELF hanno primo campo ASAPName
					If (Tab.Columns.Contains("OffsetByte")) Then
						If (Tab.Columns.Contains("ASAPName") = False) Then
							Tab.Columns.Add(AggiungiCampo("ASAPName", 10, Nothing))
							' The default is set after the column is added, so only rows created
							' later get the empty string. Rows already in the table keep whatever
							' value they received when AggiungiCampo's column was added.
							Tab.Columns("ASAPName").DefaultValue = ""
							updateDevice = True
							_device.ModificaInizialeStruttura = True
							_device.ModificaInizialeStruttura_string += vbNewLine + Tab.TableName + " add field ASAPName"
						End If

						' ASAP3UsesELFAddress is added only for ELF-oriented devices, while
						' ASAPName above is added to every qualifying table.
						If (_device.ElfOriented AndAlso Tab.Columns.Contains("ASAP3UsesELFAddress") = False) Then
							Tab.Columns.Add(AggiungiCampo("ASAP3UsesELFAddress", 1, False))
							Tab.Columns("ASAP3UsesELFAddress").DefaultValue = False
							updateDevice = True
							_device.ModificaInizialeStruttura = True
							_device.ModificaInizialeStruttura_string += vbNewLine + Tab.TableName + " add field ASAP3UsesELFAddress"
						End If

					End If
				End If
			Next

			' Every table with a FactoryName column, whatever its name, gets Validated when it is
			' missing; no default is set here beyond what AggiungiCampo provides.
			If _device.ElfOriented Then
				'aggiungo "Validated" a tutte le tabelle che hanno FactoryName (e quindi sono di ECUMEM)
				For Each Tab As DataTable In _device.DeviceDataSet.Tables
					If (Tab.Columns.Contains("FactoryName")) Then
						If (Tab.Columns.Contains("Validated") = False) Then
							Tab.Columns.Add(AggiungiCampo("Validated", 1, Nothing))
							updateDevice = True
							_device.ModificaInizialeStruttura = True
							_device.ModificaInizialeStruttura_string += vbNewLine + Tab.TableName + " add field Validated"
						End If
					End If
				Next
			End If


			' Groups is looked up by its current name, so a table renamed from CalibrationGroups
			' by RemoveObsoleteTablesAndColumns gets Notes only if that function ran first.
			If _device.DeviceDataSet.Tables.Contains("Groups") Then
				Dim Tab As DataTable = _device.DeviceDataSet.Tables("Groups")
				If Tab.Columns.Contains("Notes") = False Then
					'aggiungo il campo "Notes"
					Tab.Columns.Add(AggiungiCampo("Notes", 10, ""))
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + Tab.TableName + " add field Notes"
				End If
			End If

			' Channels gets GroupID, Notes and WriteDefaultValueIfDisabled on every device, and
			' Source only on ELF-oriented ones.
			If _device.DeviceDataSet.Tables.Contains("Channels") Then
				Dim Tab As DataTable = _device.DeviceDataSet.Tables("Channels")
				'aggiungo il campo "GroupID" a "Channels"
				If (Tab.Columns.Contains("GroupID") = False) Then
					Tab.Columns.Add(AggiungiCampo("GroupID", 10, ""))
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + Tab.TableName + " add field GroupID"
				End If

				If Tab.Columns.Contains("Notes") = False Then
					'aggiungo il campo "Notes"
					Tab.Columns.Add(AggiungiCampo("Notes", 10, ""))
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + Tab.TableName + " add field Notes"
				End If

				If Tab.Columns.Contains("WriteDefaultValueIfDisabled") = False Then
					'se non esiste lo aggiunge
					Tab.Columns.Add(AggiungiCampo("WriteDefaultValueIfDisabled", 1, False))
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + Tab.TableName + " add field WriteDefaultValueIfDisabled"
				End If

				If _device.ElfOriented Then
					'aggiungo "Source" a "Channels"
					If ElfOrientedDevice Then
						If Tab.Columns.Contains("Source") = False Then
							Tab.Columns.Add(AggiungiCampo("Source", 10, ""))
							updateDevice = True
							_device.ModificaInizialeStruttura = True
							_device.ModificaInizialeStruttura_string += vbNewLine + Tab.TableName + " add field Source"
						End If
					End If
				End If
			End If

			' For ELF-oriented devices, any Calibration* table gets Source when it has Address but
			' no Source. This includes the Limits and Cuboids tables excluded earlier. Channels is
			' handled above and does not start with Calibration, so the two Source additions never
			' target the same table.
			If _device.ElfOriented Then
				'aggiungo "Source" a tutte le "Calibration*" se contengono un indirizzo, ma non la source
				If ElfOrientedDevice Then
					For Each Tab As DataTable In _device.DeviceDataSet.Tables
						If Tab.TableName.StartsWith("Calibration") Then
							If Tab.Columns.Contains("Address") And Not Tab.Columns.Contains("Source") Then
								Tab.Columns.Add(AggiungiCampo("Source", 10, ""))
								updateDevice = True
								_device.ModificaInizialeStruttura = True
								_device.ModificaInizialeStruttura_string += vbNewLine + Tab.TableName + " add field Source"
							End If
						End If
					Next
				End If
			End If

			' CalibrationValues gets SubType and Var_RepresentationType, each with 0 passed as the
			' default and each checked independently of the other.
			If _device.DeviceDataSet.Tables.Contains("CalibrationValues") Then
				Dim Tab As DataTable = _device.DeviceDataSet.Tables("CalibrationValues")
				'CalibrationValues: "SubType", Var_RepresentationType
				If Tab.Columns.Contains("SubType") = False Then
					Tab.Columns.Add(AggiungiCampo("SubType", 3, 0))
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + Tab.TableName + " add field SubType"
				End If
				If Tab.Columns.Contains("Var_RepresentationType") = False Then
					Tab.Columns.Add(AggiungiCampo("Var_RepresentationType", 4, 0))
					updateDevice = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + Tab.TableName + " add field Var_RepresentationType"
				End If
			End If

			' True when any of the blocks above added a column.
			Return updateDevice
		End Function

		''' <summary>
		''' Touches no table and always returns False.
		''' </summary>
		Private Function NoChanges() As Boolean
			Dim updateDevice As Boolean = False
			'non serve più aggiungere "Validated" che era stato fatto in AddMissingColumns su tutti i db e che credevo potesse servire,
			'invece poi è stato tolto perché superfluo: ce l'hanno, solo che non lo usano
			Return updateDevice
		End Function


		''' <summary>
		''' Adds ASCII, MaxDownloadBuffer and Comparison to TabDownloadAddresses when they are
		''' missing. Each column is created with Nothing as its default, and then an explicit value
		''' is written into every existing row instead of relying on a column default.
		''' </summary>
		Private Function AddDownloadAddressColumns() As Boolean
			Dim updateDevice As Boolean = False

			'aggiunta campi ASCII, MaxDownloadBuffer, Comparison in TabDownloadAddresses
			'*****************************************************************
			If _device.DeviceDataSet.Tables.Contains("TabDownloadAddresses") Then
				If Not _device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Contains("ASCII") Then
					_device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Add(AggiungiCampo("ASCII", 4, Nothing))
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + "TabDownloadAddresses add field ASCII"
					' Back-fills every existing row with 0; an empty table just gets the new
					' column.
					For Each r As DataRow In _device.DeviceDataSet.Tables("TabDownloadAddresses").Rows
						r("ASCII") = 0
					Next
					updateDevice = True
				End If
				If Not _device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Contains("MaxDownloadBuffer") Then
					_device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Add(AggiungiCampo("MaxDownloadBuffer", 4, Nothing))
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + "TabDownloadAddresses add field MaxDownloadBuffer"
					' Existing rows get 8192. For example, a table with three address rows ends
					' with MaxDownloadBuffer = 8192 on all three, while rows added later get only
					' what AggiungiCampo set up.
					For Each r As DataRow In _device.DeviceDataSet.Tables("TabDownloadAddresses").Rows
						r("MaxDownloadBuffer") = 8192
					Next
					updateDevice = True
				End If
				If Not _device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Contains("Comparison") Then
					_device.DeviceDataSet.Tables("TabDownloadAddresses").Columns.Add(AggiungiCampo("Comparison", 1, Nothing))
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string += vbNewLine + "TabDownloadAddresses add field Comparison"
					' Existing rows get False, in the same way as the two columns above.
					For Each r As DataRow In _device.DeviceDataSet.Tables("TabDownloadAddresses").Rows
						r("Comparison") = False
					Next
					updateDevice = True
				End If
			End If

			' True only when at least one of the three columns was added; filling the rows never
			' sets it on its own.
			Return updateDevice

		End Function

#End Region

	End Class
End Namespace
