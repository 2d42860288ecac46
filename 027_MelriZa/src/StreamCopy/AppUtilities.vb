' Shared helpers for the application: registry reads and writes passed through to
' RegistryUtilityModule, an orange toast for alarm text, storing a device's file names in Settings
' and the registry, and two chunked stream copies. The copy routines read the source length once
' and move data in blocks of at most 10 MB. A source that ends early cannot keep the loop running.
' The public fields here are module-wide state that any code in the program can share.
Imports System.IO
Imports AppState
Imports App.Devices
Imports DevComponents.DotNetBar
Imports GallaNor

Namespace StreamCopy
Module AppUtilities


#Region "Regitry Settings"

    ''' <summary>
    ''' Passes the call straight through; bCommonSettings and the default value go to the registry
    ''' module unchanged.
    ''' </summary>
    Function GetRegistryValue(ByVal bCommonSettings As Boolean, ByVal sValueName As String, ByVal oValueDefault As Object) As Object
        Return LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(bCommonSettings, sValueName, oValueDefault)
    End Function

    Sub SetRegistryValue(ByVal sValueName As String, ByVal oValue As Object)
        LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue(sValueName, oValue)
    End Sub

    Public LoggingEnabled As Boolean
    ''' <summary>
    ''' Declared without a list, so it stays Nothing until other code assigns one.
    ''' </summary>
    Public RecentItems As List(Of String)

#End Region

    Public LastStatusText As String

    Sub ShowToastNotification(ByVal STR As String)
        ' An empty message exits at once, so no toast is shown and the toast settings are not
        ' changed.
        If STR = "" Then Exit Sub

        'messaggio di errore allarme
        ToastNotification.CustomGlowColor = Color.FromArgb(48, Color.Red)
        Dim eToastGlowColor As eToastGlowColor = eToastGlowColor.Blue
        ToastNotification.ToastBackColor = Color.Orange
        ToastNotification.ToastForeColor = Color.DarkBlue
        ' Static keeps the font between calls; a new one is made only when the scaled size differs
        ' from the cached font's size.
        Static SEtoastfont As Font
        If SEtoastfont Is Nothing OrElse SEtoastfont.Size <> GetCustomFontSize(ScaleFactor) Then
            SEtoastfont = New Font("Microsoft Sans Serif", GetCustomFontSize(ScaleFactor))
        End If
        ToastNotification.ToastFont = SEtoastfont
        Dim eToastPosition As eToastPosition = eToastPosition.BottomCenter
        ' Display time grows with the text: a 40-character message gives 40 * 50 = 2000 as the
        ' timeout argument.
        ToastNotification.Show(ActiveChildForm, STR, Nothing, Len(STR) * 50, eToastGlowColor, eToastPosition)
    End Sub

    Public Sub SaveDeviceInformation(ByVal SZN As String)
        ' An empty device name leaves Settings and the registry untouched.
        If SZN <> "" Then
            Settings.DeviceFileName = DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(SZN)
            Dim DBNAME As String
            Dim BASEFORMPATH As String
            Dim FULLFORMPATH As String
            ' The three strings start empty before being handed to the lookup; only BASEFORMPATH
            ' is read after it.
            DBNAME = ""
            BASEFORMPATH = ""
            FULLFORMPATH = ""
            DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(SZN, DBNAME, BASEFORMPATH, FULLFORMPATH)
            Settings.formpath = BASEFORMPATH
            ' Depends on formpath being set on the previous line; a path such as C:\forms\abc.elf
            ' gives abc.
            Settings.ELFnamewithoutextension = Path.GetFileNameWithoutExtension(Settings.formpath)
            DeviceXmlStore.MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(Settings.DeviceFileName)
            DeviceXmlStore.MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(Settings.ELFnamewithoutextension)
        End If
    End Sub

    ''' <summary>
    ''' The first writer acts as the source: its stream is rewound and read to its length, while the
    ''' second writer is not moved and gets the data at its current position.
    ''' </summary>
    Public Sub CopyStreamToWriter(reader As BinaryWriter, writer As BinaryWriter)
        ' Create a buffer to store the data
        Dim length As Integer = CInt(reader.BaseStream.Length)

        Dim remaining As Integer = length
        Dim bufferLength As Integer = remaining
        Dim bufferSize As Integer = 0
        Dim maxBufferLength As Integer = 1024 * 1024 * 10 '10 mb

        If length > maxBufferLength Then
            bufferLength = maxBufferLength
        End If

        reader.Seek(0, SeekOrigin.Begin)
        Do
            ' Clips the last block; for 25 MB (26214400 bytes) the blocks are 10485760, 10485760
            ' and then 26214400 - 20971520 = 5242880.
            If (bufferSize + bufferLength) > length Then
                bufferLength = length - bufferSize
            End If
            Dim bytes() As Byte = New Byte() {}
            Array.Resize(bytes, bufferLength)
            Dim readTotal As Integer = 0
            ' Read may return fewer bytes than asked, so it is repeated until the block is full or
            ' the source returns 0.
            Do While readTotal < bufferLength
                Dim readCount As Integer = reader.BaseStream.Read(bytes, readTotal, bufferLength - readTotal)
                If readCount = 0 Then Exit Do
                readTotal = readTotal + readCount
            Loop
            ' Write the data to the output stream in small chunks.
            writer.Write(bytes, 0, readTotal)
            ' Advances by the planned block size, not by the bytes actually read, so a short
            ' source still ends the loop; an empty source runs the body once, writes 0 bytes and
            ' stops.
            bufferSize = bufferSize + bufferLength
        Loop While bufferSize < length
    End Sub

    ''' <summary>
    ''' Copy the whole reader's stream to the end of the writer's stream
    ''' </summary>
    ''' <param name="reader"></param>
    ''' <param name="writer"></param>
    Public Sub CopyStreamFromReader(reader As BinaryReader, writer As BinaryWriter)
        ' Create a buffer to store the data
        Dim length As Integer = CInt(reader.BaseStream.Length)

        Dim remaining As Integer = length
        Dim bufferLength As Integer = remaining
        Dim bufferSize As Integer = 0
        Dim maxBufferLength As Integer = 1024 * 1024 * 10 '10 mb

        If length > maxBufferLength Then
            bufferLength = maxBufferLength
        End If

        ' The reader is rewound so the whole source is copied, and the writer is moved to its end
        ' so the data is appended after what it already holds.
        reader.BaseStream.Seek(0L, SeekOrigin.Begin)
        writer.BaseStream.Seek(0L, SeekOrigin.End)

        Do
            If (bufferSize + bufferLength) > length Then
                bufferLength = length - bufferSize
            End If
            Dim bytes() As Byte = New Byte() {}
            Array.Resize(bytes, bufferLength)
            Dim readTotal As Integer = 0
            Do While readTotal < bufferLength
                Dim readCount As Integer = reader.BaseStream.Read(bytes, readTotal, bufferLength - readTotal)
                If readCount = 0 Then Exit Do
                readTotal = readTotal + readCount
            Loop

            ' Write the data to the output stream in small chunks.
            writer.Write(bytes, 0, readTotal)
            bufferSize = bufferSize + bufferLength
        Loop While bufferSize < length
    End Sub

End Module
End Namespace
