' Shows, for one display window, each control that is updated from the device and is not a text
' control, with its title and sampling setting. The window index given to the constructor selects
' the control set. The constructor localizes the column headers, and the Load handler builds the
' rows in two passes: first a count, then filling by position. Escape closes the form.
Namespace MelriZa
Public Class frmSamplingValueList
    Private LinkDisplay_index As Integer

    Private Sub frmSamplingValueList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = e.KeyCode
        Dim Shift As Integer = e.KeyData \ &H10000
        Select Case KeyCode
            ' The form sees this key even when the grid has focus, because Load sets KeyPreview.
            Case Keys.Escape
                frmSamplingValueList_esci()
        End Select

    End Sub

    Private Sub frmSamplingValueList_esci()
        Me.Close()
    End Sub

    Private Sub frmSamplingValueList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim r As Integer

        IxneLor.FormAndControlModule.Carico_lingua_form(App.Devices.MdiController.LanguageDataSet, AppState.DisplayState.TitleText, Me, Me.Name, False)
        Me.KeyPreview = True
        r = 0
        ' This first pass only counts qualifying controls. Its filter must stay identical to the
        ' one in the second pass, or Rows(r - 1) below will not line up with the added rows.
        For Each CtrlWinClassobj As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(LinkDisplay_index).Values
            With CtrlWinClassobj
                If .CtrlAggiornabile And .tipo <> CtrlTypeEnum.CTRL_TIPO_TESTO Then ' solo variabili che trasferisco dal dispositivo
                    r = r + 1

                End If

            End With
        Next
        ' Adds all rows in one call. The guard is needed because DataGridViewRowCollection.Add
        ' throws when asked for fewer than one row.
        If r > 0 Then SamplingValueList.Rows.Add(r)

        r = 0
        For Each CtrlWinClassobj As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(LinkDisplay_index).Values
            With CtrlWinClassobj
                If .CtrlAggiornabile And .tipo <> CtrlTypeEnum.CTRL_TIPO_TESTO Then ' solo variabili che trasferisco dal dispositivo
                    r = r + 1
                    SamplingValueList.Rows(r - 1).Cells("VariableName").Value = .CustomTitle
                    ' TIMED shows the minimum interval in seconds with 2 decimals; DISABLED and
                    ' MAXSPEED show localized words. Any other sampling type leaves the Interval
                    ' cell empty.
                    Select Case .SamplingType

                        Case VallaLin.CtrlWinClass.SamplingTypeEnum.TIMED
                            SamplingValueList.Rows(r - 1).Cells("Interval").Value = LandaVik.StringModule.NUM_to_STRINGA_decimali(.MinimumSamplingIntervalInSeconds, 2)
                        Case VallaLin.CtrlWinClass.SamplingTypeEnum.DISABLED
                            SamplingValueList.Rows(r - 1).Cells("Interval").Value = Trim(App.Devices.MdiController.GetLocalizedText("frmSamplingValueList", "DISABLED", Nothing))
                        Case VallaLin.CtrlWinClass.SamplingTypeEnum.MAXSPEED
                            SamplingValueList.Rows(r - 1).Cells("Interval").Value = Trim(App.Devices.MdiController.GetLocalizedText("frmSamplingValueList", "MAXSPEED", Nothing))
                    End Select

                End If

            End With
        Next


    End Sub
    Public Sub New(ByVal WindowIndex_In As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LinkDisplay_index = WindowIndex_In

        ' The grid columns exist only after InitializeComponent, so the localized headers are set
        ' here and not before.
        SamplingValueList.Columns("VariableName").HeaderText = Trim(App.Devices.MdiController.GetLocalizedText("frmSamplingValueList", "NameColumnHeader", Nothing))
        SamplingValueList.Columns("Interval").HeaderText = Trim(App.Devices.MdiController.GetLocalizedText("frmSamplingValueList", "IntervalColumnHeader", Nothing))

    End Sub

    Private Sub SamplingValueList_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SamplingValueList.CellContentClick

    End Sub
End Class
End Namespace
