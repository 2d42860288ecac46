''' <summary>
''' The tools' side of the chart-value server (018, hosted by the main menu): the charting tool sets the live value of a
''' channel, the calibration editor reads it to move its working point. Every call goes through the server handed in;
''' without one (Nothing) or when the server no longer answers, nothing is read or set (False).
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
