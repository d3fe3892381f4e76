Option Explicit On
Option Strict On

Imports System
Imports System.Collections
Imports Sample.Database
Imports Sample.Database.Business
Imports Sample.Database.DataAccess

Namespace Database
	''' <summary>
	''' Sends dealer reads and writes to one DealerDAO and car writes to one CarDAO. Both are
	''' created together with the facade and are reused by every call on it.
	''' </summary>
	<Serializable()> _
   Public Class DealerFacade

		#Region " Declarations "

		Private m_DealerDAO As DealerDAO = New DealerDAO
		Private m_CarDAO As CarDAO = New CarDAO

		#End Region

		#Region " Constructors "

		Public Sub New()
			MyBase.New()
			InitializeClass()
		End Sub

		#End Region

		#Region " Private Methods "

		Private Sub InitializeClass()

		End Sub

		#End Region


		#Region " CRUD Methods - Dealer "

		Public Function GetDealer(ByVal ID As Integer) As Dealer

			Return m_DealerDAO.GetByPrimaryKey(ID)

		End Function

		Public Function InsertDealer(ByVal biz As Business.Dealer) As Integer

			Return m_DealerDAO.Insert(biz)

		End Function

		Public Sub UpdateDealer(ByVal biz As Business.Dealer)

			m_DealerDAO.Update(biz)

		End Sub

		Public Sub DeleteDealer(ByVal ID As Integer)

			m_DealerDAO.Delete(ID)

		End Sub

		Public Function GetAllDealers() As ArrayList

			Return m_DealerDAO.GetAllDealers

		End Function

		''' <summary>
		''' LoadProxy True fills the DTO's Cars right away through CarProxy. When the ID is not
		''' found, GetByPrimaryKey returns Nothing and the DealerDTO constructor throws
		''' NullReferenceException when it reads biz.DealerID.
		''' </summary>
		Public Function GetDealerWithCars(ByVal ID As Integer) As Transition.DealerDTO

			Dim o As Business.Dealer = m_DealerDAO.GetByPrimaryKey(ID)

			Return New Transition.DealerDTO(o, True)

		End Function

		#End Region

		#Region " CRUD Methods - Car "


		''' <summary>
		''' Returns whatever CarDAO.Insert returns for the car.
		''' </summary>
		Public Function InsertCars(ByVal biz As Business.Car) As Integer

			Return m_CarDAO.Insert(biz)

		End Function

		Public Sub UpdateCars(ByVal biz As Business.Car)

			m_CarDAO.Update(biz)

		End Sub

		Public Sub DeleteCars(ByVal ID As Integer)

			m_CarDAO.Delete(ID)

		End Sub


		#End Region


		#Region " Properties "
		
		#End Region

	End Class

End Namespace
