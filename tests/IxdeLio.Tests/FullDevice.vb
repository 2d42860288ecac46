Imports ECTDbClassLibrary

' The ENGINE device with the channel fields the A2L import writes (the layout the editor's
' channel panel and the ASAP2 export read), opened again and saved as the editor saves it.
Public Module FullDevice

    Public Function OpenFullEngine() As ECTDevice
        Dim device = EditorSession.OpenEngine()
        Dim channels = device.DeviceDataSet.Tables("Channels")
        For Each c In {"VarNameL1", "DescL1", "ASAPName", "Notes", "Source", "Channel_ScalingID"}
            If Not channels.Columns.Contains(c) Then channels.Columns.Add(c).DefaultValue = ""
        Next
        For Each c In {"IsArray", "UseMaxSize", "Signed", "WriteDefaultValueIfDisabled", "Logger", "Exportable", "Open"}
            If Not channels.Columns.Contains(c) Then channels.Columns.Add(c, GetType(Boolean)).DefaultValue = False
        Next
        For Each c In {"ELFVarType", "NByteSingleValue", "CorrectionType", "LoggerNBytes", "LoggerMaxPer"}
            If Not channels.Columns.Contains(c) Then channels.Columns.Add(c, GetType(Integer)).DefaultValue = 0
        Next
        For Each c In {"Min", "Max", "MinGraph", "MaxGraph"}
            If Not channels.Columns.Contains(c) Then channels.Columns.Add(c, GetType(Double)).DefaultValue = 0.0
        Next
        If Not channels.Columns.Contains("Default") Then channels.Columns.Add("Default", GetType(Single)).DefaultValue = 0.0F
        For Each row As DataRow In channels.Rows
            For Each c As DataColumn In channels.Columns
                If row.IsNull(c) AndAlso c.DefaultValue IsNot DBNull.Value Then row(c) = c.DefaultValue
            Next
            row("NByteSingleValue") = row("NByte") : row("Max") = 10000 : row("MaxGraph") = 10000
            row("Exportable") = True : row("Open") = True
        Next
        ' opened again in the editor: the tables the first check made get their later fields
        device.CheckDeviceDatabaseStructure(IxdeLio.Generico.SharedVars.MyRemotable32AgentInterfaceObj, 1)
        Assert.True(device.SimpleDeviceDatabaseSave(False, False))
        Return device
    End Function
End Module
