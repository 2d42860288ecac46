' Keeps a table of numeric channel values keyed by device name, ID symbol and channel factory
' name, and exposes it by reference to remote callers through MarshalByRefObject. Set adds a row
' or overwrites one. Get looks a value up by exact key, then by a fallback that treats empty
' device or ID cells as wildcards. Clear empties the table. All three work on one DataSet whose
' table is built in the constructor, and key strings are trimmed and quote-escaped before going
' into DataTable.Select filter expressions.
Imports System
Imports System.Data
Imports RemotableChartValueGetSetInterface


Public Class RemotableChartValueGetSetTypeLibClass
    Inherits MarshalByRefObject
    Implements IRemotableChartValueGetSetInterface

    Private _version As Long = 1

    ''' <summary>
    ''' Holds the single ValueList table, and Set also uses this object as its lock.
    ''' </summary>
    Private ChartingToolChannelValues As DataSet = New DataSet With {.DataSetName = "ChartingToolValues"}

    Public Sub New()
        With ChartingToolChannelValues.Tables.Add("ValueList")
            .Columns.Add("DeviceName", GetType(String))
            .Columns.Add("IDSymbol", GetType(String))
            .Columns.Add("ChannelFactoryName", GetType(String))
            .Columns.Add("Value", GetType(Double))
        End With
    End Sub

    ''' <summary>
    ''' Turns null into an empty string, trims it and doubles single quotes so the value stays
    ''' inside a quoted Select literal, e.g. O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function EscapeFilterValue(value As String) As String
        Return If(value, String.Empty).Trim().Replace("'", "''")
    End Function

    Public Function GetChartingToolChannelValue(DeviceName As String, IDSymbol As String, ChannelFactoryName As String, ByRef Value As Double) As Boolean Implements IRemotableChartValueGetSetInterface.GetChartingToolChannelValue
        Try
            Dim selectstr As String = "(DeviceName  = '" & EscapeFilterValue(DeviceName) & "') AND (IDSymbol  = '" & EscapeFilterValue(IDSymbol) & "') AND (ChannelFactoryName  = '" & EscapeFilterValue(ChannelFactoryName) & "')"
            Dim relrows() As DataRow = ChartingToolChannelValues.Tables("ValueList").Select(selectstr)
            If relrows.Length > 0 Then
                Value = CDbl(relrows(0).Item("Value"))
                Return True
            Else
                ' In the fallback, a stored row with an empty DeviceName or IDSymbol matches any
                ' caller value, e.g. row ('', '', 'Temp') answers a query for device A, symbol X,
                ' factory Temp, while the factory name must still match exactly.
                selectstr = "((DeviceName  = '" & EscapeFilterValue(DeviceName) & "') OR (DeviceName  = '')) AND ((IDSymbol  = '" & EscapeFilterValue(IDSymbol) & "') OR (IDSymbol  = '')) AND (ChannelFactoryName  = '" & EscapeFilterValue(ChannelFactoryName) & "')"
                Dim relrowsAdditional() As DataRow = ChartingToolChannelValues.Tables("ValueList").Select(selectstr)
                If relrowsAdditional.Length > 0 Then
                    Value = CDbl(relrowsAdditional(0).Item("Value"))
                    Return True
                Else
                    Value = 0.0#
                    Return False
                End If
            End If
        Catch ex As Exception
            ' On an exception, Value keeps whatever the caller passed in.
            Return False
        End Try
    End Function

    Public Function SetChartingToolChannelValue(DeviceName As String, IDSymbol As String, ChannelFactoryName As String, Value As Double) As Boolean Implements IRemotableChartValueGetSetInterface.SetChartingToolChannelValue
        SyncLock ChartingToolChannelValues
        Try
            Dim selectstr As String = "(DeviceName  = '" & EscapeFilterValue(DeviceName) & "') AND (IDSymbol  = '" & EscapeFilterValue(IDSymbol) & "') AND (ChannelFactoryName  = '" & EscapeFilterValue(ChannelFactoryName) & "')"
            Dim relrows() As DataRow = ChartingToolChannelValues.Tables("ValueList").Select(selectstr)
            If relrows.Length > 0 Then
                ' Only the first matching row is updated, and its key fields stay as they are.
                relrows(0).Item("Value") = Value
                Return True
            Else
                Dim addrow As DataRow
                addrow = ChartingToolChannelValues.Tables("ValueList").NewRow
                ' Trimmed keys are stored so that later filters, which also trim, find this row,
                ' while a null key throws here and the Catch returns False.
                addrow.Item("DeviceName") = DeviceName.Trim
                addrow.Item("IDSymbol") = IDSymbol.Trim
                addrow.Item("ChannelFactoryName") = ChannelFactoryName.Trim
                addrow.Item("Value") = Value
                ChartingToolChannelValues.Tables("ValueList").Rows.Add(addrow)
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
        End SyncLock
    End Function

    Public Function ClearChartingToolChannelValues() As Boolean Implements IRemotableChartValueGetSetInterface.ClearChartingToolChannelValues
        Try
            ChartingToolChannelValues.Tables("ValueList").Rows.Clear()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Version() As Long Implements IRemotableChartValueGetSetInterface.Version
        Return _version
    End Function


End Class
