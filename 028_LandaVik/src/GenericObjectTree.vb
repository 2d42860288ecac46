' Builds a string-keyed tree in which each node is a dictionary of child nodes and carries a Data
' payload. Each node also keeps FirstKey and LastKey, the first key and the most recent key passed
' to AddChild. The public constructor with data makes a wrapper whose single entry is the real
' root. Children made by AddChild get only their Data, so their key properties stay Nothing until
' they receive children. Lookup works depth-first, ShouldDisplayLast reports whether a key was
' added last under its parent, and serialization carries the three extra properties along with the
' entries.
Imports System.Security.Permissions
Imports System.Runtime.Serialization

<Serializable()>
Public Class GenericObjectTree
	Inherits Dictionary(Of String, GenericObjectTree)

#Region "Classcation Declaration"
	''' <summary>
	''' Shadows the dictionary indexer so that it returns typed nodes. A missing key throws, as
	''' Dictionary does.
	''' </summary>
	Public Shadows Default Property Item(ByVal key As String) As GenericObjectTree
		Get
			Return MyBase.Item(key)
		End Get
		Set(value As GenericObjectTree)
			MyBase.Item(key) = value
		End Set
	End Property

	Public Property Data As Object
	Public Property FirstKey As String
	Public Property LastKey As String

	Public Enum ShouldDisplayLastReturn
		Display
		DoNotDisplay
		Unknown
	End Enum
#End Region

#Region "Constructors"
	Public Sub New()
		' default constructor
	End Sub
	''' <summary>
	''' The root sits one level down. New(x, "A") gives a wrapper holding {"A": node}, where the
	''' node's FirstKey and LastKey are both "A" and the wrapper's own keys stay Nothing.
	''' </summary>
	Public Sub New(ByVal treeData As Object, Optional mykey As String = "")
		Dim mykey2 As String

		If mykey = "" Then
			mykey2 = Guid.NewGuid.ToString
		Else
			mykey2 = mykey
		End If

		Me.Add(mykey2, New GenericObjectTree)

		Me(mykey2).Data = treeData
		Me(mykey2).FirstKey = mykey2
		Me(mykey2).LastKey = mykey2

	End Sub
	Private Sub New(ByVal childData As Object, ByVal skipemptyroot As Boolean)
		' this gets called from the AddChild method below
		' we do not add properties to empty branches
		' this way we can call FirstKey and LastKey without checking and getting an exception if 
		' child and root do not have any child branches
		Me.Data = childData
	End Sub
#End Region

#Region "Methods"
	''' <summary>
	''' A duplicate key keeps the existing child and its data, but LastKey still moves to it. For
	''' example, adding "k1", then "k2", then "k1" again leaves FirstKey "k1" and LastKey "k1".
	''' </summary>
	Public Overridable Function AddChild(ByVal childData As Object, Optional mykey As String = "") As String
		Dim mykey2 As String

		If mykey = "" Then
			mykey2 = Guid.NewGuid.ToString
		Else
			mykey2 = mykey
		End If

		If me.ContainsKey(mykey2) = FALSE Then
			Me.Add(mykey2, New GenericObjectTree(childData, True))
		End If

		If Me.FirstKey = Nothing Then
			Me.FirstKey = mykey2
		End If

		Me.LastKey = mykey2

		Return mykey2

	End Function

	Public Overridable Function GetRootKey() As String
		Return Me.FirstKey
	End Function

	Public Overridable Function GetLastKey() As String
		Return Me.LastKey
	End Function

	''' <summary>
	''' Checks this node's own keys first, then recurses into each child in enumeration order. It
	''' returns the first match or Nothing.
	''' </summary>
	Public Overridable Function FindNodeByUniqueIdentifier(ByVal uniqueID As String) As GenericObjectTree

		If Me.ContainsKey(uniqueID) Then Return Me(uniqueID)

		For Each child_combination_key As String In Me.Keys

			Dim returnedvalue As GenericObjectTree

			returnedvalue = Me(child_combination_key).FindNodeByUniqueIdentifier(uniqueID)

			If returnedvalue IsNot Nothing Then
				Return returnedvalue
			End If
		Next

		Return Nothing

	End Function

	''' <summary>
	''' Looks one level down: for the child that holds uniqueID, the result is Display only when
	''' uniqueID equals that child's LastKey. Unknown bubbles up when no branch holds it.
	''' </summary>
	Public Overridable Function ShouldDisplayLast(ByVal uniqueID As String) As ShouldDisplayLastReturn

		For Each child_combination_key As String In Me.Keys

			If Me(child_combination_key).ContainsKey(uniqueID) Then

				If uniqueID = Me(child_combination_key).GetLastKey Then
					' I entered the creation of the parent. I am also the last child, so I DO research the next branch, it is useful
					Return ShouldDisplayLastReturn.Display
				Else
					Return ShouldDisplayLastReturn.DoNotDisplay
				End If

			Else

				Dim myreturn As ShouldDisplayLastReturn = Me(child_combination_key).ShouldDisplayLast(uniqueID)

				If myreturn <> ShouldDisplayLastReturn.Unknown Then
					Return myreturn
				End If

			End If

		Next

		Return ShouldDisplayLastReturn.Unknown

	End Function
#End Region


	''' <summary>
	''' Reads the same three names that GetObjectData writes. Renaming one side would break the
	''' loading of saved trees.
	''' </summary>
	Protected Sub New(info As SerializationInfo, context As StreamingContext)
		MyBase.New(info, context)
		Me.Data = info.GetValue("Data", GetType(Object))
		Me.FirstKey = info.GetString("FirstKey")
		Me.LastKey = info.GetString("LastKey")
	End Sub

	Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
		MyBase.GetObjectData(info, context)
		info.AddValue("Data", Me.Data)
		info.AddValue("FirstKey", Me.FirstKey)
		info.AddValue("LastKey", Me.LastKey)
	End Sub

End Class
