''' <summary>
''' The codes the comparison and programming steps test by name: how a table is held (GallaNor.GlobalRawDataTabelType),
''' the result of taking the server's client lock (1 when taken), and the compare modes that compare raw memory (1 by
''' order, 3 by factory name, 5 by display id; see MainForm's compare menu), for which a clone copies bytes as they are.
''' </summary>
Public Class CalibratableArray

    Public Enum TabelTypes
        BY_POINTS = GallaNor.GlobalRawDataTabelType.BY_POINTS
        PROGRESSIVO = GallaNor.GlobalRawDataTabelType.PROGRESSIVO
    End Enum

    Public Enum LockResults
        NOT_LOCKED = 0
        LOCKED = 1
    End Enum

    Public Enum Compare_mode
        INTERPOLATION_LINEAR_SQUEAR = 1
        INTERPOLATION_LINEAR_INT = 3
        INTERPOLATION_LINEAR_UINT = 5
    End Enum

End Class
