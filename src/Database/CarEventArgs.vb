Imports Sample.Database
Imports Sample.Database.Business

Namespace Database
	''' <summary>
	''' Carries one Business.Car for the CarCreated, CarRemoved and CarUpdated events of CarProxy.
	''' With the parameterless constructor, Car stays Nothing until it is set.
	''' </summary>
	Public Class CarEventArgs
		Inherits System.EventArgs

		#Region " Declarations "

		Private m_Car As Business.Car

		#End Region

		#Region " Constructors "

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal biz As Business.Car)
			m_Car = biz
		End Sub

		#End Region

		#Region " Public Properties "

		Public Property Car() As Business.Car
			Get
				Return m_Car
			End Get
			Set(ByVal Value As Business.Car)
				m_Car = Value
			End Set
		End Property

		#End Region

	End Class

	''' <summary>
	''' Same shape as CarEventArgs, but for a Business.Dealer. Dealer is Nothing until it is set,
	''' either by the constructor or by the property.
	''' </summary>
	Public Class DealerEventArgs
		Inherits System.EventArgs

		#Region " Declarations "

		Private m_Dealer As Business.Dealer

		#End Region

		#Region " Constructors "

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal biz As Business.Dealer)
			m_Dealer = biz
		End Sub

		#End Region

		#Region " Public Properties "

		Public Property Dealer() As Business.Dealer
			Get
				Return m_Dealer
			End Get
			Set(ByVal Value As Business.Dealer)
				m_Dealer = Value
			End Set
		End Property

		#End Region

	End Class

End Namespace
