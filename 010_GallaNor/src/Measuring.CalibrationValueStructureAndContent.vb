''' <summary>
''' Pairs a calibration value's backing DataRow with a numeric value, where ValueIsReady starts
''' False and turns True once Valuerow is assigned (even to Nothing), while setting Value alone
''' never changes readiness.
''' </summary>
Public Class CalibrationValueStructureAndContent

	Private m_valueRow As System.Data.DataRow
	Private m_value As Double
	Private m_valueIsReady As Boolean

	Public Sub New()
		Me.m_valueRow = Nothing
		Me.m_value = 0
		Me.m_valueIsReady = False
	End Sub

	Public Property Valuerow() As System.Data.DataRow
		Get
			Return Me.m_valueRow
		End Get
		Set(value As System.Data.DataRow)
			Me.m_valueRow = value
			Me.m_valueIsReady = True
		End Set
	End Property

	Public Property Value() As Double
		Get
			Return Me.m_value
		End Get
		Set(value As Double)
			Me.m_value = value
		End Set
	End Property

	Public ReadOnly Property ValueIsReady() As Boolean
		Get
			Return Me.m_valueIsReady
		End Get
	End Property
End Class
