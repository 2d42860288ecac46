Imports LandaVik.StringModule
Imports GallaNor.EvneZa
Imports GallaNor.MathModule
Imports VallaLin
Imports DorroLio
Imports MelriZa.FormAndControlModule32
Imports App.Devices
Imports AppState

Namespace Dialogs
Module CommonHelpers

#Region "Public Procedure Function - Stato Controlli"
    ''' <summary>
    ''' Compares only name, size in points and style; other font properties are ignored. Comparing
    ''' SizeInPoints lets fonts built with different units still compare equal. A Nothing argument
    ''' throws.
    ''' </summary>
    Public Function FontsEqual(ByVal font1 As Font, ByVal font2 As Font) As Boolean

        If font1.Name <> font2.Name Then Return False
        If font1.SizeInPoints <> font2.SizeInPoints Then Return False
        If font1.Style <> font2.Style Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Both bounds are inclusive, so IsInRange(1, 1, 5) and IsInRange(1, 5, 5) are True. If min
    ''' &gt; max the result is always False.
    ''' </summary>
    Public Function IsInRange(ByVal min As Long, ByVal i As Long, max As Long) As Boolean
        Return (min <= i) And (i <= max)
    End Function

    Public Function FormatValue(ByVal Expression As Object, ByVal Format As String) As String
        Return Strings.Format(Expression, Format)
    End Function
    ''' <summary>
    ''' Wraps "[" as "[[]" so a Like pattern treats it as a literal bracket, e.g. "a[1]" becomes
    ''' "a[[]1]". No other character is changed.
    ''' </summary>
    Public Function EscapeLikePattern(str As String) As String
        Return Replace(str, "[", "[[]")
    End Function
    ''' <summary>
    ''' Selezione colore, ritorna il colore selezionato
    ''' </summary>
    ''' <param name="ColoreIniziale">Colore da visualizzare come selezionato inizialmente</param>
    ''' <returns></returns>
    ''' <remarks>Esempio: Color = ShowColorPicker(Color.FromArgb(&h100000))</remarks>
    Public Function ShowColorPicker(ByVal ColoreIniziale As Color) As Color
        Dim ColorDialog1 As ColorDialog
        ColorDialog1 = New ColorDialog
        ColorDialog1.Color = ColoreIniziale
        ' The previous flag value is saved and put back after the dialog, not forced to False, so
        ' a dialog opened while the flag is already True leaves it True.
        Dim old_Stato As Boolean = MdiController.IsCommonDialogShown
        MdiController.IsCommonDialogShown = True
        ColorDialog1.ShowDialog(My.Forms.frmMDI)
        MdiController.IsCommonDialogShown = old_Stato
        ' DialogResult is not checked. Color is read whichever button closed the dialog, and it
        ' must be read before Dispose.
        Dim ctColor As Color = ColorDialog1.Color
        ColorDialog1.Dispose()
        Return ctColor
    End Function

#End Region

#Region "Maschere"
    ''' <summary>
    ''' Modifica stringa + FormatString (oppure lascia str uguale se FormatString='')
    ''' </summary>
    ''' <param name="Contr"></param>
    ''' <param name="FormatString"></param>
    ''' <remarks></remarks>
    Public Sub ApplyInputMask(ByRef Contr As Control, ByVal FormatString As String)
        Dim STRNUOVO As String = ""
        Dim STROLD_SENZAFORMAT As String = Contr.Text ' viene assunta come punto di partenza la stringa direttamente nel controllo senza FormatString
        STRNUOVO = MASCHERA_INPUT_STRINGA_CUSTOM(STROLD_SENZAFORMAT, FormatString, "")
        ' Text is written only when masking changed it, so an already valid control is left
        ' untouched.
        If STRNUOVO <> STROLD_SENZAFORMAT Then
            Contr.Text = STRNUOVO
        End If
    End Sub
#End Region

#Region "Form"
    ''' <summary>
    ''' Verifica se una data form è aperta
    ''' </summary>
    ''' <param name="nomeForm_passato"></param>
    ''' <returns></returns>
    Public Function IsFormOpen(ByVal nomeForm_passato As String) As Boolean
        For Each frm As Form In My.Application.OpenForms
            ' Matches on Name, not Text, ignoring case and surrounding spaces, so "FRMLOG "
            ' matches a form named "frmLog". Returns on the first match.
            If Trim(UCase(frm.Name)) = Trim(UCase(nomeForm_passato)) Then Return True
        Next
        Return False
    End Function

#End Region

#Region "Sub Menu"
    Public Function GetOpenFileMenuItem(ByVal NomeVoicePrincipale As String, ByVal Lingua As String) As String
        Return GallaNor.EvneZa.GetMenuItem(
            MdiController.LanguageDataSet,
            "CmdOpenFile",
            DisplayState.TitleText,
            NomeVoicePrincipale,
            Lingua,
            Nothing,
            False)
    End Function

