' Reads a block of authorization bytes from the first server node's communication object and turns
' selected bits into module-wide Boolean feature flags. LoadAuthorizations first clears every
' flag, then checks the connection, then reads the block. If either call fails it exits with all
' flags still False, and it beeps only when the connection check fails. Each group follows one
' pattern: low bits of one byte set or clear single flags, then bit 7 of a later byte, when it
' gives 1, forces the whole group True. The override must stay after the per-bit assignments,
' since their Else branches would clear it again.
Imports GallaNor
Imports LorneDor
Imports EcuMainMenuApp

Namespace Authorization
Module AuthorizationFlags
    Public AuthorizationLevel As Integer = 0
    ''' <summary>
    ''' These flags are declared without initializers, so they start False until LoadAuthorizations
    ''' assigns them.
    ''' </summary>
    Public FeatureZeroEnabled As Boolean
    Public FeatureTwoEnabled As Boolean
    Public FeatureThreeEnabled As Boolean
    Public FeatureFourEnabled As Boolean
    Public FeatureFiveEnabled As Boolean
    Public FeatureSixEnabled As Boolean
    Public FeatureSevenEnabled As Boolean
    Public FeatureEightEnabled As Boolean
    Public FeatureNineEnabled As Boolean

    ''' <summary>
    ''' The argument e is passed unchanged to SCO_LeggiAutorizzazioni, and results come back only
    ''' through the module flags.
    ''' </summary>
    Public Sub LoadAuthorizations(e As Boolean)
        ' variable used by this module
        Dim currentByte As Byte
        Dim byteIndex As Int16
        Dim bitPointer As Byte


        ' parte che aggiorna alcune variabili
        FeatureEightEnabled = False
        ' Clearing every flag up front means an early exit on a failed connection or read leaves
        ' every feature disabled instead of keeping values from a previous call.
        FeatureZeroEnabled = False
        FeatureTwoEnabled = False
        FeatureThreeEnabled = False
        FeatureFourEnabled = False
        FeatureFiveEnabled = False
        FeatureSixEnabled = False
        FeatureSevenEnabled = False
        FeatureNineEnabled = False

        Dim Communication_Error As Boolean
        Communication_Error = False

        Dim str_info() As Byte

        ' The buffer holds 32 bytes, indices 0 to 31. The parsing below reads only indices 4 to
        ' 13.
        ReDim str_info(0 To 31)

        ' The first server node's connection is checked before any data is requested. Not turns
        ' the success result into an error flag.
        Communication_Error = Not MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer()

        If Communication_Error Then
            Beep()
            Exit Sub
        End If

        Communication_Error = Not MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_LeggiAutorizzazioni(str_info, e)
        If Communication_Error Then
            Exit Sub
        End If

        ' Every read uses str_info(byteIndex + 1), so byteIndex 3 reads element 4 and byteIndex 12
        ' reads element 13.
        byteIndex = 3 ' new bytes
        bitPointer = 0
        ' primo byte
        currentByte = str_info(byteIndex + 1)
        ' nuova posizione novembre 2017
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureZeroEnabled = True Else FeatureZeroEnabled = False
        ' fine nuova posizione novembre 2017

        ' parte dove vengono abilitati i grafici negli strumenti che non sono ES63p
        byteIndex = 4 ' new bytes
        ' Bit 7 of element 5 can only turn FeatureZeroEnabled on. It never clears a True value
        ' already set from element 4.
        bitPointer = 7
        currentByte = str_info(byteIndex + 1)
        ' secondo byte
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureZeroEnabled = True

        ' parte per permettere l'esecuzione della diagnostica possibile sul campo senza codice 
        ' terzo byte
        byteIndex = 5
        bitPointer = 0
        currentByte = str_info(byteIndex + 1)
        ' Bits 0, 1 and 2 of element 6 map to features Two, Three and Four in that order.
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureTwoEnabled = True Else FeatureTwoEnabled = False
        bitPointer = 1
        currentByte = str_info(byteIndex + 1)
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureThreeEnabled = True Else FeatureThreeEnabled = False
        bitPointer = 2
        currentByte = str_info(byteIndex + 1)
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureFourEnabled = True Else FeatureFourEnabled = False

        ' rimane sul byte 1 al 7 bit 
        ' quarto byte
        byteIndex = 6
        bitPointer = 7
        currentByte = str_info(byteIndex + 1)
        ' For example, if element 7 gives 1 at bit 7, all three flags are True even when element 6
        ' is zero.
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then
            FeatureTwoEnabled = True
            FeatureThreeEnabled = True
            FeatureFourEnabled = True
        End If

        ' parte per permettere di eseguire le test non standard
        ' quinto byte
        byteIndex = 7
        bitPointer = 0
        currentByte = str_info(byteIndex + 1)
        ' Element 8 uses the same scheme: bits 0 to 2 give features Five, Six and Seven, and bit 7
        ' of element 9 below enables all three.
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureFiveEnabled = True Else FeatureFiveEnabled = False
        bitPointer = 1
        currentByte = str_info(byteIndex + 1)
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureSixEnabled = True Else FeatureSixEnabled = False
        bitPointer = 2
        currentByte = str_info(byteIndex + 1)
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureSevenEnabled = True Else FeatureSevenEnabled = False

        ' sesto byte
        byteIndex = 8
        bitPointer = 7
        currentByte = str_info(byteIndex + 1)
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then
            FeatureFiveEnabled = True
            FeatureSixEnabled = True
            FeatureSevenEnabled = True
        End If

        ' settimo ottavo e nono byte
        byteIndex = 9
        byteIndex = 11 ' new bytes
        bitPointer = 1
        currentByte = str_info(byteIndex + 1)
        ' FeatureEightEnabled comes from bit 1 of element 12, and bit 7 of the same byte can also
        ' set it.
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureEightEnabled = True Else FeatureEightEnabled = False

        bitPointer = 3
        currentByte = str_info(byteIndex + 1)

        bitPointer = 7
        currentByte = str_info(byteIndex + 1)
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureEightEnabled = True
        ' se non il primo byte successivo al MSB =1 è possibile modificare i parametri allarme 

        byteIndex = 12 ' new bytes
        bitPointer = 0
        currentByte = str_info(byteIndex + 1)
        ' FeatureNineEnabled is True when either bit 0 or bit 7 of element 13 gives 1.
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureNineEnabled = True Else FeatureNineEnabled = False
        bitPointer = 7
        currentByte = str_info(byteIndex + 1)
        If Valore_dei_bit(currentByte, bitPointer, bitPointer) = 1 Then FeatureNineEnabled = True

    End Sub
End Module
End Namespace
