Imports Flee.PublicTypes

''' <summary>
''' Formula evaluator. The expression (VB-like: + - * / ^, comparisons, and/or/not, "strings") is
''' compiled by the served Flee package, with EvalFunctions as its function library. Problems go to
''' the list passed in, and the result is then Nothing.
''' </summary>
Public Class Evaluator
    Private ReadOnly functions As New EvalFunctions

    Public Function Eval(ByVal formula As String, ByRef errors As List(Of String)) As Object
        If errors Is Nothing Then errors = New List(Of String)
        Try
            Dim context As New ExpressionContext(functions)
            Return context.CompileDynamic(formula).Evaluate()
        Catch ex As Exception
            errors.Add(ex.Message)
            Return Nothing
        End Try
    End Function
End Class
