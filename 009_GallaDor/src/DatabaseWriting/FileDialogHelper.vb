' Shows Windows Forms open and save dialogs and returns the picked path, trimmed and upper-cased,
' through a ByRef argument. PickDeviceDataFile and PickDdbFile each build a title, default
' extension and filter string, then pass a new OpenFileDialog to ShowOpenDialog, which does the
' actual display. ShowSaveDialog does the same for a caller-supplied SaveFileDialog.
' IsDriveAvailable and SplitFilePath are standalone path helpers.
Option Strict Off
Option Explicit On

Imports System
Imports System.IO
Imports DevComponents

Imports BRISATIXDbClassLibrary

Namespace DatabaseWriting
Module FileDialogHelper

#Region "Global variables"

    Public DeviceXml As JalvaNo

#End Region

    Function PickDeviceDataFile(ByRef p_xmlFilename As String) As Boolean
        PickDeviceDataFile = False

        p_xmlFilename = ""

        Dim l_strFilesDescr As String = "File XML,WDB,CDB,SDBX,PRLX,DLIX"
        Dim l_strDefFilename As String = ""
        Dim l_strDefExt As String = "XML"
        Dim l_strDefPath As String = ""
        Dim l_strFilters As String = "Device data files(*.XML)|*.XML|Display data files(*.WDB)|*.WDB|Calibration data files(*.CDB)|*.CDB|Menu data files(*.SDBX)|*.SDBX|Profile info files(*.PRLX)|*.PRLX|Device list(*.DLIX)|*.DLIX|"

        ' The literal ends with a trailing "|", which would leave an odd number of
        ' description/pattern parts, and the Filter setter rejects that, so the last character is
        ' dropped.
        l_strFilters = l_strFilters.Remove(l_strFilters.Length - 1) 'remove last |

        Using l_openfile As New System.Windows.Forms.OpenFileDialog

        ' The Using block disposes the dialog once ShowOpenDialog has copied the filename out, so
        ' the dialog must not be kept by the callee.
        PickDeviceDataFile = ShowOpenDialog(l_openfile, p_xmlFilename, l_strFilesDescr, l_strDefFilename, l_strDefExt, l_strDefPath, l_strFilters)
        End Using

    End Function

    Function PickDdbFile(ByRef p_xmlFilename As String) As Boolean
        PickDdbFile = False

        p_xmlFilename = ""

        Dim l_strFilesDescr As String = "Import from DDB"
        Dim l_strDefFilename As String = ""
        Dim l_strDefExt As String = "DDB"
        Dim l_strDefPath As String = ""
        Dim l_strFilters As String = "Device Data Files(*.DDB)|*.DDB"

        Using l_openfile As New System.Windows.Forms.OpenFileDialog

        PickDdbFile = ShowOpenDialog(l_openfile, p_xmlFilename, l_strFilesDescr, l_strDefFilename, l_strDefExt, l_strDefPath, l_strFilters)
        End Using

    End Function
    Function ShowSaveDialog(ByRef p_savefile As System.Windows.Forms.SaveFileDialog, ByRef p_filename As String, ByVal p_FilesDescr As String, ByVal p_DefFilename As String, ByVal p_DefExt As String, ByVal p_DefPath As String, ByVal p_Filters As String) As Boolean
        ' Any exception, such as a rejected Filter string, jumps to ErrorFilePath, which blanks
        ' p_filename and leaves the return value at its default False.
        On Error GoTo ErrorFilePath
        p_savefile.InitialDirectory = p_DefPath
        p_savefile.FileName = p_DefFilename
        p_savefile.Title = p_FilesDescr
        p_savefile.DefaultExt = p_DefExt
        p_savefile.Filter = p_Filters
        ' The DialogResult is not read, so success is judged only by whether FileName is
        ' non-blank. A cancel with an empty default filename therefore returns False.
        p_savefile.ShowDialog()

        If Trim(p_savefile.FileName) <> "" Then
            ' Callers receive an upper-cased path, so any later comparisons must use upper-case
            ' names.
            p_filename = UCase(Trim(p_savefile.FileName))

            ShowSaveDialog = True
        Else

            p_filename = UCase(Trim(p_savefile.FileName))

            ShowSaveDialog = False
        End If

ExitFilePath:
        Exit Function

ErrorFilePath:

        ' Nel caso di errore 
        p_filename = ""
        Resume ExitFilePath

    End Function
    Function IsDriveAvailable(ByVal p_drive As String) As Boolean

        IsDriveAvailable = False

        Dim l_Drive As System.IO.DriveInfo

        For Each l_Drive In My.Computer.FileSystem.Drives()

            ' Drive names carry a trailing backslash, so "C:\" becomes "C:" and matches a p_drive
            ' of "C:".
            If Replace(l_Drive.Name, "\", "") = p_drive Then
                IsDriveAvailable = True
                Exit Function
            End If

        Next l_Drive

    End Function
    Sub SplitFilePath(ByRef p_path As String, ByRef p_DirPath As String, ByRef p_Filename As String, ByRef p_Ext As String, ByRef p_readOnly As Boolean)

        ' For "C:\A\B.xml" these calls give "C:\A", "B.xml" and ".xml".
        p_DirPath = Path.GetDirectoryName(p_path)
        p_Filename = Path.GetFileName(p_path)
        p_Ext = Path.GetExtension(p_path)
        p_Ext.TrimStart(".")


    End Sub

    Function ShowOpenDialog(ByRef p_openfile As System.Windows.Forms.OpenFileDialog, ByRef p_filename As String, ByVal p_FilesDescr As String, ByVal p_DefFilename As String, ByVal p_DefExt As String, ByVal p_DefPath As String, ByVal p_Filters As String) As Boolean
        On Error GoTo ErrorFilePath
        p_openfile.InitialDirectory = p_DefPath
        p_openfile.FileName = p_DefFilename
        p_openfile.Title = p_FilesDescr
        p_openfile.DefaultExt = p_DefExt
        p_openfile.Filter = p_Filters
        ' As in ShowSaveDialog, the result of ShowDialog is ignored and only the FileName text
        ' decides the outcome.
        p_openfile.ShowDialog()

        If Trim(p_openfile.FileName) <> "" Then
            p_filename = UCase(Trim(p_openfile.FileName))

            ShowOpenDialog = True
        Else

            p_filename = UCase(Trim(p_openfile.FileName))

            ShowOpenDialog = False
        End If

ExitFilePath:
        Exit Function

ErrorFilePath:

        ' Nel caso di errore 
        p_filename = ""
        Resume ExitFilePath

    End Function

End Module
End Namespace
