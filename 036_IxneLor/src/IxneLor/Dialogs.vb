' Shows localized input boxes and message boxes whose text comes from DataSet tables, looked up by
' a numeric ID and read from the user's language column. Gestione_InputBox and the ID-based
' Gestione_MsgBox each read the message row from ApplicationMenu, then the matching MsgBox_Types
' row in CommonMenu for a title caption or an icon, fill in the arguments and show the dialog. The
' ID-based Gestione_MsgBox passes its text, buttons and icon to the second overload. When CheckDev
' returns True, that overload calls MessageBox.Show directly; otherwise it calls
' ShowOverlayMessageBox, which parents the box to a hidden topmost form. FromMsgbox2TaskDialogInfo
' builds a DevComponents task dialog description from the same MsgBoxStyle flags.
Imports LandaVik.StringModule
Imports TorriRix
Imports GallaNor.CommonModuleAC

Namespace IxneLor
Public Module Dialogs

    ''' <summary>
    ''' Gestione_InputBox: Form InputBox
    ''' </summary>
    ''' <param name="owner">Owner Form</param>
    ''' <param name="APPA_Title">Titolo Form</param>
    ''' <param name="ApplicationMenu">DataSet degli Input Box</param>
    ''' <param name="CommonMenu">DataSet dei MessageBox (Custom)</param>
    ''' <param name="Linguasel">Lingua selezionata dall'utente</param>
    ''' <param name="ID">Numero InputBox</param>
    ''' <param name="Arg">Array degli Argomenti della Stringa</param>
    ''' <returns>Testo inserito</returns>
    Public Function Gestione_InputBox(owner As System.Windows.Forms.Form, APPA_Title As String, ApplicationMenu As DataSet, CommonMenu As DataSet, Linguasel As String,
                                      ID As Short, Arg() As String, default_Renamed As String, goodkey As String,
                                      Optional ByRef CancelInout As Boolean = False, Optional ParolaMode As Boolean = False,
                                      Optional binaryMode As Boolean = False, Optional ByRef binaryModeSortMode As Integer = 0) As String
        Dim TITLE As String = ""
        Dim MSG As String = ""
        Dim Risposta As String = ""
        Dim Mascherata As String = ""
        Dim Proposta As String = ""
        Dim Annullato As Boolean
        ' Tipo
        Dim InputBoxType As String = ""

        ' Caricamento Internazionalizzazione
        '   *******************************************
        Dim RS() As System.Data.DataRow = ApplicationMenu.Tables("InputBox").Select("ID = '" & "INP" & Format(ID, "#0") & "'")
        ' The key is "INP" plus the ID with no padding, so ID 7 looks up "INP7". When no row
        ' matches, MSG and InputBoxType stay empty.
        If RS.Length > 0 Then
            ' Linguasel names the column that is read, so it must be a column of the InputBox
            ' table; unlike Gestione_MsgBox, there is no fallback for an empty language.
            MSG = StringaNonNull(RS(0).Item(Linguasel))
            InputBoxType = StringaNonNull(RS(0).Item("TYPE"))
        End If

        ' Prelevo le Risorse Comuni
        '    ******************************************
        Dim RSC() As System.Data.DataRow = CommonMenu.Tables("MsgBox_Types").Select("ID = '" & InputBoxType & "'")
        ' The caption in the user's language is appended to the application title. Without a
        ' matching type row, TITLE stays empty and does not even hold APPA_Title.
        If RSC.Length > 0 Then
            TITLE = APPA_Title & " - " & CStr(RSC(0).Item(Linguasel))
        End If
        '    *******************************************

        Dim sc As GallaNor.Stringclass = New GallaNor.Stringclass()
        Dim Formattata As String = ""
        Dim Originale As String = MSG
        ' A changed result is taken as the formatted message. If the result is unchanged, the
        ' first argument, when present, is appended on its own line instead.
        Formattata = sc.Sprintf(Originale, Arg, Nothing, Nothing, Nothing)
        If Formattata <> Originale Then
            MSG = Formattata
        ElseIf Arg IsNot Nothing AndAlso Arg.Length > 0 AndAlso Arg(0) IsNot "" Then
            MSG = MSG & vbCrLf & Arg(0)
        End If
        ' Doubled single quotes collapse to one. This runs after formatting, so doubled quotes
        ' that came in through the arguments collapse too.
        TITLE = TITLE.Replace("''", "'")
        MSG = MSG.Replace("''", "'")

        ' The first showing proposes the caller's default. Each rejected answer is proposed again
        ' in its masked form.
        Proposta = default_Renamed
        ' The box is shown again until the typed text comes back from
        ' MASCHERA_INPUT_STRINGA_CUSTOM unchanged under goodkey, or until the user cancels.
        Do
            Risposta = CustomInputBoxModule.CustomInputBox(owner, ApplicationMenu, Linguasel, MSG, TITLE, "", Proposta, Annullato, False, ParolaMode, binaryMode, binaryModeSortMode)
            ' Cancel leaves the loop at once, so the answer is not masked.
            If Annullato Then Exit Do
            Mascherata = MASCHERA_INPUT_STRINGA_CUSTOM(Risposta, goodkey, "")
            If Mascherata = Risposta Then Exit Do
            Proposta = Mascherata
        Loop

        ' After a normal exit, the answer already equals its masked form. After a cancel, it is
        ' whatever CustomInputBox returned, and CancelInout tells the caller which case happened.
        Gestione_InputBox = Risposta
        CancelInout = Annullato
    End Function

    ''' <summary>
    ''' Gestione_MsgBox: Form MsgBox
    ''' </summary>
    ''' <param name="owner">Owner Form</param>
    ''' <param name="APPATitle">Titolo Form</param>
    ''' <param name="ApplicationMenu">DataSet degli Input Box</param>
    ''' <param name="CommonMenu">DataSet dei MessageBox (Custom)</param>
    ''' <param name="LinguaSel">Lingua selezionata dall'utente</param>
    ''' <param name="tipo">MsgBox Application type</param>
    ''' <param name="ID">Numero MsgBox</param>
    ''' <param name="Arg">Array degli Argomenti della Stringa</param>
    ''' <returns>MsgBoxResult</returns>
    ''' <remarks>ID 80000-89999</remarks>
    Public Function Gestione_MsgBox(owner As System.Windows.Forms.Form, APPATitle As String, ApplicationMenu As DataSet, CommonMenu As DataSet, LinguaSel As String,
                                    tipo As MsgBoxStyle, ID As Short, Optional Arg() As String = Nothing) As MsgBoxResult
        Dim TITLE As String = ""
        Dim MSG As String = ""
        ' Tipo
        Dim MsgBoxtype As String = "W"
        Dim Icon As String

        ' &H30 is 48, the value of MessageBoxIcon.Warning. It stays in effect when no type row
        ' matches or when ValidEsa0x rejects the ICON text.
        Dim ICON_Style As ULong = &H30 'Esclamativo
        Dim RetInt As MsgBoxResult


        ' Caricamento Internazionalizzazione
        '   *******************************************
        If LinguaSel = "" Then LinguaSel = "L1"

        ' The key is "MSG" plus the ID, so ID 80012 looks up "MSG80012". A missing row leaves the
        ' message empty.
        Dim RS() As System.Data.DataRow = ApplicationMenu.Tables("MsgBox").Select("ID = '" & "MSG" & Format(ID, "#0") & "'")
        If RS.Length > 0 Then
            MSG = StringaNonNull(RS(0).Item(LinguaSel))
            MsgBoxtype = StringaNonNull(RS(0).Item("TYPE"))
        End If

        ' Prelevo le Risorse Comuni
        '    ******************************************
        Dim RSC() As System.Data.DataRow = CommonMenu.Tables("MsgBox_Types").Select("ID = '" & MsgBoxtype & "'")
        If RSC.Length > 0 Then
            Icon = RSC(0).Item("ICON")
            ' The ICON text replaces the default style only when ValidEsa0x accepts it, and then
            ' it is converted with ValEsa.
            If ValidEsa0x(Icon) Then
                ICON_Style = ValEsa(Icon)
            End If
        End If
        '    *******************************************
        TITLE = APPATitle
        MSG = DatoCondito(MSG, Arg).Replace("''", "'")

        ' Display Dialog
        RetInt = Gestione_MsgBox(owner, TITLE, MSG, tipo, CType(CInt(ICON_Style), System.Windows.Forms.MessageBoxIcon))

        Gestione_MsgBox = RetInt

    End Function

    ''' <summary>
    ''' Gestione_MsgBox: Form MsgBox
    ''' </summary>
    ''' <param name="ownerform">Owner Form</param>
    ''' <param name="Title">Titolo</param>
    ''' <param name="MessageContent">Corpo Msg box</param>
    ''' <param name="buttons">Buttons style</param>
    ''' <returns>MsgBoxResult se visualizzati i bottoni</returns>
    Public Function Gestione_MsgBox(ownerform As System.Windows.Forms.Form,
                                    Title As String, MessageContent As String, buttons As MsgBoxStyle,
                                    micona As System.Windows.Forms.MessageBoxIcon) As MsgBoxResult
        Dim RetDiag As MsgBoxResult
        ' CheckDev picks the path: True shows a plain owned MessageBox, and False uses the overlay
        ' form.
        Dim Progress As Boolean = CheckDev()

        If Progress Then
            Dim ownjwr As WindowWrapper = New WindowWrapper(ownerform.Handle)
            Dim i_buttons As System.Windows.Forms.MessageBoxButtons
            ' The low three bits of MsgBoxStyle have the same values as MessageBoxButtons, so
            ' YesNoCancel 3 stays 3. Icon bits in buttons are dropped, and the icon comes only
            ' from micona.
            i_buttons = (buttons And 7)
            Dim i_defbutton As System.Windows.Forms.MessageBoxDefaultButton
            ' Keeps only the bits 256 and 512, which carry MessageBoxDefaultButton. Example:
            ' YesNo with DefaultButton2 is 4 + 256 = 260. Then 260 And &H300 = 256, which is
            ' Button2.
            i_defbutton = (buttons And &H300)

            ' The DialogResult is stored in a MsgBoxResult. Both enums number OK 1, Cancel 2,
            ' Abort 3, Retry 4, Ignore 5, Yes 6 and No 7, so the results line up.
            RetDiag = MessageBox.Show(ownjwr, MessageContent, Title,
                                      i_buttons, micona, i_defbutton)


        Else
            ' micona goes into a MsgBoxStyle parameter. MessageBoxIcon Error 16, Question 32,
            ' Warning 48 and Information 64 equal Critical, Question, Exclamation and Information,
            ' so the Select in the overlay maps them back.
            RetDiag = ShowOverlayMessageBox(ownerform, MessageContent, Title, buttons, micona)
        End If


        Gestione_MsgBox = RetDiag
    End Function

