' Two dialog helpers. IntegerInputBoxModule offers a function-style integer prompt: it writes the
' caller's prompt, title, default and range into one module-level structure and shows
' IntegerInputForm modally. After the form closes, it reads back the chosen value and the cancel
' flag that the form stored in the same structure. TopMostMessageBox turns VB MsgBoxStyle button
' and icon flags into one of two things: a Windows Forms message box shown over an invisible
' top-most owner form, or a DotNetBar TaskDialogInfo built from the same flags.
Imports TorriRix
Imports System.Runtime.InteropServices

Namespace IxneLor
#Region "Module"
Public Module IntegerInputBoxModule


    ''' <summary>
    ''' Shared state between IntegerInputBox and IntegerInputForm. Prompt, Titolo, Default_Renamed,
    ''' min and max are inputs to the form, while Risultato and cancel carry the outcome back.
    ''' </summary>
    Public Structure integerinputbox_var_type
        Dim Prompt As String
        Dim Titolo As String
        Dim Default_Renamed As Integer
        Dim min As Integer
        Dim max As Integer
        Dim Risultato As Integer
        Dim cancel As Boolean
        Dim ParolaMode As Boolean
    End Structure

    ''' <summary>
    ''' A single module-level instance, so it holds the state of one dialog at a time.
    ''' </summary>
    Public extern_integerinputbox_var As integerinputbox_var_type

#Region "Function"
    ''' <summary>
    ''' Returns the entered value, or default_Renamed when the user cancels with Escape or the
    ''' Cancel button, in which case cancel comes back True. The fields must be assigned before
    ''' ShowDialog because the form's Load handler reads them. cancel is reset first because the OK
    ''' button does not write it.
    ''' </summary>
    Public Function IntegerInputBox(ByVal Prompt As String, ByVal titolo As String, ByVal default_Renamed As Integer, ByVal min As Integer, ByVal max As Integer, ByRef cancel As Boolean) As Integer
        extern_integerinputbox_var.Prompt = Prompt
        extern_integerinputbox_var.Titolo = titolo
        extern_integerinputbox_var.Default_Renamed = default_Renamed
        extern_integerinputbox_var.cancel = False
        extern_integerinputbox_var.min = min
        extern_integerinputbox_var.max = max
        Dim f1 As New IntegerInputDialog.IntegerInputForm
        ' Blocks until the form closes; the structure then holds the outcome.
        f1.ShowDialog()
        f1.Dispose()
        IntegerInputBox = extern_integerinputbox_var.Risultato
        cancel = extern_integerinputbox_var.cancel
    End Function
#End Region
End Module
#End Region

End Namespace

Namespace IxneLor
Public Class TopMostMessageBox

    Public Shared Function Show(ByVal ownerform As Form, ByVal message As String, ByVal title As String, ByVal buttons As MsgBoxStyle, ByVal icon As MsgBoxStyle) As MsgBoxResult

        ' A borderless, fully transparent form sized to the virtual screen. It is made TopMost and
        ' passed as the owner of the message box, so the box is shown above other windows.
        Dim topmostform As New Form With {
            .Owner = Nothing,
            .StartPosition = FormStartPosition.CenterParent,
            .ShowIcon = False,
            .FormBorderStyle = FormBorderStyle.None,
            .Opacity = 0.0
        }
        With System.Windows.Forms.SystemInformation.VirtualScreen
            topmostform.Size = New System.Drawing.Size(.Width, .Height)
        End With
        topmostform.Location = New Drawing.Point(0, 0)

        Dim msgicon As System.Windows.Forms.MessageBoxIcon
        Dim msgbuttons As System.Windows.Forms.MessageBoxButtons
        Dim defaultbutton As System.Windows.Forms.MessageBoxDefaultButton
        ' With an owner form, the invisible form is shown as that form's child through a window
        ' wrapper around the owner's handle.
        If ownerform IsNot Nothing Then
            Dim ey As New WindowWrapper(ownerform.Handle)
            topmostform.Show(ey)
        Else
            topmostform.Show()
        End If

        topmostform.Focus()
        topmostform.BringToFront()
        topmostform.TopMost = True

        ' Any other icon value leaves msgicon at zero, which is MessageBoxIcon.None.
        Select Case icon
            Case MsgBoxStyle.Critical
                msgicon = System.Windows.Forms.MessageBoxIcon.Error
            Case MsgBoxStyle.Exclamation
                msgicon = System.Windows.Forms.MessageBoxIcon.Exclamation
            Case MsgBoxStyle.Information
                msgicon = System.Windows.Forms.MessageBoxIcon.Information
            Case MsgBoxStyle.Question
                msgicon = System.Windows.Forms.MessageBoxIcon.Question
        End Select

        ' Button flags are ORed into msgbuttons. MsgBoxStyle.DefaultButton1 is 0, so this test
        ' matches only when no button or default flag is set at all.
        If buttons = MsgBoxStyle.DefaultButton1 Then
            msgbuttons = msgbuttons Or System.Windows.Forms.MessageBoxButtons.OK
            defaultbutton = System.Windows.Forms.MessageBoxDefaultButton.Button1
        End If

        ' YesNoCancel (3) also passes this test, since 3 And 1 is 1, which gives OKCancel (1) Or
        ' YesNoCancel (3) = 3, still YesNoCancel. YesNo (4) Or DefaultButton2 (256) passes only
        ' the YesNo test and selects Button2.
        If (buttons And MsgBoxStyle.OkCancel) = MsgBoxStyle.OkCancel Then
            msgbuttons = msgbuttons Or System.Windows.Forms.MessageBoxButtons.OKCancel
            If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                defaultbutton = System.Windows.Forms.MessageBoxDefaultButton.Button2
            Else
                defaultbutton = System.Windows.Forms.MessageBoxDefaultButton.Button1
            End If
        End If
        If (buttons And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
            msgbuttons = msgbuttons Or System.Windows.Forms.MessageBoxButtons.YesNo
            If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                defaultbutton = System.Windows.Forms.MessageBoxDefaultButton.Button2
            Else
                defaultbutton = System.Windows.Forms.MessageBoxDefaultButton.Button1
            End If
        End If
        If (buttons And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then

            msgbuttons = msgbuttons Or System.Windows.Forms.MessageBoxButtons.YesNoCancel
            If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                defaultbutton = System.Windows.Forms.MessageBoxDefaultButton.Button2
            ElseIf (buttons And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                defaultbutton = System.Windows.Forms.MessageBoxDefaultButton.Button3
            Else
                defaultbutton = System.Windows.Forms.MessageBoxDefaultButton.Button1
            End If
        End If


        ' Results other than Cancel, No, Yes and OK are mapped to Cancel.
        Select Case System.Windows.Forms.MessageBox.Show(New WindowWrapper(topmostform.Handle), message, title, msgbuttons, msgicon, defaultbutton)
            Case DialogResult.Cancel
                Show = MsgBoxResult.Cancel
            Case DialogResult.No
                Show = MsgBoxResult.No
            Case DialogResult.Yes
                Show = MsgBoxResult.Yes
            Case DialogResult.OK
                Show = MsgBoxResult.Ok
            Case Else
                Show = MsgBoxResult.Cancel
        End Select

        ' The invisible form is disposed only after the modal box returns.
        topmostform.Dispose()

    End Function

    ''' <summary>
    ''' Builds, but does not show, a DotNetBar TaskDialogInfo from the same MsgBoxStyle flags. For
    ''' each of the four icon styles the icon is cast from a numeric value; for any other style it
    ''' stays at its zero value.
    ''' </summary>
    Public Shared Function CreateTaskDialogInfo(promptS As String,
                                         ByVal tipo As MsgBoxStyle, ByVal iconan As MsgBoxStyle, titleS As String) As DevComponents.DotNetBar.TaskDialogInfo
        Dim icona As DevComponents.DotNetBar.eTaskDialogIcon

        Dim bottoniveri As DevComponents.DotNetBar.eTaskDialogButton
        Dim bottonedefault As DevComponents.DotNetBar.eTaskDialogButton


        Select Case iconan
            Case MsgBoxStyle.Critical
                icona = CType(18, DevComponents.DotNetBar.eTaskDialogIcon)
            Case MsgBoxStyle.Exclamation
                icona = CType(7, DevComponents.DotNetBar.eTaskDialogIcon)
            Case MsgBoxStyle.Information
                icona = CType(11, DevComponents.DotNetBar.eTaskDialogIcon)
            Case MsgBoxStyle.Question
                icona = CType(0, DevComponents.DotNetBar.eTaskDialogIcon)
        End Select

        If tipo = MsgBoxStyle.DefaultButton1 Then
            bottoniveri = bottoniveri Or DevComponents.DotNetBar.eTaskDialogButton.Ok
            bottonedefault = DevComponents.DotNetBar.eTaskDialogButton.Ok
        End If

        ' Masks with YesNo Or YesNoCancel (7), so OK and Cancel are added only when the button
        ' bits equal exactly OkCancel (1). YesNoCancel (3) gives 3 here and is handled only by its
        ' own test below, unlike in Show.
        If (tipo And (MsgBoxStyle.YesNoCancel Or MsgBoxStyle.YesNo)) = MsgBoxStyle.OkCancel Then
            bottoniveri = bottoniveri Or DevComponents.DotNetBar.eTaskDialogButton.Ok
            bottoniveri = bottoniveri Or DevComponents.DotNetBar.eTaskDialogButton.Cancel
            If (tipo And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                bottonedefault = DevComponents.DotNetBar.eTaskDialogButton.Cancel
            Else
                bottonedefault = DevComponents.DotNetBar.eTaskDialogButton.Ok
            End If
        End If

        If (tipo And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
            bottoniveri = bottoniveri Or DevComponents.DotNetBar.eTaskDialogButton.Yes
            bottoniveri = bottoniveri Or DevComponents.DotNetBar.eTaskDialogButton.No

            If (tipo And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                bottonedefault = DevComponents.DotNetBar.eTaskDialogButton.No
            Else
                bottonedefault = DevComponents.DotNetBar.eTaskDialogButton.Yes
            End If
        End If
        If (tipo And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
            bottoniveri = (bottoniveri Or (DevComponents.DotNetBar.eTaskDialogButton.Yes))
            bottoniveri = (bottoniveri Or (DevComponents.DotNetBar.eTaskDialogButton.No))
            bottoniveri = (bottoniveri Or (DevComponents.DotNetBar.eTaskDialogButton.Cancel))
            If ((tipo And MsgBoxStyle.DefaultButton2) _
                        = MsgBoxStyle.DefaultButton2) Then
                bottonedefault = DevComponents.DotNetBar.eTaskDialogButton.No
            ElseIf ((tipo And MsgBoxStyle.DefaultButton3) _
                        = MsgBoxStyle.DefaultButton3) Then
                bottonedefault = DevComponents.DotNetBar.eTaskDialogButton.Cancel
            Else
                bottonedefault = DevComponents.DotNetBar.eTaskDialogButton.Yes
            End If
        End If
        ' Passes the title, icon, prompt, a string of three spaces, the button set and the default
        ' button to the TaskDialogInfo constructor.
        Return (New DevComponents.DotNetBar.TaskDialogInfo((titleS), icona, (promptS), "   ", bottoniveri, bottonedefault))


    End Function

End Class
End Namespace
