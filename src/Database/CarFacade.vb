Option Explicit On
Option Strict On

Imports System
Imports System.Collections
Imports Sample.Database
Imports Sample.Database.Business
Imports Sample.Database.DataAccess

Namespace Database
	''' <summary>
	''' Passes each call straight to one CarDAO that is created together with the facade. Arguments
	''' go through unchanged and CarDAO's results come back as they are, so missing IDs and Nothing
	''' cars behave exactly as CarDAO handles them.
	''' </summary>
	<Serializable()> _
   Public Class CarFacade

		#Region " Declarations "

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

		#Region " Public Methods "

		Public Function GetCar(ByVal ID As Integer) As Car

			Return m_CarDAO.GetByPrimaryKey(ID)

		End Function

		Public Function InsertCar(ByVal biz As Business.Car) As Integer

			Return m_CarDAO.Insert(biz)

		End Function

		Public Sub UpdateCar(ByVal biz As Business.Car)

			m_CarDAO.Update(biz)

		End Sub

		Public Sub DeleteCar(ByVal ID As Integer)

			m_CarDAO.Delete(ID)

		End Sub

		Public Function GetAllCars() As ArrayList

			Return m_CarDAO.GetAllCars

		End Function

		#End Region


		#Region " Properties "
		
		#End Region

	End Class

End Namespace
