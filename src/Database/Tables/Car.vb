Namespace Database.Tables
	''' <summary>
	''' Gives the bracketed column names of the Cars table for building SQL strings, e.g. Car.Name
	''' returns "[Name]".
	''' </summary>
	Public Class Car

		#Region " Declarations "

		Public Shared ReadOnly Property CarID() As String
			Get
				Return m_CarID
			End Get
		End Property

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

		Public Shared ReadOnly Property ParentID() As String
			Get
				Return m_ParentID
			End Get
		End Property

		Public Shared ReadOnly Property Sequence() As String
			Get
				Return m_Sequence
			End Get
		End Property


		''' <summary>
		''' Shared field initializers run before any shared member is first used. The properties
		''' above therefore return these values even though the fields are declared after them.
		''' </summary>
		Private Shared m_CarID As String = "[CarID]"
		Private Shared m_DealerID As String = "[DealerID]"
		Private Shared m_Name As String = "[Name]"
		Private Shared m_ParentID As String = "[ParentID]"
		Private Shared m_Sequence As String = "[Sequence]"


		#End Region

	End Class

End Namespace
