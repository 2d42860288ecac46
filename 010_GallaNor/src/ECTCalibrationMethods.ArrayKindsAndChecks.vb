' Groups checks used when handling calibration arrays: it reads a multi-byte value from raw data
' in either byte order and sorts array type codes into axis families. It also checks that a
' formula uses only arithmetic characters and evaluates to a number, and looks up whether a file
' extension is listed as a custom calibration extension. Each predicate is a fixed lookup on
' numeric codes, and ArrayVariableXByteLarge splits all twelve axis-related codes into one-byte
' and two-byte groups.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Numerics


Partial Public Module ECTCalibrationMethods


    ''' <summary>
    ''' Copies the value's bytes from data, starting at byte_inizio, into a four-byte buffer and
    ''' converts it with CalcolavaloreDaArray. The result is always True; data too short for the
    ''' width throws instead.
    ''' </summary>
    Public Function GetBinValueOfCalibrationarray(ByVal oggetto As OggettoDescrittoreClassFromDatabase, ByVal data As Byte(), ByVal byte_inizio As Integer, ByVal LSBMSB As Boolean, ByRef VALORE As ULong) As Boolean
        Dim i As Integer

        Dim bytesdav As Integer
        Dim a(3) As Byte
        Dim ic As Integer
        Dim byteLetto As Int16
        Dim dest, dest_fine, srcdir As Integer

        bytesdav = LimitaIntegerA(4, oggetto.BytesSingolaVar)
        ' With LSBMSB True, data byte k goes to a(k); otherwise the order is reversed. For
        ' example, a width of 2 with bytes 12h, 34h gives a(1)=12h and a(0)=34h.
        If bytesdav = 1 Then
            srcdir = 1
            dest = 0
            dest_fine = 0
        Else
            If LSBMSB = True Then
                dest = 0
                dest_fine = bytesdav - 1
                srcdir = 1
            Else
                dest = bytesdav - 1
                dest_fine = 0
                srcdir = -1
            End If
        End If

        ' Slots above the value's width stay zero, so a one- or two-byte value fills only the low
        ' positions of the buffer.
        System.Array.Clear(a, 0, a.Length)
        ic = -1

        For i = dest To dest_fine Step srcdir
            ic += 1
            byteLetto = data(byte_inizio + ic)
            a(i) = CByte(byteLetto)
        Next

        VALORE = CalcolavaloreDaArray(a)

        Return True

    End Function

    Public Function ArrayIsSharedAxis(tipo As Int32) As Boolean
        Select Case (tipo)
            Case 60, 61
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function ArrayHasSharedAxis(tipo As Int32) As Boolean
        Select Case (tipo)
            ' Together with ArrayIsSharedAxis and ArrayHasNoAxis, these codes form the twelve
            ' codes that ArrayVariableXByteLarge splits by element size.
            Case 62 To 65, 67, 68
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function ArrayHasNoAxis(tipo As Int32) As Boolean
        Select Case (tipo)
            Case 72 To 75
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function ArrayCanBeEquispaced(tipo As Int32) As Boolean
        Select Case (tipo)
            Case 2, 3
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Codes 60, 62, 63, 67, 68, 72 and 73 use one-byte elements, and 61, 64, 65, 74 and 75 use
    ''' two-byte elements. Any other size or code returns False.
    ''' </summary>
    Public Function ArrayVariableXByteLarge(tipo As Int32, variableSize As Int32) As Boolean
        Select Case variableSize
            Case 1
                Select Case (tipo)
                    Case 60, 62, 63, 67, 68, 72, 73
                        Return True
                    Case Else
                        Return False
                End Select
            Case 2
                Select Case (tipo)
                    Case 61, 64, 65, 74, 75
                        Return True
                    Case Else
                        Return False
                End Select
            Case Else
                Return False
        End Select
    End Function


    ''' <summary>
    ''' Check if the supplied formula is correct dimensionally and syntactically
    ''' </summary>
    ''' <param name="formula"></param>
    ''' <param name="formulaIsParsable"></param>
    ''' <param name="parsingErrors"></param>
    ''' <param name="resultIsNumeric"></param>
    ''' <returns></returns>
    Public Function CheckWhetherFormulaIsCorrect(ByVal formula As String, ByRef formulaIsParsable As Boolean, ByRef parsingErrors As List(Of String), ByRef resultIsNumeric As Boolean) As Boolean
        Dim formulaEvaluator As New Evaluator
        Dim result As Object
        Dim ret As Boolean = False
        ' All outputs are reset first. A character failure therefore leaves resultIsNumeric True
        ' with formulaIsParsable False.
        resultIsNumeric = True
        formulaIsParsable = True
        parsingErrors = New List(Of String)

        'Check formula
        'Check unauthorized characters
        If Not LandaVik.MASCHERA_INPUT_STRINGA_CUSTOM(formula, " 0123456789.+-*/()", "") = formula Then
            parsingErrors.Add("The formula contains unauthorized characters.")
            formulaIsParsable = False
            Return False
        End If
        Try
            result = formulaEvaluator.Eval(formula, parsingErrors)

            ' Eval reports syntax problems through the list instead of throwing, so a non-empty
            ' list counts as unparsable even when a result was returned.
            If parsingErrors.Count > 0 Then
                formulaIsParsable = False
                ret = False
            Else
                'Try to conver the result in number
                Try
                    ' The conversion only tests that the result is numeric; the value itself is
                    ' discarded.
                    Dim conversionResult As Double = CDbl(result)
                    ret = True
                Catch ex As Exception
                    parsingErrors.Add("The formula does not return a numeric result")
                    resultIsNumeric = False
                    ret = False
                End Try
            End If
        Catch ex As Exception
            ' Exceptions from Eval are turned into messages, so callers get False and a reason
            ' instead of an exception.
            parsingErrors.Add(ex.Message)
            formulaIsParsable = False
            Return False
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Check whether a supplied file extension correspond to a supported CustomCalibration files
    ''' </summary>
    ''' <param name="calibrationFileNameExtension"></param>
    ''' <param name="database"></param>
    ''' <returns></returns>
    Public Function IsACustomCalibrationExtension(ByVal calibrationFileNameExtension As String, ByVal database As DataSet) As Boolean
        Dim selectFilter As String

        ' Without this column, no custom extensions can be listed, so every extension is rejected.
        If Not database.Tables("CalibrationTypes").Columns.Contains("CustomDescriptorCalibrationExtension") Then
            'Old Database structure
            Return False
        Else
            ' Normalizes ".cal" to "CAL", stripping dots at both ends. Single quotes are doubled
            ' so the value stays one string literal in the Select filter.
            Dim extension As String = calibrationFileNameExtension.ToUpperInvariant.Trim(New Char() {"."c})
            selectFilter = "(Category = " & Str(LandaVik.LorneNex.SoftwareCategory.CUSTOM_DESCRIPTOR_CALIBRATION_FILE_EXTENSION) & ") AND " & _
                           "(CustomDescriptorCalibrationExtension ='" & extension.Replace("'", "''") & "')"

            ' A match requires both the custom-descriptor category and the extension in the same
            ' row.
            Return (database.Tables("CalibrationTypes").Select(selectFilter).Length > 0)
        End If

    End Function


End Module
