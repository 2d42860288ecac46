' Validates this product's license and keeps a record that rejects a clock set back in time.
' CustomLicenseCheck and CustomLicenseChange each build a LicenseValidator from the product
' constants and have it check a .lic file. The permission XML and date it returns go to DateCheck,
' which reads the Application permission and its expiry into the fields mydtm and
' myPermissionExpire. When an expiry applies, DateCheck fetches network time and calls
' CheckPermission. CheckPermission stores encrypted timestamps under a HKEY_CURRENT_USER key named
' from an MD5 of the fingerprint, and compares the current time against them and against the
' expiry.
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Windows.Forms
''' <summary>
''' State lives in mydtm and myPermissionExpire, written by DateCheck and then read by
''' CheckPermission, so DateCheck must run first in each check.
''' </summary>
Public Class ProCustom

    ''' <summary>
    ''' Expiry instant from the license; if the Application row carries no expiration column it
    ''' keeps the current UTC time DateCheck put there.
    ''' </summary>
    Private mydtm As DateTime
    Private myPermissionExpire As Boolean
    Public licensecode As String = ""
#Region "prvate per gestire prodotto"
    ''' <summary>
    ''' These five values go unchanged into every LicenseValidator built here, so validation and the
    ''' fingerprint all rest on the same settings.
    ''' </summary>
    Private PRODUCTTYPE As Integer = 11
    Private PRODUCTCODE As String = "ECT"
    Private PUBKEY As String = "<RSAKeyValue><Modulus>rSG8yCrInXSVl6bAM7fdXhVqBiXS4By4nzlFBL25c8Ir+QRI5YHGizJJDtRPcMIlcivx4p9myiF0in167eSnT7ti24CPp+T6lXQ2pjRtt0ejUNQT+4OfS+m3iAplvDwCW2m0vlJdHMhH5/UrOmRjTar/HW5xjDkyOnSrUxmzmFYPKSrnOU3CZJu8kUKoE9e8ZnJpwyo4muZiTyMLsHL4BjcyMlKguoyAEkp3TGUptWJc+gPoGzyjHS3SEFWdDp4RUxsZL4NtiohhY0CUSPXEUxNfYcOs+Trqr5Ko/HdsIe0ZFNxnOZrvEufuRg6kmL1Li85gJnNMjW6pK2bYSRUJAw==</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
    Private PRODUCTID As String = "E"
    Private INCLUDEHARDWARE As Boolean = True
    ''' <summary>
    ''' Cache for GetFingerPrint; empty means not yet computed.
    ''' </summary>
    Private myFingerPrintProduct As String = ""
#End Region
    Public Function GetLiceCode() As String
        ' Convert.ToString turns a missing key's Nothing into an empty string, so callers get ""
        ' rather than Nothing.
        Return (Convert.ToString(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Northwind Engineering\ECUCommClient\ECTsettings", "LicenseCode", "")))
    End Function
    Private Sub SetLicenseCode(ByVal o As String)
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Northwind Engineering\ECUCommClient\ECTsettings", "LicenseCode", o)
    End Sub

    Private Function GetDefaultLicFile() As String
        ' CommonAppDataPath ends in company\product\version, so two GetParent steps give the
        ' company folder that the ECT subfolder is placed under.
        Dim strCompanyFolder As String = IO.Directory.GetParent(IO.Directory.GetParent(Application.CommonAppDataPath).FullName).FullName
        Dim strFolder As String = strCompanyFolder & "\ECT"
        If Not IO.Directory.Exists(strFolder) Then IO.Directory.CreateDirectory(strFolder)
        Dim strRet As String = IO.Path.Combine(strFolder, "ECT.lic")
        Return strRet
    End Function
    Public Function CustomLicenseCheck() As Boolean
        Dim bRet As Boolean = False
        Dim fl As String = GetDefaultLicFile()
        Dim pro As LicenseValidator = New LicenseValidator(PRODUCTTYPE, PRODUCTCODE, PUBKEY, PRODUCTID, INCLUDEHARDWARE)
        ' n counts failed passes; the loop ends only on success, and the activation message is
        ' shown only if at least one pass failed first.
        Dim n As Integer = 0
        Dim fpc As String
        Dim NistDate As Date
        While True
            ' fpc is cleared before each attempt.
            fpc = ""
            If pro.LicExistsAndIsValid(fl, licensecode, fpc, NistDate) Then
                Dim nq As Integer = 0
                If DateCheck(fpc, NistDate, nq) Then
                    Dim fldef As String = GetDefaultLicFile()
                    ' Paths are compared upper-cased because Windows paths ignore case; a failed
                    ' copy is swallowed and the license still counts as valid.
                    If fldef.ToUpper() <> fl.ToUpper() Then
                        Try
                            File.Copy(fl, fldef, True)
                        Catch
                        End Try
                    End If

                    If n > 0 Then MsgBox(pro.TranslateText("The application is now activated"), MsgBoxStyle.Information, pro.TranslateText("License activation result"))
                    bRet = True
                    Exit While
                End If
            End If
            n += 1
        End While
        pro = Nothing
        Return bRet
    End Function
    Public Sub CustomLicenseChange()
        Dim bRet As Boolean = False
        Dim strFile As String = ""
        Dim pro As LicenseValidator = New LicenseValidator(PRODUCTTYPE, PRODUCTCODE, PUBKEY, PRODUCTID, INCLUDEHARDWARE)
        Dim fpc As String = ""
        Dim NistDate As Date
        ' Validation runs only if the user picked a file; cancelling skips every message.
        If pro.BrowseForANewLicFile(strFile, licensecode, fpc, NistDate) Then
            If pro.LicExistsAndIsValid(strFile, licensecode, fpc, NistDate) Then
                Dim n As Integer = 0
                If DateCheck(fpc, NistDate, n) Then
                    Dim fldef As String = GetDefaultLicFile()
                    If fldef.ToUpper() <> strFile.ToUpper() Then
                        Try
                            File.Copy(strFile, fldef, True)
                        Catch
                        End Try
                    End If

                    MsgBox(pro.TranslateText("The application is now activated"), MsgBoxStyle.Information, pro.TranslateText("License activation result"))
                    bRet = True
                End If
            End If
            ' Shown whenever validation or DateCheck rejected the chosen file, after any DateCheck
            ' message.
            If Not bRet Then MsgBox(pro.TranslateText("The license file is not valid"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, pro.TranslateText("License activation error"))
            pro = Nothing
        End If
        Return
    End Sub
    Private Function DateCheck(ByVal o As String, ByVal p As DateTime, ByRef q As Integer) As Boolean
        ' Defaults apply when the XML has no Application row: expiry checking on and expiry set to
        ' now.
        mydtm = Now().ToUniversalTime()
        myPermissionExpire = True
        DateCheck = False
        Try
            Dim ds As DataSet = New DataSet()
            ds.ReadXml(XmlReader.Create(New StringReader(o)))
            If ds.Tables.Contains("Permission") Then
                For Each r As DataRow In ds.Tables("Permission").Rows
                    ' Only the row named Application decides the result; if several match, the
                    ' last one wins.
                    If r("PermissionName").ToString() = "Application" Then
                        DateCheck = Convert.ToBoolean(r("PermissionValue"))
                        If ds.Tables("Permission").Columns.Contains("PermissionExpirationDate") Then
                            myPermissionExpire = True
                            Try
                                mydtm = Convert.ToDateTime(r("PermissionExpirationDate"))
                            Catch
                                ' An unparseable expiry becomes a far-future date instead of
                                ' failing the check.
                                mydtm = New Date(2200, 12, 31)
                            End Try
                        Else
                            myPermissionExpire = False
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Malformed XML, or a PermissionValue that is not a boolean, ends up here.
            MsgBox("An error occurred while reading the license permissions." + vbCrLf + "Request a new .lic file", MsgBoxStyle.Exclamation, "Unreadable permissions")
            Return False
        End Try

        If Not DateCheck Then
            MsgBox("Insufficient permissions in the license file." + vbCrLf + "Request a new .lic file", MsgBoxStyle.Exclamation, "Insufficient permissions")
            Return False
        End If

        If myPermissionExpire Then
            Dim mydt As DateTime = DateTime.Now()
            Dim myudt = mydt.ToUniversalTime()
            Dim goodtime As DateTime = myudt
            ' q is passed by reference to GetNistTime and on to CheckPermission, which sets it to
            ' 1 when it rejects the clock.
            goodtime = ECTSCLibrary.NistTime.GetNistTime(myudt, q)
            If Not CheckPermission(p, goodtime, q) Then
                Return False
            End If
        End If

        Return True
    End Function
    Private Sub SetTm(ByVal dt As DateTime)
        Dim s1 As String = Format(dt, "yyyyMMddHHmmss")
        Dim ecnt1 As String = enc(s1)
        Dim s2 As String = Format(Date.Now().ToUniversalTime, "yyyyMMddHHmmss")
        Dim ecnt2 As String = enc(s2)
        Dim myfgp = GetFingerPrint()
        Dim h As String = GetMd5(myfgp)
        ' Builds a GUID-shaped name from the 32-character hash: characters 0–6, then 8–11, 12–15,
        ' 16–19 and 20–31, so index 7 is left out; CheckPermission builds the same string and must
        ' stay identical.
        Dim gg As String = h.Substring(0, 7) + "-" + h.Substring(8, 4) + "-" + h.Substring(12, 4) + "-" + h.Substring(16, 4) + "-" + h.Substring(20, 12)
        gg = gg.ToLower()
        Dim chs As String = ""
        chs = Convert.ToString(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\EventSystem\{" + gg + "}", "ID", ""))
        ' Seeds ID and CID only on first run, when ID is still empty; later calls leave both
        ' values alone.
        If chs = "" Then
            Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\EventSystem\{" + gg + "}", "ID", ecnt1)
            Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\EventSystem\{" + gg + "}", "CID", ecnt2)
        End If
    End Sub
    Private Function GetMd5(ByVal s As String) As String
        Using MD5CryptoServiceProvider = MD5.Create()
            Dim h = MD5CryptoServiceProvider.ComputeHash(Text.Encoding.UTF8.GetBytes(s))
            Dim sb As New Text.StringBuilder
            ' Each of the 16 hash bytes becomes two upper-case hex digits, giving 32 characters.
            For x = 0 To h.Length - 1 Step 1
                sb.Append(h(x).ToString("X2"))
            Next
            Return (sb.ToString())
        End Using
    End Function
    Private Function GetFingerPrint() As String
        If myFingerPrintProduct <> "" Then
            Return myFingerPrintProduct
        Else
            Dim pro As LicenseValidator = New LicenseValidator(PRODUCTTYPE, PRODUCTCODE, PUBKEY, PRODUCTID, INCLUDEHARDWARE)
            ' The product type is appended, so a fingerprint F becomes "F-11"; this is the input
            ' to the registry key hash.
            myFingerPrintProduct = pro.GetFingerPrint() + "-" + PRODUCTTYPE.ToString()
            pro = Nothing
            Return myFingerPrintProduct
        End If
    End Function
    Private Function enc(ByVal s As String) As String
        ' Must hold the same key literal as dec, since CheckPermission decrypts values that enc
        ' wrote.
        Dim enkey As String = "<EncKey>"
        Dim ec As New EncString(enkey)
        Return (ec.EncryptData(s))
    End Function
    Private Function dec(ByVal s As String) As String
        Dim enkey As String = "<EncKey>"
        Dim ec As New EncString(enkey)
        Return (ec.DecryptData(s))
    End Function
    Private Function CheckPermission(ByVal o As DateTime, ByVal p As DateTime, ByRef q As Integer) As Boolean
        Try
            SetTm(o)
            Dim fpc = GetFingerPrint()
            Dim h As String = GetMd5(fpc)
            Dim gg As String = h.Substring(0, 7) + "-" + h.Substring(8, 4) + "-" + h.Substring(12, 4) + "-" + h.Substring(16, 4) + "-"
            gg += h.Substring(20, 12)
            gg = gg.ToLower()
            Dim me1 As String = Convert.ToString(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\EventSystem\{" + gg + "}", "ID", ""))
            Dim ds1 = dec(me1)
            Dim lastCheck As Date
            ' ID may hold a 14-digit timestamp or an 8-digit date; any other length leaves
            ' lastCheck at Date's minimum value, so the next test always rewrites it.
            If ds1.Length = 14 Then
                lastCheck = New Date(CInt(ds1.Substring(0, 4)), CInt(ds1.Substring(4, 2)), CInt(ds1.Substring(6, 2)), CInt(ds1.Substring(8, 2)), CInt(ds1.Substring(10, 2)), CInt(ds1.Substring(12, 2)))
            ElseIf ds1.Length = 8 Then
                lastCheck = New Date(CInt(ds1.Substring(0, 4)), CInt(ds1.Substring(4, 2)), CInt(ds1.Substring(6, 2)))
            End If
            ' A newer license date o moves both ID and CID forward to o.
            If DateDiff(DateInterval.Second, lastCheck, o) > 0 Then
                Dim nextDate = Format(o, "yyyyMMddHHmmss")
                Dim eN = enc(nextDate)
                Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\EventSystem\{" + gg + "}", "ID", eN)
                Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\EventSystem\{" + gg + "}", "CID", eN)
            End If
            Dim me2 As String = Convert.ToString(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\EventSystem\{" + gg + "}", "CID", ""))
            Dim ds2 = dec(me2)
            ' CID must decrypt to a full 14-digit timestamp; anything shorter throws and ends in
            ' the generic error message.
            Dim lastInst As New Date(CInt(ds2.Substring(0, 4)), CInt(ds2.Substring(4, 2)), CInt(ds2.Substring(6, 2)), CInt(ds2.Substring(8, 2)), CInt(ds2.Substring(10, 2)), CInt(ds2.Substring(12, 2)))
            ' Rejects a current time earlier than the last stored CID; e.g. CID two days after p
            ' gives DateDiff −2, so the check fails and q becomes 1.
            If DateDiff(DateInterval.Day, lastInst, p) < 0 Then
                MsgBox("Check date settings", MsgBoxStyle.Critical, "Wrong date")
                q = 1
                Return False
            End If
            ' Stores the accepted time as the new CID, so the next run compares against it.
            Dim myNowStr As String = Format$(p, "yyyyMMddHHmmss")
            me2 = enc(myNowStr)
            Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\EventSystem\{" + gg + "}", "CID", me2)
            If myPermissionExpire Then
                ' Negative when the expiry mydtm lies before the current time p, i.e. the license
                ' has lapsed.
                If DateDiff(DateInterval.Second, p, mydtm) < 0 Then
                    MsgBox("The license for this product has expired", MsgBoxStyle.Critical, "License expired")
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox("An unexpected error occurred while checking your license", MsgBoxStyle.Critical, "Error")
            Return False
        End Try
    End Function
End Class
