Imports System.IO

Public Module FileModule

    ' API To Get Complete Dll Module Path
    Private Declare Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As IntPtr
    Private Declare Function GetProcAddress Lib "kernel32.dll" (ByVal hModule As IntPtr, ByVal lpProcName As String) As UIntPtr
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As IntPtr) As Boolean

    ''' <summary>
    ''' An existing folder is not an error; any failure is swallowed.
    ''' </summary>
    Public Sub SafeMakeDir(ByVal cartella As String)

        Try

            ' Se non esiste crealo
            My.Computer.FileSystem.CreateDirectory(cartella)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Errors are swallowed, and a missing file is not an error.
    ''' </summary>
    Public Sub SafeKill(ByVal Filename As String)
        Try

            File.Delete(Filename)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Splits a path into folder, bare name and extension, dropping the leading dot. For example,
    ''' "C:\dir\a.txt" gives "C:\dir", "a", "txt". A blank input or invalid path characters give
    ''' three empty strings.
    ''' </summary>
    Public Sub Split_FileName_Into_Parts(ByVal nome_completo_in As String, ByRef Percorso As String, ByRef FILEname As String, ByRef Estensione As String)

        nome_completo_in = Trim(nome_completo_in)

        If nome_completo_in = "" Then
            Percorso = ""
            FILEname = ""
            Estensione = ""
            Exit Sub
        End If

        Try
            Percorso = Path.GetDirectoryName(nome_completo_in)
            Estensione = Path.GetExtension(nome_completo_in)
            FILEname = Path.GetFileNameWithoutExtension(nome_completo_in)
        Catch ex As Exception
            Percorso = ""
            FILEname = ""
            Estensione = ""
            Exit Sub
        End Try

        ' A lone "." is left as it is; only longer extensions lose the dot.
        If Len(Estensione) > 1 Then
            If Left(Estensione, 1) = "." Then
                Estensione = Right(Estensione, Len(Estensione) - 1)
            End If
        End If

    End Sub

    Public Function GetTemporaryDirectory() As String
        ' Returns the path to the temporary directory
        Return Path.GetTempPath()
    End Function

    ''' <summary>
    ''' In VB, Nothing = "" is True, so a Nothing input also returns "".
    ''' </summary>
    Public Function GetFileNameWithoutExtension_WithEmptyStringCheck(ByVal nome_completo_in As String) As String
        If nome_completo_in = "" Then
            Return ""
        Else
            Return Path.GetFileNameWithoutExtension(nome_completo_in)
        End If
    End Function

    ''' <summary>
    ''' Same as GetFileExtWithoutDot but upper-cased. For example, "a.txt" gives "TXT".
    ''' </summary>
    Public Function GetExtension(ByVal FileName As String) As String
        If FileName = "" Then
            Return ""
        Else
            Dim myEsten As String = Path.GetExtension(FileName)
            If Len(myEsten) > 1 Then
                If Left(myEsten, 1) = "." Then
                    myEsten = Right(myEsten, Len(myEsten) - 1)
                End If
            End If
            Return UCase(myEsten)
        End If
    End Function

    ''' <summary>
    ''' Invalid path characters return "" instead of throwing.
    ''' </summary>
    Public Function GetPath(ByVal filename As String) As String
        Try
            GetPath = Path.GetDirectoryName(filename)
        Catch ex As Exception
            GetPath = ""
        End Try
    End Function

    ''' <summary>
    ''' The comparison ignores case and surrounding spaces.
    ''' </summary>
    Public Function AvailableDrive(ByVal drive As String) As Boolean

        For Each mydrive In My.Computer.FileSystem.Drives
            Dim temp_drive As String = mydrive.Name
            SostituisciStringa(temp_drive, "\", "")
            If (temp_drive.ToUpper.Trim = drive.ToUpper.Trim) Then
                AvailableDrive = True
                Exit Function
            End If
        Next

        AvailableDrive = False
        Exit Function

    End Function

    ''' <summary>
    ''' Deletes the files of each subfolder, recurses into it, then deletes the folder's own files
    ''' and removes the folder itself last. RmDir only removes an empty folder, which is why it
    ''' comes after the recursion. The first subfolder that fails stops the walk and returns False,
    ''' leaving whatever was already deleted gone.
    ''' </summary>
    Public Function DeleteTree(ByVal BaseFolder As String) As Boolean
        Dim FName As String
        Dim FolderName As String
        Dim Ret As Boolean

        Ret = False

        Try
            For Each FolderName In Directory.GetDirectories(BaseFolder)   ' Explore subfolders recursively
                For Each FName In Directory.GetFiles(FolderName)          ' Delete files for current subfolder
                    My.Computer.FileSystem.DeleteFile(FName)
                Next
                Ret = DeleteTree(FolderName)                   ' Recursive delete subfolders of this folder
                If Ret = False Then
                    Return Ret
                End If
            Next

            For Each FName In Directory.GetFiles(BaseFolder)  ' Delete remaining files
                My.Computer.FileSystem.DeleteFile(FName)
            Next

            RmDir(BaseFolder)  ' Delete the current folder
            Ret = True
        Catch ex As Exception
            Ret = False
        End Try
        Return Ret

    End Function

    ''' <summary>
    ''' File.Delete does not throw for a missing file, so that case also returns True.
    ''' </summary>
    Public Function File_SafeDelete(ByVal NomeCompletoFile As String) As Boolean
        Try
            File.Delete(NomeCompletoFile)
            File_SafeDelete = True
        Catch ex As Exception
            File_SafeDelete = False
        End Try
    End Function

    ''' <summary>
    ''' With overwriteflag False, an existing target makes the copy fail and return False.
    ''' </summary>
    Public Function File_SafeCopy(ByVal NomeSorgente As String, ByVal NomeTarget As String, ByVal overwriteflag As Boolean) As Boolean
        Try
            File.Copy(NomeSorgente, NomeTarget, overwriteflag)
            File_SafeCopy = True
        Catch ex As Exception
            File_SafeCopy = False
        End Try
    End Function

    ''' <summary>
    ''' Throws for a missing file. Returns Nothing when the file has no version resource.
    ''' </summary>
    Public Function GetFileVersion(ByVal myfile As String) As String
        Return System.Diagnostics.FileVersionInfo.GetVersionInfo(myfile).FileVersion
    End Function

    ''' <summary>
    ''' Checks only the path character set, so separators and drive colons pass. Nothing gives
    ''' False.
    ''' </summary>
    Public Function IsValidFileNameOrPath(ByVal name As String) As Boolean
        'Determines if the name Is Not acceptable To the OS.
        If name Is Nothing Then
            IsValidFileNameOrPath = False
            Exit Function
        End If

        For Each badChar As Char In Path.GetInvalidPathChars
            If InStr(name, badChar) > 0 Then
                IsValidFileNameOrPath = False
                Exit Function
            End If
        Next
        IsValidFileNameOrPath = True
    End Function

    ''' <summary>
    ''' Checks against the file-name set, so path separators make the name invalid. An empty string
    ''' has no characters and is accepted.
    ''' </summary>
    Public Function FilenameIsAValidWindowsFileName(ByVal fileName As String) As Boolean
        Dim invalidChars() As Char = Path.GetInvalidFileNameChars()
        Dim specifiedChars() As Char
        Dim invalidSpecifiedChars() As Char
        Dim Block_Found As Boolean = False

        If fileName Is Nothing Then
            Return False
        End If

        Try

            specifiedChars = fileName.ToCharArray()

            invalidSpecifiedChars = specifiedChars.Intersect(invalidChars).ToArray

            Block_Found = invalidSpecifiedChars.Any

            Return (Block_Found = False)

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Opening with FileShare.None fails if any other handle on the file is open. Any failure at
    ''' all reports True, so a missing file, a missing folder or denied access also count as "in
    ''' use".
    ''' </summary>
    Public Function FileIsInUse(ByVal filename As String) As Boolean

        Dim fs As FileStream

        ' Set the return value of the method to false initially:
        FileIsInUse = False

        Try

            fs = File.Open(filename, FileMode.Open, FileAccess.Read, FileShare.None)

            ' Close and dispose the FileStream object:
            fs.Close()
            fs.Dispose()

            ' If the execution path comes to this point, it means that
            ' the file exists and is not locked.
            Return FileIsInUse

            ' NOTE: Catch the blocks from most specific
            ' exception to least specific exception (i.e. never
            ' change Catch blocks into the order shown here) ...

        Catch ioex As IOException
            ' If execution comes to this point, it would mean that an
            ' IOException has occurred
            ' For file access issues this exception is thrown:
            '    System.IO.FileNotFoundException (derives from IOException)
            '     or System.IO.DirectoryNotFoundException (also derives from IOException)
            '     for a file that cannot be found or access issues
            ' If the file is being used by another process, then the
            ' exception will be a: System.IO.IOException (generic)

            ' It would imply that the file is being written to, or locked, and therefore not available
            With ioex
                FileIsInUse = True
            End With

        Catch ex As Exception
            ' If execution comes to this point, a general exception has
            ' occurred, make sure you also handle that scenario

            FileIsInUse = True

        End Try

        Return FileIsInUse

    End Function

    ''' <summary>
    ''' Files are copied before subfolders, and each subfolder's target is created before its
    ''' recursion. That is why the parent check passes at every deeper level. With Overwrite False,
    ''' existing target files are skipped silently rather than raising.
    ''' </summary>
    Public Sub CopyDirectory(ByVal SourcePath As String, ByVal DestPath As String, Optional ByVal Overwrite As Boolean = False)
        Dim SourceDir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(SourcePath)
        Dim DestDir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(DestPath)

        ' the source directory must exist, otherwise throw an exception
        If SourceDir.Exists Then

            ' if destination SubDir's parent SubDir does not exist throw an exception
            If Not DestDir.Parent.Exists Then
                Throw New System.IO.DirectoryNotFoundException _
                        ("Destination directory does not exist: " + DestDir.Parent.FullName)
            End If

            If Not DestDir.Exists Then
                DestDir.Create()
            End If

            ' copy all the files into the new destination
            For Each file As System.IO.FileInfo In SourceDir.GetFiles
                If Overwrite = True Then
                    file.CopyTo(IO.Path.Combine(DestDir.FullName, file.Name), True)
                Else
                    If Not IO.File.Exists(IO.Path.Combine(DestDir.FullName, file.Name)) Then
                        file.CopyTo(IO.Path.Combine(DestDir.FullName, file.Name), False)
                    End If
                End If
            Next

            ' recursively call the Copy procedure for each SubDir
            For Each dir As System.IO.DirectoryInfo In SourceDir.GetDirectories
                CopyDirectory(dir.FullName, IO.Path.Combine(DestDir.FullName, dir.Name), Overwrite)
            Next

        Else
            Throw New System.IO.DirectoryNotFoundException("Source directory does not exist: " + SourceDir.FullName)
        End If

    End Sub

    Public Function GetFileExtWithoutDot(ByVal sFile As String) As String

        If sFile = "" Then
            Return ""
        Else
            Dim sEstensione As String = Path.GetExtension(sFile)

            If Len(sEstensione) > 1 Then
                If Left(sEstensione, 1) = "." Then
                    sEstensione = Right(sEstensione, Len(sEstensione) - 1)
                End If
            End If

            Return sEstensione
        End If

    End Function

    Public Function GetFileAndExt(ByVal sFile As String) As String
        Return Path.GetFileName(sFile)
    End Function

    ''' <summary>
    ''' Any error reports False, meaning not read-only.
    ''' </summary>
    Public Function IsFileReadOnly(ByVal FileName As String) As Boolean
        Dim myfileinfo As FileInfo

        Try
            myfileinfo = New FileInfo(FileName)
            Return myfileinfo.IsReadOnly
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function OldEcbClientDll() As Boolean
        Dim S() As String
        ' Indicates if you have an old ecbclientdll.dll
        OldEcbClientDll = True
        Dim DllFullPath As String = Loaded_DLL_FullPath("ecbclientdll.dll")
        Dim Vers As String = ""
        If DllFullPath <> "" Then Vers = GetFileVersion(DllFullPath)
        If Vers <> "" Then
            Try
                S = Split(Vers, ".")
                If Val(S(0)) > 2 Then
                    OldEcbClientDll = False
                End If
            Catch e As Exception
            End Try
        End If
    End Function

    ''' <summary>
    ''' LoadLibrary makes sure the module is present in the process before the module list is read.
    ''' FreeLibrary then releases only the reference taken here. The name is compared with the
    ''' lower-cased module name, so dllname must be passed in lower case to match. Returns "" when
    ''' loading fails, nothing matches, or an error occurs.
    ''' </summary>
    Public Function Loaded_DLL_FullPath(ByVal dllname As String) As String

        Loaded_DLL_FullPath = ""

        Try

            ' IMPORTO LE FUNZIONI
            ' Recupero la dll
            Dim DLLModulePtr As IntPtr = LoadLibrary(dllname)

            If (DLLModulePtr <> IntPtr.Zero) Then
                Dim DLLModules As New List(Of TorriRix.Module)

                DLLModules = TorriRix.DllModules.CollectModules(Process.GetCurrentProcess())

                For Each miodll As TorriRix.Module In DLLModules
                    If miodll.ModuleName.ToLower = dllname Then
                        Loaded_DLL_FullPath = Path.Combine(miodll.ModulePath, miodll.ModuleName)
                        Exit For
                    End If
                Next

                FreeLibrary(DLLModulePtr)
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Matches the encoding name ignoring case. Falls back to ASCII when nothing matches, so
    ''' callers never get Nothing.
    ''' </summary>
    Public Function GetEncodingFromName(ByVal encodingName As String) As Text.Encoding

        For Each encodingInfo As Text.EncodingInfo In Text.Encoding.GetEncodings
            Dim encoding As Text.Encoding = encodingInfo.GetEncoding

            If String.Compare(encodingInfo.Name, encodingName, True) = 0 Then
                Return encoding
            End If
        Next

        Return Text.Encoding.ASCII

    End Function

    ''' <summary>
    ''' Falls back to ASCII when no installed encoding has the code page.
    ''' </summary>
    Public Function GetEncodingNameFromCodePage(ByVal encodingCodePage As Integer) As Text.Encoding

        For Each encodingInfo As Text.EncodingInfo In Text.Encoding.GetEncodings
            Dim encoding As Text.Encoding = encodingInfo.GetEncoding

            If encodingInfo.CodePage = encodingCodePage Then
                Return encoding
            End If
        Next

        Return Text.Encoding.ASCII

    End Function

    Public Enum PathType
        Locale
        Mappato
        Rete
        Sconosciuto
        ' A local path: the file is opened where it is, without a copy in the service folder.
        relativePathType = Locale
    End Enum

    ''' <summary>
    ''' The "\\" test must come before GetPathRoot, so UNC paths are reported as network paths
    ''' rather than by drive type. Relative paths (empty root), removable or optical drives, Nothing
    ''' and any error all give Sconosciuto.
    ''' </summary>
    Public Function GetPathType(filePath As String) As PathType
        Try
            'Verifica se il percorso è una rete
            If filePath.StartsWith("\\") Then
                Return PathType.Rete
            End If

            'Ottieni la radice del percorso
            Dim root As String = System.IO.Path.GetPathRoot(filePath)
            If String.IsNullOrEmpty(root) Then
                Return PathType.Sconosciuto
            End If

            'Ottieni informazioni sul drive
            Dim driveInfo As New DriveInfo(root)

            'Determina il tipo di percorso
            Select Case driveInfo.DriveType
                Case DriveType.Fixed
                    Return PathType.Locale
                Case DriveType.Network
                    Return PathType.Mappato
                Case Else
                    Return PathType.Sconosciuto
            End Select
        Catch ex As Exception
            Return PathType.Sconosciuto
        End Try
    End Function

    ''' <summary>
    ''' For example, " txt " gives ".TXT", and an empty or Nothing input stays "".
    ''' </summary>
    Public Function AddStartingDotToExtensionIfMissingAndConvertToUpperCase(ByVal myExtension As String) As String
        Dim newext As String

        ' Assicura che sia almeno una stringa vuota
        myExtension = StringaNonNull(myExtension)

        ' Elimina eventuali spazi
        myExtension = myExtension.Trim()

        ' Converte in maiuscolo
        myExtension = myExtension.ToUpper()

        If myExtension = "" Then Return ""

        If myExtension.StartsWith(".") Then
            newext = myExtension
        Else
            newext = "." & myExtension
        End If

        Return newext

    End Function

    ''' <summary>
    ''' Trim("."c) strips dots at both ends. For example, " .txt. " gives "TXT".
    ''' </summary>
    Public Function RemoveStartingDotToExtensionIfPresentAndConvertToUpperCase(ByVal myExtension As String) As String
        Dim newext As String

        ' Assicura che sia almeno una stringa vuota
        myExtension = StringaNonNull(myExtension)

        ' Elimina eventuali spazi
        myExtension = myExtension.Trim()

        ' Converte in maiuscolo
        myExtension = myExtension.ToUpper()

        If myExtension = "" Then Return ""

        If myExtension.StartsWith(".") Then
            newext = myExtension.Trim("."c)
        Else
            newext = myExtension
        End If

        Return newext

    End Function


End Module
