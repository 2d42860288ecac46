' A grid of variables from which one row is picked, with the chosen row's values copied into
' CalibrationImporter's shared fields and into the form held in
' Generico.FrmELFSymbolsCheckInstance. The OK button, a double-click and Enter in the grid all
' lead to SelezionaVariabileDellaRigaCorrente. A separate text box raises ConfermaMaxresult only
' when its integer value differs from the last accepted one. AdattaColonne is meant to run after
' the grid is bound and its headings are set.
Namespace IxdeLio
Public Class ListaVariabiliElfe

  ''' <summary>
  ''' Last accepted MaxResultCount value, seeded in the constructor. If it holds 100, confirming 100
  ''' again raises nothing, while 200 raises the event and stores 200.
  ''' </summary>
  Dim lastMaxResultCount As Integer


  Public Event ConfermaMaxresult()

  Private Sub frmELFSymbolsCheck_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' Both captions are looked up by form and key names.
    MAXRESULTCOUNT_LABEL.Text = BRISATIXDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "MAXRESULTCOUNT", Nothing)
    RESULTCOUNT_LABEL.Text = BRISATIXDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "RESULTCOUNT", Nothing)
  End Sub
  Private Sub ListaElfa_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaElfa.CellClick

  End Sub

  Public Sub SelezionaVariabileDellaRigaCorrente()
    Dim HavRow As Integer
    ' With no current cell the lookup throws; -1 then stands for no row, and nothing is changed.
    Try
      HavRow = ListaElfa.CurrentCell.RowIndex
    Catch
      HavRow = -1
    End Try
    If HavRow >= 0 Then
      ' The NByte value goes into RetryCount and is then passed with 0 to AggiornaTipoInListaCode.
      ' These casts are not inside the Try, so an empty or non-numeric cell throws here.
      DeviceCalibration.CalibrationImporter.RetryCount = CInt(ListaElfa.Rows(HavRow).Cells("NByte").Value)
      Generico.FrmELFSymbolsCheckInstance.AggiornaTipoInListaCode(DeviceCalibration.CalibrationImporter.RetryCount, 0)

      DeviceCalibration.CalibrationImporter.VarTypeCode = CByte(ListaElfa.Rows(HavRow).Cells("ELFVarType").Value)
      DeviceCalibration.CalibrationImporter.ActiveDeviceName = CStr(ListaElfa.Rows(HavRow).Cells("Address").Value)
      Generico.FrmELFSymbolsCheckInstance.NewName.Text = CStr(ListaElfa.Rows(HavRow).Cells("FactoryName").Value)
      Dim isvarchanged As Boolean
      ' NewName.Text is already set from this row, so the name counts as changed when it differs
      ' from the navigator's current record, or when there is no current record.
      If Generico.FrmELFSymbolsCheckInstance.MyObjectsNavigator.BindingSource.Current IsNot Nothing Then
        Dim dr As DataRow = DirectCast(Generico.FrmELFSymbolsCheckInstance.MyObjectsNavigator.BindingSource.Current, DataRowView).Row
        isvarchanged = Generico.FrmELFSymbolsCheckInstance.NewName.Text <> CStr(dr("FactoryName"))
      Else
        isvarchanged = True
      End If
      Generico.FrmELFSymbolsCheckInstance.AggiornaListaVariabili(Generico.FrmELFSymbolsCheckInstance.NewName.Text, isvarchanged)
      Generico.FrmELFSymbolsCheckInstance.CorreggiSizeArray()
    End If
  End Sub

  Private Sub MaxResultCount_KeyDown(sender As Object, e As KeyEventArgs) Handles MaxResultCount.KeyDown
    Select Case e.KeyCode
      Case Keys.Enter
        ConfermaMaxResultLocale()
      Case Else
    End Select
  End Sub

  Private Sub MaxResultCount_LostFocus(sender As Object, e As EventArgs) Handles MaxResultCount.LostFocus
    ConfermaMaxResultLocale()
  End Sub

  Public Sub ConfermaMaxResultLocale()
    Try
      ' Non-numeric text makes CInt throw. The empty Catch then keeps the old value and raises
      ' nothing. Enter followed by losing focus raises the event once, because the second call
      ' sees an equal value.
      If Not lastMaxResultCount = CInt(MaxResultCount.Text) Then
        lastMaxResultCount = CInt(MaxResultCount.Text)
        RaiseEvent ConfermaMaxresult()
      End If
    Catch
    End Try
  End Sub


  Private Sub ListaElfa_Sorted(sender As Object, e As EventArgs) Handles ListaElfa.Sorted

  End Sub

  Private Sub ListaElfa_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaElfa.CellContentClick

  End Sub

  Private Sub ListaElfa_MouseUp(sender As Object, e As MouseEventArgs) Handles ListaElfa.MouseUp

  End Sub

  Private Sub ListaElfa_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles ListaElfa.CellEnter

  End Sub

  Private Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOk.Click
    SelezionaVariabileDellaRigaCorrente()
  End Sub

  Private Sub ListaElfa_SelectionChanged(sender As Object, e As EventArgs) Handles ListaElfa.SelectionChanged
    ' The grid's current cell decides which row is used, not its selection.
    ButtonOk.Enabled = ListaElfa.SelectedRows.Count = 1
  End Sub

  Private Sub ListaElfa_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaElfa.CellDoubleClick
    SelezionaVariabileDellaRigaCorrente()
  End Sub

  Sub New()
    InitializeComponent()
    ' Under Mono the bound rows keep the template's 17 pixels (AutoSizeRowsMode does not grow them) and a
    ' text cell lower than a line of the font is drawn empty: they take at least a row's default height.
    ListaElfa.RowTemplate.Height = Math.Max(ListaElfa.RowTemplate.Height, ListaElfa.Font.Height + 9)

    lastMaxResultCount = CInt(MaxResultCount.Text)
  End Sub

  ''' <summary>
  ''' Called once the list is bound and its headings are set. Mono sizes the AllCells columns before the rows are
  ''' bound, not again when a heading is set, and measures a heading without its margins.
  ''' </summary>
  Public Sub AdattaColonne()
    ' A column sized to 40 pixels with a heading preferring 65 ends up 65 pixels wide.
    ListaElfa.AutoResizeColumns()
    For Each colonna As DataGridViewColumn In ListaElfa.Columns
      colonna.Width = Math.Max(colonna.Width, colonna.HeaderCell.PreferredSize.Width)
    Next
  End Sub

  Private Sub ListaElfa_KeyDown(sender As Object, e As KeyEventArgs) Handles ListaElfa.KeyDown
    If e.KeyCode = Keys.Enter Then
      SelezionaVariabileDellaRigaCorrente()
      ' This stops the grid from also handling Enter, which would move the current cell.
      e.SuppressKeyPress = True
    End If
  End Sub
End Class
End Namespace
