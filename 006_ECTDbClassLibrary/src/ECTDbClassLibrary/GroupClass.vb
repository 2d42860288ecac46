' Builds a snapshot of one group from a device's data set and compares two snapshots by content.
' The constructor reads the channel names in the group, the calibration object names in the group,
' the per-language variable names from the matching Groups row, and the IDs of groups nested under
' it. Each of the three Friend comparisons checks one of these parts, and Equals requires all
' three to match.
Imports System.Data.SqlClient

Imports LandaVik.FileAndDirectoryModule
Imports LandaVik.PathModule
Namespace ECTDbClassLibrary
Public Class GroupClass
    ''' <summary>
    ''' Highest language index read into m_VarNameL and compared by EqualsVarNames; it stays 0 after
    ''' the parameterless constructor.
    ''' </summary>
    Dim m_UltimoIndicelingua As Integer
    Dim m_Channels As List(Of String)
    Dim m_Curves As List(Of String)

    ''' <summary>
    ''' Per-language names taken from the columns VarNameL0, VarNameL1 and so on; ReDim gives
    ''' indices 0 through 9.
    ''' </summary>
    Dim m_VarNameL() As String

    Dim m_ID As String ' quella che è nella classe come attributo della classe stessa

    ''' <summary>
    ''' Sub-group IDs relative to this group, each prefixed with the upper-cased last segment of the
    ''' ID; see the constructor's last loop.
    ''' </summary>
    Dim m_FilterStartingWithIDOrdered As List(Of String)

    Public ReadOnly Property Id() As String
        Get
            Return m_ID
        End Get
    End Property

    ''' <summary>
    ''' Empty group: no ID, empty lists, ten unset names and language index 0.
    ''' </summary>
    Public Sub New()
        m_ID = ""
        m_Channels = New List(Of String)
        m_Curves = New List(Of String)
        m_FilterStartingWithIDOrdered = New List(Of String)
        ReDim Preserve m_VarNameL(9)
    End Sub

    Public Sub New(ByVal IN_UltimoIndicelingua As Integer, ByVal MyDeviceCurrentlyBeingModified As ECTDevice, ByVal in_id As String)
        m_ID = in_id ' quella che è nella classe come attributo della classe stessa


        m_UltimoIndicelingua = IN_UltimoIndicelingua

        m_Channels = New List(Of String)
        m_Curves = New List(Of String)
        m_FilterStartingWithIDOrdered = New List(Of String)
        ReDim Preserve m_VarNameL(9)

        ' A row belongs to the group when its semicolon-separated GroupID contains the ID,
        ' compared ignoring case; for example, GroupID "Main;engine" matches ID "ENGINE". One row
        ' may belong to several groups.
        For Each dt As DataTable In MyDeviceCurrentlyBeingModified.DeviceDataSet.Tables
            Select Case dt.TableName

                Case "Channels"
                    For i As Integer = 0 To dt.Rows.Count - 1
                        If (Split(dt.Rows(i).Item("GroupID"), ";").ToList.Contains(ID, StringComparer.OrdinalIgnoreCase)) Then m_Channels.Add(dt.Rows(i).Item("FactoryName"))
                    Next
                Case "CalibrationValues", "CalibrationLimits", "CalibrationCurves", "CalibrationSharedAxes", "CalibrationMaps", "CalibrationCuboids"
                    For i As Integer = 0 To dt.Rows.Count - 1
                        If (Split(dt.Rows(i).Item("GroupID"), ";").ToList.Contains(ID, StringComparer.OrdinalIgnoreCase)) Then m_Curves.Add(dt.Rows(i).Item("FactoryName"))
                    Next
            End Select
        Next
        ' Sorting gives the lists a fixed order, although the comparisons below ignore order.
        m_Channels.Sort()
        m_Curves.Sort()

        ' Single quotes are doubled so that an ID containing a quote still forms a valid filter
        ' expression; without a matching row the names stay unset.
        Dim Cache() As Data.DataRow = MyDeviceCurrentlyBeingModified.DeviceDataSet.Tables("Groups").Select("ID = '" & ID.Replace("'", "''") & "'")
        If Cache.Length > 0 Then
            For i As Integer = 0 To m_UltimoIndicelingua
                ' Str puts a space before a non-negative number and Trim removes it, giving column
                ' names such as VarNameL0.
                m_VarNameL(i) = Cache(0).Item("VarNameL" & Trim(Str(i)))
            Next
        End If

        ' For example, ID "Engine.Fuel" gives LastElement "FUEL".
        Dim a As List(Of String) = Split(ID, ".").ToList
        Dim LastElement As String = a(a.Count - 1).ToUpper

        For i As Integer = 0 To MyDeviceCurrentlyBeingModified.DeviceDataSet.Tables("Groups").Rows.Count - 1
            Dim v As String = CStr(MyDeviceCurrentlyBeingModified.DeviceDataSet.Tables("Groups").Rows(i).Item("ID"))
            ' The full ID must be followed by a dot, compared case-sensitively, so "Engine.Fuel2"
            ' is not taken; "Engine.Fuel.Pump" adds "FUEL.Pump".
            If v.Length > ID.Length And v.StartsWith(ID & ".") Then m_FilterStartingWithIDOrdered.Add(LastElement & "." & v.Substring(ID.Length + 1, v.Length - ID.Length - 1))
        Next

    End Sub



    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' And is used rather than AndAlso, so all three comparisons always run.
        Return EqualsChannelsAndCalibrations(obj) And EqualsSubgroups(obj) And EqualsVarNames(obj)
    End Function

    Friend Overloads Function EqualsSubgroups(ByVal o As Object) As Boolean

        Dim g As GroupClass = TryCast(o, GroupClass)

        If g Is Nothing Then
            Return False
        End If

        If g.m_FilterStartingWithIDOrdered.Count <> m_FilterStartingWithIDOrdered.Count Then
            Return False
        End If

        ' Intersect yields distinct values, so order is ignored but a duplicate counts once: lists
        ' {a,a} and {a,b} have equal counts but only one common value, so the result is False.
        Dim common() As String = g.m_FilterStartingWithIDOrdered.Intersect(m_FilterStartingWithIDOrdered).ToArray

        Return common.Length = m_FilterStartingWithIDOrdered.Count
    End Function

    Friend Overloads Function EqualsChannelsAndCalibrations(ByVal o As Object) As Boolean

        Dim g As GroupClass = TryCast(o, GroupClass)

        If g Is Nothing Then
            Return False
        End If

        ' The counts must match first; otherwise a list that contains all of this group's names
        ' plus others would pass the intersection test.
        If g.m_Channels.Count <> m_Channels.Count Or g.m_Curves.Count <> m_Curves.Count Then
            Return False
        End If

        Dim common2() As String = g.m_Channels.Intersect(m_Channels).ToArray
        Dim common1() As String = g.m_Curves.Intersect(m_Curves).ToArray


        Return common2.Length = m_Channels.Count And common1.Length = m_Curves.Count
    End Function





    Friend Overloads Function EqualsVarNames(ByVal o As Object) As Boolean

        Dim g As GroupClass = TryCast(o, GroupClass)

        If g Is Nothing Then
            Return False
        End If

        Dim Checkstr As Boolean = True
        For i As Integer = 0 To m_UltimoIndicelingua
            ' Only this instance's language range is compared; VB string equality treats Nothing
            ' and an empty string as equal.
            Checkstr = Checkstr And g.m_VarNameL(i) = m_VarNameL(i)
        Next

        Return Checkstr
    End Function

End Class
End Namespace