#End Region

#Region "Ctrl fisici"
    ''' <summary>
    ''' Metodo che mi assicura la ritornabilità del segno di un dato convertito in valore reale 
    ''' </summary>
    ''' <param name="Valore">Indirizzo del valore da convertire</param>
    ''' <param name="Pt_Ctrl">Controllo con cui si vuole assicurare la corretta conversione</param>
    ''' <param name="_123xbytes"></param>
    Public Sub NormalizeSignedDouble(ByRef Valore As Double, ByVal Pt_Ctrl As CtrlWinClass, ByVal _123xbytes As Integer)
        ' Zero bytes is treated as one byte.
        If _123xbytes = 0 Then _123xbytes = 1
        If IsSigned(Pt_Ctrl.RepresentationAndControlType) Then
            ' Maps a signed raw value to an offset range starting at zero. With 1 byte, 200 is
            ' first read as -56 (200 - 256), then shifted by 128 to 72. An input of -56 also gives
            ' 72, and 50 gives 178. Unsigned types are left unchanged.
            If (Valore >= 256 ^ _123xbytes / 2) Then Valore = Valore - (256 ^ _123xbytes)
            Valore = Valore + (256 ^ _123xbytes) / 2
        End If
    End Sub

    ''' <summary>
    ''' Riporta in positivo un valore intero con segno negativo, secondo il numero di byte occupati
    ''' </summary>
    ''' <param name="Valore">Indirizzo del valore da convertire</param>
    ''' <param name="Pt_Ctrl">Controllo con cui si vuole assicurare la corretta conversione</param>
    ''' <param name="_123xbytes"></param>
    Public Sub NormalizeSignedLong(ByRef Valore As Long, ByRef Pt_Ctrl As CtrlWinClass, ByVal _123xbytes As Integer)
        ' Zero bytes is treated as one byte.
        If _123xbytes = 0 Then _123xbytes = 1
        If IsSigned(Pt_Ctrl.RepresentationAndControlType) Then
            ' Turns a negative value back into its unsigned raw form: with 1 byte, -56 gives 200;
            ' with 2 bytes, -1 gives 65535. Values of zero or above are unchanged.
            If Valore < 0 Then Valore = CLng(256 ^ _123xbytes + Valore)
        End If
    End Sub

#End Region

#Region "MsgBox / InputBox"
    ''' <summary>
    ''' Apre la MsgBox A SCHERMO INTERO e attende che sia data risposta, poi ritorna quella e chiude la MsgBox
    ''' </summary>
    ''' <param name="prmt">Testo</param>
    ''' <param name="BUTTON">Pulsanti</param>
    ''' <param name="Title">Titolo</param>
    ''' <returns></returns>
    Public Function ShowMessageBox(ByVal frm As Windows.Forms.Form, ByVal prmt As String, Optional ByVal BUTTON As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As String = "") As MsgBoxResult
        ' Same save, set and restore of IsCommonDialogShown as ShowColorPicker. No icon is ever shown.
        Dim old_Stato As Boolean = MdiController.IsCommonDialogShown
        MdiController.IsCommonDialogShown = True
        Dim msgicon As MessageBoxIcon = MessageBoxIcon.None
        Dim ritorno As MsgBoxResult = Gestione_MsgBox32(frm, Title, prmt, BUTTON, msgicon)
        MdiController.IsCommonDialogShown = old_Stato
        Return ritorno
    End Function

    ''' <summary>
    ''' Apre la MsgBox A SCHERMO INTERO con i testi dai DataSet e attende che sia data risposta, poi ritorna quella e chiude la MsgBox
    ''' </summary>
    ''' <param name="Ds">DataSet</param>
    ''' <param name="DsGest">DataSet di gestione</param>
    ''' <param name="prmt">Testo</param>
    ''' <param name="BUTTON">Pulsanti</param>
    ''' <returns></returns>
    Public Function ShowDataSetMessageBox(ByVal frm As Windows.Forms.Form, ByVal Ds As DataSet, ByVal DsGest As DataSet, ByVal prmt As String, ByVal BUTTON As MsgBoxStyle, ByVal Opzione As Short, Optional ByVal Parametri() As String = Nothing) As MsgBoxResult
        ' While GetFreezeRayStatus is True and Ds has a "frmLog" table, no box is shown and Abort
        ' is returned at once. Callers must handle Abort.
        If GallaNor.BriraLix.GetFreezeRayStatus() Then
            If Ds.Tables.Contains("frmLog") Then Return MsgBoxResult.Abort
        End If
        Dim old_Stato As Boolean = MdiController.IsCommonDialogShown
        MdiController.IsCommonDialogShown = True
        ' The box is owned by MdiController.ActiveChildForm and titled with the application title.
        Dim ritorno As MsgBoxResult = Gestione_MsgBox32(MdiController.ActiveChildForm, My.Application.Info.Title, Ds, DsGest, prmt, BUTTON, Opzione, Parametri)
        MdiController.IsCommonDialogShown = old_Stato
        Return ritorno
    End Function

    ''' <summary>
    ''' Apre la InputBox A SCHERMO INTERO e attende che sia data risposta, poi ritorna quella e chiude la InputBox
    ''' </summary>
    ''' <param name="prmt">Testo</param>
    ''' <param name="defaultValue">Valore di default</param>
    ''' <param name="title">Titolo</param>
    ''' <returns></returns>
    Public Function ShowInputBox(ByVal frm As Windows.Forms.Form, ByVal Ds As DataSet, ByVal DsGest As DataSet, ByVal prmt As String, ByVal MascheraCarCaratteriImmessi As Short, ByVal StringaListaCaratteriValidi() As String, ByVal defaultValue As String, ByVal title As String, Optional ByRef ButtonPressed As Boolean = False, Optional ByVal ChiudiFORMRayON As Boolean = False) As String
        Dim old_Stato As Boolean = MdiController.IsCommonDialogShown
        MdiController.IsCommonDialogShown = True
        ' The answer is trimmed, so leading and trailing spaces typed by the user are lost.
        ' ButtonPressed is passed through ByRef.
        Dim ritorno As String = Trim(Gestione_InputBox32(MdiController.ActiveChildForm, My.Application.Info.Title, Ds, DsGest, prmt, MascheraCarCaratteriImmessi, StringaListaCaratteriValidi, defaultValue, title, ButtonPressed, ChiudiFORMRayON))
        MdiController.IsCommonDialogShown = old_Stato
        Return ritorno
    End Function
