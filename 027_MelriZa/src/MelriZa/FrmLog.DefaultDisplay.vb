' Keeps the log form from ending up with no display option checked, and stores the log object it
' is given.
Imports DevComponents.DotNetBar
Imports DevComponents.AdvTree
Imports LandaVik
Namespace MelriZa
Partial Public Class FrmLog
    Inherits System.Windows.Forms.Form

#Region " Code "

#Region " VARIABLES "

#End Region

#Region " CUSTOM EVENT "

    ''' <summary>
    ''' Runs only when MDF changes. If MDF is hidden, ETL becomes the fallback; otherwise unchecking
    ''' MDF with ETL and EBL both clear re-checks MDF at once.
    ''' </summary>
    Private Sub EnsureDefaultDisplayChecked(b As Object, e As EventArgs) Handles MDF.CheckedChanged
        If Not MDF.Visible Then
            If Not ETL.Checked And Not EBL.Checked Then
                ETL.Checked = True
            End If
        Else
            If Not ETL.Checked And Not EBL.Checked And Not MDF.Checked Then
                MDF.Checked = True
            End If
        End If
    End Sub
#End Region

#Region " NEW "
    ''' <summary>
    ''' The passed log object is kept in _logSettings.
    ''' </summary>
    Public Sub New(ByVal _locale_OggettoLog As LogClass)

        ' La chiamata è richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent().
        _logSettings = _locale_OggettoLog

    End Sub
#End Region

#End Region
End Class
End Namespace
