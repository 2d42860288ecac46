Partial Public Module ECTCalibrationMethods

    ''' <summary>
    ''' Moves Oggetti(indice) to the end of OggettiErrati (IndexErr is its last index, -1 when empty)
    ''' and leaves a new empty descriptor in that slot, so the slot can be filled again.
    ''' </summary>
    Private Sub SpostaInOggettiErrati(ByRef OggettiErrati() As OggettoDescrittoreClassFromDatabase, ByVal Oggetti() As OggettoDescrittoreClassFromDatabase, ByVal indice As Integer, ByRef IndexErr As Integer)
        IndexErr += 1
        ReDim Preserve OggettiErrati(IndexErr)
        OggettiErrati(IndexErr) = Oggetti(indice)
        Oggetti(indice) = New OggettoDescrittoreClassFromDatabase
    End Sub

End Module
