''' <summary>
''' Computes fixed-size checksums over the leading part of a byte buffer and reports which
''' algorithms exist. The constructor fills a private type table once. GetCheckSumTypes hands
''' callers a copy of that table. CalculateCheckSum looks the requested type up in the table to get
''' the result width, computes an integer, turns it into little-endian bytes and cuts it to that
''' width. Failures come back as a False result plus one of the error-code constants.
''' </summary>
Public Class CheckSum
    Inherits Object

    ''' <summary>
    ''' These are the values written to CalculateCheckSum's ErrorCode, which is reset to NO_ERROR on
    ''' entry.
    ''' </summary>
    Public Const NO_ERROR As Integer = 0
    Public Const TYPE_DOES_NOT_EXIST As Integer = 1
    Public Const ERROR_WHILE_CALCULATING_CHECKSUM As Integer = 2
    Public Const ERROR_WHILE_CONVERTING_CHECKSUM_VALUE_TO_BUFFER As Integer = 3

    Public Enum SolteViaSumTypeId As UShort
        Undefined = 0
        ELVENOStandard = 1
        Checksum16_M1_Piaggio = 2
        Checksum16_CCITT_1021 = 3         'CRC-16 CCITT-1021
        ' The device editor's names: the first type in the list, a plain byte sum.
        Prima = ELVENOStandard
        ByteSum = ELVENOStandard
    End Enum

    ''' <summary>
    ''' Size is the number of bytes that CalculateCheckSum returns for this Type.
    ''' </summary>
    Public Structure CheckSumType
        Public Type As SolteViaSumTypeId
        Public Name As String
        Public Size As Byte
    End Structure

    Dim CheckSumTypeList As CheckSum.CheckSumType()
    Dim CheckSumTypeListLength As Integer

    ''' <summary>
    ''' Resizes the caller's array and copies the table into it, so changes to the returned
    ''' structures leave the table untouched; returns the entry count.
    ''' </summary>
    Public Function GetCheckSumTypes(ByRef IOCheckSumTypeArray As CheckSumType()) As Integer

        'Initialize output CheckSumType array
        '-------------------------------------
        ReDim IOCheckSumTypeArray(CheckSumTypeList.Length - 1)

        'Populate output CheckSumType array!
        '------------------------------------
        Array.Copy(CheckSumTypeList, IOCheckSumTypeArray, CheckSumTypeList.Length)

        Return CheckSumTypeListLength
    End Function

    ''' <summary>
    ''' For the two sum types, only bytes 0 through firstExcludedIndex - 1 are added, clipped to the
    ''' buffer end; checksumBuffer is replaced by a new array of the type's Size.
    ''' </summary>
    Public Function CalculateCheckSum(ByVal type As SolteViaSumTypeId,
                   ByVal buffer As Byte(),
                   ByVal firstExcludedIndex As Integer,
                   ByRef checksumBuffer As Byte(),
                   Optional ByRef ErrorCode As Integer = NO_ERROR) _
               As Boolean

        Dim ResultByteArraySize As Byte
        Dim bResult = False

        ErrorCode = NO_ERROR
        ResultByteArraySize = 0

        'Search for requested CheckSum Type!
        '------------------------------------

        For i As Integer = 1 To CheckSumTypeListLength
            ' The lookup both validates the type and supplies the result width; Undefined has no
            ' entry, so it ends with TYPE_DOES_NOT_EXIST.
            If Me.CheckSumTypeList(i - 1).Type = type Then
                ResultByteArraySize = Me.CheckSumTypeList(i - 1).Size
                bResult = True
                Exit For
            End If
        Next

        If (bResult = False) Then
            'Type does not exist!!! -> Error!
            ErrorCode = TYPE_DOES_NOT_EXIST
            Return False
        End If

        Try

            'First calculate checksum!
            '--------------------------
            Dim nResult As Integer = 0

            Select Case type
                Case SolteViaSumTypeId.ELVENOStandard
                    ' A firstExcludedIndex of 0 or less gives an empty loop and a sum of 0; for
                    ' example, bytes {&H10, &H20, &H30} with firstExcludedIndex 2 sum to &H30.
                    For i As Integer = 0 To Min(firstExcludedIndex - 1, UBound(buffer))
                        nResult = nResult + buffer(i)
                    Next
                    ' Keeps only the low Size bytes; with Size 2 this is the sum modulo 65536, so
                    ' the example stays &H0030.
                    nResult = nResult Mod CInt((Math.Pow(256, ResultByteArraySize)))

                Case SolteViaSumTypeId.Checksum16_M1_Piaggio
                    For i As Integer = 0 To Min(firstExcludedIndex - 1, UBound(buffer))
                        nResult = nResult + buffer(i)
                    Next
                    nResult = nResult Mod CInt((Math.Pow(256, ResultByteArraySize)))
                    ' Applied after the modulo, so &H0030 Xor &H5AA5 gives &H5A95.
                    nResult = nResult Xor &H5AA5

                Case SolteViaSumTypeId.Checksum16_CCITT_1021
                    ' The table's Size still decides how many bytes of this result are returned.
                    nResult = TorriRix.Crc.Crc16_CCITT_1021(buffer, CUInt(firstExcludedIndex))

            End Select

            'Convert result checksum to Byte array!
            '---------------------------------------

            Dim tempchecksumBuffer = New Byte() {}
            Try
                BufferToByteArray(nResult, tempchecksumBuffer)

                ' BufferToByteArray yields the four bytes low-order first, so copying the first
                ' Size bytes keeps the low part: &H5A95 becomes {&H95, &H5A}.
                ReDim checksumBuffer(ResultByteArraySize - 1)
                Array.ConstrainedCopy(tempchecksumBuffer, 0, checksumBuffer, 0, ResultByteArraySize)
                Return True

            Catch ex As Exception
                ErrorCode = ERROR_WHILE_CONVERTING_CHECKSUM_VALUE_TO_BUFFER
                Return False
            End Try

        Catch ex As Exception
            ErrorCode = ERROR_WHILE_CALCULATING_CHECKSUM
            Return False
        End Try

    End Function

    Private Function Min(ByVal Value1 As Integer, ByVal Value2 As Integer) As Integer

        If Value1 < Value2 Then
            Min = Value1
        Else
            Min = Value2
        End If

    End Function

    ''' <summary>
    ''' Reverses on big-endian hosts so the low-order byte always comes first, which the truncating
    ''' copy in CalculateCheckSum relies on.
    ''' </summary>
    Private Sub BufferToByteArray(ByVal Value As Integer, ByRef Buffer As Byte())

        Buffer = BitConverter.GetBytes(Value)
        If BitConverter.IsLittleEndian = False Then
            Array.Reverse(Buffer)
        End If

    End Sub

    ''' <summary>
    ''' Entries are appended one at a time, growing the array by one each time; this order is the
    ''' order that GetCheckSumTypes returns and that the lookup searches.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Initialize the new checksum type objects!
        '------------------------------------------

        CheckSumTypeListLength = 0
        CheckSumTypeListLength = CheckSumTypeListLength + 1     'Counter
        'Re-dimension array
        ReDim Preserve CheckSumTypeList(CheckSumTypeListLength - 1)

        CheckSumTypeList(CheckSumTypeListLength - 1).Type = SolteViaSumTypeId.ELVENOStandard
        CheckSumTypeList(CheckSumTypeListLength - 1).Name = "ELVENO standard"
        CheckSumTypeList(CheckSumTypeListLength - 1).Size = 2

        CheckSumTypeListLength = CheckSumTypeListLength + 1     'Counter
        'Re-dimension array
        ReDim Preserve CheckSumTypeList(CheckSumTypeListLength - 1)

        CheckSumTypeList(CheckSumTypeListLength - 1).Type = SolteViaSumTypeId.Checksum16_M1_Piaggio
        CheckSumTypeList(CheckSumTypeListLength - 1).Name = "Checksum16-M1"
        CheckSumTypeList(CheckSumTypeListLength - 1).Size = 2

        CheckSumTypeListLength = CheckSumTypeListLength + 1     'Counter
        'Re-dimension array
        ReDim Preserve CheckSumTypeList(CheckSumTypeListLength - 1)

        CheckSumTypeList(CheckSumTypeListLength - 1).Type = SolteViaSumTypeId.Checksum16_CCITT_1021
        CheckSumTypeList(CheckSumTypeListLength - 1).Name = "Checksum16-CCITT-1021"
        CheckSumTypeList(CheckSumTypeListLength - 1).Size = 2

    End Sub

End Class
