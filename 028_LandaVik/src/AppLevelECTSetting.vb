' Keeps per-application settings as Section/Variable/Value rows in a DataSet saved as XML under a
' special folder chosen by the caller. AppLevelECTSetting carries one value as text, and its
' constructors and shared helpers turn Boolean, Integer and Font values into that text.
' ECTGPSettings works out the settings file path and loads the DataSet once in its constructor.
' Each Get, Set and Delete after that works on this in-memory copy, and each change is written
' straight back to the file. A missing or unreadable file is rebuilt from a template in the
' installation directory, and lookups fall back to the caller's default when the data cannot
' supply a value.
Imports System.IO

Public Class AppLevelECTSetting

    ''' <summary>
    ''' Text form of the value: Booleans are stored as "True"/"False" and integers as their decimal
    ''' string, the same text the ECTGPSettings default overloads build.
    ''' </summary>
    Public settingValue As String

    ''' <summary>
    ''' Leaves settingValue as Nothing; GetSetting uses this form with an object initializer to fill
    ''' in the default.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(value As String)
        settingValue = value
    End Sub
    Public Sub New(value As Boolean)
        settingValue = ObjToStringBool(value)
    End Sub

    Public Sub New(value As Integer)
        settingValue = value.ToString.Trim
    End Sub

    ''' <summary>
    ''' Convert the font-string into a font object
    ''' </summary>
    ''' <param name="fontAsString"></param>
    ''' <returns></returns>
    Public Shared Function StringToFont(ByVal fontAsString As String) As System.Drawing.Font
        ' FontConverter writes and parses the same text form, so StringToFont reverses
        ' FontToString; malformed text makes ConvertFromString throw, and nothing here catches it.
        Dim fntCvt As System.Drawing.FontConverter = New System.Drawing.FontConverter
        Return CType(fntCvt.ConvertFromString(fontAsString), System.Drawing.Font)
    End Function
    ''' <summary>
    ''' Convert the font into a string
    ''' </summary>
    ''' <param name="fontAsFont"></param>
    ''' <returns></returns>
    Public Shared Function FontToString(ByVal fontAsFont As System.Drawing.Font) As String
        Dim fntCvt As System.Drawing.FontConverter = New System.Drawing.FontConverter
        Return fntCvt.ConvertToString(fontAsFont)
    End Function

    Private Function ObjToStringBool(ByVal a As Boolean) As String
        If a Then
            ObjToStringBool = Boolean.TrueString
        Else
            ObjToStringBool = Boolean.FalseString
        End If
    End Function

End Class

Public Class ECTGPSettings

    ''' <summary>
    ''' The constructor appends this to the application name to form the file name, and CreateFile
    ''' compares against it in upper case, so ".mdbx" is accepted too.
    ''' </summary>
    Public Const APPLICATIONLEVEL_SETTINGS_EXTENSION As String = ".MDBX"

    Private ApplicationName As String
    Private _ApplicationLevelSettingsFullFileName As String
    ''' <summary>
    ''' Loaded once by the constructor and never Nothing afterwards; if the file could not be read
    ''' it can lack a "Settings" table, and then lookups return defaults and SetSetting returns
    ''' False.
    ''' </summary>
    Private _mds_Settings As DataSet


    Public Sub New(ByVal MySpecialFolder As Environment.SpecialFolder, ByVal Appname As String)
        ApplicationName = Appname

        Dim ELVENO_Tec_FolderName As String
        ' Each folder level is checked and created in turn: first the parent, then its ECT
        ' subfolder.
        ELVENO_Tec_FolderName = Environment.GetFolderPath(MySpecialFolder) & "\ELVENO Technology"
        If Not (IO.Directory.Exists(ELVENO_Tec_FolderName)) Then IO.Directory.CreateDirectory(ELVENO_Tec_FolderName)
        ELVENO_Tec_FolderName = Environment.GetFolderPath(MySpecialFolder) & "\ELVENO Technology\ECT"
        If Not (IO.Directory.Exists(ELVENO_Tec_FolderName)) Then IO.Directory.CreateDirectory(ELVENO_Tec_FolderName)

        Dim ELVENO_Tec_FolderName2 As String
        ELVENO_Tec_FolderName2 = Environment.GetFolderPath(MySpecialFolder) & "\ELVENO Technology\ECT\" & Appname


        Dim ELVENO_Tec_FolderName1 As String
        ELVENO_Tec_FolderName1 = Environment.GetFolderPath(MySpecialFolder) & "\ELVENO Technology\" & Appname
        ' Moves an older layout, where the application folder sat directly under the parent
        ' folder, into the ECT subfolder, but only while the new location does not exist yet; e.g.
        ' with Appname "Tool", ...\Tool moves to ...\ECT\Tool.
        If Directory.Exists(ELVENO_Tec_FolderName1) And Not Directory.Exists(ELVENO_Tec_FolderName2) Then
            Directory.Move(ELVENO_Tec_FolderName1, ELVENO_Tec_FolderName2)
        End If

        If Not (IO.Directory.Exists(ELVENO_Tec_FolderName2)) Then IO.Directory.CreateDirectory(ELVENO_Tec_FolderName2)


        Dim myfile As String
        ' Example: Appname "Tool" gives ...\ECT\Tool\Tool.MDBX.
        myfile = ELVENO_Tec_FolderName2 & "\" & Appname & APPLICATIONLEVEL_SETTINGS_EXTENSION

        _ApplicationLevelSettingsFullFileName = myfile
        ' The path must be set before GetDataSet runs, because GetDataSet reads and may recreate
        ' this file.
        _mds_Settings = GetDataSet()
    End Sub


    Private Function GetDataSet() As DataSet
        Dim myds As New DataSet
        Dim myex As Exception

        ' CreateFile can leave no file here, for instance when the template is missing; ReadXml
        ' then throws, and that is caught below.
        If Not File.Exists(_ApplicationLevelSettingsFullFileName) Then
            CreateFile(_ApplicationLevelSettingsFullFileName)
        End If

        ' A file that cannot be read is deleted, made again from the template and read again.
        Try
            myds = New DataSet
            myds.ReadXml(_ApplicationLevelSettingsFullFileName)

        Catch ex As Exception
            myex = ex
            ' Nothing marks the read as failed and sends control to the rebuild step below.
            myds = Nothing

        End Try

        If myds Is Nothing Then
            Try
                File.Delete(_ApplicationLevelSettingsFullFileName)
            Catch ex As Exception
                myex = ex
            End Try

            CreateFile(_ApplicationLevelSettingsFullFileName)

            Try
                ' A fresh DataSet is assigned before reading, so even if this read fails the
                ' result is an empty DataSet rather than Nothing.
                myds = New DataSet
                myds.ReadXml(_ApplicationLevelSettingsFullFileName)
            Catch ex As Exception
                myex = ex
            End Try

        End If

        Return myds
    End Function

    ''' <summary>
    ''' Font defaults are stored through FontToString, so the caller must turn the returned text
    ''' back with StringToFont.
    ''' </summary>
    Public Function GetGeneralSetting(ByVal VariableName As String, ByVal DefaultValueBool As System.Drawing.Font) As AppLevelECTSetting
        Return GetSetting("General", VariableName, AppLevelECTSetting.FontToString(DefaultValueBool))
    End Function

    Public Function GetGeneralSetting(ByVal VariableName As String, ByVal DefaultValueBool As Boolean) As AppLevelECTSetting
        Dim sDefaultString As String
        ' The default becomes "True" or "False", the same text AppLevelECTSetting(Boolean) stores.
        sDefaultString = ObjToStringBool(DefaultValueBool)
        Return GetGeneralSetting(VariableName, sDefaultString)
    End Function

    Private Function ObjToStringBool(ByVal a As Boolean) As String
        If a Then
            ObjToStringBool = Boolean.TrueString
        Else
            ObjToStringBool = Boolean.FalseString
        End If
    End Function

    Public Function GetGeneralSetting(ByVal VariableName As String, ByVal DefaultValueInt As Integer) As AppLevelECTSetting
        Dim sDefaultString As String
        sDefaultString = DefaultValueInt.ToString.Trim
        Return GetGeneralSetting(VariableName, sDefaultString)
    End Function

    ''' <summary>
    ''' All GetGeneralSetting overloads end here and read from the "General" section.
    ''' </summary>
    Public Function GetGeneralSetting(ByVal VariableName As String, ByVal DefaultValue As String) As AppLevelECTSetting
        Return GetSetting("General", VariableName, DefaultValue)
    End Function

    Public Function GetSetting(ByVal SectionName As String, ByVal VariableName As String, ByVal DefaultValue As String) As AppLevelECTSetting
        Dim myresult As AppLevelECTSetting
        ' The result starts as the default and is replaced only by the value of a matching row.
        myresult = New AppLevelECTSetting() With {.settingValue = DefaultValue}
        If _mds_Settings IsNot Nothing Then
            Try
                If _mds_Settings.Tables.Contains("Settings") Then
                    Dim myrows() As DataRow
                    ' Single quotes are doubled so that names containing an apostrophe stay valid
                    ' inside the Select filter literals, e.g. O'Neil becomes 'O''Neil'; when
                    ' several rows match, only the first is used.
                    myrows = _mds_Settings.Tables("Settings").Select("Section='" & Replace(SectionName, "'", "''") & "' AND Variable='" & Replace(VariableName, "'", "''") & "'")
                    If myrows.Length > 0 Then
                        ' A DBNull Value makes CStr throw; the empty Catch then leaves the default
                        ' in place.
                        myresult.settingValue = CStr(myrows(0)("Value"))
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

        Return myresult
    End Function

    Public Function SetGeneralSetting(ByVal VariableName As String, ByVal setting As AppLevelECTSetting) As Boolean
        Return SetSetting("General", VariableName, setting)
    End Function


    ''' <summary>
    ''' The whole DataSet is rewritten to disk after each change; True is returned when a matching
    ''' row was found, whether or not its value changed, and a value equal to the stored one causes
    ''' no write.
    ''' </summary>
    Public Function SetSetting(ByVal Sectionname As String, ByVal VariableName As String, ByVal setting As AppLevelECTSetting) As Boolean
        Dim myresult As Boolean = False
        If _mds_Settings IsNot Nothing Then
            Try
                If _mds_Settings.Tables.Contains("Settings") Then
                    Dim myrows() As DataRow
                    myrows = _mds_Settings.Tables("Settings").Select("Section='" & Replace(Sectionname, "'", "''") & "' AND Variable='" & Replace(VariableName, "'", "''") & "'")
                    If myrows.Length > 0 Then
                        If CStr(myrows(0)("Value")) <> setting.settingValue Then
                            myrows(0)("Value") = setting.settingValue
                            ' DataSetName becomes the root element name of the written XML.
                            If _mds_Settings.DataSetName <> ApplicationName Then _mds_Settings.DataSetName = ApplicationName
                            ' AcceptChanges commits the edit so that the in-memory row states
                            ' match what is saved; WriteSchema stores the schema with the data, so
                            ' the next ReadXml rebuilds the same columns.
                            _mds_Settings.AcceptChanges()
                            _mds_Settings.WriteXml(_ApplicationLevelSettingsFullFileName, XmlWriteMode.WriteSchema)
                        End If
                        myresult = True
                    Else
                        Dim myrow As DataRow
                        ' When no row matches, a new row is added; the table must already have
                        ' Section, Variable and Value columns from the loaded file.
                        myrow = _mds_Settings.Tables("Settings").NewRow
                        myrow("Section") = Sectionname
                        myrow("Variable") = VariableName
                        myrow("Value") = setting.settingValue
                        _mds_Settings.Tables("Settings").Rows.Add(myrow)
                        If _mds_Settings.DataSetName <> ApplicationName Then _mds_Settings.DataSetName = ApplicationName
                        _mds_Settings.AcceptChanges()
                        _mds_Settings.WriteXml(_ApplicationLevelSettingsFullFileName, XmlWriteMode.WriteSchema)
                    End If

                End If
            Catch ex As Exception
                Dim msg As String
                msg = ex.Message
            End Try
        End If

        Return myresult
    End Function

    ''' <summary>
    ''' Deletes only from the "General" section; the form that takes a section name is private.
    ''' </summary>
    Public Function DeleteSetting(ByVal VariableName As String) As Boolean
        Return DeleteSetting("General", VariableName)
    End Function


    Private Function DeleteSetting(ByVal Sectionname As String, ByVal VariableName As String) As Boolean
        Dim myresult As Boolean = False
        If _mds_Settings IsNot Nothing Then
            Try
                If _mds_Settings.Tables.Contains("Settings") Then
                    Dim myrows() As DataRow
                    myrows = _mds_Settings.Tables("Settings").Select("Section='" & Replace(Sectionname, "'", "''") & "' AND Variable='" & Replace(VariableName, "'", "''") & "'")
                    If myrows.Length > 0 Then
                        ' Only the first matching row is removed; Delete marks it, and
                        ' AcceptChanges below drops it from the table before the file is
                        ' rewritten.
                        myrows(0).Delete()
                        If _mds_Settings.DataSetName <> ApplicationName Then _mds_Settings.DataSetName = ApplicationName
                        _mds_Settings.AcceptChanges()
                        _mds_Settings.WriteXml(_ApplicationLevelSettingsFullFileName, XmlWriteMode.WriteSchema)
                        myresult = True
                    End If
                End If
            Catch ex As Exception
                Dim msg As String
                msg = ex.Message
            End Try
        End If

        Return myresult
    End Function


    ''' <summary>
    ''' Returns True when the file already exists or the template copy succeeds, and False for a
    ''' wrong extension or any failure, including a missing template.
    ''' </summary>
    Public Function CreateFile(ByVal databaseFileName As String) As Boolean
        Dim bRet As Boolean = False

        ' Verifico che sia di tipo ECTDB
        If Path.GetExtension(databaseFileName).ToUpper.Trim <> APPLICATIONLEVEL_SETTINGS_EXTENSION Then
            Return False
        End If

        If File.Exists(databaseFileName) Then
            bRet = True
        Else

            Try
                Dim InstallationDirectory As String
                InstallationDirectory = Folders.GET_Directory_Installation_ECT("")
                ' The template keeps its own extension; only the copy gets the .MDBX name.
                Dim Template_file As String = InstallationDirectory & "\Templates\Template.XDBX"

                If File.Exists(Template_file) Then
                    Try
                        ' Overwrite is allowed, although the File.Exists check above means no file
                        ' is normally there.
                        File.Copy(Template_file, databaseFileName, True)
                        ' A file beside the new one with the same base name and the .ADBX
                        ' extension is removed, e.g. Tool.MDBX removes Tool.ADBX; a failed delete
                        ' is ignored and still counts as success.
                        Dim a2dbx As String = Path.GetDirectoryName(databaseFileName) & "\" & Path.GetFileNameWithoutExtension(databaseFileName) & ".ADBX"
                        If File.Exists(a2dbx) Then
                            Try
                                File.Delete(a2dbx)
                            Catch ex As Exception

                            End Try
                        End If
                        bRet = True
                    Catch ex As Exception
                        Dim msg As String
                        msg = ex.Message
                    End Try
                End If


            Catch ex As Exception
                Dim msg As String = ex.Message
            End Try

        End If

        Return bRet

    End Function

End Class
