Namespace Database.Tables
	''' <summary>
	''' Gives the bracketed column names of the Dealers table for SQL text, e.g. Dealer.DealerID
	''' &amp; "=5" gives "[DealerID]=5".
	''' </summary>
	Public Class Dealer

		#Region " Declarations "

		Public Shared ReadOnly Property DealerID() As String
			Get
				Return m_DealerID
			End Get
		End Property

		Public Shared ReadOnly Property Name() As String
			Get
				Return m_Name
			End Get
		End Property

		Public Shared ReadOnly Property Sequence() As String
			Get
				Return m_Sequence
			End Get
		End Property


		Private Shared m_DealerID As String = "[DealerID]"
		Private Shared m_Name As String = "[Name]"
		Private Shared m_Sequence As String = "[Sequence]"


		#End Region

	End Class

End Namespace
