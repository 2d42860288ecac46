''' <summary>
''' Contract of the chart-value server (018 RemotableChartValueGetSetTypeLibClass), hosted by the main
''' menu (039) at ipc://TELLAROChartValueIPCPort/TELLAROChartValueServer.
''' </summary>
Public Interface IRemotableChartValueGetSetInterface

    Function GetChartingToolChannelValue(DeviceName As String, IDSymbol As String, ChannelFactoryName As String, ByRef Value As Double) As Boolean
    Function SetChartingToolChannelValue(DeviceName As String, IDSymbol As String, ChannelFactoryName As String, Value As Double) As Boolean
    Function ClearChartingToolChannelValues() As Boolean
    Function Version() As Long

End Interface

''' <summary>
''' Imported by 034's calibration grid; it declares no members.
''' </summary>
Public Module RemotableChartValueGetSetInterfaceModule

End Module
