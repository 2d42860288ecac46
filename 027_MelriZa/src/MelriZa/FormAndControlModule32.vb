' Builds localized prompts from table rows and shows them as an input box or a message box, then
' returns the user's answer. The input-box path looks up an INP row and formats its text with the
' arguments. It then reprompts until the typed value passes the goodkey filter unchanged. The
' message-box path looks up an MSG row, takes the icon from that row's type in MsgBox_Types, fills
' in the arguments and passes the result to the overload that shows the box. That overload either
' shows a plain owned MessageBox or, when CheckDev is false, goes through MessageBoxHost.
Imports TorriRix.UtilityModule
Imports TorriRix
Imports VallaLin
Imports IxneLor
Imports TalvaLor
Imports GallaNor
Imports LandaVik


Namespace MelriZa
Public Module FormAndControlModule32

    Public Function Gestione_InputBox32(ByVal owner As Form, ByVal APPA_Title As String, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal Linguasel As String, ByVal ID As Short, _
     ByVal Arg() As String, ByVal default_Renamed As String, ByVal goodkey As String, Optional ByRef CancelInout As Boolean = False, Optional ByVal ParolaMode As Boolean = False) As String
        '*******************************************************************
        ' Gestione Print e costruzione del messaggio dal DB  strutturato
        '*******************************************************************
        Dim bu As String = ""
        Dim titolo As String = ""
        Dim cancel As Boolean
        Dim MsgReadFlag As String = ""

        ' The key is INP plus the unpadded ID, so ID 7 selects ID = 'INP7'. With no match, both
        ' the prompt and MsgReadFlag stay empty, so the title lookup below matches only a row
        ' whose ID is empty.
        Dim Rif() As DataRow = ApplicationMenu.Tables("InputBox").Select("ID = 'INP" & Format(ID, "#0") & "'")
        If Rif.Length > 0 Then
            bu = StringaNonNull(Rif(0).Item(Linguasel))
            MsgReadFlag = StringaNonNull(Rif(0).Item("TYPE"))
        End If

        ' The title is APPA_Title, a dash and the localized type name. When no type row matches,
        ' the title stays empty.
        Dim RifType() As DataRow = CommonMenu.Tables("MsgBox_Types").Select("ID = '" & MsgReadFlag & "'")
        If RifType.Length > 0 Then
            titolo = APPA_Title & " - " & CStr(RifType(0).Item(Linguasel))
        End If

        Dim Customizer As New Stringclass
        Dim KSTR_Str_Pres As String = ""
        Dim uthis As String = bu

        KSTR_Str_Pres = Customizer.Sprintf(uthis, Arg, Nothing, Nothing, Nothing)

        Customizer = Nothing

        ' Sprintf counts as having used the arguments only when its output differs from the
        ' template. Otherwise the first non-empty argument is appended on its own line so that it
        ' is still shown.
        If KSTR_Str_Pres <> uthis Then
            bu = KSTR_Str_Pres
        Else
            If Not Arg Is Nothing Then
                If Arg.Length > 0 Then
                    If Arg(0) <> "" Then
                        bu = bu & vbCrLf & Arg(0)
                    End If
                End If
            End If
        End If


        ' Doubled single quotes in stored text collapse to one, so '' in a row displays as '.
        titolo = titolo.Replace("''", "'")
        bu = bu.Replace("''", "'")

        Dim deff As String = default_Renamed
        Dim finreturn As String = ""
        ' Each entry that MASCHERA_INPUT_STRINGA_CUSTOM changes becomes the next default, so the
        ' user is prompted again with the filtered text. Only an unchanged entry or the cancel
        ' flag set by CustomInputBox ends the loop.
        Do
            finreturn = CustomInputBox(owner, ApplicationMenu, Linguasel, bu, titolo, "", deff, cancel, False, ParolaMode, False, 0)

            If cancel Then
                Exit Do
            End If

            Dim totiletoreturn = MASCHERA_INPUT_STRINGA_CUSTOM(finreturn, goodkey, "")

            If totiletoreturn = finreturn Then
                Exit Do
            Else
                deff = totiletoreturn
            End If
        Loop
        ' On cancel the returned text is whatever CustomInputBox gave back, so callers must check
        ' CancelInout rather than the string.
        Gestione_InputBox32 = finreturn

        CancelInout = cancel
    End Function

    Public Function Gestione_MsgBox32(ByVal owner As Form, ByVal APPATitle As String, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal tipo As MsgBoxStyle, ByVal ID As Short, Optional ByVal Arg() As String = Nothing) As MsgBoxResult
        '*******************************************************************
        ' Gestione Print e costruzione del messaggio dal DB  strutturato
        '*******************************************************************
        Dim MsgBoxTitle As String = ""
        Dim MessageContent As String = ""
        Dim MsgType As String = "W"

        ' 48 is MessageBoxIcon.Exclamation. It is kept when the type row is missing or when
        ' ValidEsa0x rejects the row's ICON text.
        Dim MyMsgBoxIcon As UInt64 = 48UL

        ' An empty language falls back to column L1, so the Item lookups below always get a column
        ' name.
        If LinguaSel = "" Then
            LinguaSel = "L1"
        End If
        Dim Rif() As DataRow = ApplicationMenu.Tables("MsgBox").Select("ID = '" & "MSG" & Format(ID, "#0") & "'")
        If Rif.Length > 0 Then
            MessageContent = StringaNonNull(Rif(0).Item(LinguaSel))
            ' Without a matching MSG row, the content stays empty and the type stays W.
            MsgType = StringaNonNull(Rif(0).Item("TYPE"))
        End If

        Dim RifType() As DataRow = CommonMenu.Tables("MsgBox_Types").Select("ID = '" & MsgType & "'")
        If RifType.Length > 0 Then
            Dim myicon As String = CStr(RifType(0).Item("ICON"))
            If ValidEsa0x(myicon) Then
                MyMsgBoxIcon = ValEsa(myicon)
            End If
        End If
        MsgBoxTitle = APPATitle

        MessageContent = DatoCondito(MessageContent, Arg)

        MessageContent = MessageContent.Replace("''", "'")

        Gestione_MsgBox32 = Gestione_MsgBox32(owner, MsgBoxTitle, MessageContent, tipo, CType(CInt(MyMsgBoxIcon), MessageBoxIcon))

    End Function


    ''' <summary>
    ''' Shows a message from finished strings. The buttons value carries both the button set and the
    ''' default button, while the icon arrives separately.
    ''' </summary>
    Public Function Gestione_MsgBox32(ByVal ownerform As Form, ByVal Title As String, ByVal MessageContent As String, ByVal buttons As MsgBoxStyle, ByVal micona As MessageBoxIcon) As MsgBoxResult

        If CheckDev() Then
            Dim MYOwner As System.Windows.Forms.IWin32Window = New WindowWrapper(ownerform.Handle)

            Dim Mybuttons As Integer = CInt(MessageBoxButtons.OK)

            Dim Mydeault As Integer = CInt(MessageBoxDefaultButton.Button1)
            Dim U_buttons As Integer = CInt(buttons)

            ' The low three bits of MsgBoxStyle hold the button set and bits &H300 hold the
            ' default button, with the same numbering as MessageBoxButtons and
            ' MessageBoxDefaultButton. For example, YesNo Or DefaultButton2 is 4 + 256 = 260,
            ' which gives buttons 4 (YesNo) and default 256 (Button2). Any icon bits are dropped
            ' because micona supplies the icon.
            Mybuttons = U_buttons And &H7
            Mydeault = U_buttons And &H300

            Return CType(MessageBox.Show(MYOwner, MessageContent, Title, CType(Mybuttons, MessageBoxButtons), micona, CType(Mydeault, MessageBoxDefaultButton)), MsgBoxResult)
        Else
            ' MessageBoxIcon Hand, Question, Exclamation and Asterisk have the values 16, 32, 48
            ' and 64. MsgBoxStyle Critical, Question, Exclamation and Information have the same
            ' values, so this cast keeps the icon for the Select in MessageBoxHost.
            Return MessageBoxHost.ShowCenteredMessageBox(ownerform, MessageContent, Title, buttons, CType(micona, MsgBoxStyle))
        End If


    End Function

    ''' <summary>
    ''' Shows the MessageBox owned by an invisible, borderless, topmost form that covers the virtual
    ''' screen, and disposes that form once the box closes.
    ''' </summary>
    Private NotInheritable Class MessageBoxHost

        Public Shared Function ShowCenteredMessageBox(ByVal ownerForm As Form, ByVal message As String, ByVal title As String, ByVal buttonStyle As MsgBoxStyle, ByVal iconStyle As MsgBoxStyle) As MsgBoxResult
            Dim result As MsgBoxResult
            ' Opacity 0 and no border keep the host form unseen. It is shown owned by ownerForm
            ' and set TopMost so that the box it owns appears above other windows.
            Dim hostForm As New Form With {.Owner = Nothing, .StartPosition = FormStartPosition.CenterParent, .ShowIcon = False, .FormBorderStyle = FormBorderStyle.None, .Opacity = 0}
            Dim screenArea As Rectangle = SystemInformation.VirtualScreen
            hostForm.Size = New Size(screenArea.Width, screenArea.Height)
            hostForm.Location = New Point(0, 0)
            Dim ownerWindow As IWin32Window = New WindowWrapper(ownerForm.Handle)
            hostForm.Show(ownerWindow)
            hostForm.Focus()
            hostForm.BringToFront()
            hostForm.TopMost = True

            Dim boxIcon As MessageBoxIcon
            ' Any other icon value leaves boxIcon at its default, MessageBoxIcon.None.
            Select Case iconStyle
                Case MsgBoxStyle.Critical
                    boxIcon = MessageBoxIcon.Hand
                Case MsgBoxStyle.Exclamation
                    boxIcon = MessageBoxIcon.Exclamation
                Case MsgBoxStyle.Information
                    boxIcon = MessageBoxIcon.Asterisk
                Case MsgBoxStyle.Question
                    boxIcon = MessageBoxIcon.Question
            End Select

            Dim boxButtons As MessageBoxButtons
            Dim defaultButton As MessageBoxDefaultButton
            ' OkOnly needs an equality test because its value is 0, and a bit test against 0 would
            ' always pass.
            If buttonStyle = MsgBoxStyle.OkOnly Then
                boxButtons = boxButtons Or MessageBoxButtons.OK
                defaultButton = MessageBoxDefaultButton.Button1
            End If
            ' These bit tests overlap, and the matching values are ORed together. YesNoCancel (3)
            ' also passes the OkCancel (1) and AbortRetryIgnore (2) tests, and 1 Or 2 Or 3 is
            ' still 3. The last matching block decides the default button.
            If (buttonStyle And MsgBoxStyle.OkCancel) = MsgBoxStyle.OkCancel Then
                boxButtons = boxButtons Or MessageBoxButtons.OKCancel
                If (buttonStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    defaultButton = MessageBoxDefaultButton.Button2
                Else
                    defaultButton = MessageBoxDefaultButton.Button1
                End If
            End If
            If (buttonStyle And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
                boxButtons = boxButtons Or MessageBoxButtons.YesNo
                If (buttonStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    defaultButton = MessageBoxDefaultButton.Button2
                Else
                    defaultButton = MessageBoxDefaultButton.Button1
                End If
            End If
            If (buttonStyle And MsgBoxStyle.AbortRetryIgnore) = MsgBoxStyle.AbortRetryIgnore Then
                boxButtons = boxButtons Or MessageBoxButtons.AbortRetryIgnore
                If (buttonStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    defaultButton = MessageBoxDefaultButton.Button2
                ElseIf (buttonStyle And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                    defaultButton = MessageBoxDefaultButton.Button3
                Else
                    defaultButton = MessageBoxDefaultButton.Button1
                End If
            End If
            If (buttonStyle And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
                boxButtons = boxButtons Or MessageBoxButtons.YesNoCancel
                If (buttonStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    defaultButton = MessageBoxDefaultButton.Button2
                ElseIf (buttonStyle And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                    defaultButton = MessageBoxDefaultButton.Button3
                Else
                    defaultButton = MessageBoxDefaultButton.Button1
                End If
            End If

            Dim hostWindow As IWin32Window = New WindowWrapper(hostForm.Handle)
            Select Case MessageBox.Show(hostWindow, message, title, boxButtons, boxIcon, defaultButton)
                Case DialogResult.Cancel
                    result = MsgBoxResult.Cancel
                Case DialogResult.No
                    result = MsgBoxResult.No
                Case DialogResult.Yes
                    result = MsgBoxResult.Yes
                Case DialogResult.OK
                    result = MsgBoxResult.Ok
                Case DialogResult.Retry
                    result = MsgBoxResult.Retry
                ' Abort, Ignore and any other result are reported as Cancel.
                Case Else
                    result = MsgBoxResult.Cancel
            End Select
            ' The host form is disposed only after MessageBox.Show returns, because the box needs
            ' it as owner while it is open.
            hostForm.Dispose()
            Return result
        End Function

    End Class

End Module
End Namespace
