' Lets the user pick which key field to match on, maps a calibration object's descriptor type to
' the index ranges of its axes and value area, and writes string or numeric values into a binary
' buffer at the object's start byte. SelectKeyField ranks three key-field choices by match
' percentage in a single-choice dialog and returns the chosen enum. It saves and restores the
' shared _isDialogOpen flag around the dialog. OffsetValori calls AreeDiMemoriaPerXYZ and returns
' only the start of the value area. The numeric writer reads the device byte-order flag from
' _communication and advances a caller-held offset, so repeated calls fill consecutive cells.
Imports ECTDbClassLibrary
Imports GallaNor.EvneZa
Imports GallaNor.OggettoDescrittoreClassFromDatabase
Imports GallaNor.ScaleConverter
Imports LandaVik.DataSetUtilitiesModule
Imports LandaVik.StringModule

Imports IxneLor.FormAndControlModule
Imports GallaNor
Imports ECTCommLibrary.SyneBex
Imports System.IO

Namespace TalvaLor
Partial Public Class Calibration

    ''' <summary>
    ''' Returns the key field the user picks, or Undefined if nothing is picked. Each percentage is
    ''' count / KeyFieldLen * 100, done in Double, so KeyFieldLen 20 and MatchIndex 15 give 75. A
    ''' KeyFieldLen of zero gives Infinity or NaN rather than an exception.
    ''' </summary>
    Private Function SelectKeyField(FormHandle As Form, KeyFieldLen As Integer,
                                    MatchIndex As Integer, MatchDescr As Integer, MatchASAPName As Integer) As KeyFieldEnum

        Dim t As New IxneLor.FrmListaStringhePlain

        Carico_lingua_form(_languageDataSet, _languageCode, t,
                           "frmListaStringhePlain", False)

        t.SearchVisible = False
        t.My_MultiSelectFlag = False ' non posso usare la funzione di selezione evidenziata perché qui voglio una scelta manuale
        ' Clearing the record here matters because a Nothing record after the dialog closes is
        ' read as "no choice made".
        t.My_RecordsCount = 0
        t.My_Record = Nothing

        t.My_List = New DataTable
        t.My_Rowfilter = ""

        t.My_List.Columns.Add(AggiungiCampo("Index", DataTypeEnum.dbInteger))
        t.My_List.Columns.Add(AggiungiCampo("KeyField", DataTypeEnum.dbText))
        t.My_List.Columns.Add(AggiungiCampo("MatchRate", DataTypeEnum.dbDouble))
        t.Text = GetMenuItem(_dictionaryDataSet, "Dictionary", _languageCode, "KeyField", "")

        Dim r As DataRow

        r = t.My_List.NewRow
        r("Index") = KeyFieldEnum.FactoryName
        r("Keyfield") = GetMenuItem(_dictionaryDataSet, "Dictionary", _languageCode, "FactoryName", "")
        r("MatchRate") = (MatchIndex / KeyFieldLen) * 100
        t.My_List.Rows.Add(r)

        r = t.My_List.NewRow
        r("Index") = KeyFieldEnum.DisplayName
        r("KeyField") = GetMenuItem(_dictionaryDataSet, "Dictionary", _languageCode, "DisplayName", "")
        r("MatchRate") = (MatchDescr / KeyFieldLen) * 100
        t.My_List.Rows.Add(r)

        r = t.My_List.NewRow
        r("Index") = KeyFieldEnum.ASAPName
        r("KeyField") = GetMenuItem(_dictionaryDataSet, "Dictionary", _languageCode, "ASAPName", "")
        r("MatchRate") = (MatchASAPName / KeyFieldLen) * 100
        t.My_List.Rows.Add(r)

        ' Sorting by MatchRate descending puts the best-matching field at the top of the list.
        SortDataTable(t.My_List, "MatchRate", " DESC")

        ' Defines two visible columns as a 2x2 array: column 0 of each row holds the DataTable
        ' field name and column 1 holds its localized header. Index is not listed, so it stays
        ' hidden but is still read back below.
        ReDim t.My_ColumnNamesToShowInTheVariableList(1, 1)
        t.My_ColumnNamesToShowInTheVariableList(0, 0) = "KeyField"
        t.My_ColumnNamesToShowInTheVariableList(0, 1) = GetMenuItem(_dictionaryDataSet, "Dictionary", _languageCode, "KeyField", "")
        t.My_ColumnNamesToShowInTheVariableList(1, 0) = "MatchRate"
        t.My_ColumnNamesToShowInTheVariableList(1, 1) = GetMenuItem(_dictionaryDataSet, "Dictionary", _languageCode, "MatchRate", "")

        t.CaricaValori()

        ' The previous flag value is restored instead of False, so a caller that had already set
        ' it keeps its state after this dialog closes.
        Dim op_tempo_no_verif_stringa As Boolean = _isDialogOpen
        _isDialogOpen = True

        t.ShowDialog(FormHandle)

        _isDialogOpen = op_tempo_no_verif_stringa

        ' The form is disposed on both return paths.
        If t.My_Record Is Nothing Then
            SelectKeyField = KeyFieldEnum.Undefined
            t.Dispose()
            Exit Function
        End If

        ' Takes the Index column of the first selected row, which holds the KeyFieldEnum value
        ' stored when the rows were built.
        SelectKeyField = CInt(t.My_Record(0)("Index"))

        t.Dispose()

    End Function

    ''' <summary>
    ''' Returns Y0, the first index of the value area, for the six listed types, and 0 for every
    ''' other type. For example, rectangular_table_of_float with Bp1Count 8 gives X 0..7, so the
    ''' result is 8. Any type whose layout starts Y at 0 also yields 0, for example
    ''' cuboidal_table_of_fixedpoint when Equispaziato is True.
    ''' </summary>
    Public Function OffsetValori(oggetto As OggettoDescrittoreClassFromDatabase) As Integer
        Dim temp As Integer

        Dim T0 As Integer = 0
        Dim T1 As Integer = 0
        Dim X0 As Integer = 0
        Dim X1 As Integer = 0
        Dim Y0 As Integer = 0
        Dim Y1 As Integer = 0
        Dim Z0 As Integer = 0
        Dim Z1 As Integer = 0

        Select Case oggetto.tipo
            Case TipoDescrittoreEnum.rectangular_table_of_fixedpoint,
                 TipoDescrittoreEnum.cuboidal_table_of_fixedpoint,
                 TipoDescrittoreEnum.rectangular_axis_of_sint16,
                 TipoDescrittoreEnum.cuboidal_axis_of_sint16,
                 TipoDescrittoreEnum.rectangular_table_of_float,
                 TipoDescrittoreEnum.cuboidal_table_of_float

                Call AreeDiMemoriaPerXYZ(oggetto, T0, T1, X0, X1, Y0, Y1, Z0, Z1)

                temp = Y0

            Case Else

                temp = 0

        End Select

        OffsetValori = temp

    End Function

    ''' <summary>
    ''' Fills inclusive start/end indices for the T, X, Z and Y areas of the object. In each layout,
    ''' areas follow one another in the order T, X, Z, Y, each starting where the previous one ends.
    ''' The sint16 and sint32 axis cases double the counts, and the other cases use the counts as
    ''' they are.
    ''' </summary>
    Public Sub AreeDiMemoriaPerXYZ(oggetto As OggettoDescrittoreClassFromDatabase, ByRef T0 As Integer, ByRef T1 As Integer,
                                   ByRef X0 As Integer, ByRef X1 As Integer, ByRef Y0 As Integer, ByRef Y1 As Integer,
                                   ByRef Z0 As Integer, ByRef Z1 As Integer)

        Dim offset As Integer = 0

        ' Every bound starts at -1, so an area that a type does not assign is reported as -1. For
        ' example, string_uint8 sets only Y.
        T0 = -1
        T1 = -1
        Y0 = -1
        Y1 = -1
        X0 = -1
        X1 = -1
        Z0 = -1
        Z1 = -1

        With oggetto

            Select Case .tipo

                ' X holds Bp1Count entries and Y follows with the same count. With Bp1Count 5, X
                ' is 0..4 and Y is 5..9.
                Case GallaNor.TipoDescrittoreEnum.rectangular_table_of_float

                    offset = 0
                    X0 = offset + 0
                    X1 = offset + .Bp1Count - 1
                    offset = offset + .Bp1Count
                    Y0 = offset + 0
                    Y1 = offset + .Bp1Count - 1

                ' Both areas start at 0. X is collapsed to the single index 0 and Y spans Bp1Count
                ' entries.
                Case GallaNor.TipoDescrittoreEnum.vectorial_rectangular_table_of_uint32

                    offset = 0
                    X0 = offset + 0
                    X1 = offset + .Bp1Count - 1
                    offset = 0
                    Y0 = offset + 0
                    Y1 = offset + 0

                Case GallaNor.TipoDescrittoreEnum.CylindricalTable_of_uint32

                    offset = 0
                    X0 = offset + 0
                    X1 = offset + 0
                    offset = 0
                    Y0 = offset + 0
                    Y1 = offset + .Bp1Count - 1

                ' X, then Z, then a Y grid of Bp1Count*Bp2Count entries. With Bp1Count 4 and
                ' Bp2Count 3, X is 0..3, Z is 4..6 and Y is 7..18.
                Case GallaNor.TipoDescrittoreEnum.cuboidal_table_of_float

                    offset = 0
                    X0 = offset + 0
                    X1 = offset + .Bp1Count - 1
                    offset = offset + .Bp1Count
                    Z0 = offset + 0
                    Z1 = offset + .Bp2Count - 1
                    offset = offset + .Bp2Count
                    Y0 = offset + 0
                    Y1 = offset + .Bp2Count * .Bp1Count - 1

                Case GallaNor.TipoDescrittoreEnum.vectorial_cuboidal_table_of_uint32

                    offset = 0
                    X0 = offset + 0
                    X1 = offset + 0
                    offset = 0
                    Z0 = offset + 0
                    Z1 = offset + 0
                    offset = 0
                    Y0 = offset + 0
                    Y1 = offset + .Bp2Count * .Bp1Count - 1

                Case GallaNor.TipoDescrittoreEnum.rectangular_table_of_fixedpoint

                    ' Only mode 0 places an X area ahead of Y. Any other mode leaves X at -1 and Y
                    ' starting at 0.
                    Select Case .RangeCorrectionModeForEquiSpacedBP

                        Case 0

                            offset = 0
                            X0 = offset + 0
                            X1 = offset + .Bp1Count - 1
                            offset = offset + .Bp1Count

                        Case Else
                            ' X1 e X0 li aggiornerò nel caso di equispaziatura e snellimento
                            offset = 0

                    End Select

                    Y0 = offset + 0
                    Y1 = offset + .Bp1Count - 1

                Case GallaNor.TipoDescrittoreEnum.vectorial_rectangular_table_of_uint16

                    X0 = 0
                    X1 = 0
                    Y0 = 0
                    Y1 = .Bp1Count - 1

                Case GallaNor.TipoDescrittoreEnum.rectangular_table_of_uint16

                    X0 = offset + 0
                    Y0 = offset + 0
                    offset = 0
                    Y0 = offset + 0
                    Y1 = offset + .Bp1Count - 1

                ' When not equispaced, X and Z precede Y. When equispaced, offset stays 0, X and Z
                ' stay -1, and Y starts at 0.
                Case GallaNor.TipoDescrittoreEnum.cuboidal_table_of_fixedpoint

                    If .Equispaziato = False Then

                        If .ThreeD_type = False Then

                            offset = 0
                            X0 = offset + 0
                            X1 = offset + .Bp1Count - 1
                            offset = offset + .Bp1Count
                            Z0 = offset + 0
                            Z1 = offset + .Bp2Count - 1
                            offset = offset + .Bp2Count

                        Else

                            ' The three-dimensional variant reserves index 0 for T and shifts
                            ' everything after it by one. With Bp1Count 4 and Bp2Count 3, T is
                            ' 0..0, X is 1..4, Z is 5..7 and Y is 8..19.
                            T0 = offset + 0
                            T1 = offset + 0
                            offset = 1
                            X0 = offset + 0
                            X1 = offset + .Bp1Count - 1
                            offset = offset + .Bp1Count
                            Z0 = offset + 0
                            Z1 = offset + .Bp2Count - 1
                            offset = offset + .Bp2Count

                        End If

                    End If 'End If .Equispaziato = False

                    Y0 = offset + 0
                    Y1 = offset + .Bp2Count * .Bp1Count - 1

                Case GallaNor.TipoDescrittoreEnum.vectorial_cuboidal_table_of_uint16

                    X0 = 0
                    X1 = 0
                    Z0 = 0
                    Z1 = 0
                    Y0 = 0
                    Y1 = .Bp2Count * .Bp1Count - 1

                Case GallaNor.TipoDescrittoreEnum.cuboidal_table_of_uint16

                    offset = 0
                    X0 = offset + 0
                    X1 = offset + 0
                    offset = 0
                    Z0 = offset + 0
                    Z1 = offset + 0
                    offset = 0
                    Y0 = offset + 0
                    Y1 = offset + .Bp2Count * .Bp1Count - 1

                ' Counts are doubled. With Bp1Count 6, X is 0..11 and Y is 12..23.
                Case GallaNor.TipoDescrittoreEnum.rectangular_axis_of_sint16

                    offset = 0
                    X0 = offset + 0
                    X1 = offset + .Bp1Count * 2 - 1
                    offset = offset + .Bp1Count * 2
                    Y0 = offset + 0
                    Y1 = offset + .Bp1Count * 2 - 1

                Case GallaNor.TipoDescrittoreEnum.vectorial_rectangular_axis_of_sint16

                    X0 = 0
                    X1 = 0
                    Y0 = 0
                    Y1 = .Bp1Count * 2 - 1

                ' Only X is doubled and laid out. Y is collapsed to index 0.
                Case GallaNor.TipoDescrittoreEnum.rectangular_axis_of_sint32

                    offset = 0
                    X0 = offset + 0
                    X1 = offset + .Bp1Count * 2 - 1
                    offset = 0
                    Y0 = offset + 0
                    Y1 = offset + 0

                Case GallaNor.TipoDescrittoreEnum.vectorial_rectangular_axis_of_sint32

                    offset = 0
                    X0 = offset + 0
                    X1 = offset + 0
                    offset = 0
                    Y0 = offset + 0
                    Y1 = offset + .Bp1Count * 2 - 1

                Case GallaNor.TipoDescrittoreEnum.cuboidal_axis_of_sint16

                    If .ThreeD_type = False Then

                        offset = 0
                        X0 = offset + 0
                        X1 = offset + .Bp1Count * 2 - 1
                        offset = offset + .Bp1Count * 2                             '2 è correlato alla dimensione in bytes dello sint16
                        Z0 = offset + 0
                        Z1 = offset + .Bp2Count * 2 - 1
                        offset = offset + .Bp2Count * 2
                        Y0 = offset + 0
                        Y1 = offset + .Bp2Count * .Bp1Count * 2 - 1

                    Else

                        ' T takes two positions (0..1) before X. With Bp1Count 4 and Bp2Count 3, X
                        ' is 2..9, Z is 10..15 and Y is 16..39.
                        offset = 0
                        T0 = offset + 0
                        T1 = offset + 1

                        offset = 2

                        X0 = offset + 0
                        X1 = offset + .Bp1Count * 2 - 1
                        offset = offset + .Bp1Count * 2 '2 è correlato alla dimensione in bytes dello sint16
                        Z0 = offset + 0
                        Z1 = offset + .Bp2Count * 2 - 1
                        offset = offset + .Bp2Count * 2
                        Y0 = offset + 0
                        Y1 = offset + .Bp2Count * .Bp1Count * 2 - 1

                    End If

                ' Only the Y grid has a range here, doubled: Bp1Count 4 and Bp2Count 3 give 0..23.
                Case GallaNor.TipoDescrittoreEnum.vectorial_cuboidal_table_of_sint16

                    X0 = 0
                    X1 = 0
                    Z0 = 0
                    Z1 = 0
                    Y0 = 0
                    Y1 = .Bp2Count * .Bp1Count * 2 - 1

                Case GallaNor.TipoDescrittoreEnum.cuboidal_table_of_sint32

                    offset = 0
                    X0 = offset + 0
                    X1 = offset + 0
                    offset = 0
                    Z0 = offset + 0
                    Z1 = offset + 0
                    offset = 0
                    Y0 = offset + 0
                    Y1 = offset + .Bp2Count * .Bp1Count * 2 - 1

                Case GallaNor.TipoDescrittoreEnum.string_uint8

                    ' Y covers exactly the object's byte length: 10 bytes give 0..9.
                    offset = 0
                    Y0 = offset + 0
                    Y1 = offset + .lunghezza_in_bytes.QByte - 1

                Case GallaNor.TipoDescrittoreEnum.file

                    offset = 0
                    Y0 = offset + 0
                    Y1 = offset + 0

                Case Else

                    ' For all other types, Y runs from 0 to the byte length itself.
                    offset = 0
                    Y0 = offset + 0
                    Y1 = offset + .lunghezza_in_bytes.QByte

            End Select

        End With

    End Sub

    ''' <summary>
    ''' Writes a string into the buffer at byte_inizio, using exactly lunghezza_in_bytes bytes.
    ''' </summary>
    Public Sub DaNomeVariabileEValoreStringaAssegnaByteInBufferBinario(
            finestra As Integer,
            oggetto As OggettoDescrittoreClassFromDatabase,
            nomevariabile As String,
            stringa As String,
            ByRef buffone() As Byte)

        With oggetto

            ' Space padding fills the field when the text is short. PadRight never truncates, and
            ' each character encodes to at least one UTF-8 byte, so the encoded array is always at
            ' least the field length. The copy below then takes only the first lunghezza_in_bytes
            ' bytes, which cuts off longer text and can split a multi-byte character.
            stringa = stringa.PadRight(.lunghezza_in_bytes.QByte, " "c)

            Array.Copy(System.Text.Encoding.UTF8.GetBytes(stringa), 0, buffone, .byte_inizio.QByte, .lunghezza_in_bytes.QByte)

        End With

    End Sub

    ''' <summary>
    ''' Writes one numeric cell of a table and adds its size to offset. The caller passes the same
    ''' offset variable on each call to fill successive cells. Element sizes other than 1, 2 or 4
    ''' write nothing and leave offset unchanged. A float value whose size is not 4 takes the
    ''' integer branch.
    ''' </summary>
    Public Sub DaNomeVariabileEValoreNumericaAssegnaByteInBufferBinarioDellaTabella(
            finestra As Integer,
            oggetto As OggettoDescrittoreClassFromDatabase,
            rigadescrittore As Integer,
            ByRef offset As Integer,
            nomevariabile As String,
            valoreing As String,
            ByRef buffone() As Byte)

        'Attenzione qui il valore è scritto in esadecimale oppure in decimale o anche in binario
        'Vanno perciò decodificate le sottostringhe 0x e 0b
        Dim varfloat As Double = ValTollerante_BinEsaDecSeparatori(valoreing, False)
        Dim varuint32 As UInteger
        Dim varbyte4() As Byte
        Dim ibyte4 As Integer

        With oggetto

            If (.FloatValue = True And
                .BytesSingolaVar = 4) Then
                ' The engineering value is scaled back to the raw Single of the row. BitConverter
                ' emits bytes in machine order, which is little-endian on common platforms. They
                ' are reversed when the device's LSBMSB flag is False, giving most-significant
                ' byte first.
                varbyte4 = BitConverter.GetBytes(.riga(rigadescrittore).Scaling.IngToIng_Scaled_to_Orig_X_Single(CSng(varfloat), False))
                If _communication.DevIDVAR(BasicCalibrationInfo.Devicename).LSBMSB = False Then
                    Array.Reverse(varbyte4)
                End If
                For ibyte4 = 0 To .BytesSingolaVar - 1
                    ' The target position is the object's start byte, plus the byte within this
                    ' element, plus the running offset of the cells already written.
                    buffone(CInt(.byte_inizio.QByte + ibyte4 + offset)) = varbyte4(ibyte4)
                Next ibyte4
                offset = offset + .BytesSingolaVar


            ElseIf (.BytesSingolaVar = 4 Or .BytesSingolaVar = 2) Then

                ' When tipo equals 10, the parsed number is converted directly, without the row's
                ' scaling. Convert.ToUInt32 rounds to the nearest integer and throws
                ' OverflowException for negative or too-large values.
                If (oggetto.tipo = 10) Then
                    varuint32 = Convert.ToUInt32(varfloat)
                Else
                    varuint32 = .riga(rigadescrittore).Scaling.Ingtobin_X(varfloat, .BytesSingolaVar, .Signed, False)
                End If
                varbyte4 = BitConverter.GetBytes(varuint32)
                If (.BytesSingolaVar = 2) Then
                    ' Resizing keeps the first two bytes, which are the low-order bytes on a
                    ' little-endian machine. The value 0x1234 gives 34 12 00 00, which becomes 34
                    ' 12 and, when reversed, 12 34.
                    Array.Resize(varbyte4, 2)
                End If
                If _communication.DevIDVAR(BasicCalibrationInfo.Devicename).LSBMSB = False Then
                    Array.Reverse(varbyte4)
                End If
                For ibyte4 = 0 To .BytesSingolaVar - 1
                    buffone(CInt(.byte_inizio.QByte + ibyte4 + offset)) = varbyte4(ibyte4)
                Next ibyte4
                offset = offset + .BytesSingolaVar

            ElseIf (.BytesSingolaVar = 1) Then

                ' A single byte needs no byte-order handling.
                Dim varbyte(0) As Byte

                If (oggetto.tipo = 10) Then
                    ' CByte rounds, and throws OverflowException outside 0..255.
                    varbyte(0) = CByte(varfloat)
                Else
                    varbyte(0) = CByte(.riga(rigadescrittore).Scaling.Ingtobin_X(varfloat, .BytesSingolaVar, .Signed, False))
                End If

                For ibyte4 = 0 To .BytesSingolaVar - 1
                    buffone(CInt(.byte_inizio.QByte + ibyte4 + offset)) = varbyte(ibyte4)
                Next ibyte4

                offset = offset + .BytesSingolaVar

            End If

        End With

    End Sub

End Class
End Namespace
