' Works out font sizes and text forms of fonts for the UI. The custom-size functions take a screen
' multiplier, such as the ratio FontScale measures, and compute a default size once. They
' reconcile it with the "Font Size" client setting and cache it in a module field, which the
' toolbar-height function also reads. SerializeFont and GetFontByString turn a Font into a
' comma-separated Name=value string and back, while the other helpers copy fonts, label them, read
' DPI and look up installed families.
Imports System.Runtime.InteropServices
Imports System.Drawing.Text
Imports LandaVik

Public Module FontModule

    Public Enum DeviceCap
        VERTRES = 10
        ' Number of logical scan lines
        DESKTOPVERTRES = 117
        ' Native pixel height of screen
    End Enum

    <DllImport("gdi32.dll")>
    Private Function GetDeviceCaps(ByVal p0 As IntPtr, ByVal p1 As Integer) As Integer
    End Function

    ''' <summary>
    ''' Divides native pixel height by logical scan lines of the screen DC. For example, a 2160-line
    ''' panel reported as 1440 logical lines gives 1.5, and an unscaled screen gives 1.
    ''' </summary>
    Function FontScale() As Single
        Dim screenGraphics = Graphics.FromHwnd(IntPtr.Zero)
        Dim graphicsHandle = screenGraphics.GetHdc()
        Dim logicalPixelsY = GetDeviceCaps(graphicsHandle, DeviceCap.VERTRES)
        Dim nativePixelsY = GetDeviceCaps(graphicsHandle, DeviceCap.DESKTOPVERTRES)
        ' The device context is handed back before the Graphics goes (Mono's finalizer fails on a held one).
        screenGraphics.ReleaseHdc(graphicsHandle)
        screenGraphics.Dispose()
        Return CSng(nativePixelsY) / CSng(logicalPixelsY)
    End Function

    ''' <summary>
    ''' Cached size in points. 0.0 means not yet computed, so RecalcCustomFontSize and
    ''' GetCustomFontSize recompute only while it is still 0, whatever multiplier later calls pass.
    ''' </summary>
    Private _customFontSize As Single = 0.0
    Public Function RecalcCustomFontSize(screenBasedMultiplier As Single) As Single
        If _customFontSize = 0.0 Then
            _customFontSize = 9 * screenBasedMultiplier

            Dim myVal = GetECTClientSettingRegistryValue(False, "Font Size", Nothing)
            If myVal Is Nothing Then
                ' With no stored setting, the scaled default is saved and returned unclamped, e.g.
                ' a 1.25 multiplier gives 11.25.
                SetECTClientSettingRegistryValue("Font Size", _customFontSize)
            Else
                Try
                    _customFontSize = CType(myVal, Single)
                Catch ex As Exception
                    _customFontSize = 9
                End Try
                ' A stored value is clamped to 8..11, e.g. 14 becomes 11. An unconvertible value
                ' falls back to 9 first.
                If _customFontSize < 8 Then _customFontSize = 8
                If _customFontSize > 11 Then _customFontSize = 11
            End If
        End If
        Return _customFontSize
    End Function


    Function GetToolBarHeightOnFont(fonte As Font, screenBasedMultiplier As Single) As Single
        ' The custom size times 2.5, with a floor of 25: 9 gives 22.5, so 25, while 11 gives 27.5.
        Dim sConto As Single = CSng(GetCustomFontSize(screenBasedMultiplier) * 2.5)
        If sConto < 25 Then sConto = 25
        Return sConto
    End Function

    ''' <summary>
    ''' Only family, size and the four style flags carry over. The three-argument constructor
    ''' supplies the unit and GDI settings.
    ''' </summary>
    Function FontCopy(ByVal Source As System.Drawing.Font) As System.Drawing.Font
        Dim style As System.Drawing.FontStyle
        style = New System.Drawing.FontStyle


        style = FontStyle.Regular

        If Source.Bold Then style = style Or FontStyle.Bold
        If Source.Italic Then style = style Or FontStyle.Italic
        If Source.Strikeout Then style = style Or FontStyle.Strikeout
        If Source.Underline Then style = style Or FontStyle.Underline

        Return New System.Drawing.Font(Source.FontFamily,
                                       Source.Size, style)
    End Function

    Function SerializeFont(ByVal Fonte As System.Drawing.Font) As String
        ' Font.ToString gives "[Font: Name=..., Size=..., ...]". The brackets and the "Font:"
        ' prefix are removed, leaving the list GetFontByString parses.
        Dim stringa As String = Fonte.ToString()
        stringa = stringa.Substring(1, stringa.Length - 2)
        stringa = Replace(stringa, "Font:", Nothing).Trim
        ' ToString carries no style, so each set flag is appended in the same Name=value form.
        If Fonte.Bold Then
            stringa &= ", Bold=True"
        End If

        If Fonte.Italic Then
            stringa &= ", Italic=True"
        End If

        If Fonte.Underline Then
            stringa &= ", Underline=True"
        End If
        If Fonte.Strikeout Then
            stringa &= ", Strikeout=True"
        End If
        Return stringa
    End Function

    Function GetFontByString(ByVal sFont As String) As System.Drawing.Font
        ' Pieces without exactly one "=" and unknown keys are skipped. Keys match
        ' case-sensitively, while the value True on style flags matches in any case. Absent keys
        ' leave Regular, points, charset 0 and an empty name.
        Dim aSplit() As String = Split(sFont, ", ")
        Dim aParam As String()
        Dim Name As String = ""
        Dim Size As Single
        Dim Style As System.Drawing.FontStyle
        Dim units As System.Drawing.GraphicsUnit
        Dim charSet As Byte
        Dim gdiVerticalFont As Boolean
        Style = FontStyle.Regular
        units = GraphicsUnit.Point

        For Each sStr In aSplit
            aParam = Split(Trim(sStr), "=")
            If aParam.Length = 2 Then
                If aParam(0) = "Name" Then
                    Name = aParam(1)
                ElseIf aParam(0) = "Size" Then
                    Size = CSng(aParam(1))
                ElseIf aParam(0) = "Units" Then
                    units = CInt(aParam(1))
                ElseIf aParam(0) = "GdiCharSet" Then
                    charSet = CByte(aParam(1))
                ElseIf aParam(0) = "GdiVerticalFont" Then
                    gdiVerticalFont = CBool(aParam(1))
                ElseIf aParam(0) = "Bold" Then
                    If aParam(1).ToUpper = "TRUE" Then Style = Style Or FontStyle.Bold
                ElseIf aParam(0) = "Italic" Then
                    If aParam(1).ToUpper = "TRUE" Then Style = Style Or FontStyle.Italic
                ElseIf aParam(0) = "Underline" Then
                    If aParam(1).ToUpper = "TRUE" Then Style = Style Or FontStyle.Underline
                ElseIf aParam(0) = "Strikeout" Then
                    If aParam(1).ToUpper = "TRUE" Then Style = Style Or FontStyle.Strikeout
                End If
            End If
        Next

        Return New Font(Name, Size, Style, units, charSet, gdiVerticalFont)
    End Function

    Function GetCustomFontSize(screenBasedMultiplier As Single) As Single
        If _customFontSize = 0.0 Then
            RecalcCustomFontSize(screenBasedMultiplier)
        End If

        Return _customFontSize
    End Function

    ''' <summary>
    ''' Writes the setting, then the cache, with no 8..11 clamping. Passing 0 makes the next
    ''' GetCustomFontSize recompute.
    ''' </summary>
    Sub SetCustomFontSize(ByVal fs As Integer)
        SetECTClientSettingRegistryValue("Font Size", fs)
        _customFontSize = fs
    End Sub

    Function GetScreenFontSize(ByVal forma As System.Windows.Forms.Form) As Integer
        Using grafica As Graphics = forma.CreateGraphics()
            Return CInt(grafica.DpiX)
        End Using
    End Function

    Function StringaFonte(ByVal Fonte As Font) As String
        Try
            Dim retvalue As String
            ' Str puts a space before non-negative numbers and uses a dot, so name X, size 9.5,
            ' bold and italic give "X  9.5 B I".
            retvalue = Fonte.Name & " " & Str(Fonte.Size)
            If Fonte.Bold Then retvalue &= " B"
            If Fonte.Italic Then retvalue &= " I"
            If Fonte.Underline Then retvalue &= " U"
            If Fonte.Strikeout Then retvalue &= " S"
            Return retvalue
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Function Presente_font(ByRef FONTE As String) As Boolean
        Dim installedFonts As New InstalledFontCollection()

        ' Get the array of FontFamily objects.
        For Each family As FontFamily In installedFonts.Families
            ' The match ignores case; on success, the ByRef argument takes the installed family's
            ' own spelling.
            If UCase(family.Name) = UCase(FONTE) Then
                FONTE = family.Name
                Return True
            End If
        Next
        Return False
    End Function

End Module
