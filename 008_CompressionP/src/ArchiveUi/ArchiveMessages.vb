' Holds the localized strings of the archive user interface in module-level fields and shows them
' in message boxes. LoadMessages fills the fields through GetString. GetString reads the
' Compression table of a DataSet by row ID and takes the column named by CurrentId, so CurrentId
' must be set before loading. LookupValue escapes the key, can try a fallback key, and passes the
' text to FormatMessage for argument substitution. ShowMessage, ShowError and ConfirmReplace use
' the loaded captions, and switch to right-aligned, right-to-left reading when the current UI
' culture is right-to-left.
Imports LandaVik
Imports LorneDor
Imports GallaNor

Namespace ArchiveUi
Friend Module ArchiveMessages
Public ApplicationName As String
Public CurrentId As String
Public AddFilesText As String
Public NewArchiveText As String
Public OpenArchiveText As String
Public ExtensionFilter As String
Public AllFilesFilter As String
Public ExtractMessageText As String
Public OpenMessageText As String
Public NewMessageText As String
Public AddMessageText As String
Public TitleText As String
Public ErrorCaption As String
Public ResultCaption As String
Public SeekErrorText As String
Public IoErrorText As String
Public CloseErrorText As String
Public MemoryErrorText As String
Public ArgumentErrorText As String
Public FileNotFoundText As String
Public FileErrorText As String
Public CorruptedErrorText As String
Public ObjectDisposedErrorText As String
Public FileExistsText As String
Public ErrorOpeningFileText As String
Public FileReplaceFormat As String
Public ReplaceCaption As String
Public FileReplaceAllText As String
Public ReplaceAllCaption As String
Public NotSameRootText As String
Public ExtractionOkText As String
Public ExtractionKoText As String
Public SpareMessageText As String
Public SpareCaptionText As String

