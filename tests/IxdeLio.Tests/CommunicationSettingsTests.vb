Imports DeviceContext

' The General tab's communication settings (expert mode): line, bit rates, CAN ids, frame format,
' kernel and the multi-device id list, written into the device as the fields change.
<Collection("Device editor")>
Public Class CommunicationSettingsTests

    Private Shared Function Table(name As String) As DataTable
        Return ActiveDevice.CurrentDevice.DeviceDataSet.Tables(name)
    End Function

    Private Shared Sub Answer(button As String)
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text = button AndAlso c.FindForm().GetType().Name = "MessageBoxForm", Sub(c) CType(c, Button).PerformClick())
    End Sub

    <Fact>
    Public Sub BitRatesAndFrameFormatAreSavedWithTheDevice()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            form.BitRate_App.SelectedItem = "250"
            form.BitRate_Kernel.SelectedItem = "125"
            ' the 29-bit frame asks for the upper 18 bits of the id (FrmBits): all but the highest
            DialogDriver.WhenShown(Function(c) c.Name = "OK_Button" AndAlso c.FindForm().Name = "FrmBits",
                                   Sub(ok)
                                       CType(AllControls(ok.FindForm()).First(Function(c) c.Name = "X28"), CheckBox).Checked = False
                                       CType(ok, Button).PerformClick()
                                   End Sub)
            form.CANFRAMEFORMATLIST_APP.SelectedIndex = 1
            form.salvaToolStripMenuItem.PerformClick()
        End Using
        Dim saved = EditorForm.Saved()
        Assert.Equal("250", saved.Tables("CommunicationLineSettings").Rows(0)("BitRate"))
        Assert.Equal("125", saved.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel"))
        Assert.Equal("True", saved.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag"))
        Assert.Equal("0xFFFFFE0", saved.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"))
    End Sub

    <Fact>
    Public Sub CanIdIsTakenOnEnterOnlyWhenValid()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            form.CanIDBaseToPC_App.Text = "0x7f0"
            EditorForm.Call(form, "CanIDBaseToPC_App_KeyDown", form.CanIDBaseToPC_App, New KeyEventArgs(Keys.Return))
            Assert.Equal("0x7f0", Table("CAN_Id").Rows(0)("App_CAN_Id"))
            Assert.True(form.salvaToolStripMenuItem.Enabled)
            ' not a number: the box turns red and goes back to the stored id
            form.CanIDBaseToPC_App.Text = "0xZZ"
            Assert.NotEqual(Drawing.Color.White, form.CanIDBaseToPC_App.BackColor)
            EditorForm.Call(form, "CanIDBaseToPC_App_KeyDown", form.CanIDBaseToPC_App, New KeyEventArgs(Keys.Return))
            Assert.Equal("0x7f0", Table("CAN_Id").Rows(0)("App_CAN_Id"))
            Assert.Equal("0x7f0", form.CanIDBaseToPC_App.Text)
        End Using
    End Sub

    <Fact>
    Public Sub NewKernelAddsTheProgrammerHeaderAndOldKernelDropsIt()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            Answer("Yes")
            form.KernelCombo.SelectedIndex = 1
            Assert.True(Table("PrgProgrammerHeader") IsNot Nothing)
            Assert.True(ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).NewKernel)
            ' No keeps the header and sets the combo back
            Answer("No")
            form.KernelCombo.SelectedIndex = 0
            Assert.True(Table("PrgProgrammerHeader") IsNot Nothing)
            Assert.Equal(1, form.KernelCombo.SelectedIndex)
            Answer("Yes")
            form.KernelCombo.SelectedIndex = 0
            Assert.Null(Table("PrgProgrammerHeader"))
        End Using
    End Sub

    <Fact>
    Public Sub MultiDeviceIdIsAddedAfterARefusedOne()
        Dim withList = Sub(ds As DataSet)
                           With ds.Tables.Add("CAN_Id_List")
                               For Each c In {"ToEcu_App_CAN_Id", "App_CAN_Id", "ToEcu_Kernel_CAN_Id", "Kernel_CAN_Id"}
                                   .Columns.Add(c)
                               Next
                           End With
                       End Sub
        Using form = EditorForm.Open(withList)
            form.ExpertMode.PerformClick()
            ' 0x7e4 is no multiple of 8 and 0x7e0 is the device's own id: both are asked again
            EditorForm.AnswerInputBoxes("0x7e4", "0x7e0", "0x7f8", "0x7f9", "0x7a0", "0x7a8")
            ' the button of a form not shown takes no click: its handler runs as the click runs it
            Assert.True(form.AddID.Enabled)
            EditorForm.Call(form, "AddIdClick", form.AddID, EventArgs.Empty)
            Dim row = Assert.Single(Table("CAN_Id_List").Rows.Cast(Of DataRow))
            Assert.Equal({"0x7F8", "0x7F9", "0x7A0", "0x7A8"}, row.ItemArray.Cast(Of String))
            Assert.Equal(1, form.IDGrid.Rows.Count)
        End Using
    End Sub
End Class
