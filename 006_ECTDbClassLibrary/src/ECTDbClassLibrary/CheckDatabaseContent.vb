' Holds a snapshot of the currently loaded database state, handed in once at construction and read
' back through getter functions. The constructor assigns from its ByRef parameters but never
' writes to them, so the caller's variables do not change when this object is built. The DataSet
' is a reference type, so the object and the caller share the same DataSet instance rather than
' separate copies.
Imports System.Data
Imports LandaVik.VersionModule

Namespace ECTDbClassLibrary

Public Class CheckDatabaseContent

    Private m_MyJalvaNo As JalvaNo

    Public Function Get_CurrentLoadedDbDataSet() As DataSet
        Return m_CurrentLoadedDbDataSet
    End Function

    Public Function Get_CurrentLoadedDbDataSet_FileVers() As ECTVersion
        Return m_CurrentLoadedDbDataSet_FileVers
    End Function


    Private m_extern_UltimoIndicelingua As Integer
    ''' <summary>
    ''' Set only by the constructor and returned unchanged by Get_CurrentLoadedDbDataSet_FileVers.
    ''' </summary>
    Private m_CurrentLoadedDbDataSet_FileVers As ECTVersion ' for (possible) internally global shared file
    Private m_CurrentLoadedDbDataSet As DataSet 'il db in memoria/ram letto dal db in scrittura

    Private m_extern_ModificaInizialeContenuto As Boolean
    Public Function Get_extern_ModificaInizialeContenuto() As Boolean
        Return m_extern_ModificaInizialeContenuto
    End Function

    Private m_extern_ModificaInizialeContenuto_string As String
    Public Function Get_extern_ModificaInizialeContenuto_string() As String
        Return m_extern_ModificaInizialeContenuto_string
    End Function

    ''' <summary>
    ''' The stored values are fixed at construction, because there are no setters. To reflect a
    ''' later state, build a new instance.
    ''' </summary>
    Public Sub New(ByVal IN_JalvaNoObj As JalvaNo,
                   ByVal IN_extern_UltimoIndicelingua As Integer,
                   ByVal IN_CurrentLoadedDbDataSet_IndiceDevice As Integer,
                   ByVal IN_CurrentLoadedDbDataSet_checksumresult As Boolean,
                   ByVal IN_CurrentLoadedDbDataSet_FileVers As ECTVersion,
                   ByRef IN_CurrentLoadedDbDataSet As DataSet,
                   ByRef IN_extern_ModificaInizialeContenuto As Boolean,
                   ByRef IN_extern_ModificaInizialeContenuto_string As String)

        m_MyJalvaNo = IN_JalvaNoObj
        m_extern_UltimoIndicelingua = IN_extern_UltimoIndicelingua
        m_CurrentLoadedDbDataSet_FileVers = IN_CurrentLoadedDbDataSet_FileVers
        ' Stores the caller's DataSet reference, so rows edited through Get_CurrentLoadedDbDataSet
        ' are edited in the caller's DataSet too.
        m_CurrentLoadedDbDataSet = IN_CurrentLoadedDbDataSet
        m_extern_ModificaInizialeContenuto = IN_extern_ModificaInizialeContenuto
        m_extern_ModificaInizialeContenuto_string = IN_extern_ModificaInizialeContenuto_string

    End Sub

End Class
End Namespace
