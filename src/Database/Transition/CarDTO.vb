Option Explicit On
Option Strict On

Imports System
Imports System.Text
Imports Sample.Database
Imports Sample.Database.Business
Imports Sample.Database.Proxy

Namespace Database.Transition
	''' <summary>
	''' Serializable copy of a car's five values, separate from Business.Car. It can be built empty,
	''' from individual values, or from a Car.
	''' </summary>
	<Serializable()> _
	Public Class CarDTO

		#Region " Declarations "

		Private m_CarID As Integer
		Private m_DealerID As Integer
		Private m_Name As String
		Private m_ParentID As Integer
		Private m_Sequence As Integer


		#End Region

		#Region " Constructors "

		''' <summary>
		''' Leaves the integers at 0 and Name as Nothing.
		''' </summary>
		Public Sub New()
			InitializeClass()
		End Sub

		Public Sub New( ByVal CarID As Integer, ByVal DealerID As Integer, ByVal Name As String, ByVal ParentID As Integer, ByVal Sequence As Integer )
			m_CarID = CarID
			m_DealerID = DealerID
			m_Name = Name
			m_ParentID = ParentID
			m_Sequence = Sequence
		End Sub

		''' <summary>
		''' Copies the five values from biz, so a later change to biz does not reach this DTO.
		''' Passing Nothing for biz throws NullReferenceException.
		''' </summary>
		Public Sub New( ByVal biz As Car, ByVal LoadProxy As Boolean )
			m_CarID = biz.CarID
			m_DealerID = biz.DealerID
			m_Name = biz.Name
			m_ParentID = biz.ParentID
			m_Sequence = biz.Sequence

			If LoadProxy Then
			End If

		End Sub


		#End Region

		#Region " Public Properties "

		Public Property CarID() As Integer
			Get
				Return m_CarID
			End Get
			Set(ByVal Value As Integer)
				m_CarID = Value
			End Set
		End Property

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

		Public Property ParentID() As Integer
			Get
				Return m_ParentID
			End Get
			Set(ByVal Value As Integer)
				m_ParentID = Value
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


		#End Region


		#Region " Private Methods "

		Private Sub InitializeClass()

		End Sub

		#End Region

		#Region " Public Methods "


		''' <summary>
		''' Writes each field as Name=value followed by "::", including after the last one. For
		''' example, CarID 7, DealerID 2, Name Coupe, ParentID 0, Sequence 1 gives
		''' "CarID=7::DealerID=2::Name=Coupe::ParentID=0::Sequence=1::". A Nothing Name prints as an
		''' empty value.
		''' </summary>
		Public Overrides Function ToString() As String

			Dim sb As StringBuilder = New StringBuilder

			sb.Append("CarID=" & CarID.ToString & "::")
			sb.Append("DealerID=" & DealerID.ToString & "::")
			sb.Append("Name=" & Name & "::")
			sb.Append("ParentID=" & ParentID.ToString & "::")
			sb.Append("Sequence=" & Sequence.ToString & "::")

			Return sb.ToString

		End Function

		#End Region

	End Class

End Namespace
