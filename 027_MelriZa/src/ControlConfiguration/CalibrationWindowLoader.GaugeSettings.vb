' Turns a control's gauge settings into a Base64 string by building a ControlProperties dataset
' holding one Gauge table with a single row, writing it as XML, and encoding that text.
Imports VallaLin
Imports System.IO
Imports System.Text
Imports System.Data

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader

    Private Function SerializeGaugeSettings(deviceControlProp As CtrlWinClass) As String
        Dim newDs As New DataSet With {.DataSetName = "ControlProperties"}

        Dim aTableName As String = "Gauge"
        Dim aTable As New DataTable(aTableName) With {.TableName = aTableName}
        newDs.Tables.Add(aTable)
        newDs.Tables(aTableName).Columns.Add("GaugeSize", Type.GetType("System.Int32"))
        ' The row assignments below need every column they name besides GaugeSize to exist by now,
        ' since setting an unknown column throws.
        AddGaugePainterDbFields(newDs, aTableName)

        Dim newRow As DataRow = newDs.Tables(aTableName).NewRow()
        newRow.Item("GaugeSize") = deviceControlProp.LedOrGaugeOrCustomControlSize
        newRow.Item("GaugeDivider") = deviceControlProp.GaugeRequestedDivider
        newRow.Item("GaugeDelay") = deviceControlProp.GaugeDelay
        newRow.Item("GaugeMajor") = deviceControlProp.GaugeMajor
        ' When the extended flag is off, these three columns are left unset in the row.
        If ExtendedGaugeEnabled Then
            newRow.Item("GaugeAllowUserChange") = deviceControlProp.Gauge_AllowUserChange
            newRow.Item("GaugeType") = deviceControlProp.GaugeType
            newRow.Item("GaugeOrientation") = deviceControlProp.GaugeOrientation
        End If
        newDs.Tables(aTableName).Rows.Add(newRow)

        Dim writer = New StringWriter()
        ' WriteXml with a writer alone writes the data only, without an inline schema.
        newDs.WriteXml(writer)
        Dim xmlString = writer.ToString()
        ' Base64 over the UTF-8 bytes gives text made only of Base64 characters.
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(xmlString.ToCharArray())
        Return Convert.ToBase64String(bytes)
    End Function

End Module
End Namespace
