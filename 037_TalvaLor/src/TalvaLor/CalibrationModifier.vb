Imports GallaNor
Imports GallaNor.EvneZa
Imports System.Windows.Forms

Namespace TalvaLor
''' <summary>
''' The editing engine the calibration grids share (calibration editor, displays, ASAP3 server, main
''' menu). Each edit loads it with one table through InizializzaDati: the grid content
''' (ContenutoArray, cells (window, row, column) with row 0 holding the BP1 axis and column 0 the BP2
''' axis), the table bytes and the list of changed bytes. Grid_key_filter applies one edit to the
''' selected cells, RecuperaDatiModificati hands the results back, and the writing members send the
''' changed bytes to the ECU. Check_Parola_Tabelle guards a password-protected calibration.
''' </summary>
Public Class CalibrationModifier
    Implements IDisposable

    ''' <summary>
    ''' Set by the grids around a write, so their periodic communication check leaves the line alone.
    ''' </summary>
    Public SkipCommunicationCheckBecauseAWritingOperationIsBeingDone As Boolean

    ' Grid_key_filter modes, as the grids pass them.
    Private Const MODO_INTERPOLA_CON_RICHIESTA As Integer = 1
    Private Const MODO_CORREZIONE_ASSOLUTA As Integer = 2
    Private Const MODO_CORREZIONE_PERCENTUALE As Integer = 3
    Private Const MODO_VALORE_DIRETTO As Integer = 4
    Private Const MODO_INCREMENTO As Integer = 5
    Private Const MODO_DECREMENTO As Integer = 6
    Private Const MODO_INPUT_BOX As Integer = 7
    Private Const MODO_INTERPOLA_LINEARE As Integer = 8
    ''' <summary>
    ''' The grids pass 12 as the step selector while Shift (or Control) is held: the larger step.
    ''' </summary>
    Private Const PASSO_CON_SHIFT As Integer = 12
    ''' <summary>
    ''' Length of the table password the ECU keeps at the password address, and the attempts allowed.
    ''' </summary>
    Private Const LUNGHEZZA_PAROLA As Integer = 32
    Private Const TENTATIVI_PAROLA As Integer = 3
    Private Const ID_INPUTBOX_PAROLA As Short = 1

    Private ReadOnly _passwordComuni As New Dictionary(Of String, String)

    Private _finestra As Integer
    Private _info As CalibrationInfoType
    Private _modifiche As ModifiedByteInfo()
    Private _comm As VallaLin.SyneBex
    Private _oggetto As OggettoDescrittoreClass
    Private _applicationMenu As DataSet
    Private _commonMenu As DataSet
    Private _linguaSel As String
    Private _contenuto As ContenutoArray
    Private _tabella As Byte()
    Private _modificato As Boolean
    Private _lsbmsb As Boolean
    Private _selettorePasso As Integer
    Private _moltiplicatorePasso As Integer
    Private _primaRiga As Integer
    Private _primaColonna As Integer
    Private _righe As Integer
    Private _colonne As Integer

    ''' <summary>
    ''' The database manager, the agent, the calling tool's window name and its client id are the
    ''' tool's session; the editing needs none of them.
    ''' </summary>
    Public Sub New(ByVal in_RemoteDeviceManager As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal in_RemoteAgent As Remotable32AgentInterface.IRemotable32AgentInterface, ByVal in_WindowName As String, ByVal in_ClientID As Integer)
        _modifiche = New ModifiedByteInfo() {}
        _tabella = New Byte() {}
    End Sub

    ''' <summary>
    ''' Loads the table to edit (the device list, the editing control, the language index, the
    ''' breakpoint flag, the step size and the session data are the grids' own and not needed here).
    ''' The rows and columns from primaRiga/primaColonna up to righe/colonne
    ''' are the window RIMETTI_VALORI_DI_DEFAULT_ARRAY_IN_SELEZIONE restores; selettorePasso and
    ''' moltiplicatorePasso are the key state of the + and - steps (12 = Shift, then the acceleration).
    ''' </summary>
    Public Sub InizializzaDati(ByVal finestra As Integer, ByVal info As CalibrationInfoType, ByRef modifiche() As ModifiedByteInfo,
                               ByVal comm As VallaLin.SyneBex, ByVal devicesXml As ECTDbClassLibrary.JalvaNo, ByVal editor As Control,
                               ByVal oggetto As OggettoDescrittoreClass, ByVal applicationMenu As DataSet, ByVal commonMenu As DataSet,
                               ByVal linguaSel As String, ByVal indiceLingua As Integer, ByVal contenuto As ContenutoArray,
                               ByRef tabella() As Byte, ByRef modificato As Boolean, ByVal lsbmsb As Boolean,
                               ByVal selettorePasso As Integer, ByVal moltiplicatorePasso As Integer, ByVal primaRiga As Integer, ByVal primaColonna As Integer,
                               ByVal righe As Integer, ByVal colonne As Integer, ByVal bpModificabili As Boolean, ByVal passo As Integer,
                               ByVal passaggio As PassaggioDatiEditazioneCalibrazione)
        _finestra = finestra
        _info = info
        _modifiche = If(modifiche, New ModifiedByteInfo() {})
        _comm = comm
        _oggetto = oggetto
        _applicationMenu = applicationMenu
        _commonMenu = commonMenu
        _linguaSel = linguaSel
        _contenuto = contenuto
        _tabella = If(tabella, New Byte() {})
        _modificato = modificato
        _lsbmsb = lsbmsb
        _selettorePasso = selettorePasso
        _moltiplicatorePasso = Math.Max(1, moltiplicatorePasso)
        _primaRiga = primaRiga
        _primaColonna = primaColonna
        _righe = righe
        _colonne = colonne
    End Sub

    ''' <summary>
    ''' Hands back the grid content, the table bytes, the modified flag and the changed bytes (offsets
    ''' from the start of the table, with the value before the first change and the value now).
    ''' </summary>
    Public Sub RecuperaDatiModificati(ByRef contenuto As ContenutoArray, ByRef tabella() As Byte, ByRef modificato As Boolean, ByRef modifiche() As ModifiedByteInfo)
        contenuto = _contenuto
        tabella = _tabella
        modificato = _modificato
        modifiche = _modifiche
    End Sub

    ''' <summary>
    ''' Applies one edit to the selected cells (the current cell when nothing is selected) and returns
    ''' True when the table changed. Axis cells (row 0, column 0) change only while bpInModifica is set.
    ''' The scaling converts between the raw cell values and engineering values; minimo..massimo, when
    ''' they form a range, bound the result. The three boxes hold the typed absolute correction,
    ''' percentage and value. The interpolations use the corner values valoreRC1/valoreRC2 and the
    ''' breakpoint values of the first and last selected column (valoriBP1) and row (valoriBP2).
    ''' </summary>
    Public Function Grid_key_filter(ByVal owner As Form, ByVal bpInModifica As Boolean, ByVal modo As Integer,
                                    ByRef riga As Integer, ByRef colonna As Integer, ByRef scala As ScaleConverter,
                                    ByRef minimo As Double, ByRef massimo As Double, ByRef nomeVariabile As String, ByRef formato As String,
                                    ByRef unita As String, ByRef selezionati As List(Of GridBPsIndexes),
                                    ByRef valoreRC1 As Double, ByRef valoreRC2 As Double,
                                    ByRef nomeBP1RC1 As String, ByRef nomeBP1RC2 As String, ByRef formatoBP1 As String, ByRef valoriBP1() As Double,
                                    ByRef nomeBP2RC1 As String, ByRef nomeBP2RC2 As String, ByRef formatoBP2 As String, ByRef valoriBP2() As Double,
                                    ByVal correzioneAssoluta As ToolStripTextBox, ByVal correzionePercentuale As ToolStripTextBox,
                                    ByVal valoreDiretto As ToolStripTextBox) As Boolean
        If _contenuto Is Nothing OrElse _oggetto Is Nothing OrElse scala Is Nothing Then Return False
        If _info IsNot Nothing AndAlso _info.ReadOnlyFlag Then Return False

        Dim celle As New List(Of GridBPsIndexes)
        If selezionati IsNot Nothing Then celle.AddRange(selezionati)
        If celle.Count = 0 Then celle.Add(New GridBPsIndexes With {.Bp2Index_Base1 = riga, .Bp1Index_Base1 = colonna})
        Dim rettangolo As Boolean
        RiordinaSelezione(celle, rettangolo)
        celle.RemoveAll(Function(c) (c.Bp2Index_Base1 = 0 OrElse c.Bp1Index_Base1 = 0) AndAlso Not bpInModifica)
        If celle.Count = 0 Then Return False

        Dim nuovi(celle.Count - 1) As Double
        Dim primo As Double = ValoreIngegneristico(scala, celle(0))
        Dim ultimo As Double = ValoreIngegneristico(scala, celle(celle.Count - 1))
        Select Case modo
            Case MODO_CORREZIONE_ASSOLUTA, MODO_CORREZIONE_PERCENTUALE, MODO_VALORE_DIRETTO
                Dim casella As ToolStripTextBox = If(modo = MODO_CORREZIONE_ASSOLUTA, correzioneAssoluta, If(modo = MODO_CORREZIONE_PERCENTUALE, correzionePercentuale, valoreDiretto))
                If casella Is Nothing OrElse casella.Text.Trim = "" Then Return False
                Dim dato As Double = Val(casella.Text.Replace(",", "."))
                For i As Integer = 0 To celle.Count - 1
                    Dim attuale As Double = ValoreIngegneristico(scala, celle(i))
                    nuovi(i) = If(modo = MODO_CORREZIONE_ASSOLUTA, attuale + dato, If(modo = MODO_CORREZIONE_PERCENTUALE, attuale * (1 + dato / 100), dato))
                Next
            Case MODO_INCREMENTO, MODO_DECREMENTO
                Dim verso As Double = If(modo = MODO_INCREMENTO, 1, -1)
                For i As Integer = 0 To celle.Count - 1
                    Dim attuale As Double = ValoreIngegneristico(scala, celle(i))
                    If _oggetto.PercentChange Then
                        Dim perc As Double = If(_selettorePasso = PASSO_CON_SHIFT, _oggetto.IncrementoPercShift, _oggetto.IncrementoPercBase)
                        nuovi(i) = attuale * (1 + verso * perc * _moltiplicatorePasso / 100)
                    Else
                        Dim ing As Double = If(_selettorePasso = PASSO_CON_SHIFT, _oggetto.IncrementoIngShift, _oggetto.IncrementoIngBase)
                        If ing <= 0 Then ing = Math.Abs(scala.BintoingDouble_X(1, _oggetto.BytesSingolaVar, _oggetto.Signed) - scala.BintoingDouble_X(0, _oggetto.BytesSingolaVar, _oggetto.Signed))
                        nuovi(i) = attuale + verso * ing * _moltiplicatorePasso
                    End If
                Next
            Case MODO_INPUT_BOX
                Dim annullato As Boolean
                Dim testo As String = ChiediValore(owner, nomeVariabile, formato, unita, minimo, massimo, ValoreIngegneristico(scala, New GridBPsIndexes With {.Bp2Index_Base1 = riga, .Bp1Index_Base1 = colonna}), annullato)
                If annullato OrElse testo.Trim = "" Then Return False
                For i As Integer = 0 To celle.Count - 1
                    nuovi(i) = Val(testo.Replace(",", "."))
                Next
            Case MODO_INTERPOLA_CON_RICHIESTA, MODO_INTERPOLA_LINEARE
                If celle.Count < 2 Then Return False
                If modo = MODO_INTERPOLA_CON_RICHIESTA Then
                    Dim dati As New DatiInterpolazioneType With {
                        .Prompt = nomeVariabile, .OggettoInModifica = _oggetto, .Selezionati = celle, .val_min = minimo, .val_max = massimo,
                        .VALORE_RC1 = primo, .VALORE_RC2 = ultimo,
                        .RigCell1 = celle(0).Bp2Index_Base1, .ColCell1 = celle(0).Bp1Index_Base1,
                        .RigCell2 = celle(celle.Count - 1).Bp2Index_Base1, .ColCell2 = celle(celle.Count - 1).Bp1Index_Base1,
                        .VarName_BP1RC1 = nomeBP1RC1, .VarName_BP1RC2 = nomeBP1RC2, .Formato_BP1 = formatoBP1, .Valore_BP1RC = ValoriOUnoZero(valoriBP1),
                        .VarName_BP2RC1 = nomeBP2RC1, .VarName_BP2RC2 = nomeBP2RC2, .Formato_BP2 = formatoBP2, .Valore_BP2RC = ValoriOUnoZero(valoriBP2),
                        .Formato_VALORI = formato, .AsseCondiviso = _oggetto.AsseCondiviso}
                    Using richiesta As New FrmInterpInputBox
                        richiesta.CaricaDati(_applicationMenu, _commonMenu, _linguaSel, dati)
                        richiesta.ShowDialog(owner)
                        richiesta.RecuperaDati(dati)
                    End Using
                    If dati.cancel Then Return False
                    primo = dati.VALORE_RC1
                    ultimo = dati.VALORE_RC2
                    valoreRC1 = primo
                    valoreRC2 = ultimo
                End If
                For i As Integer = 0 To celle.Count - 1
                    nuovi(i) = primo + (ultimo - primo) * FrazioneInterpolazione(celle, i, valoriBP1, valoriBP2)
                Next
            Case Else
                Return False
        End Select

        Dim cambiato As Boolean = False
        For i As Integer = 0 To celle.Count - 1
            Dim valore As Double = nuovi(i)
            If minimo < massimo Then valore = Math.Min(massimo, Math.Max(minimo, valore))
            cambiato = ImpostaCella(celle(i).Bp2Index_Base1, celle(i).Bp1Index_Base1, scala.Ingtobin_X(valore, _oggetto.BytesSingolaVar, _oggetto.Signed)) Or cambiato
        Next
        If cambiato Then _modificato = True
        Return cambiato
    End Function

    ''' <summary>
    ''' Sorts the selection by row, then column, so the first and last entries are the two corners. The
    ''' flag tells whether the cells form a whole rectangle of more than one cell, which is what the
    ''' interpolation needs.
    ''' </summary>
    Public Sub RiordinaSelezione(ByRef selezionati As List(Of GridBPsIndexes), ByRef rettangolo As Boolean)
        rettangolo = False
        If selezionati Is Nothing Then Return
        Dim ordinati As List(Of GridBPsIndexes) = selezionati.Distinct.OrderBy(Function(c) c.Bp2Index_Base1).ThenBy(Function(c) c.Bp1Index_Base1).ToList
        selezionati.Clear()
        selezionati.AddRange(ordinati)
        If selezionati.Count < 2 Then Return
        Dim righe As Integer = selezionati.Max(Function(c) c.Bp2Index_Base1) - selezionati.Min(Function(c) c.Bp2Index_Base1) + 1
        Dim colonne As Integer = selezionati.Max(Function(c) c.Bp1Index_Base1) - selezionati.Min(Function(c) c.Bp1Index_Base1) + 1
        rettangolo = (righe * colonne = selezionati.Count)
    End Sub

    ''' <summary>
    ''' True when no cell of the table shows a value other than its default (the value the ECU or file
    ''' holds).
    ''' </summary>
    Public Function Vettore_immutato() As Boolean
        For Each c As GridBPsIndexes In CelleTabella(0, 0, _righe, _colonne)
            If _contenuto.Vettore_default(_finestra, c.Bp2Index_Base1, c.Bp1Index_Base1) <> _contenuto.Vettore_visualizzato(_finestra, c.Bp2Index_Base1, c.Bp1Index_Base1) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Undoes every change of the table: each cell gets its default value back.
    ''' </summary>
    Public Sub Annulla_modifiche_ARRAY()
        RimettiDefault(CelleTabella(0, 0, _righe, _colonne))
    End Sub

    ''' <summary>
    ''' Gives the cells of the loaded window (first row/column up to the row/column counts) their
    ''' default values back.
    ''' </summary>
    Public Sub RIMETTI_VALORI_DI_DEFAULT_ARRAY_IN_SELEZIONE()
        RimettiDefault(CelleTabella(_primaRiga, _primaColonna, _righe, _colonne))
    End Sub

    ''' <summary>
    ''' Writes the table to the ECU: only the bytes that differ from what the ECU holds (the default
    ''' values), or every byte when scritturaCompleta is set; a file's table (TabelType 0) is not written. The
    ''' written values become the defaults.
    ''' </summary>
    Public Function SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_CORE(ByVal owner As Form, ByVal scritturaCompleta As Boolean) As Boolean
        If _info Is Nothing OrElse _tabella.Length = 0 Then Return False
        Dim celle As List(Of GridBPsIndexes) = CelleTabella(0, 0, _righe, _colonne)
        ' Cells the grid changed directly (breakpoints added, the cells beside them) go into the table bytes; the
        ' cells ImpostaCella set are there already, so only the bytes that still differ are recorded.
        Dim prima() As Byte = CType(_tabella.Clone, Byte())
        For Each c As GridBPsIndexes In celle
            Dim visualizzato As Integer = _contenuto.Vettore_visualizzato(_finestra, c.Bp2Index_Base1, c.Bp1Index_Base1)
            If visualizzato <> _contenuto.Vettore_default(_finestra, c.Bp2Index_Base1, c.Bp1Index_Base1) Then ScriviValoreInTabella(_tabella, c.Bp2Index_Base1, c.Bp1Index_Base1, RawDaIntero(visualizzato))
        Next
        For k As Integer = 0 To _tabella.Length - 1
            If prima(k) <> _tabella(k) Then RegistraModifica(k, prima(k), _tabella(k))
        Next
        ' A table held whole (TabelType 0, a file's) has no device write: its bytes are already the table's.
        Dim esito As Boolean = _info.TabelType = 0
        If Not esito Then
            If _comm Is Nothing Then Return False
            Dim inCentralina() As Byte = CType(_tabella.Clone, Byte())
            For Each c As GridBPsIndexes In celle
                ScriviValoreInTabella(inCentralina, c.Bp2Index_Base1, c.Bp1Index_Base1, RawDaIntero(_contenuto.Vettore_default(_finestra, c.Bp2Index_Base1, c.Bp1Index_Base1)))
            Next
            _comm.SCO_EnWren()
            esito = ScriviParti(0, _tabella.Length, CType(_tabella.Clone, Byte()), inCentralina, 0, scritturaCompleta)
            _comm.SCO_DisWren()
        End If
        If esito Then
            For Each c As GridBPsIndexes In celle
                _contenuto.Vettore_default(_finestra, c.Bp2Index_Base1, c.Bp1Index_Base1) = _contenuto.Vettore_visualizzato(_finestra, c.Bp2Index_Base1, c.Bp1Index_Base1)
            Next
        End If
        Return esito
    End Function

    ''' <summary>
    ''' Writes to the ECU the bytes of nuovo that differ from vecchio, both read from baseIndice on for
    ''' dimensione bytes and standing at offset bytes from the start of the table, in runs of at most
    ''' one page, each read back to check it. Every written byte is recorded among the changes (and in
    ''' the table bytes when they cover it). Returns False at the first run that does not read back.
    ''' </summary>
    Public Function ScritturaDellePartiDiverse(ByVal offset As Long, ByVal dimensione As Integer, ByVal nuovo() As Byte, ByVal vecchio() As Byte, ByVal baseIndice As Integer) As Boolean
        Return ScriviParti(offset, dimensione, nuovo, vecchio, baseIndice, False)
    End Function

    ''' <summary>
    ''' ScritturaDellePartiDiverse; with tutte set every byte is written, and only the differing ones
    ''' are recorded.
    ''' </summary>
    Private Function ScriviParti(ByVal offset As Long, ByVal dimensione As Integer, ByVal nuovo() As Byte, ByVal vecchio() As Byte, ByVal baseIndice As Integer, ByVal tutte As Boolean) As Boolean
        Dim pagina As Integer = If(_info.DD_PageSize > 0, _info.DD_PageSize, 8)
        Dim pausa As Integer = CInt(Math.Max(0, Math.Min(1000, _info.DD_ByteUpdateDelay)))
        Dim inizioTabella As ULong = _info.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue
        Dim i As Integer = 0
        While i < dimensione
            If Not tutte AndAlso nuovo(baseIndice + i) = vecchio(baseIndice + i) Then
                i += 1
                Continue While
            End If
            Dim n As Integer = 1
            While i + n < dimensione AndAlso n < pagina AndAlso (tutte OrElse nuovo(baseIndice + i + n) <> vecchio(baseIndice + i + n))
                n += 1
            End While
            Dim indirizzo As ULong = CULng(CLng(inizioTabella) + offset + i)
            _comm.WriteCAN_XBasedBuffer(_info.Devicename, indirizzo, nuovo, baseIndice + i, n, 8, pausa)
            Dim riletti() As Byte = {}
            If Not _comm.SCO_ReadNBytesCAN(True, _info.Devicename, indirizzo, n, riletti) Then Return False
            For k As Integer = 0 To n - 1
                If riletti(k + 1) <> nuovo(baseIndice + i + k) Then Return False
                If nuovo(baseIndice + i + k) <> vecchio(baseIndice + i + k) Then RegistraModifica(CInt(offset) + i + k, vecchio(baseIndice + i + k), nuovo(baseIndice + i + k))
            Next
            i += n
        End While
        Return True
    End Function

    ''' <summary>
    ''' Remembers (or, with "", forgets) the password accepted for a device's calibration, so the
    ''' password check does not ask again. Tools call it with "" when another one reports a new
    ''' password.
    ''' </summary>
    Public Sub SetCommonPassword(ByVal deviceName As String, ByVal calibration1BasedIndex As Integer, ByVal password As String)
        Dim chiave As String = ChiaveParola(deviceName, calibration1BasedIndex)
        If password = "" Then
            _passwordComuni.Remove(chiave)
        Else
            _passwordComuni(chiave) = password
        End If
    End Sub

    ''' <summary>
    ''' Checks the table password the ECU keeps at indirizzoParola (LUNGHEZZA_PAROLA characters; empty,
    ''' zero or &HFF bytes mean no password). Without a password, or when the password remembered for
    ''' this device and table still matches (unless chiediSempre), it passes at once. Otherwise it asks
    ''' for the password, TENTATIVI_PAROLA times at most: parolaRichiesta tells it was asked,
    ''' parolaCambiata that the accepted password differs from the one remembered before (the caller
    ''' tells the other tools), limiteRaggiunto that the attempts ran out. A failed read of the ECU
    ''' fails the check.
    ''' </summary>
    Public Function Check_Parola_Tabelle(ByVal titolo As String, ByVal online As Boolean, ByVal comm As VallaLin.SyneBex, ByVal deviceName As String,
                                         ByVal indirizzoParola As ULong, ByVal indiceTabella As Short, ByVal menu As DataSet, ByVal linguaSel As String,
                                         ByVal chiediSempre As Boolean, ByRef parolaRichiesta As Boolean, ByRef parolaCambiata As Boolean,
                                         ByRef limiteRaggiunto As Boolean) As Boolean
        parolaRichiesta = False
        parolaCambiata = False
        limiteRaggiunto = False
        Dim letti() As Byte = {}
        If Not comm.SCO_ReadNBytesCAN(online, deviceName, indirizzoParola, LUNGHEZZA_PAROLA, letti) Then Return False
        Dim parola As String = System.Text.Encoding.ASCII.GetString(letti, 1, LUNGHEZZA_PAROLA).Replace(Chr(0), " ").Replace(Chr(255), " ").Trim
        If parola = "" Then Return True

        Dim chiave As String = ChiaveParola(deviceName, indiceTabella)
        Dim ricordata As String = ""
        _passwordComuni.TryGetValue(chiave, ricordata)
        If Not chiediSempre AndAlso ricordata = parola Then Return True

        parolaRichiesta = True
        For tentativo As Integer = 1 To TENTATIVI_PAROLA
            Dim annullato As Boolean
            Dim risposta As String = IxneLor.Dialogs.Gestione_InputBox(Nothing, titolo, menu, menu, linguaSel, ID_INPUTBOX_PAROLA, New String() {deviceName}, "", LandaVik.LorneNex.Parola_goodkey, annullato, True)
            If annullato Then Return False
            If risposta = parola Then
                parolaCambiata = (ricordata <> "" AndAlso ricordata <> risposta)
                _passwordComuni(chiave) = risposta
                Return True
            End If
        Next
        limiteRaggiunto = True
        Return False
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _passwordComuni.Clear()
        _contenuto = Nothing
        _tabella = New Byte() {}
        _modifiche = New ModifiedByteInfo() {}
    End Sub

#Region "Celle e byte della tabella"

    Private Shared Function ChiaveParola(ByVal deviceName As String, ByVal indice As Integer) As String
        Return UCase(Trim(deviceName)) & "|" & indice
    End Function

    Private Shared Function ValoriOUnoZero(ByVal valori() As Double) As Double()
        Return If(valori IsNot Nothing AndAlso valori.Length > 0, valori, New Double() {0})
    End Function

    ''' <summary>
    ''' The cells from (primaRiga, primaColonna) to (righe, colonne) that exist in the grid, cell (0,0)
    ''' left out.
    ''' </summary>
    Private Function CelleTabella(ByVal primaRiga As Integer, ByVal primaColonna As Integer, ByVal righe As Integer, ByVal colonne As Integer) As List(Of GridBPsIndexes)
        Dim celle As New List(Of GridBPsIndexes)
        If _contenuto Is Nothing Then Return celle
        For r As Integer = Math.Max(0, primaRiga) To Math.Min(righe, _contenuto.UBound_vettore_visualizzato(2))
            For c As Integer = Math.Max(0, primaColonna) To Math.Min(colonne, _contenuto.UBound_vettore_visualizzato(3))
                If r > 0 Or c > 0 Then celle.Add(New GridBPsIndexes With {.Bp2Index_Base1 = r, .Bp1Index_Base1 = c})
            Next
        Next
        Return celle
    End Function

    Private Sub RimettiDefault(ByVal celle As List(Of GridBPsIndexes))
        For Each c As GridBPsIndexes In celle
            If ImpostaCella(c.Bp2Index_Base1, c.Bp1Index_Base1, RawDaIntero(_contenuto.Vettore_default(_finestra, c.Bp2Index_Base1, c.Bp1Index_Base1))) Then _modificato = True
        Next
    End Sub

    Private Function ValoreIngegneristico(ByVal scala As ScaleConverter, ByVal cella As GridBPsIndexes) As Double
        Return scala.BintoingDouble_X(RawDaIntero(_contenuto.Vettore_visualizzato(_finestra, cella.Bp2Index_Base1, cella.Bp1Index_Base1)), _oggetto.BytesSingolaVar, _oggetto.Signed)
    End Function

    ''' <summary>
    ''' The grids keep raw values as Integer; a 4-byte raw value above Integer.MaxValue is kept by its
    ''' bit pattern.
    ''' </summary>
    Private Shared Function RawDaIntero(ByVal valore As Integer) As ULong
        Return If(valore < 0, CULng(CLng(valore) + &H100000000L), CULng(valore))
    End Function

    Private Shared Function InteroDaRaw(ByVal raw As ULong) As Integer
        Return If(raw > Integer.MaxValue, CInt(CLng(raw And &HFFFFFFFFUL) - &H100000000L), CInt(raw))
    End Function

    ''' <summary>
    ''' Where along the selection (0 at the first cell, 1 at the last) cell i lies: by breakpoint value
    ''' along the columns and along the rows, averaged when the selection spans both.
    ''' </summary>
    Private Function FrazioneInterpolazione(ByVal celle As List(Of GridBPsIndexes), ByVal i As Integer, ByVal valoriBP1() As Double, ByVal valoriBP2() As Double) As Double
        Dim frazioni As New List(Of Double)
        Dim c0 As Integer = celle(0).Bp1Index_Base1, c1 As Integer = celle(celle.Count - 1).Bp1Index_Base1
        Dim r0 As Integer = celle(0).Bp2Index_Base1, r1 As Integer = celle(celle.Count - 1).Bp2Index_Base1
        If c1 <> c0 Then frazioni.Add(Frazione(celle(i).Bp1Index_Base1 - c0, c1 - c0, valoriBP1))
        If r1 <> r0 Then frazioni.Add(Frazione(celle(i).Bp2Index_Base1 - r0, r1 - r0, valoriBP2))
        Return If(frazioni.Count = 0, 0, frazioni.Average)
    End Function

    ''' <summary>
    ''' The fraction of step k of n, by the breakpoint values when there is one for every step and they
    ''' differ at the ends, else by position.
    ''' </summary>
    Private Shared Function Frazione(ByVal k As Integer, ByVal n As Integer, ByVal valori() As Double) As Double
        If valori IsNot Nothing AndAlso valori.Length = Math.Abs(n) + 1 AndAlso valori(valori.Length - 1) <> valori(0) Then
            Return (valori(Math.Abs(k)) - valori(0)) / (valori(valori.Length - 1) - valori(0))
        End If
        Return k / n
    End Function

    ''' <summary>
    ''' Byte offset of a cell in the table, -1 when it has no bytes of its own. Within the object the
    ''' BP1 entries come first, then the BP2 entries (tables of more than one row), then the values row
    ''' by row; equispaced, virtual and shared axes keep no entries there.
    ''' </summary>
    Private Function OffsetCella(ByVal riga As Integer, ByVal colonna As Integer) As Integer
        Dim dimensione As Integer = _oggetto.BytesSingolaVar
        Dim inizio As Integer = _oggetto.byte_inizio.QByte
        Dim assiPropri As Boolean = Not (_oggetto.Equispaziato Or _oggetto.BpVirtuali Or _oggetto.AsseCondiviso Or _oggetto.ArrayConAssiCondivisi)
        Dim voceBP2 As Integer = If(_righe > 1, _righe, 0)
        If riga = 0 And colonna = 0 Then Return -1
        If Not assiPropri And (riga = 0 Or colonna = 0) Then Return -1
        If riga = 0 Then Return inizio + (colonna - 1) * dimensione
        If colonna = 0 Then Return If(voceBP2 > 0, inizio + (_colonne + riga - 1) * dimensione, -1)
        Dim primoValore As Integer = If(assiPropri, _colonne + voceBP2, 0)
        Return inizio + (primoValore + (riga - 1) * _colonne + (colonna - 1)) * dimensione
    End Function

    Private Sub ScriviValoreInTabella(ByVal tabella() As Byte, ByVal riga As Integer, ByVal colonna As Integer, ByVal raw As ULong)
        Dim offset As Integer = OffsetCella(riga, colonna)
        Dim dimensione As Integer = _oggetto.BytesSingolaVar
        If offset < 0 OrElse offset + dimensione > tabella.Length Then Return
        For k As Integer = 0 To dimensione - 1
            Dim b As Byte = CByte((raw >> (8 * k)) And &HFFUL)
            tabella(If(_lsbmsb, offset + k, offset + dimensione - 1 - k)) = b
        Next
    End Sub

    ''' <summary>
    ''' Sets a cell's raw value in the grid and in the table bytes, recording the changed bytes.
    ''' Returns True when the value changed.
    ''' </summary>
    Private Function ImpostaCella(ByVal riga As Integer, ByVal colonna As Integer, ByVal raw As ULong) As Boolean
        Dim nuovoValore As Integer = InteroDaRaw(raw)
        If _contenuto.Vettore_visualizzato(_finestra, riga, colonna) = nuovoValore Then Return False
        _contenuto.Vettore_visualizzato(_finestra, riga, colonna) = nuovoValore
        Dim prima() As Byte = CType(_tabella.Clone, Byte())
        ScriviValoreInTabella(_tabella, riga, colonna, raw)
        For k As Integer = 0 To _tabella.Length - 1
            If prima(k) <> _tabella(k) Then RegistraModifica(k, prima(k), _tabella(k))
        Next
        Return True
    End Function

    ''' <summary>
    ''' Adds a changed byte to the list; a byte already listed keeps its first "before" value.
    ''' </summary>
    Private Sub RegistraModifica(ByVal offset As Integer, ByVal prima As Byte, ByVal dopo As Byte)
        If offset >= 0 AndAlso offset < _tabella.Length Then _tabella(offset) = dopo
        For k As Integer = 0 To _modifiche.Length - 1
            If _modifiche(k).offset = offset Then
                _modifiche(k).valueAfter = dopo
                Return
            End If
        Next
        Array.Resize(_modifiche, _modifiche.Length + 1)
        _modifiche(_modifiche.Length - 1) = New ModifiedByteInfo With {.offset = offset, .valueBefore = prima, .valueAfter = dopo}
    End Sub

    ''' <summary>
    ''' Asks for a value, as the grids' own input boxes do: description, range and unit from this
    ''' class's texts, the current value proposed.
    ''' </summary>
    Private Function ChiediValore(ByVal owner As Form, ByVal nome As String, ByVal formato As String, ByVal unita As String,
                                  ByVal minimo As Double, ByVal massimo As Double, ByVal attuale As Double, ByRef annullato As Boolean) As String
        Dim testo As String = GallaNor.EvneZa.GetMenuItem(_applicationMenu, "CalibrationModifier", _linguaSel, "INPUT_BOX_DESCRIPTION") & " " & nome & vbCrLf & vbCrLf &
            GallaNor.EvneZa.GetMenuItem(_applicationMenu, "CalibrationModifier", _linguaSel, "INPUT_BOX_RANGE") & " (" & Trim(LandaVik.StringModule.FORMATTA_VALORE(minimo, formato)) & " ; " & Trim(LandaVik.StringModule.FORMATTA_VALORE(massimo, formato)) & ")" & vbCrLf & vbCrLf &
            GallaNor.EvneZa.GetMenuItem(_applicationMenu, "CalibrationModifier", _linguaSel, "INPUT_BOX_UNIT") & " " & unita
        Return IxneLor.CustomInputBoxModule.CustomInputBox(owner, _applicationMenu, _linguaSel, testo, nome, "", Trim(LandaVik.StringModule.FORMATTA_VALORE(attuale, formato)), annullato)
    End Function

#End Region

End Class
End Namespace
