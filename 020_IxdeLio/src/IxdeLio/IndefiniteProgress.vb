' A form whose circular progress spins from Load until FormClosing. Callers push values through
' ChangeValue, and the constructor decides whether the number is shown as text.
Imports DevComponents.DotNetBar

Namespace IxdeLio
Public Class IndefiniteProgress


    Public Sub New(showProgressValue As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyCircularProgress.ProgressTextVisible = showProgressValue
    End Sub

    Public Sub ChangeValue(progressvalue As Integer)
        MyCircularProgress.Value = progressvalue
        MyCircularProgress.ProgressText = progressvalue.ToString()
        ' Refresh forces an immediate repaint, so each value appears even if the caller keeps the
        ' UI thread busy.
        MyCircularProgress.Refresh()
    End Sub

    Private Sub frmShowProgres_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MyCircularProgress.IsRunning = True
    End Sub

    Private Sub Progress_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        MyCircularProgress.IsRunning = False
    End Sub
End Class
End Namespace
