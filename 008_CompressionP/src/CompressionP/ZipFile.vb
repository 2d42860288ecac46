' Wraps one archive file for the UI. It holds an open stream, a ZipWriter and a ZipReader over
' that stream, and an in-memory entry list that the other members index into. For .XIP archives,
' reading and extraction go through ZipReader, using byte offsets summed from the entry list. For
' .ZIP archives, the file is reopened with Ionic.Zip to list and extract entries. A constructor
' must set Valid True before other members are used, and Close releases the stream; errors are
' shown through ArchiveMessages unless the silent flag was given.
Imports System.IO
Imports Ionic.Zip
Imports GallaNor
Imports ArchiveUi

Namespace CompressionP
Public Class ZipFile
    ''' <summary>
    ''' Creates or opens the file and at once writes a header with a zero file count and the given
    ''' method. It then lets the reader list entries from that same stream. Valid becomes True only
    ''' after every step succeeds; an IOException leaves it False and, unless silent, shows an
    ''' error.
    ''' </summary>
    Public Sub New(name As String, zippingmethod As Byte, filemode As FileMode, fileaccess As FileAccess, _Silent As Boolean)
        bSilent = _Silent

        Valid = False
        Try
            archiveName = name
            Stream = New FileStream(archiveName, filemode, fileaccess)
            writer = New ZipWriter(Stream) With {.Method = zippingmethod}
            ' The header is written before the reader is built, and XIP_GetAllEntries seeks back
            ' to offset 0 on its own, so the reader parses whatever header now starts the shared
            ' stream.
            writer.WriteSuperHeader(0, zippingmethod)
            reader = New ZipReader(Stream)
            entryList = reader.XIP_GetAllEntries
            Valid = True
        Catch ex As IO.IOException
            If bSilent = False Then
                ArchiveMessages.ShowError(ArchiveMessages.IoErrorText)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens an existing archive chosen by its extension, compared case-insensitively. Any
    ''' extension other than .XIP or .ZIP leaves Valid False and opens nothing.
    ''' </summary>
    Public Sub New(name As String, filemode As FileMode, fileaccess As FileAccess, _Silent As Boolean)
        bSilent = _Silent

        Valid = False
        If String.Compare(System.IO.Path.GetExtension(name), ".XIP", True) = 0 Then
            Try
                archiveName = name
                Stream = New FileStream(archiveName, filemode, fileaccess)
                writer = New ZipWriter(Stream)
                reader = New ZipReader(Stream)
                entryList = reader.XIP_GetAllEntries
                ' Copies the method stored in the archive header into the writer, so
                ' CompressionMethod reports the archive's own method.
                writer.Method = reader.Method
                Valid = True
            Catch ex As IO.IOException
                If bSilent = False Then
                    ArchiveMessages.ShowError(ArchiveMessages.ErrorOpeningFileText)
                End If
            Catch ex As ArgumentOutOfRangeException
                If bSilent = False Then
                    ArchiveMessages.ShowError(ArchiveMessages.CorruptedErrorText)
                End If
            End Try
        ElseIf String.Compare(System.IO.Path.GetExtension(name), ".ZIP", True) = 0 Then
            ' For .ZIP files the entry list is built from Ionic.Zip's directory rather than from
            ' the reader's record walk.
            entryList = New List(Of ZipEntry)
            Try
                archiveName = name
                Stream = New FileStream(archiveName, filemode, fileaccess)
                writer = New ZipWriter(Stream)
                reader = New ZipReader(Stream)
                Using zipArchive As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(archiveName)
                    Dim ent As ZipEntry
                    ' Placeholder first entry, so that, as with .XIP lists, real files start at
                    ' index 1. ExtractAll skips it by this exact name.
                    ent = New ZipEntry("maindir.tmp")
                    entryList.Add(ent)
                    For Each x In zipArchive.Entries
                        CommonModuleAC.SuperDebugPrint(x.FileName)
                        ' Folder entries, whose names end in '/', are left out. File names switch
                        ' to backslash separators, e.g. docs/a.txt becomes docs\a.txt.
                        If x.FileName.EndsWith("/") = False Then
                            Dim nzip As New ZipEntry(x.FileName.Replace("/", "\")) With {.Size = CInt(x.UncompressedSize),
                                .CompressedSize = CInt(x.CompressedSize),
                                .ModifiedDateTime = x.LastModified}

                            entryList.Add(nzip)
                        End If
                    Next

                    writer.Method = reader.Method

                    Valid = True

                End Using
            Catch ex As IO.IOException
                If bSilent = False Then
                    ArchiveMessages.ShowError(ArchiveMessages.ErrorOpeningFileText)
                End If
            Catch ex As ArgumentOutOfRangeException
                If bSilent = False Then
                    ArchiveMessages.ShowError(ArchiveMessages.CorruptedErrorText)
                End If
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Returns the absolute offset of an entry's header, where o is a 1-based position (Extract
    ''' passes index + 1). The offset is the 3 header bytes plus, for each earlier entry, its
    ''' 30-byte fixed header, its name and its compressed data. E.g. o = 3 gives 3 + (30 + n0 + c0)
    ''' + (30 + n1 + c1), and o = 1 gives 3. A position past the list count gives -1.
    ''' </summary>
    Private Function GetEntryOffset(o As Integer) As Long

        Dim offs As Integer

        If o > entryList.Count Then
            Return -1
        End If

        offs = 3
        For i = 0 To o - 2
            Dim vz As ZipEntry
            vz = entryList(i)
            offs += 30 + vz.NameLength + vz.CompressedSize
        Next

        Return offs
    End Function


    Public Sub Add(fileName As String)
        Dim cIx As System.Globalization.CultureInfo
        cIx = System.Threading.Thread.CurrentThread.CurrentUICulture
        ' Both names are lower-cased with the current UI culture, so the open archive cannot be
        ' added to itself whatever its letter case.
        If fileName.ToLower(cIx).Equals(archiveName.ToLower(cIx)) Then
            If bSilent = False Then
                ArchiveMessages.ShowError("Cannot add the current xip file")
            End If
        Else
            Dim z As ZipEntry
            z = New ZipEntry(fileName)
            ' The entry joins the list, and the header count is rewritten, only when the writer
            ' reports success. The count is narrowed to Short to match the 2-byte count the reader
            ' parses.
            If writer.Add(z) Then
                entryList.Add(z)
                writer.CloseHeaders(CShort(entryList.Count))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Extracts one entry by list index into mypath and returns whether it worked. For .ZIP, an
    ''' existing target prompts the user: Cancel returns False, No skips the file but returns True,
    ''' and any other answer overwrites it. Any other extension returns the default False.
    ''' </summary>
    Public Function Extract(index As Integer, mypath As String) As Boolean
        If String.Compare(System.IO.Path.GetExtension(archiveName), ".XIP", True) = 0 Then
            ' Passes index + 1 because GetEntryOffset counts positions from 1.
            Return reader.Extract(entryList, entryList(index), GetEntryOffset(index + 1), mypath)
        ElseIf String.Compare(System.IO.Path.GetExtension(archiveName), ".ZIP", True) = 0 Then
            Dim pass As String = "ZIP_PASSWORD_PLACEHOLDER"
            Using zipArchive As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(archiveName)
                Dim si As String = entryList(index).Name
                Dim z As Ionic.Zip.ZipEntry
                z = zipArchive.Item(si)

                If z.Encryption = EncryptionAlgorithm.None Then
                    Return False
                End If

                Dim fname As String = mypath + "\" + si
                Dim has_to_extract As Boolean = True
                If System.IO.File.Exists(fname) Then
                    Dim fresult As System.Windows.Forms.DialogResult
                    fresult = ArchiveMessages.ConfirmReplace(fname)
                    If fresult = Windows.Forms.DialogResult.Cancel Then
                        has_to_extract = False
                        Return False
                    ElseIf fresult = Windows.Forms.DialogResult.No Then
                        has_to_extract = False
                    Else
                    End If
                End If

                If has_to_extract Then
                    Try
                        ' Overwrite is silent because any replacement was already confirmed above;
                        ' an exception during extraction returns False.
                        z.ExtractWithPassword(mypath, ExtractExistingFileAction.OverwriteSilently, pass)
                    Catch
                        Return False
                    End Try
                End If

                Return True
            End Using
        End If
    End Function

    ''' <summary>
    ''' Extracts every entry into mypath. For .XIP this is the reader's sequential pass. For .ZIP,
    ''' each list entry except the placeholder is looked up by name in a freshly read archive.
    ''' Cancel at a replace prompt stops the loop but still returns True, No skips that file, and
    ''' any exception returns False.
    ''' </summary>
    Public Function ExtractAll(mypath As String) As Boolean
        If String.Compare(System.IO.Path.GetExtension(archiveName), ".XIP", True) = 0 Then
            Return reader.ExtractAll(entryList, mypath)
        ElseIf String.Compare(System.IO.Path.GetExtension(archiveName), ".ZIP", True) = 0 Then
            Dim pass As String = "ZIP_PASSWORD_PLACEHOLDER"
            Using zipArchive As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(archiveName)
                Try
                    For Each ent In entryList
                        Dim si As String = ent.Name
                        If ent.Name <> "maindir.tmp" Then
                            Dim z As Ionic.Zip.ZipEntry
                            z = zipArchive.Item(si)

                            If z.Encryption = EncryptionAlgorithm.None Then
                                Return False
                            End If

                            Dim fname As String = mypath + "\" + si
                            Dim has_to_extract As Boolean = True
                            If System.IO.File.Exists(fname) Then
                                Dim fresult As System.Windows.Forms.DialogResult
                                fresult = ArchiveMessages.ConfirmReplace(fname)
                                If fresult = Windows.Forms.DialogResult.Cancel Then
                                    has_to_extract = False
                                    Exit For
                                ElseIf fresult = Windows.Forms.DialogResult.No Then
                                    has_to_extract = False
                                Else
                                End If
                            End If

                            If has_to_extract Then
                                z.ExtractWithPassword(mypath, ExtractExistingFileAction.OverwriteSilently, pass)
                            End If
                        End If
                    Next
                Catch
                    Return False
                End Try

                Return True
            End Using
        End If
    End Function

    ''' <summary>
    ''' Only the file stream is closed; the entry list stays readable afterwards.
    ''' </summary>
    Public Sub Close()
        If Stream IsNot Nothing Then
            Stream.Close()
        End If
    End Sub



    ''' <summary>
    ''' Returns the live list field itself, so changes made through it alter later offset sums.
    ''' </summary>
    Public ReadOnly Property Entries() As List(Of ZipEntry)
        Get
            Return entryList
        End Get
    End Property

    Public Function CompressionMethod() As Byte
        Return writer.Method
    End Function

    ''' <summary>
    ''' Returns the list position of the first entry whose full stored name matches, ignoring case
    ''' under the current UI culture, or -1 if none does. Positions include the first list entry, so
    ''' they match the indexes used by Extract and XIP_Remove.
    ''' </summary>
    Public Function CheckFileExists(fileName As String) As Integer
        Dim cIx As System.Globalization.CultureInfo
        cIx = System.Threading.Thread.CurrentThread.CurrentUICulture

        Dim index As Integer = -1
        For Each z In entryList
            index += 1
            If z.Name.ToLower(cIx).Equals(fileName.ToLower(cIx)) Then
                Return index
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Removes entry index from the archive and from the list. The header offset is summed as in
    ''' GetEntryOffset, e.g. for index 2 it is 3 + (30 + n0 + c0) + (30 + n1 + c1). The list entry
    ''' is dropped whatever the writer returns, but the stored count is rewritten only after a
    ''' successful removal.
    ''' </summary>
    Public Sub XIP_Remove(index As Integer)
        Dim offset As Long = 3
        Dim i As Integer
        While i < index
            offset += 30 + entryList(i).NameLength + entryList(i).CompressedSize
            i += 1
        End While
        Dim bRemove As Boolean = writer.Remove(offset, entryList(index))
        entryList.RemoveAt(index)

        If bRemove Then
            writer.CloseHeaders(CShort(entryList.Count))
        End If
    End Sub

    ''' <summary>
    ''' Entries in archive order. Position i must match the i-th record in the file, because offsets
    ''' are summed over all earlier entries.
    ''' </summary>
    Dim entryList As List(Of ZipEntry)
    Dim reader As ZipReader
    Dim writer As ZipWriter
    Dim Stream As Stream
    Dim archiveName As String


    ''' <summary>
    ''' Set True only when a constructor finishes every step; the other members dereference fields
    ''' that only a successful constructor sets.
    ''' </summary>
    Public Valid As Boolean
    ''' <summary>
    ''' When True, errors are not shown by this class, but ZipReader shows its own errors
    ''' regardless.
    ''' </summary>
    Dim bSilent As Boolean

End Class

End Namespace
