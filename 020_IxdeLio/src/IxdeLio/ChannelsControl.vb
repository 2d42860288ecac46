' Adds to the ChannelsControl user control a read-write Boolean property that only gets and sets
' the _addingChannels field.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports DevComponents.Editors
Imports DevComponents.Tree
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports DevComponents.DotNetBar.SuperGrid
Imports LightningChart.Types

Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Any value is stored unchanged with no checks or side effects, so a read returns the last
    ''' value written to _addingChannels.
    ''' </summary>
    Public Property RefreshChannelsScrollBarsAndGoToTheLastRowAterAddingOperation As Boolean
        Get
            Return _addingChannels
        End Get
        Set(value As Boolean)
            _addingChannels = value
        End Set
    End Property

End Class
End Namespace
