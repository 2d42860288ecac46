' Shared helpers for forms: text-box masking and cleanup, binary and time formatting, a byte
' comparison of two files with a progress bar and an appended report, command-line splitting,
' clipboard exchange of value lists, and screen DPI scale factors stored in ApplicationState. Each
' dialog wrapper sets CalibrationHelpers.IsFileDialogOpen to True while its modal window is up and
' then restores the earlier value, so nested dialogs leave it set. When
' StartupModule.DeviceAlterFlag is set, the message and input wrappers show nothing and return the
' answer the default button would give, or the default input value.
Imports System.IO
Imports GallaNor.MathModule
Imports GallaNor.StringModule
Imports LandaVik.ECTMsgBox
Imports LandaVik.StringModule
Imports IxneLor.FormAndControlModule
Imports GallaNor.CommonModuleAC
Imports App.Data
Imports App.State
Imports CalibrationEditor

Namespace App.Messages
Partial Module GeneralUtilities

    Public SharedCounter As Integer

    Public Sub ApplyInputMask(ByVal textBox As TextBox, ByVal mask As String)

        'Imposta la maschera di input per il testo del textbox

        Dim original As String
        Dim caret As Integer
        Dim masked As String

        original = textBox.Text

        ' The mask is applied to the whole text on every call, so a valid text comes back
        ' unchanged and nothing below runs.
        masked = MASCHERA_INPUT_STRINGA_CUSTOM(original, mask, "")

        If masked <> original Then
            ' The caret is read before Text is replaced, because assigning Text resets the
            ' selection.
            caret = textBox.SelectionStart
            textBox.Text = masked
            ' The caret moves back one place, onto the character the mask removed, or is clamped
            ' to the new end. For example, typing a rejected fourth character leaves the caret at
            ' 4, the masked text has three characters, and the caret ends at 3.
            If caret > Len(textBox.Text) Then
                caret = Len(textBox.Text)
            ElseIf caret > 0 Then
                caret = caret - 1
            End If
            textBox.SelectionStart = caret
            textBox.SelectionLength = 0
        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' Builds the bits from the lowest upward, prepending each one, and stops once the next power
    ''' of two exceeds value. For example, 5 tests bits 1, 2 and 4 and gives "101", while 0 still
    ''' runs once and gives "0".
    ''' </summary>
    Public Function ToBinaryString(ByVal value As Integer) As String

        Dim bit As Integer
        Dim result As String = ""
        Dim masked As Integer

        bit = 1

        Do

            masked = value And bit

            If masked = 0 Then
                result = "0" & result
            Else
                result = "1" & result
            End If

            bit = bit * 2

        Loop While bit <= value

        Return result

    End Function

    Public Sub RemoveResourceDescription(ByRef target As Control)

        'Rimuove la descrizione delle risorse di una unita' risorse

        Dim text As String
        Dim closePos As Integer, openPos As Integer

        ' The text is trimmed here but written back only when a description is removed, so a text
        ' without one stays exactly as it was.
        text = Trim(target.Text)

        openPos = InStr(text, "(")

        ' The "(" must not be the last character and a ")" must follow it. For example, "Pump A
        ' (main)" becomes "Pump A", and anything after the ")" is dropped too.
        If openPos > 0 And openPos < Len(text) Then
            closePos = InStr(openPos + 1, text, ")")
            If closePos > 0 Then
                text = Trim(Left(text, openPos - 1))
                target.Text = text
            End If
        End If

        Exit Sub


    End Sub

    Public Function RemoveDoubleBackslashes(ByVal path As String) As String

        'elimina il doppio \\ da una stringa
        SostituisciStringa(path, "\\", "\")

        Return path

    End Function

    ''' <summary>
    ''' Splits the total into seconds, minutes, hours and whole days, and prefixes the day count
    ''' only when it is above zero. For example, 93784 gives 4 s, then 1563 min, giving 3 min, then
    ''' 26 h, giving 2 h and 1 day, so the result is "1 02.03.04".
    ''' </summary>
    Public Function FormatSecondsAsTime(ByRef seconds As Double) As String

        Dim secs As Short
        Dim mins As Short
        Dim hours As Short
        Dim days As Integer
        Dim remaining As Double

        Dim result As String = ""

        remaining = seconds

        ' Fix drops any fraction of the seconds before the remainder is divided into minutes.
        secs = Fix(remaining Mod 60)
        remaining = remaining - secs
        remaining = remaining / 60

        mins = remaining Mod 60
        remaining = remaining - mins
        remaining = remaining / 60

        hours = remaining Mod 24
        remaining = remaining - hours

        days = remaining / 24

        If days > 0 Then result = Trim(Str(days)) & " "

        result = result & Format(hours, "00") & "." & Format(mins, "00") & "." & Format(secs, "00")

        Return result

    End Function

    Public Function CompareFiles(ByRef startOffset As Integer, ByRef fileName1 As String, ByRef fileName2 As String, ByRef progress As System.Windows.Forms.ProgressBar) As Boolean

        'confronta se il file fileName1 e' uguale alla parte "reale" del file V8 fileName2
        '"Reale" significa che non si considera la VERSION
        'Il primo byte da confrontare e' startOffset
        'La lunghezza totale dei byte da verificare e' il MINIMO tra le due lunghezze

        'Barra di Progresso
        progress.Minimum = 1 : progress.Maximum = 100 : progress.Value = 1

        Dim identical As Boolean = True
        Dim position As Long
        Dim file1 As Integer, file2 As Integer
        Dim byte1 As Byte, byte2 As Byte
        Dim differences As Long = 0
        Dim lengthA As Long
        Dim lengthB As Long
        Dim stepSize As Long
        Dim percent As Long

        'Il risultato e' False se i file hanno lunghezze diverse
        lengthA = FileLen(fileName1)
        lengthB = FileLen(fileName2)

        ' Files of different length are never reported as identical, even when every compared byte
        ' matches.
        If lengthB <> lengthA Then identical = False

        ' After the swap, lengthB holds the shorter length, so the loop reads only bytes that
        ' exist in both files.
        If lengthA < lengthB Then
            'Ordina: lengthB = lunghezza minore
            Swap(lengthB, lengthA)
        End If

        'Per ogni centesimo del file piu' corto sara' aggiornata la progressbar
        stepSize = lengthB / 100

        file1 = FreeFile()
        FileOpen(file1, fileName1, OpenMode.Binary)
        file2 = FreeFile()
        FileOpen(file2, fileName2, OpenMode.Binary)

        ' FileGet positions are 1-based, so the loop covers the bytes from the first to the last
        ' of the shorter file.
        For position = 1 To lengthB

            FileGet(file1, byte1, position)
            FileGet(file2, byte2, position)

            Dim absolutePosition As Long = startOffset + position - 1

            Dim TextBuffer As Long = absolutePosition - 24512
            Const RigaInizio As Long = 0
            Const RigaFine As Long = 64

            If (TextBuffer >= RigaInizio) And (TextBuffer < RigaFine) And (1 = 0) Then

            Else
                ' Counts the positions whose bytes differ. Any difference makes the result False.
                If byte1 <> byte2 Then
                    differences = differences + 1
                End If

            End If

            'Aggiorna la Progressbar
            If stepSize > 0 AndAlso position Mod stepSize = 0 Then
                ' For example, with a step of 10, position 370 gives 37 percent. The cap keeps
                ' rounding from pushing the value past the bar's maximum.
                percent = position / stepSize
                If percent > 100 Then percent = 100
                progress.Value = percent
            End If


        Next
        FileClose(file2)
        FileClose(file1)
        progress.Value = 100

        If differences > 0 Then identical = False

        file1 = FreeFile()
        ' The report is appended to a file named by a relative path, so it lands in the current
        ' working directory and grows by one block per call.
        FileOpen(file1, "DIFFERENCES.TXT", OpenMode.Append)

        PrintLine(file1, " ")

        PrintLine(file1, "Date: " & Format(Today, "dddd, MMM d yyyy"))
        PrintLine(file1, "Time: " & Format(TimeOfDay, "H:mm:ss") & " AMPM")

        PrintLine(file1, "Length of file: " & fileName1 & " =" & Str(FileLen(fileName1)))
        PrintLine(file1, "Length of file: " & fileName2 & " =" & Str(FileLen(fileName2)))
        PrintLine(file1, "Differences: " & Str(differences))

        FileClose(file1)

        Return identical

    End Function

    ''' <summary>
    ''' Appends spaces and then cuts to length, so the text is both padded and truncated. For
    ''' example, "ab" with 5 gives "ab   ", and "abcdef" with 3 gives "abc".
    ''' </summary>
    Public Function PadToLength(ByVal text As String, ByVal length As Integer) As String
        'Riempie text con spazi e restituisce una stringa lunga length

        PadToLength = Left(text & Space(length), length)

    End Function

    Public Function ParseCommandLine(ByRef args As String()) As Boolean

        'Restituisce gli argomenti della stringa   Command() nell'array args

        Dim result As Boolean = True
        Dim ch As String
        Dim commandLine As String
        Dim length As Integer
        Dim inWord As Boolean
        Dim i As Integer
        Dim count As Integer
        Dim maxIndex As Integer

        ' The caller sizes args in advance. Words go into indexes 1 to maxIndex, and index 0 is
        ' never written.
        maxIndex = UBound(args)

        count = 0
        inWord = False
        commandLine = Command()
        length = Len(commandLine)

        For i = 1 To length
            ch = Mid(commandLine, i, 1)
            ' Only spaces and tabs separate words, and quotes get no special treatment.
            If (ch <> " ") And (ch <> vbTab) Then
                If Not inWord Then
                    ' Splitting stops at the first word that would not fit, so extra words are
                    ' dropped.
                    If count = maxIndex Then Exit For
                    count = count + 1
                    inWord = True
                End If
                ' Characters are appended to whatever the slot already holds, so slots should
                ' start empty.
                args(count) = args(count) & ch
            Else
                inWord = False
            End If
        Next

        ' Shrinks the array to the words found. For example, "a  bc" gives args(1)="a" and
        ' args(2)="bc" with an upper bound of 2, and an empty command line leaves only args(0).
        ReDim Preserve args(count)

        Return result

    End Function

    Public Function ChooseColor(ByRef dialog As System.Windows.Forms.ColorDialog, ByVal initialColor As System.Drawing.Color) As System.Drawing.Color

        dialog.Color = initialColor

        Dim wasOpen As Boolean = CalibrationHelpers.IsFileDialogOpen
        CalibrationHelpers.IsFileDialogOpen = True
        '----------------------------------------------------------------------
        'QUESTA RIGA DI COMANDO DEVE ESSERE COMPLETATA AD OGNI PROGETTO
        '----------------------------------------------------------------------
        dialog.ShowDialog(My.Forms.MainForm)
        CalibrationHelpers.IsFileDialogOpen = wasOpen

        ' Returns the dialog's Color whether the user confirmed or cancelled.
        ChooseColor = dialog.Color

    End Function

    ''' <summary>
    ''' The comparison ignores case and surrounding spaces. The returned index is zero-based, and
    ''' -1 when no item matches.
    ''' </summary>
    Public Function FindListBoxItem(ByVal listBox As System.Windows.Forms.ListBox, ByVal text As String) As Integer

        'Ritorna la posizione della stringa text nella listbox
        'Restituisce -1 se la stringa non e' contenuta nella listbox
        'Non distingue tra maiuscolo e minuscolo

        Dim result As Integer
        Dim i As Integer

        result = -1

        ' The first match wins, so a duplicate entry returns its lowest index.
        For i = 0 To CShort(listBox.Items.Count - 1)
            If UCase(Trim(listBox.Items(i))) = UCase(Trim(text)) Then
                Return i
            End If
        Next i

        Return result

    End Function

    Public Function ShowMessage(ByVal owner As System.Windows.Forms.Form, ByVal prompt As String, Optional ByVal style As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = "") As MsgBoxResult

        'Ottimizzato per DeviceAlterFlag = True
        'Nel caso di DeviceAlterFlag = True NON stampa la stringa prompt e ritorna
        'il valore del tasto che sarebbe premuto in condizioni normali

        'Trova il tasto di ritorno
        If StartupModule.DeviceAlterFlag Then

            ' The low three bits select the button set (OkOnly 0, OkCancel 1, AbortRetryIgnore 2,
            ' YesNoCancel 3, YesNo 4, RetryCancel 5). The 256 and 512 bits are DefaultButton2 and
            ' DefaultButton3, which pick the button whose result is returned.
            If (CInt(style) And 7) = 0 Then
                Return MsgBoxResult.Ok
            End If

            ' Both default-button bits make OkCancel return Cancel.
            If (CInt(style) And 7) = 1 Then
                If (CInt(style) And 768) = 0 Then Return MsgBoxResult.Ok
                Return MsgBoxResult.Cancel
            End If

            If (CInt(style) And 7) = 2 Then
                If (CInt(style) And 768) = 0 Then Return MsgBoxResult.Abort
                If (CInt(style) And 256) = 256 Then Return MsgBoxResult.Retry
                If (CInt(style) And 512) = 512 Then Return MsgBoxResult.Ignore
            End If

            If (CInt(style) And 7) = 3 Then
                ' For example, YesNoCancel with DefaultButton2 is 259, which returns No.
                If (CInt(style) And 768) = 0 Then Return MsgBoxResult.Yes
                If (CInt(style) And 256) = 256 Then Return MsgBoxResult.No
                If (CInt(style) And 512) = 512 Then Return MsgBoxResult.Cancel
            End If

            If (CInt(style) And 7) = 4 Then
                If (CInt(style) And 768) = 0 Then Return MsgBoxResult.Yes
                If (CInt(style) And 256) = 256 Then Return MsgBoxResult.No
            End If

            If (CInt(style) And 7) = 5 Then
                If (CInt(style) And 768) = 0 Then Return MsgBoxResult.Retry
                If (CInt(style) And 256) = 256 Then Return MsgBoxResult.Cancel
            End If

        End If

        ' Combinations not matched above, such as YesNo with DefaultButton3, fall through and show
        ' the real box even when the flag is set.
        ShowMessage = ShowMessageBox(owner, prompt, style, title)

    End Function

    Public Function ShowMessageBox(ByVal owner As System.Windows.Forms.Form, ByVal prompt As String, Optional ByVal style As Microsoft.VisualBasic.MsgBoxStyle = Microsoft.VisualBasic.MsgBoxStyle.OkOnly, Optional ByVal title As String = "") As Microsoft.VisualBasic.MsgBoxResult

        Dim wasOpen As Boolean = CalibrationHelpers.IsFileDialogOpen
        CalibrationHelpers.IsFileDialogOpen = True
        Dim icon As MessageBoxIcon = MessageBoxIcon.None
        ShowMessageBox = Gestione_MsgBox(owner, title, prompt, style, icon)
        CalibrationHelpers.IsFileDialogOpen = wasOpen

    End Function

    Public Function ShowDatabaseMessage(ByVal owner As System.Windows.Forms.Form, ByVal messageData As System.Data.DataSet, ByVal localizedData As System.Data.DataSet, ByVal messageKey As String, ByVal style As MsgBoxStyle, ByVal messageNumber As Short, Optional ByVal messageArgs As String() = Nothing) As Microsoft.VisualBasic.MsgBoxResult

        '----------------------------------------------------------------------
        'QUESTA FUNZIONE DEVE ESSERE COMPLETATA AD OGNI PROGETTO
        '----------------------------------------------------------------------

        If StartupModule.DeviceAlterFlag Then

            ' Uses the same default-button mapping as ShowMessage.
            If (CInt(style) And 7) = 0 Then Return MsgBoxResult.Ok

            If (CInt(style) And 7) = 1 Then
                If (CInt(style) And 768) = 0 Then Return MsgBoxResult.Ok
                Return MsgBoxResult.Cancel
            End If

            If (CInt(style) And 7) = 2 Then
                If (CInt(style) And 768) = 0 Then Return MsgBoxResult.Abort
                If (CInt(style) And 256) = 256 Then Return MsgBoxResult.Retry
                If (CInt(style) And 512) = 512 Then Return MsgBoxResult.Ignore
            End If

            If (CInt(style) And 7) = 3 Then
                If (CInt(style) And 768) = 0 Then Return MsgBoxResult.Yes
                If (CInt(style) And 256) = 256 Then Return MsgBoxResult.No
                If (CInt(style) And 512) = 512 Then Return MsgBoxResult.Cancel
            End If

            If (CInt(style) And 7) = 4 Then
                If (CInt(style) And 768) = 0 Then Return MsgBoxResult.Yes
                If (CInt(style) And 256) = 256 Then Return MsgBoxResult.No
            End If

            If (CInt(style) And 7) = 5 Then
                If (CInt(style) And 768) = 0 Then Return MsgBoxResult.Retry
                If (CInt(style) And 256) = 256 Then Return MsgBoxResult.Cancel
            End If

        End If

        Dim wasOpen As Boolean = CalibrationHelpers.IsFileDialogOpen
        CalibrationHelpers.IsFileDialogOpen = True
        ' The box is owned by MainForm and titled with the application title. The text is looked
        ' up from the two data sets by key and number.
        ShowDatabaseMessage = Gestione_MsgBox(My.Forms.MainForm, My.Application.Info.Title, messageData, localizedData, messageKey, style, messageNumber, messageArgs)
        CalibrationHelpers.IsFileDialogOpen = wasOpen

    End Function


    Public Function ShowInputBox(ByVal owner As System.Windows.Forms.Form, ByVal messageData As System.Data.DataSet, ByVal localizedData As System.Data.DataSet, ByVal messageKey As String, ByVal messageNumber As Short, ByVal messageArgs As String(), ByVal defaultValue As String, ByVal inputFormat As String, Optional ByRef resultFlag As Boolean = False, Optional ByVal optionFlag As Boolean = False) As String
        '----------------------------------------------------------------------
        'QUESTA FUNZIONE DEVE ESSERE COMPLETATA AD OGNI PROGETTO
        '----------------------------------------------------------------------

        If StartupModule.DeviceAlterFlag Then Return defaultValue

        Dim wasOpen As Boolean = CalibrationHelpers.IsFileDialogOpen
        CalibrationHelpers.IsFileDialogOpen = True
        ' Only the typed answer is trimmed.
        ShowInputBox = Trim(Gestione_InputBox(My.Forms.MainForm, My.Application.Info.Title, messageData, localizedData, messageKey, messageNumber, messageArgs, defaultValue, inputFormat, resultFlag, optionFlag))
        CalibrationHelpers.IsFileDialogOpen = wasOpen


    End Function

    ''' <summary>
    ''' If the clipboard cannot be read, an empty array is returned. If it holds no text, the result
    ''' is one empty string.
    ''' </summary>
    Public Function GetClipboardValues(ByVal separator As String) As String()

        Dim emptyResult As String() = New String() {}
        Dim text As String = ""

        Try
            Dim data As IDataObject = Clipboard.GetDataObject()
            If data.GetDataPresent(DataFormats.Text) Then
                text = data.GetData(DataFormats.Text)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return emptyResult
        End Try

        ' Commas and the locale's decimal separator both become ".", so a separator of "," never
        ' splits anything.
        SostituisciStringa(text, ",", ".")
        SostituisciStringa(text, SeparatoreDecimali(), ".")

        Return text.Split({separator}, StringSplitOptions.None)

    End Function

    Public Sub SetClipboardValues(ByVal values As String(), ByVal separator As String)
        Dim text As String = String.Join(separator, values)

        ' Does the reverse of GetClipboardValues: "." becomes the locale's decimal separator, so
        ' pasted numbers match the user's settings. Clipboard errors are logged and swallowed.
        SostituisciStringa(text, ".", SeparatoreDecimali())

        Try
            Clipboard.SetText(text, TextDataFormat.Text)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    Public Sub InitializeDpiScale()

        ' A Graphics for the zero handle measures the screen itself, not any one window.
        Using g As System.Drawing.Graphics =
                                        Drawing.Graphics.FromHwnd(IntPtr.Zero)
            Dim dpiX As Single = g.DpiX
            Dim dpiY As Single = g.DpiY

            'Adjust these values to suit your own requirements
            'default resolution of 96 dpi (Windows default)
            ApplicationState.ScaleX = dpiX / 96
            ' For example, 144 dpi gives a scale of 1.5. This must run before any code that
            ' multiplies sizes by ScaleX or ScaleY.
            ApplicationState.ScaleY = dpiY / 96
        End Using

        Exit Sub

    End Sub


End Module
End Namespace
