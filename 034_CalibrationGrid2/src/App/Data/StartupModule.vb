' Declares the shared fields that the startup routines in the other part of StartupModule read and
' fill: startup file paths, the per-model settings store, the remote management and 32-bit agent
' interfaces, image lists, graph settings and chart alignment flags.
Imports LandaVik.VersionModule
Imports LandaVik.ECTDeclareModule
Imports GallaNor.BriraLix
Imports IxneLor.FormAndControlModule
Imports TalvaLor
Imports ECTDbClassLibrary

Namespace App.Data
Partial Module StartupModule

#Region "Dichiarations"
    ''' <summary>
    ''' A non-empty value makes StartApplication import this descriptor instead of the last
    ''' workspace. SecondaryStartupFile is used only alongside it.
    ''' </summary>
    Public StartupFilePath As String
    Public SecondaryStartupFile As String
    Public DeviceTable As DataTable
    Public ColumnHeaders As New List(Of String)({"Factory name", "Display name", "ASAP name"})
    ''' <summary>
    ''' Nothing gives this enum field its zero value. Every startup settings read and write passes
    ''' this field.
    ''' </summary>
    Public AlterDeviceMode As LandaVik.LorneNex.AlterDeviceEnum = Nothing
    Public DeviceAlterFlag As Boolean = False
    Public PendingFiles As List(Of String) = New List(Of String)
#End Region

    Public ContentArray As ContenutoArray
    Public GraphSettings As GallaNor.EvneZa.Graph_variables
    Public VerticalChart3DAligned As Boolean
    ''' <summary>
    ''' true turn 2D-graph to upper screen, false turn to below
    ''' </summary>
    Public Scan2DchartUpperAlignement As Boolean
    Public CurrentSelection As Integer
    Public ToolbarImages As ImageList
    Public CompareImages As ImageList
    Public AboutDialog As IxneLor.AboutBox
    Public GpSettings As LandaVik.ECTGPSettings
    Public DeviceXmlStore As JalvaNo
    Public DeviceScanner As ECTScanForDevice
    Public ActiveCalibrationModifier As CalibrationModifier

    '' these variable are used to utilized functions contained into the
    '' RemoteDeviceManagementStartStop project.it is or not released,
    '' depending where the application is being executed 32 or 64 bit
    Public DeviceManagementHost As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    ''' <summary>
    ''' DeviceManagement is passed as the first argument to each DeviceXmlStore read and write at
    ''' startup.
    ''' </summary>
    Public DeviceManagement As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface

    Public Remotable32AgentHost As Remotable32AgentStartStop.Remotable32AgentStartStopClass
    ''' <summary>
    ''' StartApplication calls Remotable32Agent directly when the version check passes, so it must
    ''' be assigned by then.
    ''' </summary>
    Public Remotable32Agent As Remotable32AgentInterface.IRemotable32AgentInterface

    Public ChartValueGetSetHost As RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass
    Public ChartValueGetSet As RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface

    Public SharedChartChannel As GallaNor.ECTSharedChartingTooolChannelValueClass
    Public DefaultFont As Font

    Public StartupMessage As String
    Public IsLoaded As Boolean
    Public SettingsDataSet As DataSet
    Public ResourceDataSet As DataSet

End Module
End Namespace
