' Keeps a list of GallaDorForm controls placed on one host form. It adds and removes them only at
' the end, so each stored position stays equal to its index.
Imports GallaDor

Namespace ValnoLin
Public Class GallaDorArray
    Inherits CollectionBase

    Dim mFrmMaster As System.Windows.Forms.Form
    Sub New(ByVal cont As System.Windows.Forms.Form)

        MyBase.New()
        mFrmMaster = cont

    End Sub

    Public Sub AddGallaDor()

        Dim nGallaDor As New GallaDorForm(Global.DatabaseComparison.DatabaseComparer.RemoteDeviceManager, Global.DatabaseComparison.DatabaseComparer.Remotable32Agent)

        List.Add(nGallaDor)

        mFrmMaster.Controls.Add(nGallaDor)

        ' After the add, Count is the new item's 1-based position, so the third form gets Tag 3
        ' and MyIndex 2.
        nGallaDor.Tag = Me.Count

        nGallaDor.MyIndex = CShort(Me.Count - 1)

    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As GallaDorForm

        Get
            Item = CType(List(Index), GallaDorForm)

        End Get

    End Property


    Public Sub RemoveGallaDor()

        ' With an empty list, removal does nothing.
        If Me.Count > 0 Then
            Dim nGallaDor As GallaDorForm = Item(Me.Count - 1)
            mFrmMaster.Controls.Remove(nGallaDor)
            List.RemoveAt(Me.Count - 1)
            ' The form is disposed only after it has left the host's Controls and the list.
            nGallaDor.Dispose()

        End If

    End Sub

End Class
End Namespace
