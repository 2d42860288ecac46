Namespace App.Data
Partial Module StartupModule

    ' The 2D chart's alignment (Editor_2DChart_Alignment/Vertical) under the names the tool bar and its buttons use.
    Public Property Chart2dVerticalAlignment As Boolean
        Get
            Return Scan2DchartUpperAlignement
        End Get
        Set(value As Boolean)
            Scan2DchartUpperAlignement = value
        End Set
    End Property

    Public ReadOnly Property IsVerticalGrid2DActive As Boolean
        Get
            Return Scan2DchartUpperAlignement
        End Get
    End Property

End Module
End Namespace
