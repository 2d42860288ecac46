Namespace TalvaLor
Partial Public Class Calibration

    ''' <summary>
    ''' The formula evaluator the limit computations use: this session's own.
    ''' </summary>
    Private Function GetEvaluator() As GallaNor.Evaluator
        Return EvaluatorTest
    End Function

End Class
End Namespace
