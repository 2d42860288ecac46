' Stores values in memory under a pair of 64-bit ids, kept in a public array that is searched one
' entry at a time. SetValue overwrites the payload of a matching pair or appends a new entry.
' GetValue returns the payload, or 0 when no entry matches. Index 0 is never searched, and Entries
' must already be allocated before either call.
Namespace KeyedValues
Module KeyedValueStore
	Structure KeyedEntry
		'BLKID
		Dim FirstKey As Int64
        'Personal Key ID (AKA Local Attribute ID) or Attribute ID (AKA Global Attribute ID)
        Dim SecondKey As Int64
		'Escape Used in update
		Dim Payload As Object
	End Structure
	Public Entries() As KeyedEntry
	Sub SetValue(ByVal IDblocco As Int64, ByVal IDAttributo As Int64, ByVal Escape As Object)
		Dim Maxel, i As Integer
		Maxel = UBound(Entries)
		For i = 1 To Maxel
			If Entries(i).FirstKey = IDblocco And Entries(i).SecondKey = IDAttributo Then
				Entries(i).Payload = Escape
				Exit Sub
			End If
		Next i

		' Grows the array by one slot and fills the new last slot.
		ReDim Preserve Entries(UBound(Entries) + 1)
		i = UBound(Entries)

		Entries(i).FirstKey = IDblocco
		Entries(i).SecondKey = IDAttributo
		Entries(i).Payload = Escape

	End Sub
	Function GetValue(ByVal IDblocco As Int64, ByVal IDAttributo As Int64) As Object
		Dim Maxel, i As Integer
		Maxel = UBound(Entries)
		For i = 1 To Maxel
			If Entries(i).FirstKey = IDblocco And Entries(i).SecondKey = IDAttributo Then
				GetValue = Entries(i).Payload
				Exit Function
			End If
		Next i
		' A missing pair cannot be told apart from a stored payload of 0.
		GetValue = 0
	End Function
End Module
End Namespace