#Region "Conversione MsgBox in Task Dialog"
    Private Function ShowOverlayMessageBox(owner As Form, messageText As String, caption As String, buttons As MsgBoxStyle, iconStyle As MsgBoxStyle) As MsgBoxResult
        Dim Dialog_Owner As System.Windows.Forms.Form
        ' An invisible, borderless form the size of the virtual screen becomes the parent of the
        ' message box. It is owned by the caller and made topmost, so the box opens above other
        ' windows.
        ' (Opacity is not shown without a compositing window manager, as under Mono's X11 driver: the
        ' empty region leaves the form unseen there too.)
        Dialog_Owner = New System.Windows.Forms.Form With {
            .Owner = owner,
            .StartPosition = FormStartPosition.CenterParent,
            .ShowIcon = False,
            .FormBorderStyle = FormBorderStyle.None,
            .Opacity = 0,
            .Region = New Region(Rectangle.Empty)
                                    }
        ' The hidden form covers the width and height of the virtual screen, starting at 0,0.
        Dim VScreen As Rectangle = System.Windows.Forms.SystemInformation.VirtualScreen
        Dialog_Owner.Size = New Size(VScreen.Width, VScreen.Height)
        Dialog_Owner.Location = New Point(0, 0)

        Dim menuWW As IWin32Window = New WindowWrapper(owner.Handle)
        ' The form is shown owned by the caller's handle, then focused, brought to the front and
        ' made topmost before the box opens on it.
        Dialog_Owner.Show(menuWW)
        Dialog_Owner.Focus()
        Dialog_Owner.BringToFront()
        Dialog_Owner.TopMost = True

        Dim retTaskDialog As Microsoft.VisualBasic.MsgBoxResult
        Dim DI_Icona As System.Windows.Forms.MessageBoxIcon
        Dim DI_buttons As System.Windows.Forms.MessageBoxButtons
        Dim DI_defbutton As System.Windows.Forms.MessageBoxDefaultButton

        ' Any other value, including 0, leaves DI_Icona at MessageBoxIcon.None.
        Select Case iconStyle
            Case MsgBoxStyle.Critical
                DI_Icona = MessageBoxIcon.Error
            Case MsgBoxStyle.Exclamation
                DI_Icona = MessageBoxIcon.Warning
            Case MsgBoxStyle.Question
                DI_Icona = MessageBoxIcon.Question
            Case MsgBoxStyle.Information
                DI_Icona = MessageBoxIcon.Information
        End Select

        ' Only exactly 0 takes this branch. MessageBoxButtons.OK and Button1 are both 0, so a
        ' style that passes no test below, such as 256, also gives OK with Button1.
        If buttons = 0 Then
            DI_buttons = DI_buttons Or MessageBoxButtons.OK
            DI_defbutton = MessageBoxDefaultButton.Button1
        End If
        ' The OK, Yes/No and Yes/No/Cancel layouts are built first. OK/Cancel, Abort/Retry/Ignore
        ' and Retry/Cancel are set afterwards from the low three bits, replacing any earlier
        ' match such as 5 passing the Yes/No test.
        If (buttons And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
            DI_buttons = DI_buttons Or MessageBoxButtons.YesNo

            If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                DI_defbutton = MessageBoxDefaultButton.Button2
            Else
                DI_defbutton = MessageBoxDefaultButton.Button1
            End If
        End If

        ' YesNoCancel is 3, so OkCancel 1 and AbortRetryIgnore 2 fail this test. Within a matching
        ' style, Button2 is checked before Button3.
        If (buttons And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
            DI_buttons = DI_buttons Or MessageBoxButtons.YesNoCancel

            If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                DI_defbutton = MessageBoxDefaultButton.Button2
            ElseIf (buttons And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                DI_defbutton = MessageBoxDefaultButton.Button3
            Else
                DI_defbutton = MessageBoxDefaultButton.Button1
            End If
        End If

        ' These three styles copy over by value. For example, RetryCancel with DefaultButton2 is 5
        ' + 256 = 261, which gives buttons 5 (RetryCancel) and default 256 (Button2).
        Select Case (buttons And 7)
            Case MsgBoxStyle.OkCancel, MsgBoxStyle.AbortRetryIgnore, MsgBoxStyle.RetryCancel
                DI_buttons = CType(CInt(buttons And 7), MessageBoxButtons)
                DI_defbutton = CType(CInt(buttons And &H300), MessageBoxDefaultButton)
        End Select

        ' The box is owned by the hidden topmost form, not by the caller's form directly.
        Dim msgownjwr As WindowWrapper = New WindowWrapper(Dialog_Owner.Handle)

        Select Case MessageBox.Show(msgownjwr, messageText, caption, DI_buttons, DI_Icona, DI_defbutton)
            Case DialogResult.Cancel
                retTaskDialog = MsgBoxResult.Cancel
            Case DialogResult.No
                retTaskDialog = MsgBoxResult.No
            Case DialogResult.Yes
                retTaskDialog = MsgBoxResult.Yes
            Case DialogResult.OK
                retTaskDialog = MsgBoxResult.Ok
            Case DialogResult.Abort
                retTaskDialog = MsgBoxResult.Abort
            Case DialogResult.Retry
                retTaskDialog = MsgBoxResult.Retry
            Case DialogResult.Ignore
                retTaskDialog = MsgBoxResult.Ignore
            ' Any other result is reported as Cancel.
            Case Else
                retTaskDialog = MsgBoxResult.Cancel
        End Select

        ' The hidden form is disposed only after the box has returned.
        Dialog_Owner.Dispose()

        ShowOverlayMessageBox = retTaskDialog
    End Function

    ''' <summary>
    ''' Applies the OK, Yes/No and Yes/No/Cancel rules of ShowOverlayMessageBox, expressed as
    ''' DotNetBar task dialog flags combined with Or.
    ''' </summary>
    Private Function FromMsgbox2TaskDialogInfo(header As String, buttons As Microsoft.VisualBasic.MsgBoxStyle, iconStyle As Microsoft.VisualBasic.MsgBoxStyle, title As String) As DevComponents.DotNetBar.TaskDialogInfo

        Dim DI_Icona As DevComponents.DotNetBar.eTaskDialogIcon
        Dim DI_buttons As DevComponents.DotNetBar.eTaskDialogButton
        Dim DI_defbutton As DevComponents.DotNetBar.eTaskDialogButton
        ' Styles other than these four leave the icon at its zero value.
        Select Case iconStyle
            Case MsgBoxStyle.Critical
                DI_Icona = CType(18, DevComponents.DotNetBar.eTaskDialogIcon)
            Case MsgBoxStyle.Exclamation
                DI_Icona = CType(7, DevComponents.DotNetBar.eTaskDialogIcon)
            Case MsgBoxStyle.Question
                DI_Icona = CType(0, DevComponents.DotNetBar.eTaskDialogIcon)
            Case MsgBoxStyle.Information
                DI_Icona = CType(11, DevComponents.DotNetBar.eTaskDialogIcon)
        End Select

        ' Here the buttons are flags combined with Or, not a single layout value. Styles 1 and 2
        ' set no buttons, and 5 passes the Yes/No test.
        If buttons = 0 Then
            DI_buttons = DI_buttons Or DevComponents.DotNetBar.eTaskDialogButton.Ok
            DI_defbutton = DevComponents.DotNetBar.eTaskDialogButton.Ok
        End If
        If (buttons And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
            DI_buttons = DI_buttons Or DevComponents.DotNetBar.eTaskDialogButton.Yes
            DI_buttons = DI_buttons Or DevComponents.DotNetBar.eTaskDialogButton.No

            If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                DI_defbutton = DevComponents.DotNetBar.eTaskDialogButton.No
            Else
                DI_defbutton = DevComponents.DotNetBar.eTaskDialogButton.Yes
            End If
        End If

        ' Yes, No and Cancel are all added. DefaultButton2 selects No and DefaultButton3 selects
        ' Cancel; otherwise Yes is the default.
        If (buttons And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
            DI_buttons = DI_buttons Or DevComponents.DotNetBar.eTaskDialogButton.Yes
            DI_buttons = DI_buttons Or DevComponents.DotNetBar.eTaskDialogButton.No
            DI_buttons = DI_buttons Or DevComponents.DotNetBar.eTaskDialogButton.Cancel

            If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                DI_defbutton = DevComponents.DotNetBar.eTaskDialogButton.No
            ElseIf (buttons And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                DI_defbutton = DevComponents.DotNetBar.eTaskDialogButton.Cancel
            Else
                DI_defbutton = DevComponents.DotNetBar.eTaskDialogButton.Yes
            End If
        End If
        ' The fourth constructor argument is an empty string, and header and title are passed in
        ' separate positions.
        FromMsgbox2TaskDialogInfo = New DevComponents.DotNetBar.TaskDialogInfo(title, DI_Icona, header, "", DI_buttons, DI_defbutton)
    End Function
#End Region
End Module
End Namespace