''' <summary>
''' Each field here comes from the Compression table under the current CurrentId column. A key with
''' no matching row leaves its field as an empty string.
''' </summary>
Public Sub LoadMessages(ByVal o As DataSet)
AddFilesText = GetString(o,"Compression","AddFiles")
NewArchiveText = GetString(o,"Compression","NewArchive")
OpenArchiveText = GetString(o,"Compression","OpenArchive")
' Both filters take the dialog filter form of description, bar, pattern, so the loaded text
' supplies only the visible description.
ExtensionFilter = GetString(o,"Compression","Extension") & " (*.xip)|*.xip"
AllFilesFilter = GetString(o,"Compression","AllExtensions") & "( *.*)|*.*"
ExtractMessageText = GetString(o,"Compression","ExtractMessage")
OpenMessageText = GetString(o,"Compression","OpenMessage")
NewMessageText = GetString(o,"Compression","NewMessage")
AddMessageText = GetString(o,"Compression","AddMessage")
TitleText = GetString(o,"Compression","Title")
ErrorCaption = GetString(o,"Compression","ErrorName")
ResultCaption = GetString(o,"Compression","ResultName")
SeekErrorText = GetString(o,"Compression","SeekError")
IoErrorText = GetString(o,"Compression","IOError")
CloseErrorText = GetString(o,"Compression","CloseError")
MemoryErrorText = GetString(o,"Compression","MemoryError")
ArgumentErrorText = GetString(o,"Compression","ArgumentError")
FileNotFoundText = GetString(o,"Compression","FileNotFoundError")
FileErrorText = GetString(o,"Compression","FileError")
CorruptedErrorText = GetString(o,"Compression","CorruptedError")
ObjectDisposedErrorText = GetString(o,"Compression","ObjectDisposedError")
FileExistsText = GetString(o,"Compression","FileExistsError")
ErrorOpeningFileText = GetString(o,"Compression","ErrorOpeningTheFile")
FileReplaceFormat = GetString(o,"Compression","FileReplace")
ReplaceCaption = GetString(o,"Compression","Replace")
FileReplaceAllText = GetString(o,"Compression","FileReplaceAll")
ReplaceAllCaption = GetString(o,"Compression","ReplaceAll")
NotSameRootText = GetString(o,"Compression","NotTheSameRoot")
ExtractionOkText = GetString(o,"Compression","Extraction_Ok")
ExtractionKoText = GetString(o,"Compression","Extraction_Ko")
End Sub
Public Function GetString(ByVal o As DataSet,ByVal q As String,ByVal r As String) As String
Return LookupValue(o,q,CurrentId,r)
End Function
''' <summary>
''' Returns column r of the first row in table q whose ID is s. When no row matches and t is not
''' empty, it retries with t. v tells whether either lookup matched, and with no match the result is
''' an empty string.
''' </summary>
Public Function LookupValue(ByVal o As DataSet,ByVal q As String,ByVal r As String,ByVal s As String,Optional ByVal t As String = "",Optional ByVal u() As String = Nothing,Optional ByRef v As Boolean = False) As String
Dim w As System.Data.DataRow()
v=False
' Single quotes are doubled so that a key such as Can't becomes 'Can''t' inside the Select filter
' instead of ending the literal early.
w=o.Tables(q).Select("ID = '" & Replace(s,"'","''") & "'")
If w.Length>0 Then
v=True
Return FormatMessage(w(0)(r),u)
Else
If t<>"" Then
w=o.Tables(q).Select("ID = '" & Replace(t,"'","''") & "'")
If w.Length>0 Then
v=True
Return FormatMessage(w(0)(r),u)
Else
Return ""
End If
Else
Return ""
End If
End If
End Function
''' <summary>
''' If Sprintf with the arguments, followed by removing any leftover %s, changes the text, that
''' result is returned. Otherwise the original text is returned, with the first argument added on a
''' new line when it is not empty.
''' </summary>
Public Function FormatMessage(ByVal o As String,ByVal q() As String) As String
Dim r As GallaNor.Stringclass
Dim s As String
Dim t As String
r=New GallaNor.Stringclass()
s=o
t=r.Sprintf(s,q,Nothing,Nothing,Nothing)
t=Replace(t,"%s","")
If t<>s Then
Return t
Else
If q IsNot Nothing AndAlso q.Length>0 AndAlso q(0)<>"" Then
o=o & vbNewLine & q(0)
End If
End If
Return o
End Function
Public Sub ShowMessage(ByVal o As String,ByVal q As System.Windows.Forms.MessageBoxIcon)
Dim r As System.Windows.Forms.MessageBoxOptions
If System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.IsRightToLeft Then r=System.Windows.Forms.MessageBoxOptions.RightAlign Or System.Windows.Forms.MessageBoxOptions.RtlReading Else r=CType(0,System.Windows.Forms.MessageBoxOptions)
MessageBox.Show(o,ResultCaption,MessageBoxButtons.OK,q,MessageBoxDefaultButton.Button1,r)
End Sub
Public Sub ShowError(ByVal o As String)
Dim q As System.Windows.Forms.MessageBoxOptions
If System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.IsRightToLeft Then q=System.Windows.Forms.MessageBoxOptions.RightAlign Or System.Windows.Forms.MessageBoxOptions.RtlReading Else q=CType(0,System.Windows.Forms.MessageBoxOptions)
MessageBox.Show(o,ErrorCaption,MessageBoxButtons.OK,MessageBoxIcon.Error,MessageBoxDefaultButton.Button1,q)
End Sub
''' <summary>
''' Returns Yes at once while the replace-all choice is on. Otherwise it asks about file o, whose
''' name replaces {0} in the prompt.
''' </summary>
Public Function ConfirmReplace(ByVal o As String) As System.Windows.Forms.DialogResult
Dim q As System.Windows.Forms.MessageBoxOptions
Dim r As String
Dim s As DialogResult
Dim t As MessageBoxButtons
Dim u As DialogResult
If System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.IsRightToLeft Then q=System.Windows.Forms.MessageBoxOptions.RightAlign Or System.Windows.Forms.MessageBoxOptions.RtlReading Else q=CType(0,System.Windows.Forms.MessageBoxOptions)
r=FileReplaceFormat.Replace("{0}",o)
If ConfigurationOptions.Options.Enabled Then
Return DialogResult.Yes
Else
' With FilesToCome above zero the prompt gains Cancel, and a Yes leads to the "replace all"
' question.
If ConfigurationOptions.Options.FilesToCome>0 Then t=MessageBoxButtons.YesNoCancel Else t=MessageBoxButtons.YesNo
s=MessageBox.Show(r,ReplaceCaption,t,MessageBoxIcon.None,MessageBoxDefaultButton.Button1,q)
' Example: with FilesToCome at 2 and Yes chosen, a second box asks about replacing all. Yes there
' sets Options.Enabled so that later calls skip the prompt. Cancel returns Cancel, and No still
' returns Yes for this file only.
If s=DialogResult.Yes And ConfigurationOptions.Options.FilesToCome>0 Then
u=MessageBox.Show(FileReplaceAllText,ReplaceAllCaption,MessageBoxButtons.YesNoCancel,MessageBoxIcon.None,MessageBoxDefaultButton.Button1,q)
If u=DialogResult.Yes Then ConfigurationOptions.Options.Enabled=True
If u=DialogResult.Cancel Then Return DialogResult.Cancel
End If
End If
Return s
End Function
End Module
End Namespace
