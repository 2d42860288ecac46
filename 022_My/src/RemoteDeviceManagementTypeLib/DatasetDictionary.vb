' Keeps a size-limited cache of NameDataset entries, keyed by the upper-cased database name, so
' callers can check whether a database is busy, read its stored date and make room before adding
' more. DatasetDictionary wraps a Dictionary and swallows exceptions in its lookups, so a failure
' reads as False. CheckForSpace trims the dictionary until it holds fewer than MAXKEYS entries.
' NameDataset holds a database's metadata and a DataSet copy, and Lock and UnLock flip its busy
' flag.
Option Strict On

Imports System.Collections.Generic
Imports System.Data
Imports System.IO
Imports AlreTec


Namespace RemoteDeviceManagementTypeLib

Friend Class DatasetDictionary

  Private MAXKEYS As Integer = 20
  Friend DasDict As New Dictionary(Of String, NameDataset)

  ''' <summary>
  ''' The given limit replaces the default of 20, and the dictionary is recreated so each instance
  ''' starts empty.
  ''' </summary>
  Public Sub New(ByVal maX As Integer)
    MAXKEYS = maX
    DasDict = New Dictionary(Of String, NameDataset)
  End Sub

  Public Function IsBusy(ByVal databaseFullName As String) As Boolean
    Dim wasBusy = False
    Try
      ' Keys are compared upper-cased, so "a.db" and "A.DB" find the same entry; a null name
      ' throws, is caught, and the result is False.
      Dim dasamedkey = databaseFullName.ToUpper
      If DasDict.ContainsKey(dasamedkey) = False Then Return False
      Dim ds As NameDataset = Nothing
      DasDict.TryGetValue(dasamedkey, ds)
      wasBusy = ds.GetIsBusy
    Catch ex As Exception
    End Try
    Return wasBusy
  End Function

  ''' <summary>
  ''' The result is the entry's IsFullyDefined flag, not merely whether it was found; databaseDate
  ''' is assigned only when the key exists.
  ''' </summary>
  Public Function GetFileDate(ByVal databaseFullName As String, ByRef databaseDate As DateTime) As Boolean
    Dim nameIsOk = False
    Try
      Dim dasamedkey = databaseFullName.ToUpper
      If DasDict.ContainsKey(dasamedkey) = False Then Return False
      Dim ds As NameDataset = Nothing
      DasDict.TryGetValue(dasamedkey, ds)
      databaseDate = ds.DatabaseDate
      nameIsOk = ds.IsFullyDefined
    Catch ex As Exception
    End Try
    Return nameIsOk
  End Function

  ''' <summary>
  ''' Removes at most two entries and returns False only on an exception. Example: MAXKEYS 2,
  ''' holding "Device.DLIX" and "~tmp.db": the first pass finds no entry it may remove, so the
  ''' second pass drops the first key in enumeration order.
  ''' </summary>
  Friend Function CheckForSpace() As Boolean
    Try
      If DasDict.ToList.Count >= MAXKEYS Then
        For Each k As KeyValuePair(Of String, NameDataset) In DasDict
          ' The first pass spares "Device.DLIX" and any file whose base name starts with "~".
          If Path.GetFileName(k.Value.DatabaseName).ToUpper <> "Device.DLIX".ToUpper And Not Path.GetFileNameWithoutExtension(k.Value.DatabaseName).ToUpper.StartsWith("~") Then
            DasDict.Remove(k.Key)
            ' Leaving the loop right after Remove means the enumeration does not go on over a
            ' dictionary that has just been changed.
            Exit For
          End If
        Next
      End If
      If DasDict.ToList.Count >= MAXKEYS Then
        DasDict.Remove(DasDict.ToList.First.Key)
      End If
    Catch ex As Exception
      Return False
    End Try
    Return True
  End Function

End Class

Friend Class NameDataset

  Property DatabaseName() As String
    Get
      Return _databaseName
    End Get
    Set(ByVal value As String)
      _databaseName = value
    End Set
  End Property

  Property DatabaseDate() As DateTime
    Get
      Return _databaseDate
    End Get
    Set(ByVal value As DateTime)
      _databaseDate = value
    End Set
  End Property

  ''' <summary>
  ''' Both getter and setter copy, so callers never share the stored DataSet; a null value makes the
  ''' setter throw.
  ''' </summary>
  Property DatabaseDataset() As DataSet
    Get
      Return _databaseData.Copy
    End Get
    Set(ByVal value As DataSet)
      _databaseData = New DataSet
      _databaseData = value.Copy
    End Set
  End Property

  Property DatabaseType() As Integer
    Get
      Return _databaseType
    End Get
    Set(ByVal value As Integer)
      _databaseType = value
    End Set
  End Property

  Property SignatureExists() As Boolean
    Get
      Return _signatureExists
    End Get
    Set(ByVal value As Boolean)
      _signatureExists = value
    End Set
  End Property

  Property SignatureIsOk() As Boolean
    Get
      Return _signatureIsOk
    End Get
    Set(ByVal value As Boolean)
      _signatureIsOk = value
    End Set
  End Property

  Property SignatureValue() As String
    Get
      Return _signatureValue
    End Get
    Set(ByVal value As String)
      _signatureValue = value
    End Set
  End Property

  Property IsFullyDefined() As Boolean
    Get
      Return _isFullyDefined
    End Get
    Set(ByVal value As Boolean)
      _isFullyDefined = value
    End Set
  End Property

  Property IsEncrypted() As Boolean
    Get
      Return _isEncrypted
    End Get
    Set(ByVal value As Boolean)
      _isEncrypted = value
    End Set
  End Property

  Property IsPasswordProtected() As Boolean
    Get
      Return _isPasswordProtected
    End Get
    Set(ByVal value As Boolean)
      _isPasswordProtected = value
    End Set
  End Property

  Public Function GetIsBusy() As Boolean
    Return _isBusy
  End Function

  ''' <summary>
  ''' Returns False if the entry is already busy; otherwise it marks it busy and returns True.
  ''' UnLock clears the flag whatever its state.
  ''' </summary>
  Public Function Lock() As Boolean
    If _isBusy = True Then Return False
    _isBusy = True
    Return True
  End Function

  Public Sub UnLock()
    _isBusy = False
  End Sub

  Public Sub New()
    _databaseData = New DataSet
    _isFullyDefined = False
    _isBusy = False
  End Sub

  Private _databaseName As String
  Private _databaseDate As DateTime
  Private _databaseData As DataSet
  Private _databaseType As Integer
  Private _signatureExists As Boolean
  Private _signatureIsOk As Boolean
  Private _signatureValue As String
  Private _isEncrypted As Boolean
  Private _isPasswordProtected As Boolean
  Private _isFullyDefined As Boolean
  Private _isBusy As Boolean

End Class

End Namespace
