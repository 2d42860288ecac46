Imports LandaVik.LorneNex

Public Class CalibrationInfoType
	'MEMORIZZAZIONE PER I DATI GENERICI SCELTI DALLA PAGINA DI BUN CALIBRATION
	Public TabelType As Integer
	'DATI RELATIVI ALLA CALIBRATION TABLE SELECTED
	Public DeviceShortName_base As String
	Public DeviceCompleFileName_full As String
	Public Devicename As String
	Public ElfOriented As Boolean
	Public CalibrationDescriptorName As String
	Public CalibrationCategory As SoftwareCategory
	Public CalibrationExtensionWithoutStartingDot As String
	Public ProgressiveMemoryMapCalibration1BasedIndex As Integer
	Public num_bytes_tabella As Integer
	Public num_bytes_tabella_reali As Integer
	Public num_bytes_descrittore As Integer
	Public CalibrationOpenerFieldContent As String
	Public ContenutoCampoMapDcp As String
	Public Parola_richiesta As Boolean
	Public Property Parola_Ok As Boolean
	'TOP ADDRRESS IN PC RAM  OF THE DCM AREA LOADED INTO THE PC RAM
	'when elfOriented=True then this top address points to the selected calibration table on the pc
	'when elfOriented=False then top address of the full dcm
	'OR top address of legacy dcm file as im calibration (pc generated .txt)
	Public IndirizzoAssolutoInizioTab1 As AddressS
	'TOP ADDRRESS IN PC of mapDCP 
	'DcpIn DcpOut
	Public mapDcpOrLegacyDefaultAddress As AddressS
	'Top address of selected calibration table in PC mememory. It may coincide with IndirizzoAssolutoWwTabSelezionata
	Public IndirizzoAssolutoInizioTabSelezionata As AddressS
	'Top Calibration Working Table address
	Public IndirizzoAssolutoWwTabSelezionata As AddressS

	'PAUSA TRA DOWNLOAD E DOWNLOAD IN MS
	Public PausaFlag As Boolean
	'RITARDO PER DOWNLOAD STATICO
	'PIL NECESSARIO PER LA CONVERSIONE DI TUTTI I DATI IN TS (TABELLA CONVERSIONE)
	'INSIEME CON NUMI_PAGES PER IL DOWNLOAD DINAMICO:
	'VALORE ASSOLUTO DELLA PAUSA (MSEC) TRA LE PAGINE DI DOWNLOAD E PRENDE IN INGRESSO it can accept a negative value
	Public DD_ByteUpdateDelay As Long
	Public DD_PageSize As Integer
	'structural integrity of the maso proxy and further info such as the storage format of link parameters
	' device parameters has and has not been loaded
	Public DeviceParametersOk As Boolean
	'maximum amount of data which can be downloaded to a given ECU
	Public MaxDownloadBuffer As Integer
	Public Property ReadOnlyFlag As Boolean
	Public Binary_Format As Boolean

	' signals if the database associated to the calibration session of the given device is encrypted
	Public CurrentDatabaseIsEncrypted As Boolean

	' signals if the database associated to the calibration session of the given device is password protected
	Public CurrentDatabaseIsPasswordProtected As Boolean

	'COSTRUCTOR NB AD OGNI CALIBRATIONCLASS é ASSOCIATO UN DEVICEINTESO COME COPPIA NOME/CPUMODULANDO NELLA FORMA DI UNA STRINGA PER IL NOME O UN ELF PERCHE E' UNA CLASSE KEY PER DEI GESTIONALI OGNI TIPO DI CALIBRAZIONE E' UNICA
	'PER PROGETTO IN LETTURA E SCRITTURA (NB MATURANDO LA FINESTRA DI SELZIONE SI BLOCCA???) PER LA CALIBRAZIONE
	Public Sub New()
		Me.Initialize()
	End Sub

	''' <summary>
	''' Only the four address fields and Parola_Ok are set here. Every other field keeps its type
	''' default, so strings start as Nothing rather than "", numbers as 0 and flags as False.
	''' DD_ByteUpdateDelay, DD_PageSize and MaxDownloadBuffer are 0 until a caller assigns them.
	''' </summary>
	Private Sub Initialize()
		'MEMORIZZAZIONE DEI DATI GENERICI DELLA TABELLA CORRENTE NB IL PREFISSO CURRENT SIGNIFICA CHE SONO VARIABILI CHE NON SOFFRONO DELLE SCELTE DELL'UTENTE/HARDWARE
		'PERCHE RELATIVE A OGNI OGGETTO CALIBRAZIONE
		Me.TabelType = 0
		Me.IndirizzoAssolutoInizioTab1 = New AddressS
		Me.mapDcpOrLegacyDefaultAddress = New AddressS
		Me.IndirizzoAssolutoInizioTabSelezionata = New AddressS
		Me.IndirizzoAssolutoWwTabSelezionata = New AddressS
		Me.Parola_Ok = False
	End Sub

End Class
