' Builds a flat list of every control nested at any depth under a given control by walking its
' children recursively.
Namespace IxneLor
Public Class ControlsCollection

    ''' <summary>
    ''' The collection is Shared and the nested flattener adds to it, so each new instance replaces
    ''' the list seen through every instance.
    ''' </summary>
    Private Shared _controls As Collection

    Public Sub New(myForm As Control)

        _controls = New Microsoft.VisualBasic.Collection
        Dim flattener As New ControlFlattener(myForm)
    End Sub

    Public ReadOnly Property Controls() As Collection
        Get
            Return _controls
        End Get
    End Property

    Private Class ControlFlattener
        ''' <summary>
        ''' Adds each child before descending into it, which yields a depth-first pre-order.
        ''' </summary>
        Public Sub New(Father As Control)
            If Father.HasChildren Then
                For Each Figlio As Control In Father.Controls
                    _controls.Add(Figlio)
                    If Figlio.HasChildren Then
                        Dim childFlattener As New ControlFlattener(Figlio)
                    End If
                Next
            End If
        End Sub

    End Class

End Class
End Namespace
