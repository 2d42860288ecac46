''' <summary>
''' The tools' access to the chart-value store (the main menu's chart-value server): the charting tool puts the value
''' at its first cursor for each channel, the calibration editor reads it back. A store that is not there (Nothing, or
''' not answering) gives False.
''' </summary>
Public Class ECTSharedChartingTooolChannelValueClass

    Public Function SetChartingToolChannelValue(server As RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface, DeviceName As String, IDSymbol As String, ChannelFactoryName As String, Value As Double) As Boolean
        If server Is Nothing Then Return False
        Try
            Return server.SetChartingToolChannelValue(DeviceName, IDSymbol, ChannelFactoryName, Value)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetChartingTooolChannelValue(server As RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface, DeviceName As String, IDSymbol As String, ChannelFactoryName As String, ByRef Value As Double) As Boolean
        If server Is Nothing Then Return False
        Try
            Return server.GetChartingToolChannelValue(DeviceName, IDSymbol, ChannelFactoryName, Value)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ClearChartingToolChannelValues(server As RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface) As Boolean
        If server Is Nothing Then Return False
        Try
            Return server.ClearChartingToolChannelValues()
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