#End Region

#Region "MeasureTextByPixels - roba su font-stringhe-dimensioni"
    Public Function MeasureTextSize(ByVal Grafica As Graphics, ByVal str As String, ByVal f As Font) As SizeF
        Dim ritorno As New SizeF
        ' The fallback surface is created once from the MDI form and then kept on MdiController
        ' for later calls.
        If MdiController.DrawingSurface Is Nothing Then MdiController.DrawingSurface = MdiController.MdiForm.CreateGraphics()
        ' Because of the trailing space the measured string is never empty. Widths include one
        ' extra space.
        Dim appoggio As String = str + " " 'aggiungo uno spazietto a destra per farlo più "largo"
        ritorno = TextRenderer.MeasureText(appoggio, f)
        'fonte:
        'http://www.devx.com/vb2themax/Tip/19586

        If ritorno.Height = 0 Then
            ' "Mg" is measured to get the height of a tall letter plus a descender for this font.
            ritorno.Height = MdiController.DrawingSurface.MeasureString("Mg", f).Height
        End If

        'http://www.devx.com/vb2themax/Tip/17925:
        'Use the GDI+ Graphics object's MeasureString method to measure the width and height of a text string given a font, formatting options, and bounding dimensions. It considers kerning (the amount of space that characters overlap each other), ligatures (when two different characters combine from the typeface to form a single integrated glyph), and hinting (information embedded in the typeface that instructs how to scale the characters for small font sizes to improve readability). However, MeasureString is not ideal for measuring the width for determining how many characters will fit in a given space because it includes the right side bearing (RSB) of each character; that is, it contains the whitespace to the right of each character.
        'TextRenderer can produce a similar measurement using the MeasureText method; however, its method's signature allows it to omit the RSB. Therefore, if you want to know the number of characters that will fit in the given width, and you don't mind ignoring the kerning, ligatures, and hinting, use TextRenderer's MeasureText method with the TextFormatFlags.NoPadding enumeration. If you'd like a more accurate estimation and can afford the duplicate code, use the MeasureString method.

        Return ritorno
    End Function
#End Region

#Region "Rayframe e database"

