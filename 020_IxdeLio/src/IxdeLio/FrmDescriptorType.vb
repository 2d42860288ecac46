' Shows a modal picker of the "ID" values from the CalibrationTypes rows of MyDb whose Category
' matches Categoria, and returns the chosen one in DescriptorName with DialogResult.OK. The caller
' sets MyDb and Categoria before the form loads. A timer polls a shared close flag, and it is
' restarted after the system resumes from sleep.
Imports Microsoft.Win32
Imports System.Windows.Forms

Imports LandaVik.DataSetUtilitiesModule

Imports IxneLor.FormAndControlModule

Imports GallaNor
Imports GallaNor.CommonModuleAC

Imports LandaVik.LorneNex
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule

Namespace IxdeLio
Public Class FrmDescriptorType
    ''' <summary>
    ''' Set only when a selection is confirmed; otherwise it keeps whatever the caller left in it.
    ''' </summary>
    Public DescriptorName As String

    Public MyDb As DataSet

    Public Categoria As SoftwareCategory

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' With nothing selected the click does nothing and the dialog stays open.
        If DescList.SelectedIndex = -1 Then Return
        DescriptorName = DescList.Items(DescList.SelectedIndex)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub DescList_DoubleClick(sender As Object, e As EventArgs) Handles DescList.DoubleClick
        If DescList.SelectedIndex = -1 Then Return
        DescriptorName = DescList.Items(DescList.SelectedIndex)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Annulla()
    End Sub

    Sub Annulla()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FrmDescriptorType_Load(sender As Object, e As EventArgs) Handles Me.Load
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, Me.Name, True)


        ' If CalibrazioniValide is false the list stays empty, so OK is disabled and only Cancel
        ' is left.
        If ECTCalibrationMethods.CalibrazioniValide(MyDb) Then
            CollegaTabellaALista(MyDb.Tables("CalibrationTypes"), DescList, "ID", "Category = " & Str(Categoria))
        End If


        OK_Button.Enabled = (DescList.Items.Count > 0)

        If DescList.Items.Count = 0 Then
            ToolTip1.SetToolTip(DescList, VoceDiDatabaseMenu(SharedVars, Me.Name, "TXT1", Nothing))
        End If

        MainTimerAsTimersTimer.Enabled = True
        ' SystemEvents is static, so the handler is removed again in FormClosing; otherwise it
        ' would keep this form referenced.
        AddHandler SystemEvents.PowerModeChanged, New PowerModeChangedEventHandler(AddressOf SystemEvents_PowerModeChanged)
    End Sub

    Private Sub SystemEvents_PowerModeChanged(sender As Object, e As Microsoft.Win32.PowerModeChangedEventArgs)
        If e.Mode = PowerModes.Resume Then
            MainTimerAsTimersTimer.Stop()
            MainTimerAsTimersTimer.Start()
        End If
    End Sub

    Private Sub MainTimerAsTimersTimer_Tick(sender As Object, e As EventArgs) Handles MainTimerAsTimersTimer.Tick
        Try
            ' Lets code elsewhere close the dialog; an exception is only logged, and the timer
            ' keeps running.
            If WindowMessaging.WindowMessageStateModule._closeRequested Then
                Me.Close()
            End If
        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try
    End Sub


    Private Sub FrmDescriptorType_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        MainTimerAsTimersTimer.Stop()
        ' A new delegate for the same method and instance compares equal, so this removes the one
        ' added in Load.
        RemoveHandler SystemEvents.PowerModeChanged, New PowerModeChangedEventHandler(AddressOf SystemEvents_PowerModeChanged)
    End Sub

End Class
End Namespace
