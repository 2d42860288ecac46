' Provides module-wide helpers for expanding {name} placeholders in file names from registry
' settings, choosing between the two rotating backup files (.ebk and .ebk2) by their timestamps,
' and checking whether a file is missing or older than a given date. It also stores and reads a
' logger on/off flag and a logger workspace DataSet as registry settings, where the workspace is
' kept as Base64 text of its XML. Two byte arrays are loaded lazily through LoadKeyMaterial and
' cached in private fields, so later calls return the same arrays.
Imports System.Text
Imports System.Data.SqlClient
Imports System.IO



Public Module BriraLix
    ''' <summary>
    ''' Tells if the encrypted file are allowed or not
    ''' </summary>
    ''' <remarks></remarks>
    Public extern_encryptedFileAreAllowed As Boolean = True
    Public Function DeviceDatabaseEvolutionVersion() As LandaVik.VersionModule.ECTVersion
        ' A new instance is built on every call, so a caller that changes the returned version
        ' does not affect later callers.
        Return New LandaVik.VersionModule.ECTVersion With {.Major = 4, .Minor = 12, .Build = 459, .Revision = 0}
    End Function

    ''' <summary>
    ''' Replaces each {name} placeholder with the registry setting of that name, e.g.
    ''' "C:\{Root}\a.txt" with Root set to "Data" gives "C:\Data\a.txt".
    ''' </summary>
    Public Function TranslatedFileName(ByVal stringa As String) As String

        Dim start As Integer = 0
        Dim finish As Integer = 0

        ' The loop runs while the first "{" comes before the first "}", so a lone or reversed
        ' brace ends it and is left in the result; a replacement value that contains a new
        ' placeholder is expanded on a later pass.
        While InStr(stringa, "{") > 0 And InStr(stringa, "}") > InStr(stringa, "{")

            Dim varname As String = ""

            LandaVik.EstrapolaStringaFraDelimitatori(1, stringa, "{", "}", varname, start, finish, StringComparison.Ordinal)
            ' Replace substitutes every occurrence of the same placeholder at once, not just the
            ' one that was extracted.
            stringa = Replace(stringa, "{" & varname & "}", LandaVik.CaricaSettaggioGenericoDaRegistro(varname))

        End While

        Return stringa
    End Function


    Private TK As Byte()
    Private Motor As Byte()

    ''' <summary>
    ''' Loads the array on the first call and caches it in TK, so every later call returns that same
    ''' instance.
    ''' </summary>
    Public Function Localw() As Byte()
        If TK Is Nothing Then
            TK = New Byte(100) {}
            TK = LoadKeyMaterial(0)
        End If
        Return TK
    End Function

    ''' <summary>
    ''' Same lazy caching as Localw, but in Motor and with index 1.
    ''' </summary>
    Public Function Cooler() As Byte()
        If Motor Is Nothing Then
            Motor = New Byte(100) {}
            Motor = LoadKeyMaterial(1)
        End If
        Return Motor
    End Function

    ''' <summary>
    ''' Maps the caller's index to the number passed to Eiw: 0 becomes 40012, and 1 becomes 40013,
    ''' which is then remapped to 40010.
    ''' </summary>
    Private Function LoadKeyMaterial(ByVal indice As UInt16) As Byte()
        Dim cKeyIV As Byte() = New Byte(100) {}
        Try
            ' UInt16 addition is overflow-checked, so an index above 25523 throws here and falls
            ' back to 10.
            indice += 40012US
        Catch
            indice = 10US
        End Try
        If indice = 40013 Then
            indice = 40010US
        End If
        ECTSCLibrary.SK.Eiw(indice, cKeyIV)
        Return cKeyIV
    End Function

    ''' <summary>
    ''' Return the extension of the backup file to be overwritten (the missing or the older one)
    ''' </summary>
    ''' <param name="Filename">File whose backup has to be checked</param>
    ''' <returns>backup file extension to overwrite</returns>
    ''' <remarks></remarks>
    Public Function BakOldExtension(ByVal Filename As String) As String

        Dim FileName_conv As String
        Dim dataebk As Date
        Dim ebk_esistente As Boolean = False
        Dim FileName_conv2 As String
        Dim dataebk2 As Date
        Dim ebk2_esistente As Boolean = False

        ' Assumes a three-character extension: "plant.ect" loses "ect" and yields "plant.ebk" and
        ' "plant.ebk2". A name shorter than three characters makes Left throw.
        FileName_conv = Left(Filename, Len(Filename) - 3) & "ebk"

        If System.IO.File.Exists(FileName_conv) Then
            dataebk = FileDateTime(FileName_conv)
            ebk_esistente = True
        End If

        FileName_conv2 = Left(Filename, Len(Filename) - 3) & "ebk2"

        If System.IO.File.Exists(FileName_conv2) Then
            dataebk2 = FileDateTime(FileName_conv2)
            ebk2_esistente = True
        End If

        ' A missing backup is always the one to write; when both exist, the older one is replaced,
        ' and equal timestamps pick ebk2.
        If ebk_esistente = False And ebk2_esistente = False Then
            BakOldExtension = "ebk"
        ElseIf ebk_esistente = True And ebk2_esistente = False Then
            BakOldExtension = "ebk2"
        ElseIf ebk_esistente = False And ebk2_esistente = True Then
            BakOldExtension = "ebk"
        Else
            'due file esistono
            If dataebk < dataebk2 Then
                BakOldExtension = "ebk"
            Else
                BakOldExtension = "ebk2"
            End If
        End If
    End Function

    ''' <summary>
    ''' Return the extension of the most recent backup file
    ''' </summary>
    ''' <param name="fileName">File whose backup has to be checked</param>
    ''' <returns>most recent backup file extension</returns>
    ''' <remarks></remarks>
    Public Function BakNewExtension(ByVal Filename As String) As String

        Dim FileName_conv As String
        Dim dataebk As Date
        Dim ebk_esistente As Boolean = False
        Dim FileName_conv2 As String
        Dim dataebk2 As Date
        Dim ebk2_esistente As Boolean = False

        FileName_conv = Left(Filename, Len(Filename) - 3) & "ebk"

        If System.IO.File.Exists(FileName_conv) Then
            dataebk = FileDateTime(FileName_conv)
            ebk_esistente = True
        End If

        FileName_conv2 = Left(Filename, Len(Filename) - 3) & "ebk2"

        If System.IO.File.Exists(FileName_conv2) Then
            dataebk2 = FileDateTime(FileName_conv2)
            ebk2_esistente = True
        End If

        ' This is the mirror of BakOldExtension: a single existing backup is the newest, and when
        ' both exist the later one wins. With equal timestamps, ebk2 is returned here as well.
        If ebk_esistente = False And ebk2_esistente = False Then
            BakNewExtension = "ebk"
        ElseIf ebk_esistente = True And ebk2_esistente = False Then
            BakNewExtension = "ebk"
        ElseIf ebk_esistente = False And ebk2_esistente = True Then
            BakNewExtension = "ebk2"
        Else
            If dataebk > dataebk2 Then
                BakNewExtension = "ebk"
            Else
                BakNewExtension = "ebk2"
            End If
        End If
    End Function

    Public Function GetFreezeRayStatus() As Boolean
        Dim ret As Boolean = False
        Try
            ' Any registry or conversion error is swallowed, so the flag reads as False.
            ret = CBool(LandaVik.GetECTClientSettingRegistryValue(False, "PesistentModeLoggerEnabled", False))
        Catch ex As Exception
        End Try
        Return ret
    End Function

    Public Sub SetFreezeRayStatus(ByVal Status As Boolean)
        Try
            LandaVik.SetECTClientSettingRegistryValue("PesistentModeLoggerEnabled", Status)
        Catch ex As Exception
        End Try
    End Sub

    Public Function GetFreezeRayWorkspace() As DataSet
        Dim ret As New DataSet
        Try
            ' An empty setting leaves ret as an empty DataSet, and a Base64 decode error sets it
            ' to Nothing, so callers must handle both results.
            Dim contenuto As String = CStr(LandaVik.GetECTClientSettingRegistryValue(False, "PesistentModeLoggerWS", ""))
            If Not contenuto = "" Then
                Dim raw As Byte()
                raw = Convert.FromBase64String(contenuto)

                Dim letto As Boolean = False
                Try
                    Dim contenutoConvertito As String
                    ' The setting is decoded as UTF-8 (code page 65001) first, matching what
                    ' SetFreezeRayWorkspace writes. The Windows-1252 attempt below runs only if
                    ' this XML read throws.
                    contenutoConvertito = System.Text.Encoding.GetEncoding(65001).GetString(raw)
                    Dim stringReader As New System.IO.StringReader(contenutoConvertito)
                    ret.ReadXml(stringReader)
                    letto = True
                Catch
                End Try

                If Not letto Then
                    Try
                        Dim contenutoConvertito As String
                        contenutoConvertito = System.Text.Encoding.GetEncoding(1252).GetString(raw)
                        Dim stringReader As New System.IO.StringReader(contenutoConvertito)
                        ret.ReadXml(stringReader)
                        letto = True
                    Catch
                    End Try

                End If

            End If
        Catch ex As Exception
            ret = Nothing
        End Try
        Return ret
    End Function

    Public Sub SetFreezeRayWorkspace(ByVal contenuto As String)
        Dim scritto As Boolean = False
        Try
            Dim contenutoConvertito As String
            ' The XML text is stored as Base64 of its UTF-8 bytes so it fits in a single string
            ' setting.
            contenutoConvertito = Convert.ToBase64String(System.Text.Encoding.GetEncoding(65001).GetBytes(contenuto))

            LandaVik.SetECTClientSettingRegistryValue("PesistentModeLoggerWS", contenutoConvertito)
            scritto = True
        Catch ex As Exception
        End Try

        ' Retries with Windows-1252 bytes only when the UTF-8 attempt threw. A failure there is
        ' swallowed too, so the caller is never told that nothing was written.
        If Not scritto Then
            Try
                Dim contenutoConvertito As String
                contenutoConvertito = Convert.ToBase64String(System.Text.Encoding.GetEncoding(1252).GetBytes(contenuto))

                LandaVik.SetECTClientSettingRegistryValue("PesistentModeLoggerWS", contenutoConvertito)
                scritto = True
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the file exists and, if the date check is enabled, is not older than
    ''' knownDate. DataElfOriginalePiuRecente is set only when the file exists but is too old.
    ''' </summary>
    Public Function ELFExists(ByVal nomefile As String, ByVal knownDate As Date, ByRef DataElfOriginalePiuRecente As Boolean, ByVal CheckELFDateEnable As Boolean) As Boolean
        DataElfOriginalePiuRecente = False
        If System.IO.File.Exists(nomefile) Then
            If CheckELFDateEnable Then
                Dim dataelf As Date
                dataelf = FileDateTime(nomefile)

                ' DateDiff is positive when knownDate is later than the file time, so a file at
                ' 10:00:00 with knownDate 10:00:05 gives 5 and counts as old. Differences under a
                ' second are ignored.
                If DateDiff(DateInterval.Second, dataelf, knownDate) > 0 Then
                    'elf vecchio
                    SuperDebugPrint("elf vecchio!")
                    DataElfOriginalePiuRecente = True
                    Return False
                End If

            End If
            Return True
        End If
        Return False
    End Function

End Module
