' Loads a device XML file into a DataSet, converts images to and from Base64 text, parses numbers
' loosely and looks up a cached control by its collection key. The XML loader opens a FileStream
' and reads its first six bytes to decide whether the file holds plain XML or encrypted text. It
' then reads the whole file as text, decrypting it when needed, parses it with XmlDocument and
' fills the DataSet from that document. The other helpers do not depend on each other;
' FindCtrlByKey only reads AppState.DisplayState.ControlCache.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports VallaLin
Imports GallaNor
Imports LandaVik
Imports ECTSCLibrary

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader


    ''' <summary>
    ''' Returns True only when the file was opened, parsed and loaded; each failure is logged and
    ''' returns False. On a ReadXml failure dataSet is set to Nothing, while earlier failures leave
    ''' it as the empty DataSet created below.
    ''' </summary>
    Private Function TryReadDeviceXml(
                                    ByVal filePath$,
                                    ByRef dataSet As DataSet,
                                    ByRef encrypted As Boolean) As Boolean

        ' filePath$: file to read
        ' dataSet: dataset (file read)
        ' encrypted: encrypted = True
        encrypted = False

        Dim y As Boolean = True
        Dim stream As FileStream = Nothing

        Try

            dataSet = New DataSet

            Dim fileLocked As Boolean = False
            Dim startTick As Long = My.Computer.Clock.TickCount

            ' Calls TryOpenFileStream again for as long as it returns True, and gives up with a
            ' logged error once more than 5000 ticks have passed since startTick.
            Do While TryOpenFileStream(filePath$, stream, FileMode.Open, FileAccess.Read)

                If (My.Computer.Clock.TickCount - startTick) > 5000 Then
                    GallaNor.EvneZa.InstantErrorLog("Device XML read - Can't open stream - file is locked:" & filePath$, True)
                    fileLocked = True
                    Return False
                End If
            Loop

            Try
                stream.Position = 0

            Catch ex As Exception
                Try
                    stream.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " & ex1.Message)
                    EvneZa.InstantErrorLog("Device XML read - can't close stream:" & filePath$, True)
                End Try
                Return False
            End Try


            Dim filecont As String = ""
            Try
                Dim area As Integer = 5
                ' With area = 5 the array holds six bytes (indices 0 to 5), the same length as
                ' "<?xml " with its trailing space. A file shorter than six bytes leaves zeros at
                ' the end, so the comparison fails and the file is treated as encrypted. An
                ' exception here is swallowed and leaves encrypted as False.
                Dim stringa(area) As Byte
                stream.Read(stringa, 0, stringa.Length)
                Dim data = Encoding.ASCII.GetString(stringa, 0, stringa.Length)

                If data <> "<?xml " Then
                    encrypted = True
                End If
                stream.Position = 0

            Catch ex As Exception
            End Try

            If encrypted = True Then

                filecont = File.ReadAllText(filePath$)

                ' The passphrase is built from the first 100 bytes of BriraLix.Cooler, read as
                ' ASCII and passed through PULISCI_STRINGA.
                Dim dd() As Byte = BriraLix.Cooler

                filecont = ECTSCLibrary.StringCipher.DecryptUTF8(filecont, PULISCI_STRINGA(Encoding.ASCII.GetString(dd, 0, 100), False, False))

            Else
                ' Plain files are read again from disk by path as UTF-8, separately from the open
                ' stream.
                filecont = File.ReadAllText(filePath$, Encoding.UTF8)
            End If

            Dim xmlstring2 As New XmlDocument

            Try
                xmlstring2.LoadXml(filecont)
            Catch ex As Exception
                SuperDebugPrint("catch: " & ex.Message)
                EvneZa.InstantErrorLog("Device XML read - LoadXml - Can't read db:" & filePath$, True)

                ' error while reading the database
                Try
                    stream.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " & ex1.Message)
                    EvneZa.InstantErrorLog("Device XML read - can't close stream:" & filePath$, True)
                End Try

                Return False
            End Try

            Try
                ' The parsed document reaches the DataSet through an XmlNodeReader, so text that
                ' LoadXml rejected never gets this far.
                dataSet.ReadXml(New XmlNodeReader(xmlstring2))

                Try
                    stream.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " & ex1.Message)
                    EvneZa.InstantErrorLog("Device XML read - can't close stream:" & filePath$, True)
                End Try

            Catch ex As Exception

                dataSet = Nothing

                SuperDebugPrint("catch: " & ex.Message)
                EvneZa.InstantErrorLog("Device XML read - Can't read device db - cripto - serflag=false  (funzione readXML):" & filePath$, True)

                Try
                    stream.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " & ex1.Message)
                    EvneZa.InstantErrorLog("Device XML read - can't close stream:" & filePath$, True)
                End Try

                Return False
            End Try

        Catch ex As Exception

            If stream IsNot Nothing Then
                Try
                    stream.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " & ex1.Message)
                    EvneZa.InstantErrorLog("Device XML read - can't close stream:" & filePath$, True)
                End Try
            End If

            Return False

        End Try

        Return True

    End Function

    Public Function ImageToBase64(ByVal image As Image) As String
        If image IsNot Nothing Then
            Dim converter As New ImageConverter
            ' ImageConverter turns the image into its encoded byte array, and InsertLineBreaks
            ' wraps the Base64 output every 76 characters.
            Dim abyByte As Byte() = DirectCast(converter.ConvertTo(image, GetType(Byte())), Byte())
            Return Convert.ToBase64String(abyByte, Base64FormattingOptions.InsertLineBreaks)
        Else
            Return Nothing
        End If
    End Function

    Public Function Base64ToImage(ByVal base64 As String) As Image
        If String.IsNullOrWhiteSpace(base64) Then
            Return Nothing
        End If

        ' Malformed Base64 text makes FromBase64String throw a FormatException, which is not
        ' caught here.
        Dim bytes() As Byte = Convert.FromBase64String(base64)
        If bytes IsNot Nothing Then
            Dim converter As New ImageConverter
            ' TryCast yields Nothing when the converted object is not an Image.
            Return TryCast(converter.ConvertFrom(bytes), Image)
        Else
            Return Nothing
        End If

    End Function
    Public Function ParseDouble(ByVal text$) As Double

        ' Val reads only the leading numeric part with a period as the decimal point, so "12.5kg"
        ' gives 12.5, "1,5" gives 1 and "abc" gives 0.
        Return Val(text)

    End Function
    ''' <summary>
    ''' Returns the first control whose key matches, in dictionary enumeration order. When there is
    ''' no match it returns a new CtrlWinClass rather than Nothing, so callers must check found.
    ''' </summary>
    Public Function FindCtrlByKey(ByVal key As String, Optional ByRef found As Boolean = False) As VallaLin.CtrlWinClass
        found = False
        For Each val As Dictionary(Of Integer, VallaLin.CtrlWinClass) In AppState.DisplayState.ControlCache.Values
            For Each ctrl As VallaLin.CtrlWinClass In val.Values

                If ctrl.MyKeyInCollection = key Then
                    found = True
                    Return ctrl
                End If

            Next
        Next

        Return New VallaLin.CtrlWinClass()

    End Function

    ''' <summary>
    ''' Ignores first and always returns second.
    ''' </summary>
    Public Function SelectSecond(ByVal first As Single, ByVal second As Single) As Single

        Return second

    End Function
End Module
End Namespace
