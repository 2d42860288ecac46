Imports System.IO
Imports ArchiveUi

Namespace CompressionP
''' <summary>
''' The profile archive form the main menu uses. Mode 0 writes the listed files, the first being
''' the marker file at the root folder, with any files the user adds under that root, into a new
''' .XIP archive. Modes 1 and 2 open an archive (.XIP, or a password-protected .ZIP) and extract
''' it into the data folder, or with JustToTryToOpenIt only check that it opens.
''' </summary>
Public Class CompressionForm
    Inherits Form

    ''' <summary>Raised after an export: the archive's folder and the folder extra files were taken from.</summary>
    Public Event RegistraPercorsoFileAggiuntivi(ByVal ExtraFile As String, ByVal Extrafolder As String)

    Private ReadOnly FileList As New ListBox With {.Dock = DockStyle.Fill, .HorizontalScrollbar = True}
    Private WithEvents AddFilesButton As New Button With {.Name = "AddFilesButton", .AutoSize = True}
    Private WithEvents SaveButton As New Button With {.Name = "SaveButton", .AutoSize = True}
    Private ReadOnly CancelButtonX As New Button With {.Name = "CancelButton", .AutoSize = True, .Text = "Cancel", .DialogResult = DialogResult.Cancel}
    Private ProfilePath As String = ""
    Private ExtraFolder As String = ""
    Private Silent As Boolean

    Public Sub New(ByVal ownerForm As Form)
        Owner = ownerForm
        StartPosition = FormStartPosition.CenterScreen
        Size = New Drawing.Size(600, 400)
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.AddRange({CancelButtonX, SaveButton, AddFilesButton})
        Controls.Add(FileList)
        Controls.Add(buttons)
        CancelButton = CancelButtonX
    End Sub

    Public Sub CaricaDati(ByVal Modo As Integer, ByVal DataPath As String, ByVal MenuData As DataSet, ByVal LanguageCode As String, ByVal PathList As List(Of String), ByVal CollectFailed As Boolean, ByVal ArchivePath As String,
                          Optional ByVal ProfilePath As String = "", Optional ByVal ExtraFilesPath As String = "", Optional ByVal JustToTryToOpenIt As Boolean = False, Optional ByVal Silent As Boolean = False)
        Me.Silent = Silent
        Me.ProfilePath = ProfilePath
        ExtraFolder = ExtraFilesPath
        ArchiveMessages.CurrentId = LanguageCode
        If MenuData IsNot Nothing AndAlso MenuData.Tables.Contains("Compression") Then ArchiveMessages.LoadMessages(MenuData)
        Text = ArchiveMessages.TitleText
        AddFilesButton.Text = If(String.IsNullOrEmpty(ArchiveMessages.AddFilesText), "Add files", ArchiveMessages.AddFilesText)
        SaveButton.Text = If(String.IsNullOrEmpty(ArchiveMessages.NewArchiveText), "New archive", ArchiveMessages.NewArchiveText)
        If Modo = 0 Then
            If CollectFailed Then
                If Not Silent Then ArchiveMessages.ShowError(ArchiveMessages.FileErrorText)
                Exit Sub
            End If
            FileList.Items.AddRange(PathList.ToArray())
            If ArchivePath <> "" Then
                WriteArchive(ArchivePath)
            Else
                ShowDialog(Owner)
            End If
        Else
            Extract(ArchivePath, DataPath, JustToTryToOpenIt)
        End If
    End Sub

    ''' <summary>Extracts the whole archive into the data folder; a replace-all answer lasts for this archive only.</summary>
    Private Sub Extract(ByVal archivePath As String, ByVal dataPath As String, ByVal justToTryToOpenIt As Boolean)
        Dim archive As New ZipFile(archivePath, FileMode.Open, FileAccess.Read, Silent)
        Try
            If archive.Valid AndAlso Not justToTryToOpenIt Then
                ConfigurationOptions.Options.Enabled = False
                Dim done As Boolean = archive.ExtractAll(dataPath)
                If Not Silent Then ArchiveMessages.ShowMessage(If(done, ArchiveMessages.ExtractionOkText, ArchiveMessages.ExtractionKoText), If(done, MessageBoxIcon.Information, MessageBoxIcon.Error))
            End If
        Finally
            archive.Close()
        End Try
    End Sub

    ''' <summary>Writes the listed files into a new archive (method 6: GZip) and reports the folders used.</summary>
    Private Sub WriteArchive(ByVal archivePath As String)
        If File.Exists(archivePath) Then File.Delete(archivePath)
        Dim archive As New ZipFile(archivePath, 6, FileMode.CreateNew, FileAccess.ReadWrite, Silent)
        Try
            If Not archive.Valid Then Exit Sub
            For Each listed As String In FileList.Items
                archive.Add(listed)
            Next
        Finally
            archive.Close()
        End Try
        RaiseEvent RegistraPercorsoFileAggiuntivi(Path.GetDirectoryName(archivePath), ExtraFolder)
    End Sub

    ''' <summary>Files the user adds must lie under the root folder (the marker file's); they are listed as root\relative path.</summary>
    Private Sub AddFilesButton_Click(sender As Object, e As EventArgs) Handles AddFilesButton.Click
        Dim root As String = CStr(FileList.Items(0))
        root = root.Substring(0, root.LastIndexOf("\"))
        Using dialog As New OpenFileDialog With {.Multiselect = True, .InitialDirectory = ExtraFolder, .Filter = ArchiveMessages.AllFilesFilter, .Title = ArchiveMessages.AddMessageText}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            For Each chosen In dialog.FileNames
                Dim relative As String = chosen.Replace("/", "\")
                If Not relative.StartsWith(root.Replace("/", "\") & "\", StringComparison.OrdinalIgnoreCase) Then
                    ArchiveMessages.ShowError(ArchiveMessages.NotSameRootText)
                    Exit Sub
                End If
                FileList.Items.Add(root & relative.Substring(root.Length))
                ExtraFolder = Path.GetDirectoryName(chosen)
            Next
        End Using
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Using dialog As New SaveFileDialog With {.InitialDirectory = ProfilePath, .Filter = ArchiveMessages.ExtensionFilter, .Title = ArchiveMessages.NewMessageText, .OverwritePrompt = True}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            WriteArchive(dialog.FileName)
        End Using
        Close()
    End Sub
End Class
End Namespace
