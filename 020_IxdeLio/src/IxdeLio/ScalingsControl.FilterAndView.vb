' Clears the scaling search text and reloads the scaling panel through CaricaDatiScala.
Namespace IxdeLio
Partial Public Class ScalingsControl

    Private Sub ResetScalingFilters()
        RICERCATO_Scaling.Text = ""
    End Sub

    Private Sub RefreshScalingsView()
        CaricaDatiScala()
    End Sub
End Class
End Namespace
