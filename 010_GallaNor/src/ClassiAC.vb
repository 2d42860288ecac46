Imports System.IO
Imports System.Windows.Forms
Imports LandaVik.StringModule

''' <summary>
''' Tracks the smallest and largest value passed to Add. Until a value is added, GetMin returns
''' Double.MaxValue and GetMax returns Double.MinValue, so the minimum is larger than the
''' maximum.
''' </summary>
Public Class MinMaxClass
   Sub New()
      MyBase.New()
      minimo = System.Double.MaxValue
      massimo = System.Double.MinValue
   End Sub
   Private minimo As Double
   Private massimo As Double
   Public Function GetMin() As Double
      Return minimo
   End Function
   Public Function GetMax() As Double
      Return massimo
   End Function
   Public Sub Add(ByVal value As Double)
      If value > massimo Then massimo = value
      If value < minimo Then minimo = value
   End Sub
End Class
' Represents an item of a most recently used list.
Public Class MRU
   ' The application name. We put MRU list entries
   ' in the registry under this name.
   Private m_ApplicationName As String

   ' The File menu that should hold the MRU list.
   Private m_FileMenu As ToolStripMenuItem

   ' The maximum number of entries allowed.
   Private m_NumEntries As Integer

   ' The list of MRUs.
   Private m_FilesList As Collection

   ' Create a MRU list.
   Public Sub New(ByVal application_name As String, ByVal file_menu As ToolStripMenuItem, ByVal num_entries As Integer)
      MyBase.New()
      m_ApplicationName = application_name
      m_FileMenu = file_menu
      m_NumEntries = num_entries

      ' Create the initial list of MRU files.
      m_FilesList = New Collection

      ' Read the MRU list from the registry.
      LoadMRUList()

      ' Add the MRU list to the File menu.
      UpdateFileMenu()
   End Sub

   ' Read the MRU files from the registry.
   Private Sub LoadMRUList()
      ' With no application name nothing is read and the list starts empty.
      If m_ApplicationName Is Nothing Then Exit Sub
      If m_ApplicationName = "" Then Exit Sub
      Dim i As Integer
      Dim file_name As String

      ' Empty slots are skipped, not treated as the end of the list. A name stored twice would
      ' raise an error here, since Collection keys must be unique.
      For i = 1 To m_NumEntries
         file_name = GetSetting(m_ApplicationName, _
             "MruList", _
             "FileName" & CStr(i), "")
         If file_name.Length > 0 Then _
             m_FilesList.Add(file_name, file_name)
      Next i
   End Sub

   ' Write the MRU files into the registry.
   Private Sub SaveMRUList()
      ' With no application name nothing is written.
      If m_ApplicationName Is Nothing Then Exit Sub
      If m_ApplicationName = "" Then Exit Sub
      Dim i As Integer

      ' Empty the key.
      If GetSetting(m_ApplicationName, "MruList", "FileName1", "").Length > 0 Then
         DeleteSetting(m_ApplicationName, "MruList")
      End If

      ' Write the entries into the key.
      For i = 1 To m_FilesList.Count
         SaveSetting(m_ApplicationName, "MruList", _
             "FileName" & i, CType(m_FilesList.Item(i), String))
      Next i
   End Sub

   ' Update the File menu to show the MRU files.
   Private Sub UpdateFileMenu()
      Dim i As Integer

      ' Remove any existing MRU menu items.
      m_FileMenu.DropDownItems.Clear()

      ' If there are any files in the list, add the menu items.
      If m_FilesList.Count > 0 Then

         ' Add the MRU items to the File menu.
         Dim new_item As New ToolStripMenuItem
         Dim conto As Integer = m_FilesList.Count

         For i = 1 To conto
            ' Tag holds the 1-based Collection index that MRUMenuItem_Click reads back, so the
            ' menu must be rebuilt whenever the list order changes.
            new_item = New ToolStripMenuItem("&" & i & " " & FileTitle(CType(m_FilesList.Item(i), String)), Nothing, AddressOf MRUMenuItem_Click) With {.Tag = i}
            m_FileMenu.DropDownItems.Add(new_item)
         Next i
      End If
   End Sub

   Public Function FileTitle(ByVal fullname As String) As String
      Return GetFileAndExt(fullname)
   End Function

   Public Function GetFileAndExt(ByVal sFile As String) As String
      Return My.Computer.FileSystem.GetFileInfo(sFile).Name

   End Function
   Private Function GetFilenamePath(ByVal fullname As String) As String
      Try
         Return My.Computer.FileSystem.GetFileInfo(fullname).DirectoryName
      Catch ex As Exception
         SuperDebugPrint("catch: " & ex.Message)
         Return ""
      End Try
   End Function


   ' Make the File menu display the item that
   ' was selected.
   Private Sub MRUMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim clicked_item As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
      ' Open the file.
      RaiseEvent OpenFile(CType(m_FilesList.Item(CInt(clicked_item.Tag)), String))
   End Sub

   ' Add a file to the most recently used list.
   Public Sub Add(ByVal file_name As String)
      Dim i As Integer = GetFileIndex(file_name)

      ' If the file is already in the list, remove it.
      If (i >= 0) Then m_FilesList.Remove(i + 1)

      ' If the file name is not in the list, add it.
      If Not m_FilesList.Contains(file_name) Then
         ' Add the file to the list.
         If m_FilesList.Count > 0 Then
            ' Keys equal the file names, so passing the first item's value as Before inserts
            ' the new name at the top.
            m_FilesList.Add(file_name, file_name, _
               m_FilesList.Item(1))
         Else
            m_FilesList.Add(file_name, file_name, Nothing)
         End If

         ' Remove the last item
         ' if we have too many entries.
         If (m_FilesList.Count > m_NumEntries) Then
            m_FilesList.Remove(m_FilesList.Count)
         End If

         ' Update the File menu.
         UpdateFileMenu()
         ' The registry is rewritten only when the list changed.
         SaveMRUList()
      End If
   End Sub

   ' Return the index associated with this file, if present.
   ' Return -1 if the file is not present.
   Private Function GetFileIndex(ByVal file_name As String) As Integer
      Dim i As Integer = m_FilesList.Count - 1

      For i = 0 To m_FilesList.Count - 1
         If String.Equals(CType(m_FilesList.Item(i + 1), String), _
             file_name, StringComparison.OrdinalIgnoreCase) Then Return i
      Next i
      Return -1
   End Function

   ' Remove this item from the list if it is present.
   Public Sub Remove(ByVal file_name As String)
      Dim i As Integer = GetFileIndex(file_name)

      ' If we found the file, remove it.
      If (i >= 0) Then
         m_FilesList.Remove(i + 1)

         ' Update the File menu.
         UpdateFileMenu()
         SaveMRUList()
      End If
   End Sub

   ' Raised when a file is chosen from the MRU File List.
   Public Event OpenFile(ByVal nomefile As String)

End Class
