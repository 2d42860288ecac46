' Keeps module-wide print settings in public fields. It records a message and column count, then
' shows the printer setup dialog modally over the main form. It also writes text lines to an open
' file number.
Option Strict Off
Option Explicit On

Namespace CalibrationExport
Partial Module CalibrationReportWriter

    Public Config As PrintSettings
    Public Headers() As String
    ' フォント
    Public ReportFont As Font
    Public Copies As Integer

    Public LeftMargin As Double
    Public IsLandscape As Boolean
    Public RightMargin As Double
    Public LastMessage As String

    Public FooterText As String
    Public MaxLineLength As Integer
    Public FirstPage As Integer
    Public LastPage As Integer

    Public ShowPreview As Boolean
    Public ScaleFactor As Double

    Private VisibleGroups As New List(Of PrintItem)
    Private _separator As String = "; "


#Region "印刷"
    Public Sub ShowPrintDialog(ByVal e As Integer, ByVal m As String)
        Dim wasDialogOpen As Boolean

        LastMessage = m

        App.State.ApplicationState.ColumnCount = e
        ' Saves the dialog-open flag and holds it True while the modal dialog runs. It then
        ' restores the saved value rather than False, so a caller that already had a dialog open
        ' keeps its flag.
        wasDialogOpen = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        My.Forms.PrinterSetupForm.ShowDialog(My.Forms.MainForm)
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = wasDialogOpen
    End Sub
#End Region

    ' テキストファイル出力処理
    Public Sub WriteFileLine(ByVal e As Integer, ByVal m As String)
        ' e must be a file number opened with FileOpen; PrintLine writes m and then a line break.
        PrintLine(e, m)
    End Sub

End Module
End Namespace
