' Builds file paths for the profile template databases under the installation folder and for each
' user's profile database under the data folder, in both the .PDBX and the older .PDB form. Folder
' roots come from Folders.
Option Explicit On

Imports System.IO.File

Public Module ProfileModule
    '
    Public Structure Profiledata
        Dim nameP As String
        Dim descriptionP As String
        Dim dateP As Date
    End Structure
    '
    Public Function GetXMLProfileSettingsTemplateDatabaseName() As String
        GetXMLProfileSettingsTemplateDatabaseName = Folders.GET_Directory_Installation_ECT("") + "\Templates\Template.PDBX"
    End Function

    Public Function GetPDBProfileSettingsTemplateDatabaseName() As String
        GetPDBProfileSettingsTemplateDatabaseName = Folders.GET_Directory_Installation_ECT("") + "\Templates\Template.PDB"
    End Function

    Public Function GetNameProfileDatabase(ByVal username As String) As String
        ' The whole path is upper-cased and trimmed, so user op1 gives a path ending in
        ' \USER\OP1.USR\OP1.PDBX.
        GetNameProfileDatabase = Trim(UCase(Folders.GET_Directory_Data_ECT("") + "\USER\" + username + ".USR\" + username + ".PDBX"))
    End Function

    Public Function GetNameProfileDatabase_VecchioFormatoPDB(ByVal username As String) As String
        GetNameProfileDatabase_VecchioFormatoPDB = Trim(UCase(Folders.GET_Directory_Data_ECT("") + "\USER\" + username + ".USR\" + username + ".PDB"))
    End Function

End Module
