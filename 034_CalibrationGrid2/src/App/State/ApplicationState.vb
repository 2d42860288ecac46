' Holds the application-wide state as public module fields that the menu and editor code read and
' write directly. It includes the Calibrations and CalibrationEditors arrays, which are used at
' the same index, and the language settings that ChangeLanguage sets. GetTableModified and
' SetTableModified read and write a flag stored on each Calibrations entry. ShowLicenseFailure
' turns a license-read failure reason into a database message.
Imports LandaVik
Imports ECTDbClassLibrary
Imports IxneLor
Imports TalvaLor
Imports GallaNor.ECTEnumModule
Imports DevComponents.DotNetBar.Controls
Imports GallaNor.EvneZa
Imports RemoteDeviceManagementInterface.Interface_SupportObjects
Imports VallaLin
Imports DalmeTra
Imports App.Messages

Namespace App.State
Partial Module ApplicationState

    Public IsBusy As Boolean = False
    ''' <summary>
    ''' The scale factors start at 1, which means no scaling.
    ''' </summary>
    Public ScaleX As Single = 1, ScaleY As Single = 1, ScaleZ As Single = 1

    Public IsReadOnly As Boolean

    Public CurrentFileName As String
    Public SelectedIndex As Integer
    Public ShowGrid As Boolean 'ho caricato win editor dal rdm (Path=connettore_..)
    Public Structure Measurement

        Public Value As Double
        Public Count As Integer

    End Structure

    ''' <summary>
    ''' Index i of Calibrations and index i of CalibrationEditors describe the same calibration, and
    ''' menu code loops over both using UBound(Calibrations).
    ''' </summary>
    Public Calibrations() As TalvaLor.Calibration
    Public CalibrationEditors() As CalibC

    ''' <summary>
    ''' e is used directly as an index with no bounds check, so an out-of-range value throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function GetTableModified(e As Integer) As Boolean
        Return Calibrations(e).tabella_modificata_var
    End Function

    Public Sub SetTableModified(e As Integer, value As Boolean)
        Calibrations(e).tabella_modificata_var = value
    End Sub

    Public ColumnCount As Integer
    Public RowCount As Integer
    Public ProjectPath As String
    Public ExportPath As String
    Public CurrentMode As Integer
    ''' <summary>
    ''' Holds "L" followed by LanguageIndex, such as "L0", and ChangeLanguage keeps the two in step.
    ''' </summary>
    Public LanguageCode As String
    Public LanguageIndex As Integer
    Public DefaultLanguageFlag As Integer
    Public PixelColors(,,) As System.Drawing.Color
    Public PrimaryKeyField As TalvaLor.Calibration.KeyFieldEnum
    Public SecondaryKeyField As TalvaLor.Calibration.KeyFieldEnum
    Public ZoomLevel As Integer = 1

    Public PageIndex, MaxIterations As Integer
    ''' <summary>
    ''' A level of zero hides the matching new-map menu entry.
    ''' </summary>
    Public NewMapSetupLevel, NewMapLearnLevel, NewMapCustomLevel As Integer

    Public ItemCount, LoadStep, SaveStep As Integer
    Public DataVersion, DataRevision As Integer

    ''' <summary>
    ''' Each of the four handled reasons shows message 1400 to 1403 with OK only, passing campi as
    ''' the field values. Any other reason shows nothing.
    ''' </summary>
    Public Sub ShowLicenseFailure(ByVal comm As SyneBex, ByVal messagesDataSet As DataSet, ByVal DsLinguaApp As DataSet, IdFrmLingua As String, Optional campi() As String = Nothing)


        Select Case comm.RisultatoLetturaAutorizzazioni_RagioneFallimento

            Case SyneBex.RAGIONE_FALLIMENTO.RAGIONEFALLIMENTO_GENERICA

                Call GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, messagesDataSet, DsLinguaApp, IdFrmLingua, MsgBoxStyle.OkOnly, 1400, campi)

            Case SyneBex.RAGIONE_FALLIMENTO.RAGIONEFALLIMENTO_NONOPCENTER

                Call GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, messagesDataSet, DsLinguaApp, IdFrmLingua, MsgBoxStyle.OkOnly, 1401, campi)


            Case SyneBex.RAGIONE_FALLIMENTO.RAGIONEFALLIMENTO_MAINTERROR

                Call GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, messagesDataSet, DsLinguaApp, IdFrmLingua, MsgBoxStyle.OkOnly, 1402, campi)

            Case SyneBex.RAGIONE_FALLIMENTO.RAGIONEFALLIMENTO_READTIMEOUT

                Call GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, messagesDataSet, DsLinguaApp, IdFrmLingua, MsgBoxStyle.OkOnly, 1403, campi)

        End Select

    End Sub

End Module
End Namespace
