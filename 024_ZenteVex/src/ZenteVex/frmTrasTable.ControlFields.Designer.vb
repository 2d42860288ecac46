Namespace ZenteVex
Partial Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents MainContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ListaDevice As AdvancedDataGridView.TreeGridView
    Friend WithEvents SplitFiles As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LayoutPercorso As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BinariETabelleSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBoxFirmware As System.Windows.Forms.GroupBox
    Friend WithEvents ContenitoreBinari As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComandiBInari As System.Windows.Forms.Panel
    Public WithEvents TrasmettiEntrambi As DevComponents.DotNetBar.ButtonX
    Public WithEvents SalvaBinNk As DevComponents.DotNetBar.ButtonX
    Friend WithEvents ListaBin As System.Windows.Forms.DataGridView
    Friend WithEvents GeneralCalibrationGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ContenitoreTabelleGenerale As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComandiTabelle As System.Windows.Forms.Panel
    Public WithEvents SaveGeneralCalibrationNK As DevComponents.DotNetBar.ButtonX
    Public WithEvents SendGeneralCalibration As DevComponents.DotNetBar.ButtonX
    Friend WithEvents TabelleEDestinazioni As System.Windows.Forms.SplitContainer
    Friend WithEvents GeneralCalibrationList As System.Windows.Forms.DataGridView
    Friend WithEvents GeneralTargetCalibrationListGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents GeneralTargetCalibrationList As System.Windows.Forms.CheckedListBox
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents info As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents SalvaSRecord_B As DevComponents.DotNetBar.ButtonX
    Public WithEvents SaveGeneralCalibrationSRecord As DevComponents.DotNetBar.ButtonX
    Friend WithEvents indirizzo As System.Windows.Forms.ComboBox
    Friend WithEvents CalibrationSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents SetupCalibrationList As System.Windows.Forms.DataGridView
    Friend WithEvents SetupCalibrationGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ContenitoreCalibrazioniSetup As System.Windows.Forms.TableLayoutPanel
    Public WithEvents SaveSetupCalibrationSRecord As DevComponents.DotNetBar.ButtonX
    Public WithEvents SaveSetupCalibrationNK As DevComponents.DotNetBar.ButtonX
    Public WithEvents SendSetupCalibration As DevComponents.DotNetBar.ButtonX
    Friend WithEvents ComandiSetupTab As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents SecondTimer As System.Windows.Forms.Timer
    Friend WithEvents ComandiBINLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComandiTabLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComandiSetupTabLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TrasmettiFirmware As DevComponents.DotNetBar.ButtonX
    Friend WithEvents TrasmettiBinario As DevComponents.DotNetBar.ButtonX
    Friend WithEvents TreeDirectoryControl As DevComponents.DotNetBar.SuperGrid.SuperGridControl
End Class
End Namespace
