Imports System.Runtime.InteropServices
Imports LandaVik.StringModule

''' <summary>
'''''ATTENTIONA
'''''ATTENTIONA
'''''ATTENTIONA
'''''ATTENTIONA
'''''ATTENTIONA
''' 
''' THE ORDER OF MEMBRES DEFINITION DO MATTER
''' DO NOT ALTER MEMBERS IN ANY PLACE OF HOW THEY ARE CLASSIFIED INTO SUBGROUPS
'''''ATTENTIONA
'''''ATTENTIONA
'''''ATTENTIONA
'''''ATTENTIONA
''' </summary>
''' <remarks></remarks>
Public Class DeviceMapClass
	Implements ICloneable
	''' <summary>
	''' Set to 4 by the constructor; nothing in this class changes it afterwards.
	''' </summary>
	Public Function GetStaticTableAddressSize() As Integer
		Return Me.m_StaticTableAddressSize
	End Function

	''' <summary>
	''' The four lookup tables must exist before ClearTS runs. Every device-name string starts as ""
	''' so the getters below never return Nothing before SetDevice is called.
	''' </summary>
	Public Sub New()
		Me.StaticTableStartAddress = New AddressS()
		' An upper bound of 30 gives 31 entries, indexes 0 to 30. The loop below sets each one to
		' "".
		Me.m_spok = New String(m_StaticTableVariableCounter) {}
		Me.m_StaticTableAddressSize = 4
		Me.StaticTableStartAddress.Initialize()
		Me.SourceErrorText = ""
		Me.SourceIDValue = ""
		Me.SourceIDName = ""

		Me.shortDeviceNameNOELFExt = ""
		Me.fullDeviceNameELFNameInclusedToBeUsedAsKey = ""
		Me.ELFFileFullName = ""
		Me.shortDeviceNameWITHOUTMULTIDEVICESPEC = ""
		Me.deviceSubFolderName = ""
		Me.fullDeviceNameELFNameEXCLUDED = ""
		Me.fullDeviceNameELFNameINCLUDED = ""
		Me.deviceEIDeviceNameEntry = ""
		Me.FullPathToTheDeviceEKFileWithoutMULTIDEVICE = ""
		Me.FullPathToTheDeviceEKFileTHATCANBEWITHMULTIDEVICE = ""
		Me.multidevicespec = ""

		Me.EFIDSingleValueDictionary = New Dictionary(Of String, DataRow)
		Me.EFIDCalibrationValuesDictionaries = New Dictionary(Of String, Dictionary(Of String, DataRow))
		Me.EFIDCalibrationCurvesDictionaries = New Dictionary(Of String, Dictionary(Of String, DataRow))
		Me.EFIDCalibrationMapsDictionaries = New Dictionary(Of String, Dictionary(Of String, DataRow))

		For i As Integer = 0 To UBound(Me.m_spok)
			Me.m_spok(i) = ""
		Next

		' ClearTS relies on the four dictionaries created above. On a new instance it has no
		' effect.
		Me.ClearTS()
	End Sub

	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
	Public Function Clone() As Object Implements System.ICloneable.Clone
		Return Me.MemberwiseClone()
	End Function

	Public Sub ClearTS()
		Me.EFIDSingleValueDictionary.Clear()
		Me.EFIDCalibrationValuesDictionaries.Clear()
		Me.EFIDCalibrationCurvesDictionaries.Clear()
		Me.EFIDCalibrationMapsDictionaries.Clear()
	End Sub

	''' <summary>
	''' Resolves a variable name to the fields of its row. Index comes back as -1 when nothing
	''' matches, as the row's TabAdr for a channel, and as 0 for a calibration entry. When nothing
	''' matches, Address, Size and SingleValueSize keep the values passed in. Names are matched
	''' case-sensitively against FactoryName.
	''' </summary>
	Public Sub GetVariableMapAT(ByVal Nome As String, ByVal NomeTabella As String, ByVal Descrittore As String, ByRef Index As Integer,
														   ByRef Address As ULong, ByRef Size As Integer, ByRef SingleValueSize As Integer)
		Dim dataRowARR(0) As System.Data.DataRow
		' Set before the Nothing check so that a Nothing name also reports -1.
		Index = -1

		'Verifica la validità delle stringhe
		If Nome Is Nothing Then
			Exit Sub
		End If

		' In Visual Basic a Nothing Descrittore compares equal to "", so it takes the same
		' branches as an empty one.
		Select Case NomeTabella
			Case "Channels"
				If Me.EFIDSingleValueDictionary.ContainsKey(Nome) = True Then
					dataRowARR(0) = Me.EFIDSingleValueDictionary.Item(Nome)
					' TabAdr, NByte and NBytesingleValue must hold values convertible to Integer,
					' because the assignment converts them implicitly.
					Index = dataRowARR(0).Item("TabAdr")
					Address = ValEsa(dataRowARR(0).Item("Address"))
					Size = dataRowARR(0).Item("NByte")
					SingleValueSize = dataRowARR(0).Item("NBytesingleValue")
				End If

			Case "CalibrationValues"
				' For a calibration table, an empty descriptor never matches and Index stays -1.
				If Descrittore <> "" Then
					If Me.EFIDCalibrationValuesDictionaries.ContainsKey(Descrittore) = True Then
						Dim dict As Dictionary(Of String, DataRow) = Me.EFIDCalibrationValuesDictionaries.Item(Descrittore)
						If dict.ContainsKey(Nome) = True Then
							dataRowARR(0) = dict.Item(Nome)
							Index = 0  'Index se lo prende dopo la lettura dal kernel
							Address = ValEsa(dataRowARR(0).Item("Address"))
							Size = dataRowARR(0).Item("NByte")
							SingleValueSize = dataRowARR(0).Item("NBytesingleValue")
						End If
					End If
				End If

			Case "CalibrationCurves"
				If Descrittore <> "" Then
					If Me.EFIDCalibrationCurvesDictionaries.ContainsKey(Descrittore) = True Then
						Dim dict As Dictionary(Of String, DataRow) = Me.EFIDCalibrationCurvesDictionaries.Item(Descrittore)
						If dict.ContainsKey(Nome) = True Then
							dataRowARR(0) = dict.Item(Nome)
							Index = 0  'Index se lo prende dopo la lettura dal kernel
							Address = ValEsa(dataRowARR(0).Item("Address"))
							Size = dataRowARR(0).Item("NByte")
							SingleValueSize = dataRowARR(0).Item("NBytesingleValue")
						End If
					End If
				End If

			Case "CalibrationMaps"
				If Descrittore <> "" Then
					If Me.EFIDCalibrationMapsDictionaries.ContainsKey(Descrittore) = True Then
						Dim dict As Dictionary(Of String, DataRow) = Me.EFIDCalibrationMapsDictionaries.Item(Descrittore)
						If dict.ContainsKey(Nome) = True Then
							dataRowARR(0) = dict.Item(Nome)
							Index = 0  'Index se lo prende dopo la lettura dal kernel
							Address = ValEsa(dataRowARR(0).Item("Address"))
							Size = dataRowARR(0).Item("NByte")
							SingleValueSize = dataRowARR(0).Item("NBytesingleValue")
						End If
					End If
				End If

			' For any other table name, channels are tried first. A channel hit ends the search
			' here, even if a calibration entry has the same name.
			Case Else
				If Me.EFIDSingleValueDictionary.ContainsKey(Nome) = True Then
					dataRowARR(0) = Me.EFIDSingleValueDictionary.Item(Nome)
					Index = dataRowARR(0).Item("TabAdr")
					Address = ValEsa(dataRowARR(0).Item("Address"))
					Size = dataRowARR(0).Item("NByte")
					SingleValueSize = dataRowARR(0).Item("NBytesingleValue")
					Exit Select
				End If

				'IN QUESTO CASO NOn SO A PRIOR QUAL E' LA LISTA CORRETTA
				'E PER CUI DEVO EFFETTUARE NELL'ORDINE LE VARIE
				'VERIFICHE
				If Descrittore = "" Then
					'SELEZIONO SU TUTTE LE TABELLE
					'DELLA LISTA CORRENTE CHANNELS--> FUNZIONAMENTO TIPO LEVEL3
					Dim Elm As Dictionary(Of String, DataRow)
					' With no descriptor, values of every calibration type are searched before any
					' curve, and curves before any map. The first match returns, so a name used in
					' several places resolves to the first one found.
					For Each Elm In Me.EFIDCalibrationValuesDictionaries.Values
						If Elm.ContainsKey(Nome) = True Then
							dataRowARR(0) = Elm.Item(Nome)
							Index = 0  'Index se lo prende dopo la lettura dal kernel
							Address = ValEsa(dataRowARR(0).Item("Address"))
							Size = dataRowARR(0).Item("NByte")
							SingleValueSize = dataRowARR(0).Item("NBytesingleValue")
							Return
						End If
					Next

					For Each Elm In Me.EFIDCalibrationCurvesDictionaries.Values
						If Elm.ContainsKey(Nome) = True Then
							dataRowARR(0) = Elm.Item(Nome)
							Index = 0  'Index se lo prende dopo la lettura dal kernel
							Address = ValEsa(dataRowARR(0).Item("Address"))
							Size = dataRowARR(0).Item("NByte")
							SingleValueSize = dataRowARR(0).Item("NBytesingleValue")
							Return
						End If
					Next

					For Each Elm In Me.EFIDCalibrationMapsDictionaries.Values
						If Elm.ContainsKey(Nome) = True Then
							dataRowARR(0) = Elm.Item(Nome)
							Index = 0  'Index se lo prende dopo la lettura dal kernel
							Address = ValEsa(dataRowARR(0).Item("Address"))
							Size = dataRowARR(0).Item("NByte")
							SingleValueSize = dataRowARR(0).Item("NBytesingleValue")
							Return
						End If
					Next

				Else
					'PER ORA NON CI SONO DESCRIZIONI
					'TIPO STATIC TABLE PER CUI IL PROBLEMA NNON SI PONE
					If Me.EFIDCalibrationValuesDictionaries.ContainsKey(Descrittore) = True Then
						' With a descriptor, only that calibration type is searched: values first,
						' then curves, then maps.
						Dim dict As Dictionary(Of String, DataRow) = Me.EFIDCalibrationValuesDictionaries.Item(Descrittore)
						If dict.ContainsKey(Nome) = True Then
							dataRowARR(0) = dict.Item(Nome)
							Index = 0  'Index se lo prende dopo la lettura dal kernel
							Address = ValEsa(dataRowARR(0).Item("Address"))
							Size = dataRowARR(0).Item("NByte")
							SingleValueSize = dataRowARR(0).Item("NBytesingleValue")
							Exit Sub
						End If

						'QUI E POSSIBILE IL PROBLEMA DI NOME UGUALE TRA DIVERSE LISTE ma STESSA TABELLA
						'IN QUESTO CASO NOn SO A PRIOR QUAL E' LA LISTA CORRETTA
						'E PER CUI DEVO EFFETTUARE NELL'ORDINE LE VARIE
						'VERIFICHE
						If Me.EFIDCalibrationCurvesDictionaries.ContainsKey(Descrittore) = True Then
							dict = Me.EFIDCalibrationCurvesDictionaries.Item(Descrittore)
							If dict.ContainsKey(Nome) = True Then
								dataRowARR(0) = dict.Item(Nome)
								Index = 0  'Index se lo prende dopo la lettura dal kernel
								Address = ValEsa(dataRowARR(0).Item("Address"))
								Size = dataRowARR(0).Item("NByte")
								SingleValueSize = dataRowARR(0).Item("NBytesingleValue")
								Exit Sub
							End If
							' ELVENODtbLoadMemoryMap adds each calibration type to all three tables
							' together, so after a load these nested key checks pass or fail
							' together.
							If Me.EFIDCalibrationMapsDictionaries.ContainsKey(Descrittore) = True Then
								dict = Me.EFIDCalibrationMapsDictionaries.Item(Descrittore)
								If dict.ContainsKey(Nome) = True Then
									dataRowARR(0) = dict.Item(Nome)
									Index = 0  'Index se lo prende dopo la lettura dal kernel
									Address = ValEsa(dataRowARR(0).Item("Address"))
									Size = dataRowARR(0).Item("NByte")
									SingleValueSize = dataRowARR(0).Item("NBytesingleValue")
									Exit Sub
								End If
							End If
						End If
					End If
				End If
		End Select
	End Sub


	''' <summary>
	''' Rebuilds every lookup table from LocalDataSet. It needs the tables Channels,
	''' CalibrationTypes, CalibrationValues, CalibrationCurves and CalibrationMaps. A row is kept
	''' when its Validated column is true, or when that column is absent. When databaseIsEncrypted
	''' is set, an Open column, if present, must also be true.
	''' </summary>
	Public Sub ELVENODtbLoadMemoryMap(ByVal LocalDataSet As System.Data.DataSet, ByVal databaseIsEncrypted As Boolean)
		Dim time0 As Long = My.Computer.Clock.TickCount
		' Clearing first lets the method run again on the same instance. Otherwise adding a
		' calibration type that already exists would throw, and channels from the earlier load
		' would remain.
		Me.ClearTS()
		Dim channtablests As System.Data.DataTable = LocalDataSet.Tables("Channels")
		Dim hasValidatedColCHAC As Boolean = channtablests.Columns.Contains("Validated")
		Dim hasOpenColCHAC As Boolean = channtablests.Columns.Contains("Open")
		For Each Row As System.Data.DataRow In channtablests.Rows
			Dim validated As Boolean
			'handling of the validated column
			If hasValidatedColCHAC = True Then validated = Row.Item("Validated") Else validated = True
			If databaseIsEncrypted = True Then
				If hasOpenColCHAC = True Then validated = validated And CBool(Row.Item("Open"))
			End If
			If validated = True Then
				'ensures unicity
				If Me.EFIDSingleValueDictionary.ContainsKey(CType(Row.Item("FactoryName"), String)) = False Then
					' When several kept rows share a FactoryName, the first one in table order
					' stays and the rest are ignored.
					Me.EFIDSingleValueDictionary.Add(CType(Row.Item("FactoryName"), String), Row)
				End If
			End If
		Next

		Dim caltypestsrows As System.Data.DataRowCollection = LocalDataSet.Tables("CalibrationTypes").Rows
		For Each Row As System.Data.DataRow In caltypestsrows
			' Each ID becomes the descriptor key used by GetVariableMapAT. A repeated ID makes the
			' Add calls below throw ArgumentException.
			Dim CurrentCalType As String = Row.Item("ID")
			' Single quotes are doubled as the DataTable.Select expression syntax requires, so an
			' ID of A'B becomes CalibrationTypeID='A''B'.
			Dim calTypeFilter As String = "CalibrationTypeID='" & Replace(CurrentCalType, "'", "''") & "'"

			'STOREs
			'lista di valori
			Dim ValuesDictionaryList As New Dictionary(Of String, System.Data.DataRow)
			'lista di curve
			Dim CurvesDictionaryList As Dictionary(Of String, DataRow)
			'lista di mappe
			Dim MapsDictionaryList As Dictionary(Of String, DataRow)

			Dim calvaluestsrows As System.Data.DataTable = LocalDataSet.Tables("CalibrationValues")
			Dim hasValidatedColCV As Boolean = calvaluestsrows.Columns.Contains("Validated")
			Dim hasOpenColCV As Boolean = calvaluestsrows.Columns.Contains("Open")
			For Each SinVal As DataRow In calvaluestsrows.Select(calTypeFilter)
				Dim validated As Boolean
				'handling of the validated column
				If hasValidatedColCV = True Then validated = SinVal.Item("Validated") Else validated = True
				If databaseIsEncrypted = True Then
					If hasOpenColCV = True Then validated = validated And CBool(SinVal.Item("Open"))
				End If
				If validated = True Then
					'ensures unicity
					If ValuesDictionaryList.ContainsKey(CType(SinVal.Item("FactoryName"), String)) = False Then
						ValuesDictionaryList.Add(CType(SinVal.Item("FactoryName"), String), SinVal)
					End If
				End If
			Next
			' Added even when empty, so every calibration type is present in all three tables.
			Me.EFIDCalibrationValuesDictionaries.Add(CurrentCalType, ValuesDictionaryList)


			CurvesDictionaryList = New Dictionary(Of String, System.Data.DataRow)
			Dim calcurvestsrows As System.Data.DataTable = LocalDataSet.Tables("CalibrationCurves")
			Dim hasValidatedColCC As Boolean = calcurvestsrows.Columns.Contains("Validated")
			Dim hasOpenColCC As Boolean = calcurvestsrows.Columns.Contains("Open")
			For Each Sinval As DataRow In calcurvestsrows.Select(calTypeFilter)
				Dim validated As Boolean
				'handling of the validated column
				If hasValidatedColCC = True Then validated = Sinval.Item("Validated") Else validated = True
				If databaseIsEncrypted = True Then
					If hasOpenColCC = True Then validated = validated And CBool(Sinval.Item("Open"))
				End If
				If validated = True Then
					'ensures unicity
					If CurvesDictionaryList.ContainsKey(CType(Sinval.Item("FactoryName"), String)) = False Then
						CurvesDictionaryList.Add(CType(Sinval.Item("FactoryName"), String), Sinval)
					End If
				End If
			Next
			Me.EFIDCalibrationCurvesDictionaries.Add(CurrentCalType, CurvesDictionaryList)


			MapsDictionaryList = New Dictionary(Of String, System.Data.DataRow)
			Dim calmapstsrows As System.Data.DataTable = LocalDataSet.Tables("CalibrationMaps")
			Dim hasValidatedColCMC As Boolean = calmapstsrows.Columns.Contains("Validated")
			Dim hasOpenColCMC As Boolean = calmapstsrows.Columns.Contains("Open")
			For Each Sinval As DataRow In calmapstsrows.Select(calTypeFilter)
				Dim validated As Boolean
				'handling of the validated column
				If hasValidatedColCMC = True Then validated = Sinval.Item("Validated") Else validated = True
				If databaseIsEncrypted = True Then
					If hasOpenColCMC = True Then validated = validated And CBool(Sinval.Item("Open"))
				End If
				If validated = True Then
					'ensures unicity
					If MapsDictionaryList.ContainsKey(CType(Sinval.Item("FactoryName"), String)) = False Then
						MapsDictionaryList.Add(CType(Sinval.Item("FactoryName"), String), Sinval)
					End If
				End If
			Next
			Me.EFIDCalibrationMapsDictionaries.Add(CurrentCalType, MapsDictionaryList)
		Next
		Dim time1 As Long = My.Computer.Clock.TickCount
	End Sub

	''' <summary>
	''' Splits a device file path into the names returned by the getters below. For
	''' dir\Eng#0x2.Elf.zr the results are: folder dir, extension .zr, key ENG#0X2.ELF, short name
	''' ENG#0X2, ELF part ELF, name without multidevice spec ENG, spec 0X2, and full paths
	''' dir\ENG.ELF.zr and dir\ENG#0X2.ELF.zr.
	''' </summary>
	Public Sub SetDevice(ByVal DatabaseNameIn As String)
		'SI MEMORIZZAA A MO DI ???PROXY?? IL PATH COMPLETO DEL DEVICE CORRENTE
		Me.deviceSubFolderName = System.IO.Path.GetDirectoryName(DatabaseNameIn)
		' The extension keeps its leading dot and original case, and is appended unchanged to both
		' full paths.
		Me.deviceEIDeviceNameEntry = System.IO.Path.GetExtension(DatabaseNameIn)
		'Attenzione potrei avere situazioni del tipo Device1.ZR.old allora anche il NAME essendo ottenuto by removing the last extension dal nome file ti torna Device1.ZR
		Dim CurrDevName As String = System.IO.Path.GetFileNameWithoutExtension(DatabaseNameIn)
		Me.fullDeviceNameELFNameInclusedToBeUsedAsKey = CurrDevName.ToUpper()
		' Only the first two dot-separated parts are used, so in A.B.C the C is dropped from the
		' ELF name. An empty part on either side makes the whole name the short name.
		Dim DevNameSplit() As String = Split(CurrDevName, ".", -1, CompareMethod.Binary)
		Me.ELFFileFullName = ""
		If DevNameSplit.Length > 1 Then
			If DevNameSplit(0).Length > 0 And DevNameSplit(1).Length > 0 Then
				Me.shortDeviceNameNOELFExt = DevNameSplit(0).ToUpper()
				Me.ELFFileFullName = DevNameSplit(1).ToUpper()
			Else
				Me.shortDeviceNameNOELFExt = CurrDevName.ToUpper()
			End If
		Else
			Me.shortDeviceNameNOELFExt = CurrDevName.ToUpper()
		End If
		' The search runs on a lowercased copy, so #0X matches too. Because pos must be above 0, a
		' name that starts with #0x is not split. The # itself goes to neither part.
		Dim pos As Integer = Me.shortDeviceNameNOELFExt.ToLower.LastIndexOf("#0x")
		If pos > 0 Then
			Me.shortDeviceNameWITHOUTMULTIDEVICESPEC = Me.shortDeviceNameNOELFExt.Substring(0, pos)
			Me.multidevicespec = Me.shortDeviceNameNOELFExt.Substring(pos + 1)
		Else
			Me.shortDeviceNameWITHOUTMULTIDEVICESPEC = Me.shortDeviceNameNOELFExt
			Me.multidevicespec = ""
		End If
		If Me.ELFFileFullName <> "" Then
			Me.fullDeviceNameELFNameEXCLUDED = Me.shortDeviceNameWITHOUTMULTIDEVICESPEC & "." & Me.ELFFileFullName
			Me.fullDeviceNameELFNameINCLUDED = Me.shortDeviceNameNOELFExt & "." & Me.ELFFileFullName
		Else
			Me.fullDeviceNameELFNameEXCLUDED = Me.shortDeviceNameWITHOUTMULTIDEVICESPEC
			Me.fullDeviceNameELFNameINCLUDED = Me.shortDeviceNameNOELFExt
		End If
		Me.FullPathToTheDeviceEKFileWithoutMULTIDEVICE = System.IO.Path.Combine(Me.deviceSubFolderName, Me.fullDeviceNameELFNameEXCLUDED & Me.deviceEIDeviceNameEntry)
		Me.FullPathToTheDeviceEKFileTHATCANBEWITHMULTIDEVICE = System.IO.Path.Combine(Me.deviceSubFolderName, Me.fullDeviceNameELFNameINCLUDED & Me.deviceEIDeviceNameEntry)
	End Sub

	Public Function GetDeviceKeyWithOrWithoutMultiDeviceId() As String
		' The short name, including any multidevice spec; SetDevice has already uppercased it.
		Return Me.shortDeviceNameNOELFExt.ToUpper()
	End Function

	Public Function GetDeviceNameELFNameINCLUDED() As String
		' Returns the key, not fullDeviceNameELFNameINCLUDED. The two differ when the name has
		' more than two dot parts: A.B.C gives A.B.C here and A.B in that field.
		Return (Me.fullDeviceNameELFNameInclusedToBeUsedAsKey)
	End Function

	Public Function GetDeviceNameWithoutELFPartAndWithoutMultiDeviceID() As String
		Return (Me.shortDeviceNameWITHOUTMULTIDEVICESPEC)
	End Function

	Public Function GetMultiDeviceSpec() As String
		Return Me.multidevicespec
	End Function

	Public Function GetDeviceDirectory() As String
		Return Me.deviceSubFolderName
	End Function

	Public Function GetDeviceFileRealName() As String
		Return (Me.fullDeviceNameELFNameEXCLUDED)
	End Function

	Public Function GetDeviceFileFullRealPathWithOUTMultiDeviceID() As String
		Return Me.FullPathToTheDeviceEKFileWithoutMULTIDEVICE
	End Function

	Public Function GetDeviceFileFullRealPathWITHMultiDeviceID() As String
		Return Me.FullPathToTheDeviceEKFileTHATCANBEWITHMULTIDEVICE
	End Function

	''' <summary>
	''' Returns the stored array itself, so changes made by the caller are seen by this instance.
	''' </summary>
	Public Function GetSpok() As String()
		Return Me.m_spok
	End Function
	''' <summary>
	''' Stores the reference as passed. Its length need not match the 31 entries the constructor
	''' creates.
	''' </summary>
	Public Sub SetSpok(value() As String)
		Me.m_spok = value
	End Sub

	'DATI RELATIVI ALLA MAPPA DEL DEVICE
	'sono variabili che non cambianoo con il Channel Selezionato
	'SONO GLI STESSI SIA PER EKe per EI
	'----------------------------------------
	Private multidevicespec As String
	Private shortDeviceNameNOELFExt As String
	Private fullDeviceNameELFNameInclusedToBeUsedAsKey As String
	Private ELFFileFullName As String
	Private shortDeviceNameWITHOUTMULTIDEVICESPEC As String
	Private deviceSubFolderName As String
	Private fullDeviceNameELFNameEXCLUDED As String
	Private fullDeviceNameELFNameINCLUDED As String
	Private deviceEIDeviceNameEntry As String
	Private FullPathToTheDeviceEKFileWithoutMULTIDEVICE As String
	Private FullPathToTheDeviceEKFileTHATCANBEWITHMULTIDEVICE As String
	''' <summary>
	''' Sets the upper bound of m_spok in the constructor.
	''' </summary>
	Const m_StaticTableVariableCounter As Integer = 30
	Private m_StaticTableAddressSize As Integer
	Public StRequestedLocation As Byte
	Public AddressMapLocation As Byte
	Public CpVersion As Byte

	Public FWVersionAddress As String
	'identification of the ecu
	Public SourceName As String
	Public SourceIDName As String
	Public SourceIDValue As String
	Public SourceIDSize As Integer
	Public SourceIDAddress As ULong
	Public SourceError As Integer
	Public SourceErrorText As String
	Public StaticTableStartAddress As AddressS
	' code blocks to execute might rearrange the following definitions. nEEd TO GET FROM cb the structure of the map and index in cb list
	' are these parameters channel dependant?
	' side alignment is a protocol property which impacts
	' code coherency in interaction with a given ecu
	' side alignement is now stored in ecubase and available to the complus component
	' lsbmsb, { TRUE MSB, FLS LSB when reading from bytes to size and FALSE LSB...MSB when filling the size from bytes
	' could be stored in map from the factory, 
	' MasterImage
	' Cb list to be executed to configure the .....
	Public LSBMSB As Boolean
	Public ForceTSAddressToMSBLSB As Boolean
	' if the ELF does not contain valid descriptor
	'      then all WW8 have to be transferred
	'Else then we can skip the one UP TO date
	Public ElfOriented As Boolean
	Public ElfIsFullyValidated As Boolean
	Public DescriptorsAreValidated As Boolean
	Public App_Extended_CAN_Id_Flag As Boolean
	Public Kernel_Extended_CAN_Id_Flag As Boolean
	Public DB_AnswerBaseCANId_Application As Integer
	Public DB_AnswerBaseCANId_Kernel As Integer
	Public DB_AskBaseCANId_Application As Integer
	Public DB_AskBaseCANId_Kernel As Integer
	Public Extended_CAN_Id_MS18BITS_Application As Integer
	Public Extended_CAN_Id_MS18BITS_Kernel_ToPC As Integer
	Public Extended_CAN_Id_MS18BITS_Kernel_ToECU As Integer
	'Access to kernel.
	'protocol
	' OBD, AnswerBaseCANId_Application, AskBaseCANId_Application answerbase canid askbase can id
	'      GMLAN, AnswerBaseCANId_Application, AskBaseCANId_Application example of gmln protocol spec
	'OBD AnswerBaseCANId_Kernel, AskBaseCANId_Kernel
	' with possibility to have gateway
	'         AnswerBaseCANId_Kernel, AskBaseCANId_Kernel with spec of kernel gateway
	'hence can be multi answer and requires multi ask in mems
	Public AnswerBaseCANId_Application As Integer
	Public AnswerBaseCANId_Kernel As Integer
	Public AskBaseCANId_Application As Integer
	Public AskBaseCANId_Kernel As Integer
	Public AskBaseCANId_Application_IDEFI As Integer
	Public AskBaseCANId_Kernel_IDEFI As Integer
	' ok, new kernel.......strLengtFields....CpuType more likely from CpuAddress %%%%%% %%%%% $$$$$$ %%%%%
	'                                                                                1    0    2     3
	Public NewKernel As Boolean
	Public KernelID As Byte
	Public ProtocolType As Byte
	Public FrameDelay As Integer
	' Strategies for checking and downloading can be adopted
	Public EcuInfo As String
	Public LineString_Application As String
	Public BitRate_Application As Integer
	Public DataBitRate_Application As Integer
	Public LineString_Kernel As String
	Public BitRate_Kernel As Integer
	Public DataBitRate_Kernel As Integer
	Public BitRateState_Application As Boolean
	Public BitRateState_Kernel As Boolean
	Public LineState_Application As Boolean
	Public LIneState_Kernel As Boolean

	'''''' It implements a limited set of functions of a variable registry backed by a tblsource
	Private EFIDSingleValueDictionary As Dictionary(Of String, System.Data.DataRow)
	Private EFIDCalibrationValuesDictionaries As Dictionary(Of String, Dictionary(Of String, System.Data.DataRow))
	Private EFIDCalibrationCurvesDictionaries As Dictionary(Of String, Dictionary(Of String, System.Data.DataRow))
	Private EFIDCalibrationMapsDictionaries As Dictionary(Of String, Dictionary(Of String, System.Data.DataRow))
	Private m_spok() As String

	''''''INSERISCO I PIù IMPORTANTI
	Public DevIDVar_AllMyChannelsAreWorking As Boolean

End Class
