' Holds a tree of arbitrary objects in which each node is a dictionary of keyed child nodes and
' carries its own Data. The data constructor wraps the real root in a container entry. AddChild
' attaches children under GUID or given keys, and each node remembers its first and last child
' keys. Lookups then walk the tree depth first, and GetObjectData plus the protected constructor
' carry everything through serialization.
Imports System.Runtime.Serialization

<Serializable()>
Public Class GenericObjectTree
    Inherits Dictionary(Of String, GenericObjectTree)

    Public Shadows Property Item(key As String) As GenericObjectTree
        Get
            Return MyBase.Item(key)
        End Get
        Set(value As GenericObjectTree)
            MyBase.Item(key) = value
        End Set
    End Property

    Public Property Data As Object
    Public Property firstKey As String
    Public Property lastKey As String

    Sub New()
    End Sub

    ''' <summary>
    ''' The container's only entry is the root, keyed by mykey or a new GUID. The root records its
    ''' own key as firstKey and lastKey, while the container's keys stay unset.
    ''' </summary>
    Sub New(treeData As Object, Optional mykey As String = "")
        Dim KeyToUse As String

        If mykey = "" Then
            KeyToUse = Guid.NewGuid().ToString
        Else
            KeyToUse = mykey
        End If

        MyBase.Add(KeyToUse, New GenericObjectTree)
        Item(KeyToUse).Data = treeData
        Item(KeyToUse).firstKey = KeyToUse
        Item(KeyToUse).lastKey = KeyToUse
    End Sub

    ''' <summary>
    ''' Builds a child node holding only its data; the Boolean just separates this signature from
    ''' the public one.
    ''' </summary>
    Private Sub New(childData As Object, skipemptyroot As Boolean)
        Data = childData
    End Sub

    Public Overridable Function AddChild(childData As Object, Optional mykey As String = "") As String
        Dim KeyToUse As String

        If mykey = "" Then
            KeyToUse = Guid.NewGuid().ToString
        Else
            KeyToUse = mykey
        End If

        ' Add throws ArgumentException when the key already exists in this node. This node
        ' records the first and last keys added to it.
        MyBase.Add(KeyToUse, New GenericObjectTree(childData, True))
        ' A VB string equals Nothing when empty, so the first child sets firstKey unless the key
        ' is already non-empty. On a root, it stays the root's own key.
        If firstKey = Nothing Then firstKey = KeyToUse
        lastKey = KeyToUse
        Return KeyToUse
    End Function

    Public Overridable Function GetRootKey() As String
        Return firstKey
    End Function

    Public Overridable Function GetLastKey() As String
        Return lastKey
    End Function

    Public Overridable Function FindNodeByUniqueIdentifier(uniqueID As String) As GenericObjectTree
        ' Checks this node's own keys first, then each child depth first in dictionary order,
        ' returning the first match or Nothing.
        If ContainsKey(uniqueID) Then Return Me(uniqueID)

        For Each k As String In Keys
            Dim theNode = Me(k).FindNodeByUniqueIdentifier(uniqueID)
            If theNode IsNot Nothing Then Return theNode
        Next

        Return Nothing
    End Function

    Public Enum ShouldDisplayLastReturn
        Display
        DoNotDisplay
        Unknown
    End Enum
    ''' <summary>
    ''' Looks two levels down. For the child directly holding uniqueID, the result is Display when
    ''' uniqueID is that child's lastKey and DoNotDisplay otherwise. Failing that, it recurses, and
    ''' it returns Unknown when no branch holds uniqueID.
    ''' </summary>
    Public Overridable Function ShouldDisplayLast(uniqueID As String) As ShouldDisplayLastReturn
        For Each k1 As String In Keys
            If Me(k1).ContainsKey(uniqueID) Then
                If uniqueID = Me(k1).GetLastKey Then
                    Return ShouldDisplayLastReturn.Display
                Else

                    Return ShouldDisplayLastReturn.DoNotDisplay
                End If
            Else
                Dim theNode = Me(k1).ShouldDisplayLast(uniqueID)
                If theNode <> ShouldDisplayLastReturn.Unknown Then Return theNode
            End If
        Next

        Return ShouldDisplayLastReturn.Unknown
    End Function

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        Data = info.GetValue("Data", GetType(Object))
        firstKey = info.GetString("firstKey")
        lastKey = info.GetString("lastKey")
    End Sub

    ''' <summary>
    ''' The dictionary entries go into info together with Data, firstKey and lastKey.
    ''' </summary>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("Data", Data)
        info.AddValue("firstKey", firstKey)
        info.AddValue("lastKey", lastKey)
    End Sub
End Class
