' Holds global permission flags. LoadPermissions resets them to False and then sets them from bits
' of a 32-byte authorization packet read through the first server node's communication object.
Imports GallaNor
Imports App.Devices
Imports AppState
Imports MelriZa.Licensing
Namespace hMt90rerO9e4DGddxWvK
Module ManageAuthorizations
    Public CanReadData As Boolean
    Public CanWriteData As Boolean
    Public SD_ManagerLog As Boolean
    Public CanExportData As Boolean
    Public CanSendMail As Boolean

    ''' <summary>
    ''' se false non effettua la lettura sulla eccola
    ''' </summary>
    Public Function LoadPermissions(ByVal readAut As Boolean) As Boolean
        ' Every flag starts False, but aut_SystemControl and SetLockOk then set SD_ManagerLog to
        ' True before any read. A failed read therefore returns False with only SD_ManagerLog
        ' granted.
        CanReadData = False
        CanWriteData = False
        SD_ManagerLog = False
        CanExportData = False
        CanSendMail = False

        aut_SystemControl()
        SetLockOk()

        ' When DisplayState.IsTooltipShown is False, it returns True without reading the packet,
        ' leaving only SD_ManagerLog set.
        If Not DisplayState.IsTooltipShown Then LoadPermissions = True : Exit Function

        ' Autoriz(31) declares 32 bytes, indices 0 to 31, and is filled by
        ' SCO_LeggiAutorizzazioni, with readAut passed through.
        Dim Autoriz(31) As Byte
        Dim Indx As Integer
        Dim i As Byte
        If Not MdiController.ServerNodes(0).ECTCommObj.SCO_LeggiAutorizzazioni(Autoriz, readAut) Then
            Return False
        End If
        '-----------------------------------------------------
        ' abilitazioni per Pagina "Log"
        '-----------------------------------------------------
        Indx = 0 'il byte 1 del pacchetto di autorizzazioni ha questo contenuto
        ' Autoriz(Indx + 1) is array index 1. Positions 0 and 1 decide read and write, and
        ' position 7 grants both, overriding a 0 in either.
        i = 0
        If Valore_dei_bit(Autoriz(Indx + 1), i, i, False) = 1 Then
            CanReadData = True
        Else
            CanReadData = False
        End If
        i = 1
        If Valore_dei_bit(Autoriz(Indx + 1), i, i, False) = 1 Then
            CanWriteData = True
        Else
            CanWriteData = False
        End If

        i = 7
        If Valore_dei_bit(Autoriz(Indx + 1), i, i, False) = 1 Then
            CanReadData = True
            CanWriteData = True
        End If

        '-----------------------------------------------------
        ' abilitazioni per Pagina "Manager"
        '-----------------------------------------------------
        Indx = 2 'il byte 3 del pacchetto di autorizzazioni ha questo contenuto
        ' Index 3: position 0 decides SD_ManagerLog and position 7 forces it True.
        i = 0
        If Valore_dei_bit(Autoriz(Indx + 1), i, i, False) = 1 Then
            SD_ManagerLog = True
        Else
            SD_ManagerLog = False
        End If
        i = 7
        If Valore_dei_bit(Autoriz(Indx + 1), i, i, False) = 1 Then
            SD_ManagerLog = True
        End If

        '-----------------------------------------------------
        ' abilitazioni per Pagina "Access"
        '-----------------------------------------------------
        Indx = 11 'il byte 12 del pacchetto di autorizzazioni ha questo contenuto
        ' Index 12: position 0 decides export, position 2 decides mail, and position 7 grants
        ' both.
        i = 0
        If Valore_dei_bit(Autoriz(Indx + 1), i, i, False) = 1 Then
            CanExportData = True
        Else
            CanExportData = False
        End If
        i = 2
        If Valore_dei_bit(Autoriz(Indx + 1), i, i, False) = 1 Then
            CanSendMail = True
        Else
            CanSendMail = False
        End If
        i = 7
        If Valore_dei_bit(Autoriz(Indx + 1), i, i, False) = 1 Then
            CanExportData = True
            CanSendMail = True
        End If

        Return True
    End Function

    Public Sub aut_SystemControl()
        SD_ManagerLog = True
    End Sub

End Module
End Namespace
