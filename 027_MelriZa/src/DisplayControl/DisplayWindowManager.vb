Imports ECTCommLibrary.CtrlWinClass
Imports LandaVik

Namespace DisplayControl
    Module DisplayWindowManager

        ''' <summary>
        ''' Definisce il tipo di supporto visualizzato Monitor
        ''' </summary>
        Public DisplayBusy As Boolean
        Public CurrentWindow As VallaLin.CtrlWinClass

        ''' <summary>
        ''' Indica lo stato delle variabili booleane dell'integrity delle ctrlwin
        ''' </summary>
        Public SlotFlagsA(10) As Boolean
        ''' <summary>
        ''' Array bounds here are upper indices: RowFlags(15) has 16 entries, 0 to 15, and likewise
        ''' for the others.
        ''' </summary>
        Public RowFlags(15) As Boolean
        Public ColumnFlags(13) As Boolean
        Public CellFlags(8) As Boolean
        Public PanelFlags(13) As Boolean
        Public TabFlags(13) As Boolean
        Public ZoneFlags(6) As Boolean
        Public ItemFlags(4) As Boolean

        ''' <summary>
        ''' Abilita la modifica della CtrlWin su richiesta
        ''' </summary>
        Public Function CanShowDisplay(ByVal IDKey As Integer) As Boolean

            ' Only negative keys are rejected; IDKey must also lie within FormStates and
            ' DisplayForms or the reads below throw.
            If IDKey < 0 Then
                Return False
            End If

            If AppState.DisplayState.FormStates(IDKey).Frozen Then Return False
            ' At least one element must be selected before the editor may open.
            If AppState.DisplayState.DisplayForms(IDKey).CountSelected() < 1 Then Return False
            If ControlConfiguration.CalibrationWindowLoader.IsActive Then Return False
            If ControlConfiguration.CalibrationWindowLoader.IsBusy Then Return False
            If AppState.DisplayState.DisplayForms(IDKey).HasEnabledValueWriter Then Return False

            Return True

        End Function

        Private WasLinkEnabled As Boolean

        ''' <summary>
        ''' Va in modalità modifica della CtrlWinClass
        ''' </summary>
        Public Function ShowDisplay(ByVal IDKey As Integer) As Boolean

            ' Ripristina le modifiche attive sull'oggetto associato
            If AppState.DisplayState.IsFormSuspended Then
                ' Effettua la restituzione
                HideDisplay(True)
            End If

            ' The link state is captured after the previous editor has run its exit update, so
            ' HideDisplay can run the matching update on this editor's exit.
            WasLinkEnabled = DeviceLink.DeviceLinkModule.LinkEnabled
            If DeviceLink.DeviceLinkModule.LinkEnabled Then
                If DeviceLink.DeviceLinkModule.ConnectionMode = 1 Then ' Indica lo stato di modifica della tabella
                    BitSequenceConversion.BitSequenceHelper.RunPeriodicUpdate()
                End If
            End If

            ' Verifica la possibilità di effettuare il cambiamento
            ' di stato
            If CanShowDisplay(IDKey) = False Then Return False
            ' ToggleEditMode flips the state, so it is called only when editing is off; calling it
            ' when already on would turn editing off.
            If AppState.DisplayState.FormStates(IDKey).Modifica_Abilitata = False Then
                ' Acquisisce l'ownership della CtrlWin Associata
                AppState.DisplayState.DisplayForms(IDKey).ToggleEditMode()
            End If

            'Richiama lo stato di modifica residente della Tabella di Protezione
            CalibrationOptions.ActiveTabTracker.RestoreEditState(IDKey)

            ' Abilita la modifica
            AppState.DisplayState.DisplayForms(IDKey).SetMoveButtonVisible(False)

            ' Ridefinisce lo stato di Modifica delle Impostazioni
            AppState.DisplayState.IsFormSuspended = True

            ' 1.271 Alloca il Form
            App.Devices.MdiController.PropertiesForm = New MelriZa.FrmProperties

            ' Inizializza la visualizzazione provvisoria nella stessa posizione
            If AppState.DisplayState.HasSavedBounds Then
                ' 1.254 Definisce la modalità di utilizzo dello schermo (Finestra connessa all'applicazione o staccata)
                App.Devices.MdiController.PropertiesForm.Location = AppState.DisplayState.SavedLocation
                ' Bounds are applied before Show so the form first appears at the saved place.
                App.Devices.MdiController.PropertiesForm.Size = AppState.DisplayState.SavedSize
                App.Devices.MdiController.PropertiesForm.Left = AppState.DisplayState.SavedLocation.X
                App.Devices.MdiController.PropertiesForm.Top = AppState.DisplayState.SavedLocation.Y
            End If

            ' Visualizza il Form di Modifica
            AppState.DisplayState.CurrentDisplayIndex = IDKey
            ' This flag brackets Show only; it is reset as soon as Show returns.
            AppState.DisplayState.IsShowingDisplay = True
            App.Devices.MdiController.PropertiesForm.Show()
            AppState.DisplayState.IsShowingDisplay = False

            ' Verifica la modalità di visualizzazione della finestra
            If AppState.DisplayState.HasSavedBounds Then
                ' Show can reposition the form according to its start position, so the saved
                ' bounds are applied again afterwards.
                App.Devices.MdiController.PropertiesForm.Location = AppState.DisplayState.SavedLocation
                App.Devices.MdiController.PropertiesForm.Size = AppState.DisplayState.SavedSize
                ' 1.254 Definisce la modalità di utilizzo dello schermo (Finestra connessa all'applicazione o staccata)
                App.Devices.MdiController.PropertiesForm.Left = AppState.DisplayState.SavedLocation.X
                App.Devices.MdiController.PropertiesForm.Top = AppState.DisplayState.SavedLocation.Y
            End If

            ' Visualizza le colonne da modificare 
            App.Devices.MdiController.PropertiesForm.RisistemaColonne()
            App.Devices.MdiController.PropertiesForm.ResetVariabili()
            ' 1.302 Abilita la gestione del Timeout
            App.Devices.MdiController.PropertiesForm.AbilitaTimer()
            ' Reimposta l'indice di riferimento per la gestione del Log
            ControlConfiguration.CalibrationWindowLoader.ResetLogIndex()
            ' True only when every check passed and the editor was shown; the earlier HideDisplay
            ' may already have run even when False is returned.
            Return True

        End Function

        ''' <summary>
        ''' Annulla le modifiche in corso se presenti
        ''' </summary>
        Public Sub HideDisplay(ByVal resetLogIndex As Boolean)

            ' Effettua la memorizzazione solo se presenti
            ' modifiche su Comando o Gestore tabelle di calibrazione
            If AppState.DisplayState.IsFormSuspended Then

                ' Disabilita il flag di modifica delle impostazioni
                AppState.DisplayState.IsFormSuspended = False

                ' 1.226 non ha senso ritornare in caso di Form_properties 
                ' inesistente, inoltre questo può provocare errore in presenza 
                ' della grafica disattivata
                If Object.ReferenceEquals(App.Devices.MdiController.PropertiesForm, Nothing) = False Then
                    ' Bounds are stored before hiding so the next ShowDisplay reopens the editor
                    ' at the same place and size.
                    AppState.DisplayState.HasSavedBounds = True
                    ' 1.254 Definisce la modalità di utilizzo dello schermo (Finestra connessa all'applicazione o staccata)
                    AppState.DisplayState.SavedLocation = App.Devices.MdiController.PropertiesForm.Location
                    AppState.DisplayState.SavedSize = App.Devices.MdiController.PropertiesForm.Size

                    ' The refresh and log reset after this block run even when no editor was open.
                    App.Devices.MdiController.PropertiesForm.Visible = False

                    App.Devices.MdiController.PropertiesForm.Pialla()
                    ' 1.302 Disabilita la gestione  del Timeout
                    App.Devices.MdiController.PropertiesForm.DisabilitaTimer()
                End If

            End If

            'Nascondo l'editor del girobarca (Solo LAYOUT)
            ControlConfiguration.CalibrationWindowLoader.RefreshLearnState()

            ' Reimposta l'indice di riferimento per la gestione del Log
            If resetLogIndex Then
                ControlConfiguration.CalibrationWindowLoader.ResetLogIndex()
            End If

            ' 1.254  Controlla se era in corso una modifica della lingua prima di entrare in editazione
            If WasLinkEnabled Then
                ' Cleared first so a second HideDisplay does not repeat the update; the update
                ' then runs once on entry and once on exit.
                WasLinkEnabled = False
                ' In caso di modifica utilizza il gestore delle tabelle del Simulatore
                If DeviceLink.DeviceLinkModule.ConnectionMode = 1 Then ' Indica lo stato di modifica della tabella
                    BitSequenceConversion.BitSequenceHelper.RunPeriodicUpdate()
                End If
            End If

        End Sub

        ''' <summary>
        ''' 0 gives an empty string, 1 to 9 give the digit, and anything else, including negatives,
        ''' gives "?".
        ''' </summary>
        Public Function DigitToText(ByVal value As Integer) As String
            Select Case value
                Case 0
                    DigitToText = ""
                Case 1 To 9
                    ' Str puts a leading space before non-negative numbers, which Trim removes: 7
                    ' becomes "7", not " 7".
                    DigitToText = Trim(Str(value))
                Case Else
                    DigitToText = "?"
            End Select
        End Function

    End Module
End Namespace
