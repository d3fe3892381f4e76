Option Explicit On
Option Strict On

Imports System
Imports System.Collections
Imports Sample.Database
Imports Sample.Database.Business
Imports Sample.Database.DataAccess


Namespace Database.Proxy
	''' <summary>
	''' Holds one dealer's car list and loads it from DealerDAO.GetCars only on first use. AddCar
	''' and RemoveCar change only this in-memory list and raise events; nothing is written to the
	''' database.
	''' </summary>
	<Serializable()> _
	Public Class CarProxy

		#Region " Declarations "

		''' <summary>
		''' Becomes True after the first LazyLoad or after the Cars setter runs. From then on, the
		''' list is never reloaded.
		''' </summary>
		Private IsInitialized As Boolean = False
		Private m_Cars As ArrayList = New ArrayList
		Private m_DealerDAO As DealerDAO = New DealerDAO
		Private m_Dealer As Business.Dealer = Nothing


		Public Event CarCreated As CarEventHandler
		Public Event CarRemoved As CarEventHandler
		Public Event CarUpdated As CarEventHandler


		#End Region

		#Region " Constructors "

		Public Sub New(ByVal biz As Business.Dealer)
			MyBase.New()

			m_Dealer = biz
			InitializeClass()


		End Sub

		#End Region


		#Region " Private Methods "

		Private Sub InitializeClass()

		End Sub

		#End Region

		#Region " Public Methods "

		Public Sub AddCar(ByVal biz As Car)

			' Loads first, because a load after the Add would replace m_Cars with a fresh list and
			' lose the added car.
			LazyLoad()

			m_Cars.Add(biz)

			CreateCar(Me, New CarEventArgs(biz))
		End Sub

		Public Sub RemoveCar(ByVal biz As Car)

			LazyLoad()

			' ArrayList.Remove drops the first element that Equals biz. If no element matches, the
			' list is unchanged, but CarRemoved is still raised.
			m_Cars.Remove(biz)

			RemoveCar(Me, New CarEventArgs(biz))


		End Sub

		Private Sub CreateCar(ByVal sender As Object, ByVal e As CarEventArgs)
      RaiseEvent CarCreated(Me, e)
		End Sub

		Private Sub RemoveCar(ByVal sender As Object, ByVal e As CarEventArgs)
      RaiseEvent CarRemoved(Me, e)
		End Sub

		Private Sub UpdateCar(ByVal sender As Object, ByVal e As CarEventArgs)
      RaiseEvent CarUpdated(Me, e)
		End Sub


		''' <summary>
		''' With no dealer, the list stays the empty ArrayList from the field, yet IsInitialized
		''' still becomes True. Setting Dealer afterwards therefore never triggers a load.
		''' </summary>
		Public Sub LazyLoad()

			If Not IsInitialized Then
				If Not m_Dealer Is Nothing Then
					m_Cars = m_DealerDAO.GetCars(m_Dealer)

				End If
			End If

			IsInitialized = True

		End Sub


		#End Region


		#Region " Properties "

		Public Property Cars() As ArrayList
			Get
				LazyLoad()
				Return m_Cars
			End Get
			Set(ByVal Value As ArrayList)
				m_Cars = Value
				' Marks the list as initialized, so a later LazyLoad cannot overwrite the list
				' supplied here.
				IsInitialized = True
			End Set
		End Property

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
