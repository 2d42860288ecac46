' Shows the disclaimer text from resources and keeps Accept and the do-not-show-again checkbox
' disabled until the user has scrolled near the end of the text. Load restores the checkbox from
' the stored Disclaimer setting, sets Italian or English captions, then runs the scroll check
' once. Accept closes the form, and closing stores the checkbox state as Disclaimer 1 or 0
' together with the application version. Decline stores 0 and ends the application with End.
Option Compare Text

Imports System.Globalization
Imports LandaVik.RegistryUtilityModule
Imports GallaNor.CommonModuleAC
Imports EcuMainMenuApp

Namespace ECTMainMenu
Public Class Disclaimer
    Private Sub Disclaimer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Errors writing the flag are swallowed; the version write below is outside any Try and
        ' runs on every close, whatever the checkbox state.
        If NeverMore.Checked = True Then
            Try
                SetECTClientSettingRegistryValue("Disclaimer", 1)
            Catch wx0 As Exception
            End Try
        Else
            Try
                SetECTClientSettingRegistryValue("Disclaimer", 0)
            Catch wx0 As Exception
            End Try
        End If
        SetECTClientSettingRegistryValue("Version", My.Application.Info.Version.ToString)
    End Sub

    Private Sub Disclaimer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ButtonAccept.Enabled = False
        NeverMore.Enabled = False
        ButtonAccept.Visible = True
        ButtonDecline.Visible = True
        NeverMore.Visible = True

        Dim sDisclaimerOK As String

        sDisclaimerOK = ""
        Try
            ' Reads with a default of 0; if the read throws, sDisclaimerOK stays empty, and any
            ' value other than "1" leaves the checkbox unchecked.
            sDisclaimerOK = GetECTClientSettingRegistryValue(False, "Disclaimer", 0)
        Catch wx0 As Exception
        End Try

        If sDisclaimerOK = "1" Then
            NeverMore.Checked = True
        End If

        DisclaimerRichTextBox.Rtf = My.Resources.DISCLAIMER_EI
        DisclaimerRichTextBox.SelectionProtected = True
        ' Any culture whose three-letter language name is not ITA, such as ENG or DEU, gets the
        ' English captions.
        Dim isoLANG As String = CultureInfo.CurrentCulture.ThreeLetterISOLanguageName.ToUpper
        If isoLANG = "ITA" Then
            NeverMore.Text = "Non mostrare più questo avvertimento"
            ButtonAccept.Text = "Accetto"
            ButtonDecline.Text = "Rifiuto"
        Else
            NeverMore.Text = "Do not show this warning again"
            ButtonAccept.Text = "I accept"
            ButtonDecline.Text = "I decline"
        End If
        ' Called directly so the unlock check runs against the initial scroll state without
        ' waiting for the user to scroll.
        DisclaimerRichTextBox_VScroll(DisclaimerRichTextBox, System.EventArgs.Empty)
    End Sub

    Private Sub ButtonAccept_Click(sender As System.Object, e As System.EventArgs) Handles ButtonAccept.Click
        Me.Close()
    End Sub

    Private Sub ButtonDecline_Click(sender As System.Object, e As System.EventArgs) Handles ButtonDecline.Click
        Try
            ' Stores 0 so the disclaimer is shown again next time, then End stops the whole
            ' application rather than only closing this form.
            SetECTClientSettingRegistryValue("Disclaimer", 0)
        Catch ex As Exception
        End Try
        End
    End Sub

    Private Sub DisclaimerRichTextBox_VScroll(sender As Object, e As System.EventArgs) Handles DisclaimerRichTextBox.VScroll
        Dim myMin As Integer = 0, myMax As Integer = 0

        ' Bar 1 is the vertical bar. Accept and the checkbox unlock once the position reaches
        ' the range maximum minus the box height, and nothing disables them again.
        If MainMenuStartup.GetScrollRange(DisclaimerRichTextBox.Handle, 1, myMin, myMax) = True Then
            Dim myCurr As Integer = MainMenuStartup.GetScrollPos(CInt(DisclaimerRichTextBox.Handle), 1)
            SuperDebugPrint(Str(myCurr))
            ' For example, a range maximum of 1000 with a box height of 300 unlocks at position
            ' 700 or more.
            If myCurr >= myMax - DisclaimerRichTextBox.Height Then
                ButtonAccept.Enabled = True
                NeverMore.Enabled = True
            End If
        End If

    End Sub

    Private Sub CloseDisclaimer(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub NeverMore_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NeverMore.CheckedChanged

    End Sub

    Private Sub DisclaimerRichTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisclaimerRichTextBox.TextChanged

    End Sub

End Class
End Namespace
