' Module-level helpers for device file names and for parsing offline entries.
' CleanMultiDeviceSuffix normalises a device file path by removing a "#0x" suffix from the base
' name while keeping any dotted qualifiers. The two GetOffline...FromContent functions read one
' text entry. It is either a symbol name (prefixed with "*" or not starting with a digit), a "0x"
' hexadecimal number or a decimal number. The parts come back through ByRef arguments, with False
' only for malformed input, and the address form also accepts a "+"-prefixed file offset.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Math
Imports TorriRix
Imports System.Numerics
Imports System.Globalization

Public Module ECTDeviceFunctions


    ''' <summary>
    ''' Constant True, so callers that branch on it always take the enabled path.
    ''' </summary>
    Public ReadOnly Property CustomCalibrationIsEnabled As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Returns "" for blank input or when any step throws.
    ''' </summary>
    Public Function CleanMultiDeviceSuffix(ByVal Device_PathAndCompleteName As String) As String
        CleanMultiDeviceSuffix = ""
        If Device_PathAndCompleteName.Trim = "" Then
            CleanMultiDeviceSuffix = ""
            Exit Function
        End If
        Dim FilePath As String
        Dim FileName As String
        Dim FileEXT As String
        Dim FileNames As String

        Try
            FilePath = Path.GetDirectoryName(Device_PathAndCompleteName)
            FileName = Path.GetFileNameWithoutExtension(Device_PathAndCompleteName)
            FileEXT = Path.GetExtension(Device_PathAndCompleteName)
            Const SEPARATORCHAR As String = "."
            Const HEXFILEADD As String = "#0x"
            Dim myDeviceName_NoExtension As String
            Dim myDeviceExtension As String
            Dim X As Integer

            FileNames = FileName
            myDeviceName_NoExtension = FileNames
            myDeviceExtension = ""

            ' separo il nome dalla sigla della modifica della sigla del DATALOGGER quando si lavora con dispositivi intelligenti
            ' per avere il nome ed il dispositivo modificato
            Dim BufTox() As String
            ' Example: "C:\dev\Board#0x1A.rev2.hex" has base name "Board#0x1A.rev2", which splits
            ' into "Board#0x1A" and "rev2".
            BufTox = Split(FileNames, SEPARATORCHAR)
            If BufTox.Length > 1 Then
                ' in teoria con almeno un elemento Buftox(0) dovrebbe esistere
                If BufTox(0).Length > 0 And BufTox(1).Length > 0 Then
                    myDeviceName_NoExtension = BufTox(0).ToUpper
                    myDeviceExtension = String.Join(SEPARATORCHAR, BufTox, 1, BufTox.Length - 1).ToUpper
                End If
            End If
            ' The search runs on lower case so that "#0X" matches too; X > 0 means a suffix at the
            ' very start of the name is kept.
            X = myDeviceName_NoExtension.ToLower.LastIndexOf(HEXFILEADD)
            If X > 0 Then
                myDeviceName_NoExtension = myDeviceName_NoExtension.Substring(0, X)
            End If
            Dim FN As String
            FN = myDeviceName_NoExtension
            If myDeviceExtension <> "" Then FN = FN & SEPARATORCHAR & myDeviceExtension

            ' Continuing the example: "BOARD#0X1A" is cut to "BOARD", giving
            ' "C:\dev\BOARD.REV2.hex".
            Return Path.Combine(FilePath, FN & FileEXT)
        Catch
            Return ""
        End Try
    End Function

    Public Function GetOfflineValueFromContent(ByVal Contenutoxa As String, ByRef StOElfName As String, ByRef Value As Long) As Boolean
        GetOfflineValueFromContent = False
        StOElfName = ""
        Value = 0
        ' Empty content is valid: True with an empty name and a value of zero.
        If Contenutoxa = "" Then
            GetOfflineValueFromContent = True
            Exit Function
        End If
        Select Case Left(Contenutoxa, 1)
            Case "*"
                If Len(Contenutoxa) = 1 Then
                    Return False
                End If
                StOElfName = Right(Contenutoxa, Len(Contenutoxa) - 1)
            Case Else
                If IsNumeric(Left(Contenutoxa, 1)) Then
                    ' VALORE
                    If InStr(UCase(Contenutoxa), "0X") = 1 Then

                        ' è in esadecimale e quindi devo convertirlo
                        If Len(Contenutoxa) < 3 Then
                            Return False
                        End If
                        Try
                            ' e.g. "0x1F" becomes CLng("&h1F") = 31; digits that are not hex throw
                            ' and give False.
                            Value = CLng("&h" + Right(Contenutoxa, Len(Contenutoxa) - 2))
                        Catch
                            Value = 0
                            Return False
                        End Try
                    Else
                        Try
                            ' Only canonical decimal text is accepted: "12" gives 12, while "012"
                            ' or "12a" do not equal the re-formatted "12", so Value stays 0 and
                            ' the function still returns True.
                            If Trim(Str(CLng(Val(Contenutoxa)))) = Contenutoxa Then
                                Value = CLng(Val(Contenutoxa))
                            End If
                        Catch
                            Value = 0
                            Return False
                        End Try
                    End If
                Else
                    ' Any entry that does not start with "*" or a digit is taken whole as the
                    ' symbol name.
                    StOElfName = Contenutoxa
                End If
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Abs_Address is not reset here, so on the empty, "*" and "+" paths it keeps the caller's
    ''' value.
    ''' </summary>
    Public Function GetOfflineAddressFromContent(ByVal Contenutoxa As String, ByRef StOElfName As String, ByRef Abs_Address As ULong, Optional ByRef File_Address As Long = -1) As Boolean


        GetOfflineAddressFromContent = False
        StOElfName = ""
        File_Address = -1

        If Contenutoxa = "" Then
            GetOfflineAddressFromContent = True
            Exit Function
        End If

        Select Case Left(Contenutoxa, 1)
            Case "*"
                If Len(Contenutoxa) = 1 Then
                    Return False
                End If
                StOElfName = Right(Contenutoxa, Len(Contenutoxa) - 1)
            Case "+"
                If Len(Contenutoxa) = 1 Then
                    Return False
                End If
                ' Val reads leading digits only: "+256" gives 256 and "+x" gives 0.
                File_Address = CLng(Val(Right(Contenutoxa, Len(Contenutoxa) - 1)))
            Case Else
                If IsNumeric(Left(Contenutoxa, 1)) Then
                    ' VALORE
                    If InStr(UCase(Contenutoxa), "0X") = 1 Then

                        ' è in esadecimale e quindi devo convertirlo
                        If Len(Contenutoxa) < 3 Then
                            Return False
                        End If
                        Try
                            Abs_Address = CULng("&h" & Right(Contenutoxa, Len(Contenutoxa) - 2))
                        Catch
                            ' Unlike GetOfflineValueFromContent, bad hex here gives address 0 with
                            ' a True result.
                            Abs_Address = 0
                        End Try
                    Else
                        Dim ParsedAddress As ULong
                        ' NumberStyles.None allows digits only, and the round-trip check rejects
                        ' leading zeros: "0100" parses to 100 but fails the comparison, leaving
                        ' Abs_Address unchanged.
                        If ULong.TryParse(Contenutoxa, NumberStyles.None, CultureInfo.InvariantCulture, ParsedAddress) AndAlso ParsedAddress.ToString(CultureInfo.InvariantCulture) = Contenutoxa Then
                            Try
                                Abs_Address = ParsedAddress
                            Catch
                                Abs_Address = 0
                            End Try
                        End If
                    End If
                Else
                    StOElfName = Contenutoxa
                End If
        End Select

        Return True
    End Function

End Module
