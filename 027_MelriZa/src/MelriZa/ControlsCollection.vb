' Flattens all controls nested under the given control into one collection, adding each child
' before recursing into its children; the root itself is not added.
Option Explicit On
Option Strict Off
Namespace MelriZa
Public Class ControlsCollection
    Public Sub New(ByVal myForm As Control)

        ' The field is Shared, so each new instance replaces the collection that every instance's
        ' Controls property returns.
        _Controls = New Collection

        Dim NestedControlsInAForm = New ControlWalker(myForm)

    End Sub
    Shared _Controls As Collection
    Public ReadOnly Property Controls() As Collection
        Get

            Return ControlsCollection._Controls

        End Get
    End Property
    Private Class ControlWalker

        Sub New(ByVal ParentControl As Control)

            If ParentControl.HasChildren = True Then

                Dim ChildControl As Control

                For Each ChildControl In ParentControl.Controls

                    ControlsCollection._Controls.Add(ChildControl)

                                ' Recursion goes as deep as the controls are nested.
                                If ChildControl.HasChildren = True Then

                                    Dim GrandChildControl = New ControlWalker(ChildControl)

                                End If

                Next

            End If

        End Sub

    End Class

End Class
End Namespace
