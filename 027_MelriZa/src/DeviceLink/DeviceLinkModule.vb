' Links on-screen potentiometer controls to an external knob device, reached either through a TCP
' Host listener (ConnectionMode 1) or through a serial port owned by the MDI form.
' ReconnectIfNeeded opens or closes the link from LinkEnabled and from whether any pot control is
' updatable, and it flags ConfigPending so the per-slider scaling text built by BuildConfigString
' gets sent. PollSerialPort fills the shared ParameterWords or ExtendedValues arrays from the
' device reply, checks a one-byte checksum and sets DataValid. GetScaledValue and SetScaledValue
' convert between those raw words and control values. ConfigurePotRange, ApplyPotScaling and
' ComputeScalingLimits derive slider limits and tick spacing, while UpdatePotentiometerValue moves
' each slider from device memory or from a typed value.
Imports System.IO.Ports
Imports System.Text
Imports NetComm
Imports VallaLin
Imports GallaNor
Imports LandaVik
Imports MelriZa
Imports AppState
Imports App.Devices
Imports BitSequenceConversion
Imports Access
Imports ZenmeRix
Imports CalibrationNotifications
Imports Dialogs

Namespace DeviceLink
Module DeviceLinkModule


    ''' <summary>
    ''' Raw knob words for the serial link and for the non-interface read path. Every poll path
    ''' writes only slots 1 to 6, and SetScaledValue writes whichever index it is given.
    ''' </summary>
    Public ParameterWords(6) As UInt32
    ''' <summary>
    ''' Raw words from the TCP link. ParseFrame fills them from byte 4 onward, so slot 0 repeats the
    ''' frame's second header word.
    ''' </summary>
    Public ExtendedValues(6) As UInt32
    ''' <summary>
    ''' Last payload received from a client whose name begins with "EVK@". It is replaced whole on
    ''' each arrival and read only by ParseFrame.
    ''' </summary>
    Private receivedFrame() As Byte

    ''' <summary>
    ''' Raised by the data event and cleared only by ClearFrameReceived, which runs when the host is
    ''' reopened or when its last user leaves.
    ''' </summary>
    Private frameReceived As Boolean
    ''' <summary>
    ''' Holds the frame object that last triggered a calibration commit. The test is by reference,
    ''' so a new array with identical bytes commits again.
    ''' </summary>
    Private committedFrame() As Byte
    ''' <summary>
    ''' 1 selects the TCP host and every other value takes the serial path. SendConfigToDevice is
    ''' the exception: it acts only on 0 or 1.
    ''' </summary>
    Public ConnectionMode As Integer
    ''' <summary>
    ''' Reset to 0 by OpenConnection and set to 1 or 2 from the first byte of a serial reply. It
    ''' picks the status label suffix, the reply layout and the scaling formula.
    ''' </summary>
    Public ProtocolVariant As Integer 'identifica il tipo di mediatore off line
    ''' <summary>
    ''' Port the Host listens on, also shown in the status label.
    ''' </summary>
    Public TcpPort As Integer
    ''' <summary>
    ''' When False, polling clears DataValid and sliders are not moved. Serial errors on a port that
    ''' has vanished set it to False.
    ''' </summary>
    Public LinkEnabled As Boolean
    ''' <summary>
    ''' Gates opening, closing and port renaming. When False, the poll reads the knob values through
    ''' the server node instead of the device link.
    ''' </summary>
    Public InterfaceActive As Boolean
    ''' <summary>
    ''' Set only by ReconnectIfNeeded, after OpenConnection or CloseSerialPort.
    ''' </summary>
    Public ConnectionOpen As Boolean
    ''' <summary>
    ''' Cleared at the start of each PollSerialPort call and set again only when a reply passes its
    ''' checks. UpdateStoreCommand uses it to enable the store command.
    ''' </summary>
    Public DataValid As Boolean
    ''' <summary>
    ''' Set after a successful open. It is cleared when SendConfigToDevice reports success, either
    ''' from the poll or from RetryConfigSend.
    ''' </summary>
    Public ConfigPending As Boolean

    ''' <summary>
    ''' Created by OpenConnection in TCP mode; its events arrive through the handlers below.
    ''' RetryConfigSend and RetryTcpSend check it for Nothing before using it.
    ''' </summary>
    Private WithEvents KnobHost As Host

    ''' <summary>
    ''' Data from other senders is ignored. The array is kept as given and parsed later, during
    ''' PollSerialPort, by ParseFrame.
    ''' </summary>
    Private Sub KnobHost_DataReceived(ByVal From As String, ByVal Data() As Byte) Handles KnobHost.DataReceived

        If From.StartsWith("EVK@") Then
            receivedFrame = Data
            frameReceived = True
            SuperDebugPrint(CStr(My.Computer.Clock.TickCount) & " ricevuta riposta via tcp")
        End If

    End Sub

    Private Sub KnobHost_DataTransferred(ByVal [To] As String, ByVal Description As String, ByVal Data() As Byte) Handles KnobHost.DataTransferred

    End Sub

    ''' <summary>
    ''' Every new TCP connection gets the current scaling configuration. SendConfigToDevice sends to
    ''' the first user whose name starts with "EVK@", whichever user just connected.
    ''' </summary>
    Public Sub HandleConnection(ByVal From As String) Handles KnobHost.OnConnection

        SendConfigToDevice()

    End Sub

    ''' <summary>
    ''' Once no users remain, the flag is cleared so ParseFrame stops re-reading the last stale
    ''' frame and DataValid stays False.
    ''' </summary>
    Private Sub KnobHost_LostConnection(ByVal From As String) Handles KnobHost.LostConnection

        If KnobHost.Users.Count = 0 Then ClearFrameReceived()

    End Sub

    Private Sub KnobHost_ErrEncounter(ByVal Exception As System.Exception) Handles KnobHost.ErrEncounter

    End Sub

    ''' <summary>
    ''' Returns True without doing anything when InterfaceActive is False. In TCP mode it builds a
    ''' fresh Host on TcpPort and starts listening; otherwise it configures and opens the form's
    ''' serial port. It returns False when the computed COM name is not present on the machine or
    ''' when any step raises an error.
    ''' </summary>
    Public Function OpenConnection() As Boolean

        OpenConnection = True

        ' After an error, the handler sets the result to False and Resume Next carries on with the
        ' statement after the failing one. A failing Open therefore leaves the function returning
        ' False rather than throwing.
        On Error GoTo errPORTA_NON_VALIDA2

        ' Cleared so the variant is detected again from the first byte of the next serial reply.
        ProtocolVariant = 0

        If InterfaceActive = True Then

            If ConnectionMode = 1 Then 'ethernet "pot"

                ' Drops any frame left from an earlier session so ParseFrame does not read it.
                ClearFrameReceived()

                ' The same buffer sizes are set again before every send in SendConfigToDevice and
                ' SendIdentifyRequest.
                KnobHost = New Host(TcpPort) With {.SendBufferSize = 400, .ReceiveBufferSize = 64}
                KnobHost.StartConnection()
            Else
                ' Str puts a leading space before non-negative numbers, which Trim removes; for
                ' example, ColumnWidth 2 gives "COM3". SyncPortName and UpdateStatusLabel build
                ' the same name.
                Dim portaDefinita As String = "COM" & Trim(Str(DisplayState.ColumnWidth + 1))

                If My.Computer.Ports.SerialPortNames.Contains(portaDefinita) Then
                    Dim portaCOM As SerialPort
                    ' The port object belongs to the MDI form, so clearing the local variable
                    ' later leaves the port open on the form.
                    portaCOM = MdiController.MdiForm.GetPotSerialPort()

                    If InterfaceActive = True Then
                        If portaCOM.PortName <> portaDefinita Then
                            portaCOM.PortName = portaDefinita
                        End If
                    End If

                    ' RowHeight 1 gives 19200 baud; 0 and any other value give 9600. The frame
                    ' format is fixed at 8 data bits, no parity and one stop bit.
                    Select Case DisplayState.RowHeight
                        Case 0
                            portaCOM.BaudRate = 9600
                        Case 1
                            portaCOM.BaudRate = 19200
                        Case Else
                            portaCOM.BaudRate = 9600
                    End Select

                    portaCOM.Parity = Parity.None
                    portaCOM.DataBits = 8
                    portaCOM.StopBits = StopBits.One
                    ' A 1 ms read timeout. Reads in this module only ask for the count that
                    ' BytesToRead has already reported.
                    portaCOM.ReadTimeout = 1
                    portaCOM.WriteTimeout = 500
                    portaCOM.Open()

                    portaCOM = Nothing

                Else

                    ' The named port is missing, so nothing is opened.
                    OpenConnection = False
                End If

            End If

        End If

        Exit Function

