Imports System.Text

Namespace Database.Business
  '''<summary>
  '''Holds DTO data and exposes Business capabilities.
  '''</summary>
  <Serializable()> _
  Public Class Car

#Region " Constructors "

    ''' <summary>
    ''' Leaves every field at its default (0 or Nothing), so the Dealer property later finds
    ''' DealerID 0 and returns Nothing without a lookup.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      Me.InitializeClass()
    End Sub

    ''' <summary>
    ''' Sets the five data values and leaves Dealer as Nothing, so the first read of the Dealer
    ''' property loads it by DealerID.
    ''' </summary>
    Public Sub New( _
    ByVal CarID As Integer, _
    ByVal DealerID As Integer, _
    ByVal Name As String, _
    ByVal ParentID As Integer, _
    ByVal Sequence As Integer)

      MyBase.New()

      Me.m_CarID = CarID
      Me.m_DealerID = DealerID
      Me.m_Name = Name
      Me.m_ParentID = ParentID
      Me.m_Sequence = Sequence

      Me.InitializeHandlers()

    End Sub


    ''' <summary>
    ''' Copies the five values from the DTO, which must not be Nothing or the first read throws;
    ''' Dealer is left to load on first access.
    ''' </summary>
    Public Sub New(ByVal dto As Sample.Database.Transition.CarDTO)

      MyBase.New()

      Me.m_CarID = dto.CarID
      Me.m_DealerID = dto.DealerID
      Me.m_Name = dto.Name
      Me.m_ParentID = dto.ParentID
      Me.m_Sequence = dto.Sequence

      Me.InitializeHandlers()
      Me.m_Dealer = Nothing

    End Sub

    ''' <summary>
    ''' Stores the given Dealer as the cached parent, so reads of Dealer return it without a lookup;
    ''' DealerID is kept as passed and is not compared with biz.DealerID.
    ''' </summary>
    Public Sub New( _
    ByVal CarID As Integer, _
    ByVal DealerID As Integer, _
    ByVal Name As String, _
    ByVal ParentID As Integer, _
    ByVal Sequence As Integer, _
    ByVal biz As Sample.Database.Business.Dealer)

      MyBase.New()

      Me.m_CarID = CarID
      Me.m_DealerID = DealerID
      Me.m_Name = Name
      Me.m_ParentID = ParentID
      Me.m_Sequence = Sequence
      Me.m_Dealer = biz

    End Sub
#End Region 'Constructors

#Region " Initialization Code "

    Private Sub InitializeClass()


    End Sub

    Private Sub InitializeHandlers()

    End Sub

#End Region 'Initialization Code

#Region " DataItem "

    Private m_CarID As Integer
    Public Property CarID() As Integer
      Get
        Return m_CarID
      End Get
      Set(ByVal Value As Integer)
        m_CarID = Value
      End Set
    End Property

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

    Private m_ParentID As Integer
    Public Property ParentID() As Integer
      Get
        Return m_ParentID
      End Get
      Set(ByVal Value As Integer)
        m_ParentID = Value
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

#Region " Dealer Parent "

    ''' <summary>
    ''' Cached parent; Nothing means it is not yet loaded or was not found.
    ''' </summary>
    Private m_Dealer As Sample.Database.Business.Dealer = Nothing
    Public Property Dealer() As Sample.Database.Business.Dealer
      Get

        ' If the load finds nothing (DealerID is 0 or below, or the facade returns Nothing), the
        ' field stays Nothing and every later read tries again.
        If m_Dealer Is Nothing Then LazyLoadDealer()
        Return Me.m_Dealer
      End Get
      Set(ByVal Value As Sample.Database.Business.Dealer)
        ' Assigning a Dealer does not change DealerID, so the two can differ until one is set to
        ' match the other.
        m_Dealer = Value


      End Set
    End Property

#End Region 'Dealer Parent


#Region " Events & Methods "


    Public Event Create As CarItemEventHandler

    Public Event Remove As CarItemEventHandler

    Public Event Edit As CarItemEventHandler

    ''' <summary>
    ''' Save, Delete and Update only raise their event with this car in the args; the work is done
    ''' by whatever handler is attached, and with none attached the call does nothing.
    ''' </summary>
    Public Sub Save()
      RaiseEvent Create(Me, New CarEventArgs(Me))
    End Sub

    Public Sub Delete()
      RaiseEvent Remove(Me, New CarEventArgs(Me))
    End Sub

    Public Sub Update()
      RaiseEvent Edit(Me, New CarEventArgs(Me))
    End Sub

#End Region 'Events & Methods

#Region " Parent LazyLoad "
    ''' <summary>
    ''' Looks up only positive ids, using a new DealerFacade for each load.
    ''' </summary>
    Private Sub LazyLoadDealer()

      If m_DealerID > 0 Then
        Dim BF As DealerFacade = New DealerFacade
        m_Dealer = BF.GetDealer(m_DealerID)
      End If
    End Sub

#End Region 'Parent LazyLoad


    ''' <summary>
    ''' Produces, for example, CarID=3::DealerID=1::Name=Red::ParentID=0::Sequence=2:: with a
    ''' trailing separator; a Nothing Name joins as an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim Out As StringBuilder = New StringBuilder()
      Out.Append("CarID=" + Me.CarID.ToString() + "::")
      Out.Append("DealerID=" + Me.DealerID.ToString() + "::")
      Out.Append("Name=" + Me.Name + "::")
      Out.Append("ParentID=" + Me.ParentID.ToString() + "::")
      Out.Append("Sequence=" + Me.Sequence.ToString() + "::")
      Return Out.ToString()
    End Function

  End Class 'Car

End Namespace
