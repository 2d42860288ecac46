Namespace CacheModels

''' <summary>
''' One database held by the cache (DatabaseCache.DatabaseRegistry), with its file date, signature and
''' protection flags and a lock; the dataset is copied both ways, so callers never share the cached one.
''' </summary>
Friend Class CachedDatabase

    Property FullDatabaseName As String
    Property DatabaseDate As DateTime
    Property DatabaseType As Integer
    Property SignatureExists As Boolean
    Property SignatureIsOk As Boolean
    Property SignatureValue As String
    Property IsFullyDefined As Boolean = False
    Property DatabaseIsEncrypted As Boolean
    Property DatabaseIsPasswordProtected As Boolean

    Private _databaseData As New DataSet
    Private _isBusy As Boolean = False

    Property DatabaseDataset As DataSet
        Get
            Return _databaseData.Copy
        End Get
        Set(ByVal value As DataSet)
            _databaseData = value.Copy
        End Set
    End Property

    ReadOnly Property IsReady As Boolean
        Get
            Return Not _isBusy
        End Get
    End Property

    ''' <summary>
    ''' Returns False while already held. DoUnlock releases regardless of owner.
    ''' </summary>
    Public Function DoLock() As Boolean
        If _isBusy Then Return False
        _isBusy = True
        Return True
    End Function

    Public Sub DoUnlock()
        _isBusy = False
    End Sub

End Class

End Namespace
