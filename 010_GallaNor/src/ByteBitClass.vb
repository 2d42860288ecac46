Public Class ByteBitClass
	Implements ICloneable

	Public Function Clone() As Object Implements System.ICloneable.Clone
		Return Me.MemberwiseClone()
	End Function

	'CONTIENE L'INDIRIZZO ASSOLUTO ( AL BYTE DA CUI DEVE PARTIRE LA RAM IN CUI ALLOCARE LA ))PRIMA STELLA))
	Public QByte As Integer
	Public QBit As Byte

	Public Sub New()
		Me.QByte = 0
		Me.QBit = 0
	End Sub
	''' <summary>
	''' QBit keeps its default of 0, the same as with the parameterless constructor.
	''' </summary>
	Public Sub New(ByVal bytes As Integer)
		Me.QByte = bytes
	End Sub

	Public Sub New(ByVal bytes As Integer, ByVal bits As Byte)
		Me.QByte = bytes
		Me.QBit = bits
	End Sub

End Class
