' Finds or adds rows in a device's CalibrationScalings table so that each set of scaling
' parameters has an ID. ReturnExistingScalingIdOrCreateNewOne drives this. With no name, it asks
' GetScalingIDIfAScalingWithTheSameParametersExists for a matching row, and if none exists it gets
' a new ID from ZenbeDor.GetNewScalingsID. With a name, it reuses that ID if it is already
' present. CheckIfAScalingWithGivenNameAndParametersExists tests one named row using the same
' matching rules.
Imports LandaVik

Namespace ECTDbClassLibrary
Public Module ECTDeviceItemsManagement
    Public Function ReturnExistingScalingIdOrCreateNewOne(ByVal Localdevice As ECTDevice, ByVal inputName As String, ByVal LimitType As String, ByVal LimitMode As Integer, ByVal RangeCorrectionModeForEquiSpacedBP As Integer, ByVal EquiSpacedBPCount As Integer, ByVal Type As Integer, ByVal g1 As Double, ByVal o1 As Double, ByVal g2 As Double, ByVal o2 As Double) As String
        Dim newName As String
        Dim givenName As String
        ' Upper-casing means a given name "ab" is both looked up and stored as "AB".
        givenName = StringaNonNull(inputName).ToUpper

        Dim NomeTabella As String = "CalibrationScalings"

        If givenName = "" Then
            newName = GetScalingIDIfAScalingWithTheSameParametersExists(Localdevice, LimitType, LimitMode, RangeCorrectionModeForEquiSpacedBP, EquiSpacedBPCount, Type, g1, o1, g2, o2, NomeTabella)
            If newName <> "" Then
                Return newName
            Else
                ' No match was found, so the fresh ID drops through to the row creation below.
                newName = ZenbeDor.GetNewScalingsID(Localdevice, Type, g1, o1, g2, o2, LimitType, LimitMode, RangeCorrectionModeForEquiSpacedBP, EquiSpacedBPCount)

            End If
        Else
            ' Doubling quotes turns the name O'X into the filter literal 'O''X'. An existing ID is
            ' returned as it is, and its stored parameters are not compared.
            If Localdevice.DeviceDataSet.Tables(NomeTabella).Select("ID = '" & Replace(givenName, "'", "''") & "'").Length > 0 Then
                Return givenName

            Else
                newName = givenName

            End If
        End If

        ' All four values at zero with an empty LimitType adds no row and returns an empty string,
        ' even when a name was given or an ID was just generated.
        If g1 = 0.0# And o1 = 0.0# And g2 = 0.0# And o2 = 0.0# And LimitType = "" Then
            newName = ""
        Else

            Dim NewRow As DataRow
            NewRow = Localdevice.DeviceDataSet.Tables(NomeTabella).NewRow
            NewRow.Item("ID") = newName
            ' Type is stored as text: Str(1) gives " 1" and Trim turns it into "1".
            NewRow.Item("Type") = Trim(Str(Type))

            NewRow.Item("LimitType") = LimitType
            NewRow.Item("LimitMode") = LimitMode
            NewRow.Item("RangeCorrectionModeForEquiSpacedBP") = RangeCorrectionModeForEquiSpacedBP
            NewRow.Item("EquiSpacedBPCount") = EquiSpacedBPCount

            NewRow.Item("G1") = g1
            NewRow.Item("O1") = o1

            NewRow.Item("G2") = g2
            NewRow.Item("O2") = o2

            Localdevice.DeviceDataSet.Tables(NomeTabella).Rows.Add(NewRow)

        End If

        Return newName
    End Function

    Public Function GetScalingIDIfAScalingWithTheSameParametersExists(ByVal Localdevice As ECTDevice, ByVal LimitType As String, ByVal LimitMode As Integer, ByVal RangeCorrectionModeForEquiSpacedBP As Integer, ByVal EquiSpacedBPCount As Integer, ByVal Type As Integer, ByVal g1 As Double, ByVal o1 As Double, ByVal g2 As Double, ByVal o2 As Double, ByVal NomeTabella As String) As String

        For Each Riga As DataRow In Localdevice.DeviceDataSet.Tables(NomeTabella).Rows
            ' The first row whose Type matches and whose parameters match wins, so duplicates
            ' later in the table are never returned.
            If CType(Riga.Item("Type"), Integer) = Type Then 'Type corrisponde in tutti e due
                If Type = 1 Then
                    ' Type 1 matches on the four numbers, each within 0.001: a stored G1 of 2.0004
                    ' matches g1 = 2.0, but 2.002 does not. LimitType fields are ignored.
                    If Math.Abs(CType(Riga.Item("G1"), Double) - g1) < 0.001 And Math.Abs(CType(Riga.Item("O1"), Double) - o1) < 0.001 And Math.Abs(CType(Riga.Item("G2"), Double) - g2) < 0.001 And Math.Abs(CType(Riga.Item("O2"), Double) - o2) < 0.001 Then 'Parametri corrispondono in tutti e due
                        Return CType(Riga.Item("ID"), String)

                    End If

                Else
                    ' Every other Type matches only on the limit fields and ignores G1, O1, G2 and
                    ' O2. Val reads the stored values as numbers.
                    If CType(Riga.Item("LimitType"), String) = LimitType And Val(Riga.Item("LimitMode")) = LimitMode And Val(Riga.Item("RangeCorrectionModeForEquiSpacedBP")) = RangeCorrectionModeForEquiSpacedBP And Val(Riga.Item("EquiSpacedBPCount")) = EquiSpacedBPCount Then 'Parametri corrispondono in tutti e due
                        Return CType(Riga.Item("ID"), String)

                    End If

                End If

            End If
        Next

        ' An empty string means no match, which the caller uses to decide whether to generate a
        ' new ID.
        Return ""
    End Function

    Public Function CheckIfAScalingWithGivenNameAndParametersExists(ByVal Localdevice As ECTDevice, ByVal givenName As String, ByVal LimitType As String, ByVal LimitMode As Integer, ByVal RangeCorrectionModeForEquiSpacedBP As Integer, ByVal EquiSpacedBPCount As Integer, ByVal Type As Integer, ByVal g1 As Double, ByVal o1 As Double, ByVal g2 As Double, ByVal o2 As Double) As Boolean
        Dim NomeTabella As String = "CalibrationScalings"
        Dim Found As Boolean = False
        Dim Rows() As DataRow

        Rows = Localdevice.DeviceDataSet.Tables(NomeTabella).Select("ID = '" & Replace(givenName, "'", "''") & "'")
        ' Zero rows, or more than one row, with this name gives False.
        If Rows.Length = 1 Then 'Nome presente una volta sola nella tabella delle scalings come ci si aspetta...
            ' The passed Type only chooses the matching rule; the row's stored Type is never
            ' compared.
            If Type = 1 Then
                If Math.Abs(CType(Rows(0).Item("G1"), Double) - g1) < 0.001 And Math.Abs(CType(Rows(0).Item("O1"), Double) - o1) < 0.001 And Math.Abs(CType(Rows(0).Item("G2"), Double) - g2) < 0.001 And Math.Abs(CType(Rows(0).Item("O2"), Double) - o2) < 0.001 Then 'Parametri corrispondono in tutti e due
                    Return True
                End If

            Else
                If CType(Rows(0).Item("LimitType"), String) = LimitType And Val(Rows(0).Item("LimitMode")) = LimitMode And Val(Rows(0).Item("RangeCorrectionModeForEquiSpacedBP")) = RangeCorrectionModeForEquiSpacedBP And Val(Rows(0).Item("EquiSpacedBPCount")) = EquiSpacedBPCount Then 'Parametri corrispondono in tutti e due
                    Return True
                End If

            End If
        End If

        ' This is reached only when nothing matched, because Found is never set to True.
        Return Found
    End Function

End Module
End Namespace
