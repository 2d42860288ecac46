' Reads and writes an object's calibration history as XML text. The history constructor walks a
' SW-CS-HISTORY node and builds one entry for each CS-ENTRY child, and each entry copies the child
' elements it knows into its fields. On output, the history's GetXMLString wraps each entry's own
' GetXMLString one tab deeper, so the nesting follows the indent passed in. The history's Clone
' clones every entry into a new list, so adding or removing entries in the copy leaves the source
' unchanged.
Imports System.Xml

''' <summary>
''' The calibration history of one object of a calibration data file (the SW-CS-HISTORY element with
''' one CS-ENTRY per step). Clone gives an independent copy.
''' </summary>
<Serializable()>
Public Class CalibrationHistoryClass
    Implements ICloneable

    Public HistoryEntries As New List(Of CalibrationHistoryEntryClass)

    Sub New()
    End Sub

    ''' <summary>Reads the CS-ENTRY children of a SW-CS-HISTORY node.</summary>
    Sub New(ByVal historyNode As XmlNode)
        For Each entryNode As XmlNode In historyNode.ChildNodes
            ' Children with any other name, such as whitespace or comment nodes, are skipped, and
            ' entries keep their document order.
            If entryNode.Name = "CS-ENTRY" Then HistoryEntries.Add(New CalibrationHistoryEntryClass(entryNode))
        Next
    End Sub

    ''' <summary>The SW-CS-HISTORY element, each line starting with indent; "" without entries.</summary>
    Public Function GetXMLString(ByVal indent As String) As String
        ' An empty history writes nothing at all, not even an empty SW-CS-HISTORY element.
        If HistoryEntries.Count = 0 Then Return ""
        Dim sb As New System.Text.StringBuilder
        sb.Append(indent & "<SW-CS-HISTORY>" & Environment.NewLine)
        For Each entry As CalibrationHistoryEntryClass In HistoryEntries
            sb.Append(entry.GetXMLString(indent & vbTab))
        Next
        sb.Append(indent & "</SW-CS-HISTORY>" & Environment.NewLine)
        Return sb.ToString()
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim copy As New CalibrationHistoryClass
        For Each entry As CalibrationHistoryEntryClass In HistoryEntries
            copy.HistoryEntries.Add(CType(entry.Clone(), CalibrationHistoryEntryClass))
        Next
        Return copy
    End Function
End Class

''' <summary>One step of a calibration history (CS-ENTRY): state, date, user, process, work package,
''' tool, tool version, project, data identifier and remark.</summary>
<Serializable()>
Public Class CalibrationHistoryEntryClass
    Implements ICloneable

    ''' <summary>The maturity states of a calibration, in order; GetStateIndex gives 0 for any other.</summary>
    Public Shared ReadOnly CalibrationStates As String() = {"", "prelimcalibrated", "calibrated", "checked", "completed"}
    Public CalibrationStatecolors As Color() = {Color.White, Color.LightCoral, Color.Khaki, Color.LightSkyBlue, Color.LightGreen}

    Public R_STATE As String = ""
    Public R_ENTRYDATE As Date
    Public R_CSUS As String = ""
    Public R_CSPR As String = ""
    Public R_CSWP As String = ""
    Public R_CSTO As String = ""
    Public R_CSTV As String = ""
    Public R_CSPI As String = ""
    Public R_CSDI As String = ""
    Public R_REMARK As String = ""

    Sub New()
    End Sub

    Sub New(ByVal entryNode As XmlNode)
        For Each n As XmlNode In entryNode.ChildNodes
            Select Case n.Name
                Case "STATE" : R_STATE = n.InnerText
                ' If DATE cannot be parsed, TryParse sets R_ENTRYDATE to Date.MinValue and raises
                ' no error. The invariant culture makes the read independent of the machine's
                ' locale settings.
                Case "DATE" : Date.TryParse(n.InnerText, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, R_ENTRYDATE)
                Case "CSUS" : R_CSUS = n.InnerText
                Case "CSPR" : R_CSPR = n.InnerText
                Case "CSWP" : R_CSWP = n.InnerText
                Case "CSTO" : R_CSTO = n.InnerText
                Case "CSTV" : R_CSTV = n.InnerText
                Case "CSPI" : R_CSPI = n.InnerText
                Case "CSDI" : R_CSDI = n.InnerText
                Case "REMARK" : R_REMARK = n.InnerText
            End Select
        Next
    End Sub

    Public Function GetStateIndex() As Integer
        ' IndexOf returns -1 for an unknown state, and Max turns that into 0. ToLowerInvariant
        ' makes the match case-insensitive, so "Checked" gives 3.
        Return Math.Max(0, Array.IndexOf(CalibrationStates, R_STATE.ToLowerInvariant()))
    End Function

    Public Function GetXMLString(ByVal indent As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim i As String = indent & vbTab
        sb.Append(indent & "<CS-ENTRY>" & Environment.NewLine)
        sb.Append(i & "<STATE>" & SecurityElementEscape(R_STATE) & "</STATE>" & Environment.NewLine)
        ' DATE is always written, even when none was read. The "s" pattern (yyyy-MM-ddTHH:mm:ss)
        ' does not depend on culture, so the constructor's invariant parse reads it back.
        sb.Append(i & "<DATE>" & R_ENTRYDATE.ToString("s") & "</DATE>" & Environment.NewLine)
        For Each f As String() In {({"CSUS", R_CSUS}), ({"CSPR", R_CSPR}), ({"CSWP", R_CSWP}), ({"CSTO", R_CSTO}), ({"CSTV", R_CSTV}), ({"CSPI", R_CSPI}), ({"CSDI", R_CSDI})}
            ' Empty fields are left out of the output, while STATE and DATE are always written.
            If f(1) <> "" Then sb.Append(i & "<" & f(0) & ">" & SecurityElementEscape(f(1)) & "</" & f(0) & ">" & Environment.NewLine)
        Next
        ' The remark is wrapped in a P element. On reading, the InnerText of REMARK turns it back
        ' into plain text.
        If R_REMARK <> "" Then sb.Append(i & "<REMARK><P>" & SecurityElementEscape(R_REMARK) & "</P></REMARK>" & Environment.NewLine)
        sb.Append(indent & "</CS-ENTRY>" & Environment.NewLine)
        Return sb.ToString()
    End Function

    Private Shared Function SecurityElementEscape(ByVal s As String) As String
        ' Escapes &, <, >, quotes and apostrophes, so field text cannot break the XML structure.
        Return Security.SecurityElement.Escape(s)
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        ' The string and Date fields make the copy independent of the source. The
        ' CalibrationStatecolors array is not copied, so the copy and the source share it.
        Return Me.MemberwiseClone()
    End Function
End Class
