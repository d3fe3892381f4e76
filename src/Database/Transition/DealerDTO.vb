Option Explicit On
Option Strict On

Imports System
Imports System.Collections
Imports System.Text
Imports Sample.Database
Imports Sample.Database.Business
Imports Sample.Database.Proxy

Namespace Database.Transition
	''' <summary>
	''' Serializable snapshot of a dealer's values with an optional car list. Cars stays Nothing
	''' unless the constructor is called with LoadProxy True or the setter is used.
	''' </summary>
	<Serializable()> _
	Public Class DealerDTO

		#Region " Declarations "

		Private m_DealerID As Integer
		Private m_Name As String
		Private m_Sequence As Integer
		Private m_Cars As ArrayList = Nothing


		#End Region

		#Region " Constructors "

		Public Sub New()
			InitializeClass()
		End Sub

		Public Sub New( ByVal DealerID As Integer, ByVal Name As String, ByVal Sequence As Integer )
			m_DealerID = DealerID
			m_Name = Name
			m_Sequence = Sequence
		End Sub

		''' <summary>
		''' Passing Nothing for biz throws NullReferenceException.
		''' </summary>
		Public Sub New( ByVal biz As Dealer, ByVal LoadProxy As Boolean )
			m_DealerID = biz.DealerID
			m_Name = biz.Name
			m_Sequence = biz.Sequence

			If LoadProxy Then
				' Reading prxCars.Cars runs LazyLoad at once. The DTO therefore holds the loaded
				' ArrayList of Business.Car objects, not CarDTOs, and needs no database access
				' later. The proxy itself is then dropped.
				Dim prxCars As CarProxy = New CarProxy(biz)
				m_Cars = prxCars.Cars
			End If

		End Sub


		#End Region

		#Region " Public Properties "

		Public Property DealerID() As Integer
			Get
				Return m_DealerID
			End Get
			Set(ByVal Value As Integer)
				m_DealerID = Value
			End Set
		End Property

		Public Property Name() As String
			Get
				Return m_Name
			End Get
			Set(ByVal Value As String)
				m_Name = Value
			End Set
		End Property

		Public Property Sequence() As Integer
			Get
				Return m_Sequence
			End Get
			Set(ByVal Value As Integer)
				m_Sequence = Value
			End Set
		End Property


		Public Property Cars() As ArrayList
			Get
				Return m_Cars
			End Get
			Set(ByVal Value As ArrayList)
				m_Cars = Value
			End Set
		End Property

		#End Region


		#Region " Private Methods "

		Private Sub InitializeClass()

		End Sub

		#End Region

		#Region " Public Methods "


		''' <summary>
		''' Leaves Cars out, e.g. DealerID 2, Name North, Sequence 1 gives
		''' "DealerID=2::Name=North::Sequence=1::".
		''' </summary>
		Public Overrides Function ToString() As String

			Dim sb As StringBuilder = New StringBuilder

			sb.Append("DealerID=" & DealerID.ToString & "::")
			sb.Append("Name=" & Name & "::")
			sb.Append("Sequence=" & Sequence.ToString & "::")

			Return sb.ToString

		End Function

		#End Region

	End Class

End Namespace
