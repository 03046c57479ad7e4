''' <summary>
''' Holds a self-weight load: a CLoadManager direction, a signed magnitude and an optional list of
''' target items. Every constructor argument is optional, so New() gives direction Y, value -1 and a
''' target list of Nothing. Direction and value stay editable afterwards.
''' </summary>
Public Class CLoadItemSelfWeight
    Inherits CLoadItemBase

#Region "Public constants..."
    Public Const DEFAULT_DIRECTION As CLoadManager.LoadDirections = CLoadManager.LoadDirections.Y
    ''' <summary>
    ''' The default is negative, so together with the default Y direction the load points toward
    ''' negative Y.
    ''' </summary>
    Public Const DEFAULT_VALUE As Single = -1.0F
#End Region

#Region "Private vars..."
    Private m_direction As CLoadManager.LoadDirections
    Private m_loadValue As Single
    Private m_targetItems As List(Of Integer)
#End Region

#Region "Constructor & destructor..."
    Public Sub New(Optional ByVal direction As CLoadManager.LoadDirections = DEFAULT_DIRECTION, Optional ByVal loadValue As Single = DEFAULT_VALUE, Optional ByVal targetItems As List(Of Integer) = Nothing)
        MyBase.New(LoadItemTypes.SelfWeight)
        m_direction = direction
        m_loadValue = loadValue
        ' Nothing is kept as is, so users of TargetItems must handle a null list.
        m_targetItems = targetItems
    End Sub
#End Region

#Region "Public interface..."
    Public Property [Direction]() As CLoadManager.LoadDirections
        Get
            Return m_direction
        End Get
        Set(ByVal value As CLoadManager.LoadDirections)
            m_direction = value
        End Set
    End Property

    Public Property LoadValue() As Single
        Get
            Return m_loadValue
        End Get
        Set(ByVal value As Single)
            m_loadValue = value
        End Set
    End Property

    Public ReadOnly Property TargetItems() As List(Of Integer)
        Get
            Return m_targetItems
        End Get
    End Property
#End Region

End Class