errPORTA_NON_VALIDA2:
        OpenConnection = False
        Resume Next

    End Function

    ''' <summary>
    ''' Returns True when InterfaceActive is False or when closing works, and False only when
    ''' SerialPort.Close throws. In TCP mode it disconnects every user and closes the host, and that
    ''' path returns True.
    ''' </summary>
    Public Function CloseSerialPort() As Boolean

        If InterfaceActive = True Then

            If ConnectionMode = 1 Then 'ethernet "pot"

                DisconnectAllUsers()
            Else
                Dim portaCOM As SerialPort
                portaCOM = MdiController.MdiForm.GetPotSerialPort() 'MI COPIA IL RIFERIMENTO ALLA PORTA
                Try
                    portaCOM.Close()
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    Return False
                End Try
                portaCOM = Nothing
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Disconnects each listed user, then handles pending window messages with DoEvents before
    ''' closing the listener. Any messages queued by the disconnects are therefore processed before
    ''' CloseConnection.
    ''' </summary>
    Public Sub DisconnectAllUsers()

        For Each item As String In KnobHost.Users
            KnobHost.DisconnectUser(item)
        Next

        My.Application.DoEvents()
        KnobHost.CloseConnection(Nothing)

    End Sub

    ''' <summary>
    ''' Shows "PORT:&lt;TcpPort&gt; (POT)" in TCP mode or "COM:&lt;n&gt; (&lt;suffix&gt;)" on
    ''' serial, where the suffix depends on ProtocolVariant. Variant 0 leaves empty parentheses, for
    ''' example "COM:3 ()". The label is hidden while ConnectionOpen is False.
    ''' </summary>
    Public Sub UpdateStatusLabel()

        If ConnectionOpen Then
            If ConnectionMode = 1 Then
                MdiController.MdiForm.SBL_COMUNICAZIONE_POT.Text = "PORT:" & CStr(TcpPort) & " (POT)"

            Else
                Dim stringaSuffisso As String = ""
                If ProtocolVariant = 1 Then
                    stringaSuffisso = "AMC"
                ElseIf ProtocolVariant = 2 Then
                    stringaSuffisso = "ELVENO Virtual Knobs"
                ElseIf ProtocolVariant = 0 Then
                End If
                MdiController.MdiForm.SBL_COMUNICAZIONE_POT.Text = "COM:" & Trim(Str(DisplayState.ColumnWidth + 1)) & " (" & stringaSuffisso & ")"
            End If

            MdiController.MdiForm.SBL_COMUNICAZIONE_POT.Visible = True
        Else
            MdiController.MdiForm.SBL_COMUNICAZIONE_POT.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' Scans every loaded window that reports at least one object and returns True at the first
    ''' updatable pot control whose PotSliderID is below 7. Slider 7 and unloaded windows never
    ''' count. ReconnectIfNeeded and the poll use the result to decide whether the link is needed.
    ''' </summary>
    Public Function HasUpdatableControls() As Boolean

        Dim res As Boolean = False
        'se ho almeno un controllo modificabile in una qualsiasi finestra attrezzi deve essere verde
        Dim chi As Short
        Dim vrc As Integer
        For chi = 0 To CShort(UBound(DisplayState.FormStates))
            If DisplayState.FormStates(chi).Loaded Then
                'verifica variabili mod/non mod se ho almeno una var mod allora bottone abilitato
                vrc = DisplayState.FormStates(chi).QuantitaOggettiFinestra
                If vrc > 0 Then
                    Dim vrs As CtrlWinClass

                    For Each vrs In DisplayState.ControlCache(chi).Values
                        If vrs.CtrlAggiornabile Then
                            Select Case vrs.tipo

                                Case CtrlTypeEnum.CTRL_TIPO_POT
                                    If vrs.PotSliderID < 7 Then
                                        res = True
                                        ' Exit For inside the Select leaves the inner For Each;
                                        ' the check below then leaves the outer window loop.
                                        Exit For
                                    End If
                                Case Else
                            End Select

                        End If
                    Next
                    If res = True Then
                        Exit For
                    End If
                End If

            End If
        Next chi



        Return res

    End Function

    ''' <summary>
    ''' Pushes a fresh value into every updatable pot control of window wd; other control types are
    ''' skipped.
    ''' </summary>
    Public Sub RefreshWindowControls(ByVal wd As Short)

        Dim vrs As CtrlWinClass

        'ok mando i comandi per aggiornare tutti i controlli
        For Each vrs In DisplayState.ControlCache(wd).Values

            If vrs.CtrlAggiornabile Then
                Select Case vrs.tipo

                    Case CtrlTypeEnum.CTRL_TIPO_POT
                        UpdatePotentiometerValue(vrs)
                    Case Else
                End Select
            End If

        Next

    End Sub


    ''' <summary>
    ''' Picks the raw value for one pot control, converts it to signed when its representation is
    ''' signed, and moves the slider only while LinkEnabled is True. Slider 7 with a typed value
    ''' other than "NONE" takes that text. All other controls read device memory through the first
    ''' server node, and a failed or impossible read falls back to the control's default binary
    ''' value.
    ''' </summary>
    Public Sub UpdatePotentiometerValue(ByVal ctrl As CtrlWinClass)

        Dim valoreIndirizzoDel_Pot_Virtuale As Long = 0
        Dim letturaDaBufferOK As Boolean

        ' The real read address is resolved first when the stored one is not valid and the source
        ' is readable, so the read below uses a current address.
        If Not ctrl.VarAddressAndSize.AddressIsOk(DisplayState.IsTooltipShown) And Not ctrl.VarAddressAndSize.VarSource.Illeggibile() Then

            'leggo indirizzo reale lettura
            MdiController.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(DisplayState.IsTooltipShown, ctrl)
        End If

        Dim potVirtUnScaled As Double = DisplayState.DisplayForms(ctrl.windowindex).GetPointerValue(ctrl) - DisplayState.DisplayForms(ctrl.windowindex).GetMinLimit(ctrl)


        Dim letturaInOriginemFUunzione As UInt64
        Dim posizioneByteRiferimento As Integer

        ' Val reads the leading numeric part of the text, so "12abc" gives 12 and non-numeric text
        ' gives 0.
        If LinkEnabled = True And ctrl.PotSliderID = 7 And ctrl.LastF4ValorePotComeStringa_ING <> "NONE" Then

            'potVirtUnScaled viene preso dal campo Text di F4
            valoreIndirizzoDel_Pot_Virtuale = CLng(Val(ctrl.LastF4ValorePotComeStringa_ING))
            letturaDaBufferOK = True
        Else
            'AGGIORNA SEMPRE LA VARIABILE: IN CASO PERDA COMUNICAZIONE TORNA VISUALIZZAZIONE VAL RETTA
            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).StaticTableStartAddress.IsOK() = True Then
                Dim arrayByteArrivati As Byte()
                arrayByteArrivati = New Byte() {}

                ' A designed size of 0 means there is nothing to read, so the fallback value is
                ' used.
                If ctrl.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown) > 0 Then

                    ' The call fills its last three arguments by reference, but only the UInt64
                    ' result is used here. The Boolean return decides between that result and the
                    ' fallback.
                    letturaDaBufferOK = MdiController.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(DisplayState.IsTooltipShown, ctrl.DbMisBasePuro_get(), ctrl.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue(), ctrl.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown), posizioneByteRiferimento, letturaInOriginemFUunzione, arrayByteArrivati)

                    valoreIndirizzoDel_Pot_Virtuale = CLng(letturaInOriginemFUunzione) 'valoreIndirizzoDel_Pot_Virtuale viene preso se possibile dalla variabile
                Else
                    letturaDaBufferOK = False
                End If

            Else
                letturaDaBufferOK = False
            End If

        End If

        Dim valoreIndirizzoDel_Pot_VirtualeStravolto As Long

        If Not letturaDaBufferOK Then
            ' Used whenever a read step fails, so the slider shows the control's default rather
            ' than a stale value.
            valoreIndirizzoDel_Pot_VirtualeStravolto = CLng(ctrl.CustomDatoDefaultInBinario_positivo)
        Else
            valoreIndirizzoDel_Pot_VirtualeStravolto = valoreIndirizzoDel_Pot_Virtuale 'è l'ultima volta in cui posso ragionare in byte senza segno
        End If

        'TRASFORMA IL BYTE SENZA SEGNO IN VALORE 1BYTE CON SEGNO
        Dim byteSenzaSegno As UInt64 = CULng(valoreIndirizzoDel_Pot_VirtualeStravolto)
        Dim ilByteArrivatoPuoEssereNegativoOSenzaSegnoAL_Pont As Double


        ' Signed representations go through ToSignedValue with the variable's custom size;
        ' unsigned values pass through unchanged.
        If IsSigned(ctrl.RepresentationAndControlType) Then
            ilByteArrivatoPuoEssereNegativoOSenzaSegnoAL_Pont = BitSequenceHelper.ToSignedValue(CULng(valoreIndirizzoDel_Pot_VirtualeStravolto), CUShort(ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)))
        Else
            ilByteArrivatoPuoEssereNegativoOSenzaSegnoAL_Pont = valoreIndirizzoDel_Pot_VirtualeStravolto
        End If

        Dim potVirt As Long = CLng(ilByteArrivatoPuoEssereNegativoOSenzaSegnoAL_Pont)


        ' The value is computed even with the link off, but it is applied to the slider only when
        ' the link is on.
        If LinkEnabled = True Then
            DisplayState.DisplayForms(ctrl.windowindex).SetSliderValue(ctrl, potVirt)
        End If

    End Sub

    ''' <summary>
    ''' Does nothing while InterfaceActive is False. With updatable controls and LinkEnabled, it
    ''' opens a closed link, shows a message on failure, and flags ConfigPending once the link is
    ''' open. In every other case an open link is closed, and the status label is refreshed at the
    ''' end.
    ''' </summary>
    Public Sub ReconnectIfNeeded()


        If Not InterfaceActive Then Exit Sub

        Dim ElencoOka As Boolean = HasUpdatableControls()


        Dim ris As MsgBoxResult
        Dim mediatorOPenENonCosamOK As Boolean
        If ElencoOka Then
            If LinkEnabled Then
                If ConnectionOpen = False Then
                    If OpenConnection() Then
                        ConnectionOpen = True
                    Else
                        Dim Buttons(-1) As String
                        ' Shows message 13 of the language data set with an OK button and an empty
                        ' custom button list. ConnectionOpen stays False, so the next call tries
                        ' to open the link again.
                        ris = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 13, Buttons)
                        ConnectionOpen = False
                    End If
                End If

                If ConnectionOpen Then 'solo se l'apertura è andata a buon fine
                    ' The serial poll (variant 2) or RetryConfigSend then sends the configuration
                    ' and clears this flag.
                    ConfigPending = True
                End If
            Else
                If ConnectionOpen Then
                    'CHIUDI PORTA
                    'non devo dare nessun tipo di comando iniziale
                    mediatorOPenENonCosamOK = CloseSerialPort()
                    ConnectionOpen = False
                End If
            End If
        Else
            If ConnectionOpen Then
                'CHIUDI PORTA
                'non devo dare nessun tipo di comando iniziale


                mediatorOPenENonCosamOK = CloseSerialPort()

                ConnectionOpen = False

            End If
        End If
        UpdateStatusLabel()

    End Sub

    ''' <summary>
    ''' Recomputes range and ticks for every pot control in window wd, whether or not it is
    ''' updatable.
    ''' </summary>
    Public Sub ProcessPotentiometers(ByVal wd As Short)

        Dim ctrl As CtrlWinClass

        For Each ctrl In DisplayState.ControlCache(wd).Values

            Select Case ctrl.tipo

                Case CtrlTypeEnum.CTRL_TIPO_POT
                    ConfigurePotRange(wd, ctrl)
                Case Else
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Sets the structural limits from the byte width n that the comm object reports for the
    ''' control: 0 to 256^n-1 unsigned, or -256^n/2 to 256^n/2-1 signed. For example, n = 2 gives
    ''' 0..65535 or -32768..32767. Stored custom limits that fall outside those bounds once scaled
    ''' are pulled back to them, and then the slider range and ticks are applied.
    ''' </summary>
    Public Sub ConfigurePotRange(ByVal wd As Integer, ByRef ctrl As CtrlWinClass)

        Dim NumByteUtili As Integer = MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ctrl, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)

        Dim pcmin As Double = 0
        If IsSigned(ctrl.RepresentationAndControlType) Then

            'gestisce anche i sistemi a 8 12 16 bit
            '*******abbattimento soglia*****
            ctrl.RepresentationAndControlType = 256
            ' RaiseToPower returns 256 for a width of 0 and for any width above 4, so both cases
            ' give a signed minimum of -128.
            pcmin = -RaiseToPower(256, CUShort(NumByteUtili)) / 2
            '*******abbattimento soglia*****

        End If


        'gestisce anche i sistemi a 8 12 16 bit
        '*******elevazione soglia*****
        Dim pcmax As Double = RaiseToPower(256, CUShort(NumByteUtili)) - 1
        If IsSigned(ctrl.RepresentationAndControlType) Then

            ctrl.RepresentationAndControlType = 256
            pcmax = RaiseToPower(256, CUShort(NumByteUtili)) / 2 - 1

        End If

        'diventano lunghi perche' scala e offset possono essere/diventare floating
        ctrl.PotMinStrutturale_ING_scaled = pcmin
        ctrl.PotMaxStrutturale_ING_scaled = pcmax


        Dim mCustmin As Double 'minimo limite memorizzato custom, scalato
        Dim mCustmax As Double 'massimo limite memorizzato custom, scalato
        'custom
        mCustmin = ctrl.CustomScaling.BintoingDouble_X(ForcePositive(ctrl.PotMinStrutturale_ING_scaled, NumByteUtili, IsSigned(ctrl.RepresentationAndControlType)), NumByteUtili, IsSigned(ctrl.RepresentationAndControlType))
        mCustmax = ctrl.CustomScaling.BintoingDouble_X(ForcePositive(ctrl.PotMaxStrutturale_ING_scaled, NumByteUtili, IsSigned(ctrl.RepresentationAndControlType)), NumByteUtili, IsSigned(ctrl.RepresentationAndControlType))

        'potrebbe risultare PotLimMin_NOT_scaled minore del nuovo mCustmin
        'in questo caso risulta opportuno assegnare a PotLimMin_NOT_scaled il mCustmin
        Dim nuovoLimMinCustom As Double = ctrl.CustomScaling.BintoingDouble_X(ctrl.PotLimMinCustom_NOT_scaled, NumByteUtili, IsSigned(ctrl.RepresentationAndControlType))
        Dim nuovoLimMaxCustom As Double = ctrl.CustomScaling.BintoingDouble_X(ctrl.PotLimMaxCustom_NOT_scaled, NumByteUtili, IsSigned(ctrl.RepresentationAndControlType))
        ' A custom minimum below the scaled structural minimum is replaced by the structural
        ' minimum in its raw, non-negative form. The maximum is clamped the same way.
        If nuovoLimMinCustom < mCustmin Then
            ctrl.PotLimMinCustom_NOT_scaled = ForcePositive(ctrl.PotMinStrutturale_ING_scaled, NumByteUtili, IsSigned(ctrl.RepresentationAndControlType))
        End If
        If nuovoLimMaxCustom > mCustmax Then
            ctrl.PotLimMaxCustom_NOT_scaled = ForcePositive(ctrl.PotMaxStrutturale_ING_scaled, NumByteUtili, IsSigned(ctrl.RepresentationAndControlType))
        End If

        ' Runs last, so the slider range and ticks reflect any clamp made above.
        ApplyPotScaling(wd, ctrl)

    End Sub

    ''' <summary>
    ''' Gets the step and minor tick spacing from ComputeScalingLimits, which also sets the cursor
    ''' range, and then applies them to the slider.
    ''' </summary>
    Public Sub ApplyPotScaling(ByVal wd As Integer, ByVal ctrl As CtrlWinClass)

        Dim incrementoCorrente As Double
        Dim incrementoMM As Double

        ComputeScalingLimits(wd, ctrl, incrementoCorrente, incrementoMM)

        DisplayState.DisplayForms(wd).SetSnapInterval(ctrl, incrementoCorrente)
        DisplayState.DisplayForms(wd).SetMinorTickInterval(ctrl, incrementoMM)

    End Sub

    ''' <summary>
    ''' Uses the raw custom limits as the slider range; for signed controls they are first converted
    ''' as two's-complement values with a mask of 256^n-1, which is 65535 for n = 2. The minor tick
    ''' is one sixteenth of the range, rounded by CInt and at least 1. For example, 0..255 gives
    ''' 15.94, rounded to 16, while 0..7 gives 0.44, rounded to 0 and then raised to 1.
    ''' </summary>
    Public Sub ComputeScalingLimits(ByVal wd As Integer, ByVal ctrl As CtrlWinClass, ByRef incrementoCorrente As Double, ByRef incrementoMMNOT_scaled As Double)


        Dim MinOrigineCustomCurrentRal As Double
        Dim MaxOrigineCustomCurrentRal As Double
        Dim incrementoCorrente_ING_scaled As Double

        Dim NumByteUtili As Integer = MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ctrl, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)

        MinOrigineCustomCurrentRal = ctrl.PotLimMinCustom_NOT_scaled
        MaxOrigineCustomCurrentRal = ctrl.PotLimMaxCustom_NOT_scaled

        'aggiustamento MIN e MAX per trattamento negativi nel bus
        If IsSigned(ctrl.RepresentationAndControlType) Then

            CONV_COMP2_Limite_con_segno(MinOrigineCustomCurrentRal, CULng(Math.Pow(256, NumByteUtili) - 1))
            CONV_COMP2_Limite_con_segno(MaxOrigineCustomCurrentRal, CULng(Math.Pow(256, NumByteUtili) - 1))

        End If

        incrementoCorrente_ING_scaled = MaxOrigineCustomCurrentRal - MinOrigineCustomCurrentRal

        DisplayState.DisplayForms(wd).SetCursorRange(ctrl, MinOrigineCustomCurrentRal, MaxOrigineCustomCurrentRal)


        ' CInt rounds half to even, so a range of 40 (2.5) gives a tick of 2.
        incrementoMMNOT_scaled = CInt((MaxOrigineCustomCurrentRal - MinOrigineCustomCurrentRal) / 16) 'incremento 1/16
        If incrementoMMNOT_scaled = 0 Then
            incrementoMMNOT_scaled = 1
        End If

        ' The snap step is fixed at 1 raw unit whatever the range.
        incrementoCorrente = 1

    End Sub

    ''' <summary>
    ''' Runs only when the reference channel name is valid for the control's device and the
    ''' correction type is still unknown (negative). It loads the window's device database and
    ''' selects matching rows from its Channels table. When exactly one row matches, that row's
    ''' CorrectionType is copied into the control.
    ''' </summary>
    Public Sub ResolveReferenceChannel(ByRef controllo_potenziometro As CtrlWinClass, ByRef transp As Controllo_tipo_potenziometro)


        Dim bool As Boolean
        Dim elfOriented As Boolean = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(controllo_potenziometro.DbMisBasePuro_get()).ElfOriented
        Dim NomeReferenceChannel As String = transp.DataRow_ReferenceChannel.TemporaryReferenceChannelID

        'cerco il nome canale corretto attingendo alle variabili in eccesso DB

        If MdiController.ServerNodes(0).ECTCommObj.StoElfNameValidoRigido(controllo_potenziometro.DbMisBasePuro_get(), NomeReferenceChannel) And controllo_potenziometro.CorrectionTypeDaDDBReadOnly < 0 Then

            ' SetCurrentDtb reports whether the control's device database could be set on the
            ' window; nothing else runs when it fails.
            bool = DisplayState.FormStates(controllo_potenziometro.windowindex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, controllo_potenziometro.DbMisCompleto_get(), MdiController.DeviceXmlStore)
            If bool Then

                Dim ARRAYtmp As DataRow()

                Dim tabella As DataTable = DisplayState.FormStates(controllo_potenziometro.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("Channels")
                If elfOriented Then

                    ' Single quotes are doubled for DataTable.Select syntax, so a name O'X becomes
                    ' 'O''X' in the filter.
                    Dim nomeFiltro As String = Replace(NomeReferenceChannel, "'", "''")
                    Dim SelectString As String
                    If controllo_potenziometro.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                        ' Pot controls match channels with an odd Type and other controls an even
                        ' Type. The extra filters are added only when their columns exist, and the
                        ' Open filter only for an encrypted database.
                        SelectString = "FactoryName = '" & nomeFiltro & "' AND (Type % 2 = 1)"

                    Else
                        SelectString = "FactoryName = '" & nomeFiltro & "' AND ((Type % 2 = 0))"
                    End If

                    If tabella.Columns.Contains("Validated") Then
                        SelectString = SelectString & " AND (Validated=true)"
                    End If

                    If tabella.Columns.Contains("Open") Then
                        If DisplayState.FormStates(controllo_potenziometro.windowindex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted = True Then
                            SelectString = SelectString & " AND (Open = True)"
                        End If
                    End If


                    ARRAYtmp = tabella.Select(SelectString)
                    RiduciRigheInBaseACase2(ARRAYtmp, "FactoryName", NomeReferenceChannel, True, elfOriented)
                Else
                    ' The name goes into the filter without quotes and is compared as written; for
                    ' example, name 12 gives (TabAdr=12).
                    Dim SelectString As String = "(TabAdr=" & NomeReferenceChannel & ")"
                    If tabella.Columns.Contains("Open") Then
                        If DisplayState.FormStates(controllo_potenziometro.windowindex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted = True Then
                            SelectString = SelectString & " AND (Open = True)"
                        End If
                    End If

                    ARRAYtmp = tabella.Select(SelectString)
                End If



                'prelevo dal database la category a esso associata
                'verifico se c'è una sola riga

                If ARRAYtmp.Length = 1 Then
                    'qui la sola ARRAYtmp ha 1 elemento per cui prendo dalla riga l'unico valore che mi interessa
                    If tabella.Columns.Contains("CorrectionType") Then
                        controllo_potenziometro.CorrectionTypeDaDDBReadOnly = CInt(ARRAYtmp(0).Item("CorrectionType"))
                    Else

                        ' When the column is missing, it is added through AggiungiCampo so later
                        ' lookups find it, and both the control and the row get 0.
                        tabella.Columns.Add(AggiungiCampo("CorrectionType", 4, Nothing))
                        controllo_potenziometro.CorrectionTypeDaDDBReadOnly = 0 'prendo PRIMA il valore del CorrectionTypeDaDDBReadOnly e poi lo aggiorno
                        ARRAYtmp(0).Item("CorrectionType") = CStr(controllo_potenziometro.CorrectionTypeDaDDBReadOnly) 'lo aggiorno così ho il valore corretto

                    End If

                Else

                    ' With zero or several matching rows, the reference channel is reset to an
                    ' empty channel.
                    transp.DataRow_ReferenceChannel.InitAsChannel("", Nothing, "", False, DisplayState.LanguageIndex, False, "")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the store command when CheckCalibrationFlags reports it visible. It enables the
    ''' command only while DataValid is True and no notifier tick is pending. A pending tick older
    ''' than 5000 ms is cleared here, so the command can enable again on a call made at least 5 s
    ''' after the notifier set it.
    ''' </summary>
    Public Sub UpdateStoreCommand()
        Dim AxlOn As Boolean, visb As Boolean

        PotentiometerCalibrationModule.CheckCalibrationFlags(AxlOn, visb)

        If WindowMessageNotifier.PendingTickCount > 0 Then
            If My.Computer.Clock.TickCount - WindowMessageNotifier.PendingTickCount > 5000 Then
                WindowMessageNotifier.PendingTickCount = 0
            End If
        End If

        MdiController.MdiForm.StoreCommandVisible = visb
        ' The property is written only when the computed state differs from the current one.
        If MdiController.MdiForm.StoreCommandEnabled <> (DataValid And visb And WindowMessageNotifier.PendingTickCount = 0) Then
            MdiController.MdiForm.StoreCommandEnabled = DataValid And visb And WindowMessageNotifier.PendingTickCount = 0
        End If
        MdiController.MdiForm.LogSeparator.Visible = visb
    End Sub
    ''' <summary>
    ''' Locks or unlocks the pot controls according to LinkEnabled.
    ''' </summary>
    Public Sub UpdateDisplayState()
        If LinkEnabled = True Then
            MainModule.SetPotentiometerUnlocked()
        Else
            MainModule.SetPotentiometerLocked()
        End If
    End Sub
    ''' <summary>
    ''' torna true se ho la possibilita di colloquiare con quella variabile
    ''' </summary>
    Public Function HasCalibrationPassword(ControlloPot As CtrlWinClass) As Boolean

        Dim ris As Boolean

        ' Both operands of And are evaluated. The result is True only with a non-empty store
        ' descriptor name and the password flag set.
        ris = ControlloPot.StoreDescriptorName <> "" And ControlloPot.PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk
        Return ris

    End Function

    Public Sub ClearFrameReceived()

        frameReceived = False

    End Sub

    ''' <summary>
    ''' Decodes the last TCP frame: two machine-order UInt32 header words at bytes 0 and 4, then up
    ''' to seven UInt32 values from byte 4 onward into ExtendedValues. Only frames of at least 8
    ''' bytes with a first word of 1 are read. The last byte is a checksum, and DataValid is set
    ''' only when it matches; a second word of 33 commits calibration changes once per frame object.
    ''' </summary>
    Public Sub ParseFrame()

        Dim ETHIDAVR As UInt32, ETHidxyzAVR As UInt32
        Dim byteTemp() As Byte

        ' frameReceived is not cleared here. The last TCP frame is parsed again on every poll
        ' until a new one arrives or ClearFrameReceived runs, but a frame commits only once.
        If frameReceived Then
            If receivedFrame IsNot Nothing AndAlso receivedFrame.Length >= 8 Then

                'qui riceve solo se il mediatore risponde
                byteTemp = BitConverter.GetBytes(ETHIDAVR)
                ' GetBytes only provides a 4-byte buffer; the bytes themselves come from the
                ' frame.
                Array.ConstrainedCopy(receivedFrame, 0, byteTemp, 0, byteTemp.Length)
                ETHIDAVR = BitConverter.ToUInt32(byteTemp, 0)

                byteTemp = BitConverter.GetBytes(ETHidxyzAVR)
                Array.ConstrainedCopy(receivedFrame, 4, byteTemp, 0, byteTemp.Length)
                ETHidxyzAVR = BitConverter.ToUInt32(byteTemp, 0)

                If ETHIDAVR = 1 Then

                    Dim APACy As Short
                    Dim j As Integer
                    Dim BUFARAS As Byte()
                    ' The last index is capped by both the frame length and the array size. A
                    ' 20-byte frame gives (16\4)-1 = 3, so slots 0 to 3; a 32-byte frame gives 6,
                    ' covering bytes 4 to 31.
                    Dim ultimoIndice As Integer = Math.Min(((receivedFrame.Length - 4) \ 4) - 1, UBound(ExtendedValues))
                    ' The values are copied before the checksum is tested. A frame that fails the
                    ' test still updates ExtendedValues but leaves DataValid False.
                    For j = 0 To ultimoIndice
                        BUFARAS = New Byte(3) {}
                        Array.ConstrainedCopy(receivedFrame, 4 + (4 * j), BUFARAS, 0, byteTemp.Length)
                        ExtendedValues(j) = BitConverter.ToUInt32(BUFARAS, 0)
                    Next

                    'AGGIORNO STATUS LETTURA
                    APACy = 0

                    ' Sums every byte except the last into a Short, which stays in range for up to
                    ' 128 bytes of value 255.
                    For j = 0 To receivedFrame.Length - 2
                        APACy += receivedFrame(j)
                    Next j

                    ' Takes the two's complement of the low byte, so the sum of all bytes
                    ' including the checksum is a multiple of 256. For example, a sum of 300 gives
                    ' (300 Xor 255)+1 = 468, And 255 = 212, and 300+212 = 512.
                    APACy = ((APACy Xor 255) + 1) And 255

                    If receivedFrame(receivedFrame.Length - 1) = APACy Then
                        DataValid = True

                        ' The reference comparison keeps the commit to one per received frame,
                        ' even though ParseFrame runs on every poll.
                        If ETHidxyzAVR = 33 AndAlso receivedFrame IsNot committedFrame Then
                            committedFrame = receivedFrame
                            PotentiometerCalibrationModule.CommitCalibrationChanges()
                        End If
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs one read cycle and leaves DataValid True only when fresh, checked data arrived. With
    ''' the link off it just clears DataValid; with the interface inactive it reads six values
    ''' through the server node; with the interface active but the link closed, DataValid shows
    ''' whether any updatable control needs the link. On an open link, TCP frames go to ParseFrame.
    ''' The serial path writes a request byte, waits for the reply, detects the protocol variant
    ''' from its first byte and decodes the reply.
    ''' </summary>
    Public Sub PollSerialPort()

        DataValid = False
        ' Starts at 0 on each call, so the first non-zero byte count restarts the quiet-time
        ' timer.
        Dim byteAttesi As Integer

        If LinkEnabled Then
            If InterfaceActive Then
                If ConnectionOpen Then

                    If ConnectionMode = 1 Then 'ethernet "pot"

                        ParseFrame()

                    Else
                        'porta seriale
                        If BitSequenceHelper.CommunicationReady Then
                            Try
                                ' When CommunicationReady is set, this call only writes "!" and
                                ' clears the flag. No reply is read, so DataValid stays False for
                                ' this cycle.
                                MdiController.MdiForm.GetPotSerialPort().Write("!")
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                                ' A write failure disables the link only when the port name has
                                ' disappeared from the system list. ReconnectIfNeeded then closes
                                ' the port, because LinkEnabled is now False, and the controls are
                                ' locked; other errors leave the link as it is.
                                If Not My.Computer.Ports.SerialPortNames.Contains(MdiController.MdiForm.GetPotSerialPort().PortName) Then
                                    LinkEnabled = False
                                    ReconnectIfNeeded()
                                    MainModule.SetPotentiometerLocked()
                                End If
                            End Try
                            BitSequenceHelper.CommunicationReady = False
                        Else
                            ' In variant 2, a pending configuration is sent before the request,
                            ' and the flag stays set until a send is acknowledged.
                            If ProtocolVariant = 2 Then
                                If ConfigPending Then
                                    If SendConfigToDevice() Then ConfigPending = False
                                End If
                            End If

                            Dim scritto As Boolean = False
                            Try
                                ' Asks for the knob values; the reply is read below only if this
                                ' write succeeded.
                                MdiController.MdiForm.GetPotSerialPort().Write("?")
                                scritto = True
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                                scritto = False
                                DataValid = False
                                If Not My.Computer.Ports.SerialPortNames.Contains(MdiController.MdiForm.GetPotSerialPort().PortName) Then
                                    LinkEnabled = False
                                    ReconnectIfNeeded()
                                    MainModule.SetPotentiometerLocked()
                                End If
                            End Try

                            If scritto Then
                                Dim codaTimeOut1 As Long = My.Computer.Clock.TickCount
                                Dim byteDisponibili As Integer = 0

                                ' The timer restarts whenever BytesToRead changes, so the wait
                                ' ends once no new byte has arrived for 100 ms. The read below
                                ' takes whatever has arrived by then.
                                Do While My.Computer.Clock.TickCount - codaTimeOut1 < 100
                                    Try
                                        byteDisponibili = MdiController.MdiForm.GetPotSerialPort().BytesToRead
                                        If byteAttesi <> byteDisponibili Then
                                            codaTimeOut1 = My.Computer.Clock.TickCount
                                            byteAttesi = byteDisponibili
                                        End If
                                    Catch ex As Exception
                                        SuperDebugPrint(ex.Message)
                                        byteDisponibili = 0
                                        DataValid = False
                                        If Not My.Computer.Ports.SerialPortNames.Contains(MdiController.MdiForm.GetPotSerialPort().PortName) Then
                                            LinkEnabled = False
                                            ReconnectIfNeeded()
                                            MainModule.SetPotentiometerLocked()
                                        End If
                                        Exit Do
                                    End Try
                                Loop

                                Dim byteLetti As Integer = 0
                                ' Replies are read into a 256-byte buffer. A larger reply is read
                                ' into a scratch buffer and thrown away, leaving nothing to parse.
                                Dim datiArrivati() As Byte = New Byte(255) {}
                                Dim letturaOK As Boolean = False

                                If byteDisponibili > 0 Then
                                    byteLetti = byteDisponibili
                                    If byteLetti <= datiArrivati.Length Then
                                        Try
                                            MdiController.MdiForm.GetPotSerialPort().Read(datiArrivati, 0, byteLetti)
                                            letturaOK = True
                                        Catch ex As Exception
                                            SuperDebugPrint(ex.Message)
                                            letturaOK = False
                                            DataValid = False
                                            If Not My.Computer.Ports.SerialPortNames.Contains(MdiController.MdiForm.GetPotSerialPort().PortName) Then
                                                LinkEnabled = False
                                                ReconnectIfNeeded()
                                                MainModule.SetPotentiometerLocked()
                                            End If
                                        End Try
                                    Else
                                        letturaOK = False
                                        Dim datiScartati() As Byte = New Byte(byteLetti - 1) {}
                                        Try
                                            MdiController.MdiForm.GetPotSerialPort().Read(datiScartati, 0, byteLetti)
                                        Catch ex As Exception
                                            SuperDebugPrint(ex.Message)
                                            DataValid = False
                                            If Not My.Computer.Ports.SerialPortNames.Contains(MdiController.MdiForm.GetPotSerialPort().PortName) Then
                                                LinkEnabled = False
                                                ReconnectIfNeeded()
                                                MainModule.SetPotentiometerLocked()
                                            End If
                                        End Try
                                    End If
                                Else
                                    letturaOK = False
                                End If

                                If letturaOK Then
                                    ' The first byte selects the variant: 33 or 63 means variant
                                    ' 1, and 34, 64 or 65 means variant 2. Any other byte keeps
                                    ' the current variant, and variant 0 decodes nothing. The
                                    ' label is refreshed only when the variant changes.
                                    Select Case datiArrivati(0)
                                        Case 33, 63
                                            If ProtocolVariant <> 1 Then
                                                ProtocolVariant = 1
                                                UpdateStatusLabel()
                                            End If
                                        Case 34, 64, 65
                                            If ProtocolVariant <> 2 Then
                                                ProtocolVariant = 2
                                                UpdateStatusLabel()
                                            End If
                                    End Select

                                    If ProtocolVariant = 1 Then
                                        ' Variant 1 replies must be 8 to 20 bytes long. The
                                        ' checksum covers bytes 0 to 6 and is compared with the
                                        ' last byte; only on a match are bytes 1 to 6 copied into
                                        ' ParameterWords 1 to 6.
                                        If byteLetti < 8 Or byteLetti > 20 Then
                                            DataValid = False
                                        Else
                                            Dim APACy As Short = 0
                                            For j As Integer = 0 To 6
                                                APACy += datiArrivati(j)
                                            Next
                                            APACy = ((APACy Xor 255) + 1) And 255
                                            If datiArrivati(byteLetti - 1) = APACy Then
                                                For j As Integer = 1 To 6
                                                    ParameterWords(j) = datiArrivati(j)
                                                Next
                                                DataValid = True
                                                ' A first byte of 33 also commits calibration
                                                ' changes.
                                                If datiArrivati(0) = 33 Then
                                                    PotentiometerCalibrationModule.CommitCalibrationChanges()
                                                End If
                                            Else
                                                DataValid = False
                                            End If
                                        End If
                                    ElseIf ProtocolVariant = 2 Then
                                        ' In variant 2, a first byte of 65 triggers a fresh
                                        ' configuration send instead of a read.
                                        If datiArrivati(0) = 65 Then
                                            SendConfigToDevice()
                                        Else
                                            ' Variant 2 replies must be exactly 32 bytes: a header
                                            ' byte, six machine-order UInt32 values at offsets 1,
                                            ' 5, 9, 13, 17 and 21, and in byte 31 a checksum over
                                            ' bytes 0 to 30.
                                            If byteLetti <> 32 Then
                                                DataValid = False
                                            Else
                                                Dim indiceParametro As Integer = 0
                                                For posizione As Integer = 1 To 24 Step 4
                                                    indiceParametro += 1
                                                    ' The words are stored before the checksum is
                                                    ' tested. A reply that fails the test still updates
                                                    ' ParameterWords but leaves DataValid False.
                                                    ParameterWords(indiceParametro) = BitConverter.ToUInt32(datiArrivati, posizione)
                                                Next
                                                Dim APACy As Short = 0
                                                For j As Integer = 0 To byteLetti - 2
                                                    APACy += datiArrivati(j)
                                                Next
                                                APACy = ((APACy Xor 255) + 1) And 255
                                                If datiArrivati(byteLetti - 1) = APACy Then
                                                    DataValid = True
                                                    ' A first byte of 34 also commits calibration
                                                    ' changes.
                                                    If datiArrivati(0) = 34 Then
                                                        PotentiometerCalibrationModule.CommitCalibrationChanges()
                                                    End If
                                                Else
                                                    DataValid = False
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' With the link not open, data counts as valid only when no control needs the
                    ' link.
                    If HasUpdatableControls() Then
                        DataValid = False
                    Else
                        DataValid = True
                    End If
                End If
            Else
                Dim bCtrlCommObj As AddressS
                bCtrlCommObj = New AddressS
                ' The static table start must resolve before any of the six reads runs.
                bCtrlCommObj = MdiController.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(
                    DisplayState.IsTooltipShown, "_PPCI_244_", False, True)

                If bCtrlCommObj.IsOK() Then
                    Dim cs As Short
                    For cs = 4 To 9
                        Dim BO_RIFERIM As String = Trim(CStr(cs))
                        Dim AO_INIZ_READ As AddressS = New AddressS
                        Dim ByteDaLeggereTotali As Integer
                        Dim tmpVal As Byte() = New Byte() {}

                        ' References "4" to "9" map to ParameterWords 1 to 6 (cs - 3), and only
                        ' byte 1 of each read is kept. A reference with 0 bytes to read is
                        ' skipped, and DataValid ends with the outcome of the last read that ran.
                        If MdiController.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_reale_da_Riferimento(DisplayState.IsTooltipShown, "_PPCI_244_", BO_RIFERIM, AO_INIZ_READ, ByteDaLeggereTotali) Then
                            If ByteDaLeggereTotali > 0 Then
                                If MdiController.ServerNodes(0).ECTCommObj.SCO_ReadNBytesCAN(DisplayState.IsTooltipShown, "_PPCI_244_", AO_INIZ_READ.ReadOnlyAddressValue(), ByteDaLeggereTotali, tmpVal) Then
                                    ParameterWords(cs - 3) = tmpVal(1)
                                    DataValid = True
                                Else
                                    DisplayState.ShowGrid = False
                                    DataValid = False
                                End If
                            End If
                        Else
                            DisplayState.ShowGrid = False
                            DataValid = False
                        End If

                    Next cs

                Else
                    DisplayState.ShowGrid = False
                    DataValid = False
                End If

                ' Words 5 and 6 both being 0 is treated as no data.
                If ParameterWords(5) = 0 And ParameterWords(6) = 0 Then
                    DisplayState.ShowGrid = False
                    DataValid = False

                Else
                    ' While word 5 is below 40 and word 6 above 40, the first call turns ShowGrid
                    ' on and stores the tick count in TotalBytes. A later call still in that
                    ' state, more than 500 ms on, commits calibration changes and turns ShowGrid
                    ' off. The lines after it turn ShowGrid on again with a new timestamp, so
                    ' commits repeat at most once per 500 ms while the condition holds.
                    If ParameterWords(5) < 40 And ParameterWords(6) > 40 Then
                        If DisplayState.ShowGrid Then
                            If My.Computer.Clock.TickCount - DisplayState.TotalBytes > 500 Then
                                PotentiometerCalibrationModule.CommitCalibrationChanges()
                                DisplayState.ShowGrid = False
                            End If
                        End If

                        If Not DisplayState.ShowGrid Then
                            DisplayState.ShowGrid = True
                            DisplayState.TotalBytes = My.Computer.Clock.TickCount
                        End If
                    End If
                End If
            End If
        Else
            DataValid = False
        End If

    End Sub

    ''' <summary>
    ''' Converts the raw word at index mcoflyl10 to a control value. TCP and variant 2 scale an
    ''' nt-byte word by valoreHD: nt = 2, word 32768 and valoreHD 1000 give 32768/65535*1000 =
    ''' 500.01, returned as 500. Variant 1 maps an 8-bit word onto pcmin..pcmax: word 128 on
    ''' -100..100 gives -100 + CLng(128/255*200) = 0. Every other case scales an 8-bit word by
    ''' valoreHD rounded to an integer.
    ''' </summary>
    Public Function GetScaledValue(ByVal mcoflyl10 As Integer, ByVal valoreHD As Double, ByVal pcmin As Integer, ByVal pcmax As Integer, ByVal nt As Integer) As Long

        Dim appoggio As Integer
        ' CInt rounds half to even, so valoreHD 2.5 becomes 2 for the 8-bit formulas.
        appoggio = CInt(valoreHD)
        If InterfaceActive Then

            If ConnectionMode = 1 Then 'ethernet "pot"

                ' nt must be at least 1, because with 0 the divisor 256^0-1 is 0.
                Return CLng(ExtendedValues(mcoflyl10) / (Math.Pow(256, nt) - 1) * valoreHD)
            Else
                Select Case ProtocolVariant
                    Case 1 'am

                        Dim n1 As Long
                        Dim n2 As Double
                        n1 = pcmax - pcmin
                        n2 = pcmin + CLng(ParameterWords(mcoflyl10) / 255 * n1)

                        Return CLng(n2)
                    Case 2 'tp

                        Return CLng(ParameterWords(mcoflyl10) / (Math.Pow(256, nt) - 1) * valoreHD)

                    Case Else
                        Return CLng(ParameterWords(mcoflyl10) / 255 * appoggio)
                End Select

            End If

        Else
            Return CLng(ParameterWords(mcoflyl10) / 255 * appoggio)
        End If

    End Function

    ''' <summary>
    ''' Reverses GetScaledValue: divides the control value by the size of one raw step and clamps
    ''' the result to the word range before storing it. For nt = 1, valoreHD 100 and value 50,
    ''' 50/(100/255) = 127.5, which rounds to 128; a result below 0 stores 0, and one above 255
    ''' stores 255.
    ''' </summary>
    Public Sub SetScaledValue(ByVal mcoflyl10 As Integer, ByVal valoreHD As Double, ByVal valoreEXTKNOB As Double, ByVal nt As Integer)

        Dim appoggio As Integer = CInt(valoreHD)
        If InterfaceActive Then

            Dim valdouble As Long

            If ConnectionMode = 1 Then

                'ethernet
                valdouble = CLng(valoreEXTKNOB / (valoreHD / (Math.Pow(256, nt) - 1)))
                If valdouble < 0 Then
                    valdouble = 0
                End If

                If valdouble > Math.Pow(256, nt) - 1 Then
                    valdouble = CLng(Math.Pow(256, nt) - 1)
                End If

                ExtendedValues(mcoflyl10) = CUInt(valdouble)


            Else

                Select Case ProtocolVariant
                    Case 1 'amc

                        ' Variant 1 and the default case use valoreHD rounded to an integer and an
                        ' 8-bit range; a rounded valoreHD of 0 makes the divisor 0.
                        valdouble = CLng(valoreEXTKNOB / (appoggio / 255))
                        If valdouble < 0 Then
                            valdouble = 0
                        End If
                        If valdouble > 255 Then
                            valdouble = 255
                        End If
                        ParameterWords(mcoflyl10) = CByte(valdouble)

                    Case 2 'tp

                        valdouble = CLng(valoreEXTKNOB / (valoreHD / (Math.Pow(256, nt) - 1)))

                        If valdouble < 0 Then
                            valdouble = 0
                        End If

                        If valdouble > Math.Pow(256, nt) - 1 Then
                            valdouble = CLng(Math.Pow(256, nt) - 1)
                        End If

                        ParameterWords(mcoflyl10) = CUInt(valdouble)

                    Case Else
                        valdouble = CLng(valoreEXTKNOB / (appoggio / 255))
                        If valdouble < 0 Then
                            valdouble = 0
                        End If
                        If valdouble > 255 Then
                            valdouble = 255
                        End If
                        ParameterWords(mcoflyl10) = CByte(valdouble)
                End Select
            End If
        Else
            Dim valdouble As Long = CLng(valoreEXTKNOB / (appoggio / 255))
            If valdouble < 0 Then
                valdouble = 0
            End If
            If valdouble > 255 Then
                valdouble = 255
            End If
            ParameterWords(mcoflyl10) = CByte(valdouble)
        End If


    End Sub
    ''' <summary>
    ''' Keeps the serial port's name in line with ColumnWidth, using the same "COM" numbering as
    ''' OpenConnection; TCP mode is left untouched.
    ''' </summary>
    Public Sub SyncPortName()


        If InterfaceActive Then
            If ConnectionMode = 1 Then 'ethernet "pot"

            Else
                If MdiController.MdiForm.GetPotSerialPort().PortName <> "COM" & Trim(Str(DisplayState.ColumnWidth + 1)) Then
                    MdiController.MdiForm.GetPotSerialPort().PortName = "COM" & Trim(Str(DisplayState.ColumnWidth + 1))
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Builds one record per slider 1 to 6 from the pot controls in loaded windows and joins the
    ''' records with ";". Each record holds G1, O1, G2, O2, the byte width, a signed flag of 1 or 0,
    ''' the title, the auxiliary text, three empty fields, and the scaled custom minimum and
    ''' maximum, separated by ",". A slider with no control leaves its record empty, so no controls
    ''' at all give ";;;;;". When two controls share a slider, the one seen last wins.
    ''' </summary>
    Public Sub BuildConfigString(ByRef stringaLista As String)

        stringaLista = ""

        Dim contr As CtrlWinClass
        Dim cs As Short
        Dim listaVals(6) As String

        For cs = 0 To CShort(UBound(DisplayState.FormStates))
            If DisplayState.FormStates(cs).Loaded Then

                For Each contr In DisplayState.ControlCache(cs).Values
                    Select Case contr.tipo

                        Case CtrlTypeEnum.CTRL_TIPO_POT
                            ' Slider 7 takes its value from typed text and is left out of the
                            ' configuration.
                            If contr.PotSliderID <> 7 Then

                                Dim str_fr As String
                                str_fr = "0"
                                If IsSigned(contr.RepresentationAndControlType) Then
                                    str_fr = "1"
                                End If

                                Dim NumByteUtili As Integer = MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(contr, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(contr.DbMisBasePuro_get()).ElfOriented)

                                Dim mCustmin As Double 'minimo limite memorizzato custom, scalato
                                Dim mCustmax As Double 'massimo limite memorizzato custom, scalato
                                'custom
                                mCustmin = contr.CustomScaling.BintoingDouble_X(ForcePositive(CDbl(contr.PotLimMinCustom_NOT_scaled), NumByteUtili, IsSigned(contr.RepresentationAndControlType)), NumByteUtili, IsSigned(contr.RepresentationAndControlType))
                                mCustmax = contr.CustomScaling.BintoingDouble_X(ForcePositive(CDbl(contr.PotLimMaxCustom_NOT_scaled), NumByteUtili, IsSigned(contr.RepresentationAndControlType)), NumByteUtili, IsSigned(contr.RepresentationAndControlType))

                                ' Commas and semicolons in the title and auxiliary text become
                                ' "_", so they cannot split fields or records.
                                listaVals(contr.PotSliderID) = NUM_to_STRINGA_decimali_significativi(contr.CustomScaling.G1, 10, ".") + "," +
                                 NUM_to_STRINGA_decimali_significativi(contr.CustomScaling.O1, 10, ".") + "," +
                                 NUM_to_STRINGA_decimali_significativi(contr.CustomScaling.G2, 10, ".") + "," +
                                 NUM_to_STRINGA_decimali_significativi(contr.CustomScaling.O2, 10, ".") + "," +
                                 CStr(NumByteUtili) + "," +
                                 str_fr + "," +
                                 Replace(Replace(contr.CustomTitle, ",", "_"), ";", "_") + "," +
                                 Replace(Replace(contr.CustomAuxiliaryText, ",", "_"), ";", "_") + ",,,," +
                                  NUM_to_STRINGA_decimali_significativi(mCustmin, 10, ".") + "," + NUM_to_STRINGA_decimali_significativi(mCustmax, 10, ".")

                            End If

                        Case Else
                    End Select

                Next contr
            End If
        Next cs

        Dim indice As Integer
        ' Slot 0 of listaVals is never joined, and an empty slot adds nothing but its separator.
        For indice = 1 To 6
            stringaLista = stringaLista + listaVals(indice)
            If indice < 6 Then stringaLista = stringaLista + ";"
        Next indice


    End Sub

    ''' <summary>
    ''' Sends the configuration text and returns True on success. In TCP mode it goes to the first
    ''' user whose name starts with "EVK@", framed as UInt32 1, then the UInt32 code of "S", then
    ''' the ASCII text; success means SendData did not throw. On serial it runs only for variant 2,
    ''' writing "S" plus the text, and succeeds when the reply's first byte is "S". Other modes and
    ''' variants return False.
    ''' </summary>
    Public Function SendConfigToDevice() As Boolean
        Dim res As Boolean = False



        Dim stringaLista As String = ""
        BuildConfigString(stringaLista)

        If ConnectionMode = 1 Then

            Try

                Dim IPRemoto As String = ""
                Dim indice As Integer = KnobHost.Users.Count

                For Each IdxClient As String In KnobHost.Users

                    If IdxClient.StartsWith("EVK@") Then
                        IPRemoto = IdxClient
                        Exit For
                    End If
                Next

                If IPRemoto <> "" Then
                    ' The 6145-byte buffer leaves room for 6137 bytes of text after the 8-byte
                    ' header. Longer text makes the copy throw, and the catch turns that into a
                    ' False result.
                    Dim infoTMP As Byte() = New Byte(6144) {}
                    Dim commID As UInt32

                    commID = 1 'operazione di SendAt su una porta remota 

                    Dim ByteTemp() As Byte, offset As Integer
                    offset = 0
                    ByteTemp = BitConverter.GetBytes(commID)
                    Array.ConstrainedCopy(ByteTemp, 0, infoTMP, offset, ByteTemp.Length)
                    offset = offset + ByteTemp.Length

                    Dim firstAtom As UInt32
                    firstAtom = CUInt(ASCUnicode("S"))
                    ByteTemp = BitConverter.GetBytes(firstAtom)
                    Array.ConstrainedCopy(ByteTemp, 0, infoTMP, offset, ByteTemp.Length)
                    offset = offset + ByteTemp.Length

                    ByteTemp = Host.Convert2Ascii(stringaLista)
                    Array.ConstrainedCopy(ByteTemp, 0, infoTMP, offset, ByteTemp.Length)
                    offset = offset + ByteTemp.Length

                    ' Trims the buffer to the bytes written, so the message is 8 bytes plus the
                    ' text length.
                    ReDim Preserve infoTMP(offset - 1)

                    KnobHost.SendBufferSize = 400
                    KnobHost.ReceiveBufferSize = 64

                    KnobHost.SendData(IPRemoto, infoTMP)

                    res = True
                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)

            End Try

        ElseIf ConnectionMode = 0 Then

            If ProtocolVariant = 2 Then
                Try

                    Dim infoTMP As Byte() = New Byte(6144) {}
                    infoTMP(0) = CByte(ASCUnicode("S"))

                    Dim ByteTemp As Byte()
                    ByteTemp = Host.Convert2Ascii(stringaLista)
                    Array.ConstrainedCopy(ByteTemp, 0, infoTMP, 1, ByteTemp.Length)
                    ' Trims the buffer to the "S" byte plus the text.
                    ReDim Preserve infoTMP(1 + ByteTemp.Length - 1)

                    Dim sp As SerialPort = MdiController.MdiForm.GetPotSerialPort()
                    sp.Write(infoTMP, 0, infoTMP.Length)

                    Dim codaTimeOut1 As Long = My.Computer.Clock.TickCount

                    Dim enoughBytes_byteLetti As Integer = 0

                    ' Busy-waits on the calling thread until no new byte has arrived for 500 ms,
                    ' restarting the timer each time BytesToRead changes.
                    Do While My.Computer.Clock.TickCount - codaTimeOut1 < 500
                        If enoughBytes_byteLetti <> sp.BytesToRead Then
                            codaTimeOut1 = My.Computer.Clock.TickCount
                            enoughBytes_byteLetti = sp.BytesToRead
                        End If
                    Loop


                    Dim byteI As Integer
                    byteI = sp.BytesToRead

                    Dim datiArrivati() As Byte = New Byte(255) {}
                    ' With no reply, byte 0 of the fresh buffer stays 0 and the check below fails.
                    ' A reply over 256 bytes makes Read throw, and the catch returns False.
                    If byteI > 0 Then
                        sp.Read(datiArrivati, 0, byteI)
                    End If

                    If datiArrivati(0) = ASCUnicode("S") Then
                        res = True
                    End If

                    sp = Nothing
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try

            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' In TCP mode, sends an 8-byte message, UInt32 1 then UInt32 33, to the first user whose name
    ''' starts with "EVK@". It returns True once SendData returns without error, and False in serial
    ''' mode or when there is no such user.
    ''' </summary>
    Public Function SendIdentifyRequest() As Boolean

        Dim res As Boolean = False

        Dim soloParteIntera As String
        Dim i0 As Integer

        If ConnectionMode = 1 Then
            Try
                soloParteIntera = ""
                'conto gli utenti
                i0 = KnobHost.Users.Count
                For Each IpRemoto As String In KnobHost.Users
                    If IpRemoto.StartsWith("EVK@") Then
                        soloParteIntera = IpRemoto
                        Exit For
                    End If
                Next

                If soloParteIntera <> "" Then

                    Dim infoTMP() As Byte
                    infoTMP = New Byte(6144) {}

                    Dim ByteTemp() As Byte

                    Dim commandIDRadio As UInt32

                    commandIDRadio = 1 'invia in remoto ovvero su porta ethernet 
                    ByteTemp = BitConverter.GetBytes(commandIDRadio)
                    Array.ConstrainedCopy(ByteTemp, 0, infoTMP, 0, ByteTemp.Length)

                    Dim firstAtom As UInt32

                    firstAtom = 33
                    ByteTemp = BitConverter.GetBytes(firstAtom)
                    Array.ConstrainedCopy(ByteTemp, 0, infoTMP, 4, ByteTemp.Length)
                    ReDim Preserve infoTMP(7)

                    KnobHost.SendBufferSize = 400
                    KnobHost.ReceiveBufferSize = 64
                    KnobHost.SendData(soloParteIntera, infoTMP)

                    res = True

                End If

            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
        Return res

    End Function

    ''' <summary>
    ''' In TCP mode, when an "EVK@" user is connected, calls SendConfigToDevice, which finds that
    ''' user again, and clears ConfigPending on success.
    ''' </summary>
    Public Sub RetryConfigSend()

        Dim soloParteIntera As String
        Dim conta As Integer

        If ConnectionMode = 1 Then
            If KnobHost Is Nothing Then Exit Sub
            Try
                soloParteIntera = ""
                'conto gli utenti
                conta = KnobHost.Users.Count
                For Each itm As String In KnobHost.Users
                    If itm.StartsWith("EVK@") Then
                        soloParteIntera = itm
                        Exit For
                    End If
                Next

                If soloParteIntera <> "" Then
                    If SendConfigToDevice() Then ConfigPending = False
                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' In TCP mode, when an "EVK@" user is connected, sends the identify request. After a
    ''' successful send it clears CommunicationReady, the same flag that makes the serial poll write
    ''' "!".
    ''' </summary>
    Public Sub RetryTcpSend()

        Dim soloParteIntera As String
        Dim conta As Integer

        If ConnectionMode = 1 Then
            If KnobHost Is Nothing Then Exit Sub
            Try
                soloParteIntera = ""
                'conto gli utenti
                conta = KnobHost.Users.Count
                For Each itm As String In KnobHost.Users
                    If itm.StartsWith("EVK@") Then
                        soloParteIntera = itm
                        Exit For
                    End If
                Next

                If soloParteIntera <> "" Then
                    If SendIdentifyRequest() Then BitSequenceHelper.CommunicationReady = False
                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns base^esponente for exponents 1 to 4, for example 256^2 = 65536. An exponent of 0 is
    ''' treated as 1, and any exponent above 4 returns base unchanged, so 256^0 and 256^5 both give
    ''' 256.
    ''' </summary>
    Public Function RaiseToPower(ByVal base As UShort, ByVal esponente As UShort) As ULong

        If esponente = 0 Then esponente = 1
        Dim risultato As ULong
        If esponente <= 4 Then
            Try
                risultato = CULng(Math.Pow(base, esponente))
            Catch ex As Exception
                SuperDebugPrint("catch")
                risultato = base
            End Try
        Else
            risultato = base
        End If
        Return risultato

    End Function

End Module
End Namespace
