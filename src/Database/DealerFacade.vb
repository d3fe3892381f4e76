Option Explicit On
Option Strict On

Imports System
Imports System.Collections
Imports Sample.Database
Imports Sample.Database.Business
Imports Sample.Database.DataAccess

Namespace Database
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

			Dim o As Business.Dealer = m_DealerDAO.GetByPrimaryKey(ID)

			Return o

		End Function

		Public Function InsertDealer(ByVal biz As Business.Dealer) As Integer

			Dim newID = m_DealerDAO.Insert(biz)

			Return newID

		End Function

		Public Sub UpdateDealer(ByVal biz As Business.Dealer)

			m_DealerDAO.Update(biz)

		End Sub

		Public Sub DeleteDealer(ByVal ID As Integer)

			m_DealerDAO.Delete(ID)

		End Sub

		Public Function GetAllDealers() As ArrayList

			Dim collDealers As ArrayList = m_DealerDAO.GetAllDealers

			Return collDealers

		End Function

		Public Function GetDealerWithCars(ByVal ID As Integer) As Transition.DealerDTO

			Dim o As Business.Dealer = m_DealerDAO.GetByPrimaryKey(ID)

			Return New Transition.DealerDTO(o, True)

		End Function

		#End Region

		#Region " CRUD Methods - Car "


		Public Function InsertCars(ByVal biz As Business.Car) As Integer

			Dim newID = m_CarDAO.Insert(biz)

			Return newID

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
