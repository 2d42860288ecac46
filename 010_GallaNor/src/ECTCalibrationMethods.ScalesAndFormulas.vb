' Fills one row of a descriptor object with how its value is converted, based on a DataRow and the
' device DataSet. RicavaOggettiDescrittore_GetScala tries three sources in a fixed order: a
' representation type that forces an identity scale, then a calibration formula, then a scaling
' record. Each choice writes its results into Oggetto.riga(IndiceRiga). The last two functions are
' lookups: one reads a formula text by ID, the other maps a numeric category to a label.
Imports GallaNor.ECTSPMethods
Imports System.Net.Sockets

Partial Public Module ECTCalibrationMethods
    ''' <summary>
    ''' Returns False only when the formula or scaling lookup does not find exactly one row. The
    ''' type, formula and scaling checks are tried in order, and the first one that applies decides
    ''' the result.
    ''' </summary>
    Public Function RicavaOggettiDescrittore_GetScala(ByVal DeviceDataSet As DataSet, ByVal CalibrationTypeID As String, ByVal Riga As DataRow, ByVal prefisso As String, ByRef Oggetto As OggettoDescrittoreClassFromDatabase, ByVal IndiceRiga As Integer) As Boolean

        Dim dtbScaleID As String
        Dim dtbFormulaID As String = ""
        Dim dtbFormulaRow As DataRow
        Dim dtbFormulaRows() As DataRow
        Dim dtbScaleRow As DataRow
        Dim dtbScaleRows() As DataRow
        Dim assoluto As Boolean

        Dim scaleFactor As Double
        Dim conversionOffset As Double
        If Riga.Table.Columns.Contains(prefisso & "RepresentationType") Then
            Dim representationType = CType(Riga(prefisso & "RepresentationType"), Integer)
            ' For example, a representation type of 5 gets a ScaleConverter with factor 1 and
            ' offset 0 and returns at once. Types 0 and 256 go on to the formula and scaling
            ' lookups.
            If representationType <> 0 AndAlso representationType <> 256 Then
                scaleFactor = 1.0
                conversionOffset = 0.0
                Oggetto.riga(IndiceRiga).Scaling = New ScaleConverter(1, 0, 0, 1, scaleFactor, conversionOffset, 1, 0, 0, 0, 0)
                Return True
            End If
        End If

        If Riga.Table.Columns.Contains(prefisso & "FormulaID") Then
            dtbFormulaID = CType(Riga(prefisso & "FormulaID"), String)
        End If
        ' Uses non-short-circuit And on an already Boolean value. Once a formula ID is present,
        ' the scaling path is never reached, even when the formula lookup fails.
        If CBool(dtbFormulaID <> "" And DeviceDataSet.Tables.Contains("CalibrationFormulas")) Then
            ' The match must agree on both the formula ID and the calibration type, so the same ID
            ' under another type is not found.
            dtbFormulaRows = DeviceDataSet.Tables("CalibrationFormulas").Select("(ID='" & dtbFormulaID & "') AND (CalibrationTypeID='" & CalibrationTypeID & "')")
            If dtbFormulaRows.Length = 1 Then
                dtbFormulaRow = dtbFormulaRows(0)
                assoluto = False
                Oggetto.riga(IndiceRiga).Assoluto = assoluto
                Oggetto.riga(IndiceRiga).LimitType = 1
                Oggetto.riga(IndiceRiga).EsponentePerDenominatoreLimitiPressione = 0
                Oggetto.riga(IndiceRiga).Tipo_di_aggancio_al_limite = 0
                ' Only the formula texts are stored, and no ScaleConverter is built on this path.
                ' Limit fields are reset to fixed defaults.
                Oggetto.riga(IndiceRiga).dtbFormula = CType(dtbFormulaRow("Formula"), String)
                Oggetto.riga(IndiceRiga).dtbFormulaInversa = CType(dtbFormulaRow("InverseFormula"), String)
                Return True
            End If
            Return False
        End If

        ' Reached when the row has no formula ID or the DataSet has no CalibrationFormulas table.
        dtbScaleID = Riga(prefisso & "ScalingID")

        dtbScaleRows = DeviceDataSet.Tables("CalibrationScalings").Select("ID='" & dtbScaleID & "'")

        If dtbScaleRows.Length = 1 Then
            dtbScaleRow = dtbScaleRows(0)
            ' A scaling Type of 1 means absolute. That builds a converter from G1/O1/G2/O2, plus
            ' G3/O3 if those columns exist, otherwise 1 and 0.
            assoluto = CType(dtbScaleRow("Type"), Integer) = 1
            Oggetto.riga(IndiceRiga).Assoluto = assoluto
            If assoluto Then
                Dim nScaleFactor = 1.0
                Dim nConversionOffset = 0.0
                If dtbScaleRow.Table.Columns.Contains("G3") Then
                    nScaleFactor = CDbl(dtbScaleRow("G3"))
                End If
                If dtbScaleRow.Table.Columns.Contains("O3") Then
                    nConversionOffset = CDbl(dtbScaleRow("O3"))
                End If
                'ingegneristica:
                'x = (y - O_in) * G_in   --->  y = x / G_In + O_In
                'IT9000:
                'x = (y - O_est) * G_est   --->  x = G_IT9000 (y + O_IT9000)
                'A equivalente a: OIn = O_est, G_In = 1 / G_Est
                'B equivalente a: O_est = - O_IT9000 / G_IT9000,  G_Est = G_IT9000
                Oggetto.riga(IndiceRiga).Scaling = New ScaleConverter(CDbl(dtbScaleRow("G1")), CDbl(dtbScaleRow("O1")), CDbl(dtbScaleRow("G2")), CDbl(dtbScaleRow("O2")), nScaleFactor, nConversionOffset, 1, 0, 0, 0, 0)

            Else
                ' Non-absolute scalings copy limit settings instead of building a converter.
                ' LimitMode is stored twice, once as Integer and once as Short.
                Oggetto.riga(IndiceRiga).LimitType = CType(dtbScaleRow("LimitType"), Integer)
                Oggetto.riga(IndiceRiga).LimitMode = CType(dtbScaleRow("LimitMode"), Integer)
                Oggetto.riga(IndiceRiga).Tipo_di_aggancio_al_limite = CShort(dtbScaleRow("LimitMode"))
            End If
            ' Always writes to riga(1), whatever IndiceRiga is. The descriptor-wide value is that
            ' Double passed through CInt, so 2.0 becomes 2.
            Oggetto.riga(1).RangeCorrectionModeForEquiSpacedBPInRow = CDbl(dtbScaleRow("RangeCorrectionModeForEquiSpacedBP"))
            Oggetto.RangeCorrectionModeForEquiSpacedBP = CInt(Oggetto.riga(1).RangeCorrectionModeForEquiSpacedBPInRow)
        Else
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns an empty string when there is not exactly one match or when any exception is raised,
    ''' such as a missing table.
    ''' </summary>
    Public Function GetFormulaDaFormulaID(ByVal FormulaID As String, ByVal dbdevice As DataSet, ByVal descrittore As String) As String
        Dim tavola1() As DataRow
        Dim formula As String = ""

        Try
            tavola1 = dbdevice.Tables("CalibrationFormulas").Select("(CalibrationTypeID='" & descrittore & "') AND (ID='" & FormulaID & "')")
            If tavola1.Length = 1 Then
                formula = CType(tavola1(0)("Formula"), String)
            End If
        Catch
        End Try
        Return formula

    End Function

    ''' <summary>
    ''' Categories 1 to 4 have names. Zero and every other value give "?".
    ''' </summary>
    Public Function CalibrationCategoryName(ByVal tipo As Integer) As String
        Select Case tipo
            Case 0
                Return "?"
            Case 1
                Return "Main"
            Case 2
                Return "Learn"
            Case 3
                Return "Setup"
            Case 4
                Return "Custom"
            Case Else
                Return "?"
        End Select
    End Function

End Module
