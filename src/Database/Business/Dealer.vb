Imports System.Text
Imports Sample.Database.Proxy

Namespace Database.Business
  '''<summary>
  '''Holds DTO data and exposes Business capabilities.
  '''</summary>
  <Serializable()> _
  Public Class Dealer


#Region " Constructors "

    ''' <summary>
    ''' InitializeClass creates the car proxy and wires its events, so even a blank Dealer can
    ''' persist car changes.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      Me.InitializeClass()
    End Sub

    Public Sub New( _
    ByVal DealerID As Integer, _
    ByVal Name As String, _
    ByVal Sequence As Integer)

      MyBase.New()

      Me.m_DealerID = DealerID
      Me.m_Name = Name
      Me.m_Sequence = Sequence

      ' The proxy must exist before InitializeHandlers, since AddHandler on a Nothing m_CarProxy
      ' would throw a NullReferenceException.
      Me.m_CarProxy = New CarProxy(Me)
      Me.InitializeHandlers()
    End Sub

    ''' <summary>
    ''' Copies the three values from the DTO, which must not be Nothing, then builds and wires a
    ''' proxy for this dealer as the other constructors do.
    ''' </summary>
    Public Sub New(ByVal dto As Sample.Database.Transition.DealerDTO)
      MyBase.New()
      Me.m_DealerID = dto.DealerID
      Me.m_Name = dto.Name
      Me.m_Sequence = dto.Sequence
      Me.m_CarProxy = New CarProxy(Me)
      Me.InitializeHandlers()
    End Sub

#End Region 'Constructors

#Region " Initialization Code "

    Private Sub InitializeClass()
      Me.m_CarProxy = New CarProxy(Me)
      Me.InitializeHandlers()
    End Sub

    ''' <summary>
    ''' Each call adds another subscription, so running it twice on the same proxy would make each
    ''' car event reach the database twice.
    ''' </summary>
    Private Sub InitializeHandlers()
      AddHandler m_CarProxy.CarCreated, AddressOf OnCarCreated
      AddHandler m_CarProxy.CarRemoved, AddressOf OnCarRemoved
      AddHandler m_CarProxy.CarUpdated, AddressOf OnCarUpdated
    End Sub

#End Region 'Initialization Code

#Region " DataItem "

    Private m_DealerID As Integer
    Public Property DealerID() As Integer
      Get
        Return m_DealerID
      End Get
      Set(ByVal Value As Integer)
        m_DealerID = Value
      End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
      Get
        Return m_Name
      End Get
      Set(ByVal Value As String)
        m_Name = Value
      End Set
    End Property

    Private m_Sequence As Integer
    Public Property Sequence() As Integer
      Get
        Return m_Sequence
      End Get
      Set(ByVal Value As Integer)
        m_Sequence = Value
      End Set
    End Property


#End Region 'DataItem

#Region " Data Collection "
    ''' <summary>
    ''' Set only during construction and never replaced, so Cars always returns the proxy whose
    ''' events this dealer handles.
    ''' </summary>
    Private m_CarProxy As CarProxy = Nothing
    Public ReadOnly Property Cars() As Sample.Database.Proxy.CarProxy
      Get
        Return Me.m_CarProxy
      End Get
    End Property

#End Region 'Data Collection


#Region " Events & Methods "


    Public Event Create As DealerItemEventHandler

    Public Event Remove As DealerItemEventHandler

    Public Event Edit As DealerItemEventHandler

    ''' <summary>
    ''' As on Car, these only raise events, so saving the dealer depends on an attached handler.
    ''' </summary>
    Public Sub Save()
      RaiseEvent Create(Me, New DealerEventArgs(Me))
    End Sub

    Public Sub Delete()
      RaiseEvent Remove(Me, New DealerEventArgs(Me))
    End Sub

    Public Sub Update()
      RaiseEvent Edit(Me, New DealerEventArgs(Me))
    End Sub

#End Region 'Events & Methods

#Region " Event Definitions & Handlers "
    ''' <summary>
    ''' Each handler creates its own CarFacade; create and update pass the whole car, while remove
    ''' passes only its CarID, so a car whose CarID is still 0 targets id 0.
    ''' </summary>
    Private Sub OnCarCreated( _
    ByVal sender As Object, _
    ByVal e As CarEventArgs)
      Dim BF As CarFacade = New CarFacade
      BF.InsertCar(e.Car)
    End Sub

    Private Sub OnCarRemoved( _
    ByVal sender As Object, _
    ByVal e As CarEventArgs)
      Dim BF As CarFacade = New CarFacade
      BF.DeleteCar(e.Car.CarID)
    End Sub

    Private Sub OnCarUpdated( _
    ByVal sender As Object, _
    ByVal e As CarEventArgs)
      Dim BF As CarFacade = New CarFacade
      BF.UpdateCar(e.Car)
    End Sub

#End Region 'Event Definitions & Handlers

    ''' <summary>
    ''' Produces, for example, DealerID=1::Name=Main::Sequence=0:: with a trailing separator.
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim Out As StringBuilder = New StringBuilder()
      Out.Append("DealerID=" + Me.DealerID.ToString() + "::")
      Out.Append("Name=" + Me.Name + "::")
      Out.Append("Sequence=" + Me.Sequence.ToString() + "::")
      Return Out.ToString()
    End Function

  End Class 'Dealer

End Namespace