#Region "Private procedure function"

    ''' <summary>
    ''' Ritorna il numero di byte occupati dall'indirizzo, secondo i criteri di RayStudio
    ''' </summary>
    ''' <param name="dtbrowSuDati"></param>
    ''' <returns>Numero di byte occupati da un indirizzo secondo i criteri di RayStudio</returns>
    ''' <remarks></remarks>
    Public Function GetTypeByteLength(ByVal dtbrowSuDati As DataRow) As Integer
        ' Byte length for the value in the "Type" column. Type 1 takes its length from
        ' NbyteSingleValue.
        Select Case Convert.ToInt32(dtbrowSuDati.Item("Type"))
            Case 2, 3, 6, 7, 8, 60, 62, 63, 67, 68, 72, 73
                Return 1
            Case 4, 5, 61, 64, 65, 74, 75
                Return 2
            Case 1
                Return CInt(dtbrowSuDati.Item("NbyteSingleValue"))
            ' These types, and any type not listed, give 0.
            Case 66, 69, 70, 71
        End Select

        Return 0
    End Function


    ''' <summary>
    ''' scala/capicifra il valore ricevuto
    ''' viene applicato l'ingresso a valore
    ''' </summary>
    ''' <param name="DoubleVal">Valore da convertire</param>
    ''' <param name="DtbScalOrForm">oggetto preposto al calcolo di ingresso ed uscita dei valori</param>
    ''' <param name="TotalBytes">Numero di byte occupati dall'indirizzo</param>
    ''' <param name="ByScale">Applica la scalatura</param>
    ''' <returns>Il valore reale converito della misura</returns>
    Public Function ScaleToDouble(ByVal DoubleVal As ULong, ByVal DtbScalOrForm As DtbScalingOrFormula, ByVal TotalBytes As Integer, ByVal ByScale As Boolean) As Double
        With DtbScalOrForm
            ' TotalBytes and ByScale are passed through unchanged.
            Return .scaling.BintoingDouble_X(DoubleVal, TotalBytes, ByScale)
        End With
    End Function

    ''' <summary>
    ''' Mi restituisce una stringa valida per un nome di form a partire da una stringa proveniente
    ''' da un db
    ''' </summary>
    ''' <param name="in_str">Stringa proveniente da un Db</param>
    ''' <returns>Stringa valida come nome di form</returns>
    Public Function ToIdentifier(ByVal in_str As String) As String
        Dim Ch_OK As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_"
        ' An empty string is returned as is.
        If in_str = "" Then Return in_str
        in_str = MASCHERA_INPUT_STRINGA_CUSTOM(in_str, Ch_OK, "_")
        ' Collapses runs of underscores to one: "a___b" becomes "a_b".
        Do Until Not (in_str.Contains("__"))
            in_str = Replace(in_str, "__", "_")
        Loop
        ' A name may not start with a digit, so "1_a" becomes "I1_a".
        If IsNumeric(in_str.Substring(0, 1)) Then in_str = "I" & in_str
        Return in_str
    End Function
#End Region

#End Region

#Region "Font di stringhe"

    ''' <summary>
    ''' Moltiplica il font.size per in_multiplier
    ''' </summary>
    ''' <param name="f"></param>
    ''' <param name="in_multiplier"></param>
    Public Sub ScaleFont(ByRef f As Font, in_multiplier As Double)
        ' Within tolerance of 1 the caller's Font is left as the same instance.
        If Not UguaglianzaTollerante(in_multiplier, 1.0) Then
            ' Worked example: 10 × 1.5 gives 15. Size is in f's own unit.
            Dim new_size As Single = CSng(f.Size * in_multiplier)
            ' f is ByRef, so the caller's variable now points to a new Font. The new Font keeps
            ' the same unit that f had.
            f = New Font(f.FontFamily, new_size, f.Style, f.Unit)
        End If
    End Sub

#End Region

#Region "PICTURES"
    ''' <summary>
    ''' Stretches to exactly nWidth × nHeight without keeping the aspect ratio. The caller owns the
    ''' returned Bitmap; the source is not disposed.
    ''' </summary>
    Public Function ResizeImage(ImgToResize As Image, nWidth As Integer, nHeight As Integer) As Bitmap
        ' you need to quickly resize it
        Dim newSize As New System.Drawing.Bitmap(nWidth, nHeight)

        Using g As Graphics = Graphics.FromImage(newSize)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            g.DrawImage(ImgToResize, 0, 0, nWidth, nHeight)
        End Using

        Return newSize
    End Function

    Public Function ScaleBitmap(ImgToResize As Bitmap, proporzione As Single) As Bitmap
        ' Worked example: 200×100 at 0.5 gives 100×50. CInt rounds half to even, so 101 × 0.5 =
        ' 50.5 gives 50. A result of 0 makes the Bitmap constructor throw.
        Dim nWidth As Integer = CInt(ImgToResize.Width * proporzione)
        Dim nHeight As Integer = CInt(ImgToResize.Height * proporzione)

        ' you need to quickly resize it
        Dim newSize As New System.Drawing.Bitmap(nWidth, nHeight)

        Using g As Graphics = Graphics.FromImage(newSize)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            g.DrawImage(ImgToResize, 0, 0, nWidth, nHeight)
        End Using

        Return newSize
    End Function

#End Region


End Module
End Namespace
