' Keeps a properties form's grids in step with the active display window, and looks up localized
' menu text. HandleCurrentCellDirty commits each grid edit at once. AzioneSuCellaGriglia_Valore
' handles value-column edits: it picks a flag array in DisplayWindowManager by grid name, clears
' one entry and calls Aggiorna_ControdaModificare_Da_Interfaccia_Properties for the active window
' index. The two Regola methods show or hide fixed grid rows based on CurrentWindow's AlignToDB
' and CustomSliderManagement settings. ResolveMenuItem builds a language code and asks
' GallaNor.EvneZa.GetMenuItem for the text.
Imports DevComponents.DotNetBar
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Numerics
Imports ECTDbClassLibrary
Imports GallaNor
Imports ECTCommLibraryAC

Imports RemoteDeviceManagementStartStop
Imports RemoteDeviceManagementInterface

Imports Remotable32AgentStartStop
Imports Remotable32AgentInterface

Imports LorneDor

Namespace MelriZa
    Partial Public Class FrmProperties
        Inherits DevComponents.DotNetBar.Metro.MetroForm

        Private _isInitialized As Boolean = False
        Public tolleranzadouble As Double = 0.0001
        ''' <summary>
        ''' Column 0 is the only column whose edits AzioneSuCellaGriglia_Valore acts on. Any other
        ''' Colonna falls through to Case Else and does nothing.
        ''' </summary>
        Private _valueColumnIndex As Byte = 0
        Private ButtonColumnIndex As Byte = 1

        Public Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Grids are matched by their Name string, so a renamed grid control falls into Case Else
        ''' and its edits are ignored. In most branches the row index is used directly as the index
        ''' into the chosen flag array.
        ''' </summary>
        Public Sub AzioneSuCellaGriglia_Valore(ByVal grid As DBDataGridView, ByVal Riga As Integer, ByVal Colonna As Integer)
            ' While _isSyncingControls is set, any nested call returns at once. An edit raised
            ' during the update call below is therefore not handled a second time.
            If _isSyncingControls = True Then Exit Sub
            _isSyncingControls = True

            Select Case Colonna
                Case _valueColumnIndex
                    Select Case grid.Name
                        'modificato per env SK
                        Case "LookGrid"
                            Select Case Riga
                                ' Rows 1, 3, 5, 7 and 9 are matched only to do nothing. Only rows
                                ' 11 and 13 act, and each clears the ColumnFlags entry with the
                                ' same number.
                                Case 1, 3, 5, 7, 9
                                Case 11
                                    DisplayControl.DisplayWindowManager.ColumnFlags(11) = False
                                    Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex())
                                Case 13
                                    DisplayControl.DisplayWindowManager.ColumnFlags(13) = False
                                    Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex())
                            End Select
                        Case "ScalingGrid"
                            ' Every ScalingGrid row acts, for example an edit in row 6 clears
                            ' RowFlags(6). RowFlags must therefore have an entry for every row
                            ' index of this grid.
                            DisplayControl.DisplayWindowManager.RowFlags(Riga) = False
                            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex())
                        Case "LedGrid"
                            Select Case Riga
                                ' LedGrid rows 4 and 6 are skipped. Any other row, such as row 2,
                                ' clears CellFlags(2).
                                Case 4, 6
                                    ' non fare niente
                                Case Else
                                    DisplayControl.DisplayWindowManager.CellFlags(Riga) = False
                                    Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex())
                            End Select
                        Case "CommandGrid"
                            Select Case Riga
                                ' Only CommandGrid rows 3 and 4 clear their ZoneFlags entry. All
                                ' other rows are ignored.
                                Case 3, 4
                                    DisplayControl.DisplayWindowManager.ZoneFlags(Riga) = False
                                    Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex())
                            End Select
                        Case "PotGrid"
                            Select Case Riga
                                ' PotGrid rows 1 and 9 through 12 are ignored. Rows 0 and 2
                                ' through 8, and any row above 12, clear TabFlags at the row
                                ' index.
                                Case 1, 9, 10, 11, 12
                                Case Else
                                    DisplayControl.DisplayWindowManager.TabFlags(Riga) = False
                                    Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex())
                            End Select
                        Case "CustomSliderSettingsGrid"
                            Select Case Riga
                                ' Only row 3 of CustomSliderSettingsGrid clears ItemFlags(3).
                                Case 3
                                    DisplayControl.DisplayWindowManager.ItemFlags(Riga) = False
                                    Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex())
                            End Select
                        Case "MainSettingsGrid"
                            Select Case Riga
                                ' MainSettingsGrid rows 0 and 1 are ignored. Every later row
                                ' clears SlotFlagsA at its own index.
                                Case 0, 1
                                Case Else
                                    DisplayControl.DisplayWindowManager.SlotFlagsA(Riga) = False
                                    Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex())
                            End Select
                        Case Else
                    End Select
                Case Else
            End Select
            _isSyncingControls = False
        End Sub

        ''' <summary>
        ''' Commits a pending edit as soon as the cell becomes dirty, instead of waiting for the
        ''' user to leave the cell. The form is disabled during the commit, and its previous Enabled
        ''' state is restored afterwards. This restore also happens when the commit throws, because
        ''' the Catch only logs the error.
        ''' </summary>
        Private Sub HandleCurrentCellDirty(ByVal sender As Object, ByVal e As EventArgs)
            If CType(sender, DBDataGridView).IsCurrentCellDirty Then
                Dim wasEnabled As Boolean = Me.Enabled
                Me.Enabled = False
                Try
                    CType(sender, DBDataGridView).CommitEdit(DataGridViewDataErrorContexts.Commit)
                    Dim cellType As Type = CType(sender, DBDataGridView).Rows(CType(sender, DBDataGridView).CurrentCell.RowIndex).Cells(CType(sender, DBDataGridView).CurrentCell.ColumnIndex).GetType()
                    ' The match is on the exact type name, so cell classes derived from these two
                    ' are not matched. For these cells, clearing CurrentCell and setting it back
                    ' ends edit mode while keeping the user on the same cell.
                    If cellType.Name = "DataGridViewComboBoxCell" Or cellType.Name = "DataGridViewCheckBoxCell" Then
                        ' The address is copied first because CurrentCell becomes Nothing on the
                        ' next line.
                        Dim cellAddress As Point = New Point(CType(sender, DBDataGridView).CurrentCellAddress.X, CType(sender, DBDataGridView).CurrentCellAddress.Y)
                        CType(sender, DBDataGridView).CurrentCell = Nothing
                        CType(sender, DBDataGridView).CurrentCell = CType(sender, DBDataGridView).Rows(cellAddress.Y).Cells(cellAddress.X)
                    End If
                Catch ex As Exception
                    ' Errors are only logged through SuperDebugPrint. They are not rethrown to the
                    ' grid.
                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
                Me.Enabled = wasEnabled
            End If
        End Sub

        ''' <summary>
        ''' GeneralGrid rows 8 and 10 are visible only when exactly one control is selected in the
        ''' active window; with none or several selected, both are hidden. The other grids follow
        ''' AlignToDB regardless of the selection count, and each is checked for Nothing first.
        ''' GeneralGrid is not checked for Nothing.
        ''' </summary>
        Public Sub RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()
            If AppState.DisplayState.DisplayForms(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex()).CountSelected() = 1 Then
                GeneralGrid.Rows(10).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                ' Example: AlignToDB False and CustomFormat "T" gives True And False, so row 8 is
                ' hidden while row 10 stays visible.
                GeneralGrid.Rows(8).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB And DisplayControl.DisplayWindowManager.CurrentWindow.CustomFormat <> "T"
            Else
                GeneralGrid.Rows(10).Visible = False
                GeneralGrid.Rows(8).Visible = False
            End If
            If ScalingGrid IsNot Nothing Then
                ScalingGrid.Rows(2).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                ScalingGrid.Rows(6).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                ScalingGrid.Rows(4).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                ScalingGrid.Rows(8).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                ScalingGrid.Rows(10).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                ' Row 12 is also hidden when the current window's type is CTRL_TIPO_LED, even if
                ' AlignToDB is False.
                ScalingGrid.Rows(12).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB And Not (DisplayControl.DisplayWindowManager.CurrentWindow.tipo = CtrlTypeEnum.CTRL_TIPO_LED)
                ScalingGrid.Rows(14).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
            End If
            If ColorGrid IsNot Nothing Then
                ColorGrid.Rows(3).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                ColorGrid.Rows(5).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                ColorGrid.Rows(7).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                ColorGrid.Rows(9).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
            End If
            If CalibrationGrid IsNot Nothing Then
                CalibrationGrid.Rows(9).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                CalibrationGrid.Rows(7).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                CalibrationGrid.Rows(3).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                CalibrationGrid.Rows(5).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
            End If
            If _gaugeGrid IsNot Nothing Then
                _gaugeGrid.Rows(9).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                _gaugeGrid.Rows(11).Visible = Not DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
            End If
        End Sub

        ''' <summary>
        ''' SliderGrid rows 1 to 4 are shown only when CustomSliderManagement is True. Row 0 is not
        ''' touched.
        ''' </summary>
        Public Sub RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()
            If SliderGrid IsNot Nothing Then
                SliderGrid.Rows(1).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement
                SliderGrid.Rows(2).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement
                SliderGrid.Rows(3).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement
                SliderGrid.Rows(4).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement
            End If
        End Sub
    End Class    ' FrmProperties
End Namespace

Namespace MenuUtilities
    Module MenuItemLookup
        ''' <summary>
        ''' Returns whatever text GetMenuItem produces. The found flag it sets is not inspected, so
        ''' the caller cannot tell a lookup miss from a real result.
        ''' </summary>
        Public Function ResolveMenuItem(ByVal itemCode As String, ByVal subCode As String) As String
            Dim languageCode As String = ""
            Dim menuText As String = ""
            ' Str gives a non-negative number a leading space, which Trim removes. For example, a
            ' LanguageIndex of 2 becomes " 2", then "2", then "L2".
            languageCode = "L" & Trim(Str(AppState.DisplayState.LanguageIndex))
            Dim languageData As System.Data.DataSet = App.Devices.MdiController.LanguageDataSet
            Dim found As Boolean = False
            menuText = GallaNor.EvneZa.GetMenuItem(languageData, itemCode, languageCode, subCode, "", Nothing, found)
            Return menuText
        End Function
    End Module    ' MenuItemLookup
End Namespace
