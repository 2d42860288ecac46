Imports System.Runtime.InteropServices

Namespace ShellIcons
''' <summary>
''' <see cref="http://www.pinvoke.net/default.aspx/Structures/SHFILEINFO.html"/>
''' </summary>
Friend Class ShellIconHelper

    Public Shared Function GetFileTypeName(ByVal path As String) As String
        Dim fileType As String
        Dim shfi As New ShellFileInfo
        ' Pre-filled to the 80 characters set by SizeConst on TypeName.
        shfi.TypeName = New String(" "c, 80)
        ' With SHGFI_USEFILEATTRIBUTES the shell works from the name and the given attributes, so
        ' the file need not exist. A failing call gives "".
        If (SHGetFileInfo(path, 0, shfi, Marshal.SizeOf(shfi), SHGFI_TYPENAME Or SHGFI_USEFILEATTRIBUTES) <> 0) Then
            fileType = shfi.TypeName.Trim()
        Else
            fileType = ""
        End If
        Return fileType
    End Function

    Public Shared Function GetFileIcon(ByVal path As String, ByVal large As Boolean, ByVal linkOverlay As Boolean) As Drawing.Image
        Dim key As String = ""
        key = GetIconCache(path)
        ' Large and small icons are cached apart, under the same key.
        If large AndAlso m_cache.LargeIcons.Images.ContainsKey(key) Then Return m_cache.LargeIcons.Images(key)
        If Not large AndAlso m_cache.SmallIcons.Images.ContainsKey(key) Then Return m_cache.SmallIcons.Images(key)
        Dim fileIcon = GetIcon(path, large, linkOverlay)
        If fileIcon IsNot Nothing Then
            Dim bitmap As Bitmap = fileIcon.ToBitmap()
            If large Then
                m_cache.LargeIcons.Images.Add(key, bitmap)
            Else
                m_cache.SmallIcons.Images.Add(key, bitmap)
            End If
            Return bitmap
        End If
        Return Nothing
    End Function

    Private Shared Function GetIconCache(ByVal path As String) As String
        Dim key As String = ""
        ' Keys by extension, so all files of one type share one image. Exe and lnk files are keyed
        ' by full path, and paths without an extension get one fixed key for folders and another for
        ' files. A path that exists nowhere keeps an empty key, so all such paths share one slot
        ' per size.
        If IO.File.Exists(path) OrElse IO.Directory.Exists(path) Then
            Dim file As New IO.FileInfo(path)
            key = file.Extension
            If String.IsNullOrEmpty(key) Then
                Try
                    If ((file.Attributes And IO.FileAttributes.Directory) <> 0) Then
                        key = "5EEB255733234c4dBECF9A128E896A1E"
                    Else
                        key = "F9EB930C78D2477c80A51945D505E9C4"
                    End If
                Catch
                End Try
            ElseIf (key.Equals(".exe", StringComparison.InvariantCultureIgnoreCase) OrElse key.Equals(".lnk", StringComparison.InvariantCultureIgnoreCase)) Then
                key = file.FullName
            End If
        End If
        Return key
    End Function

    Private Shared Function GetIcon(ByVal path As String, ByVal large As Boolean, ByVal linkOverlay As Boolean) As System.Drawing.Icon
        Dim shfi As New ShellFileInfo()
        ' 0 is used for a large icon and 1 for a small one.
        Dim flags = If(large, 0, 1)
        flags = flags Or SHGFI_ICON
        ' Makes the shell draw the link overlay on the icon.
        If linkOverlay Then flags = flags Or SHGFI_LINKOVERLAY
        If SHGetFileInfo(path, FILE_ATTRIBUTE_NORMAL, shfi, Marshal.SizeOf(shfi), flags) <> 0 Then
            Dim iconPtr As IntPtr = shfi.IconHandle
            If iconPtr <> IntPtr.Zero Then
                Dim fileIcon As System.Drawing.Icon = CType(System.Drawing.Icon.FromHandle(iconPtr).Clone(), System.Drawing.Icon)
                DestroyIcon(iconPtr)
                Return fileIcon
            End If
        End If
        Return Nothing
    End Function

#Region " P/Invoke "

    ''' <summary>
    ''' Field order and sizes are passed to SHGetFileInfo as they stand, so they must not be
    ''' reordered or resized.
    ''' </summary>
    Private Structure ShellFileInfo
        Public IconHandle As IntPtr                     ' : handle to the icon that represents the file 
        Public IconIndex As Integer                     ' : index of the icon image within the system image list 
        Public Attributes As Integer                    ' : SFGAO_ flags 
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)>
        Public DisplayName As String                    ' : Display name (or path name) of the file 
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)>
        Public TypeName As String                       ' : File type name 
    End Structure

    <DllImport("shell32.dll", EntryPoint:="SHGetFileInfo")>
    Private Shared Function SHGetFileInfo(ByVal pszPath As String,
                                          ByVal dwFileAttributes As Integer,
                                          ByRef psfi As ShellFileInfo,
                                          ByVal cbFileInfo As Integer,
                                          ByVal uFlags As Integer
                                          ) As Integer
    End Function

    <DllImport("user32", EntryPoint:="DestroyIcon")>
    Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

#End Region

    Private Class IconImageLists
        ''' <summary>
        ''' 32-bit depth keeps the alpha channel of the shell icons.
        ''' </summary>
        Public SmallIcons As New ImageList() With {.ColorDepth = ColorDepth.Depth32Bit, .ImageSize = SystemInformation.SmallIconSize}
        Public LargeIcons As New ImageList() With {.ColorDepth = ColorDepth.Depth32Bit, .ImageSize = SystemInformation.IconSize}
    End Class

    ''' <summary>
    ''' One cache shared by all callers for the life of the process, never cleared.
    ''' </summary>
    Private Shared m_cache As New IconImageLists

#Region "Constants"

    Private Const SHGFI_ICON As Integer = &H100                 ' get icon 
    Private Const SHGFI_TYPENAME As Integer = &H400             ' get type name 
    Private Const SHGFI_USEFILEATTRIBUTES As Integer = &H10     ' use passed dwFileAttribute 
    Private Const SHGFI_LINKOVERLAY As Integer = &H8000         ' put a link overlay on icon 
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

    Private Const MAX_PATH As Integer = 260

#End Region

End Class
End Namespace
