' Stores an element load given by a direction, the element axis it refers to, a value at start, a
' value at end, and a list of target items. Direction, ValueAtStart and ValueAtEnd can be changed
' after construction, while AxisDirection and TargetItems are read-only.
Imports System.IO

Public Class CLoadItemElementOption4
    Inherits CLoadItemBase

#Region "Types..."
    ''' <summary>
    ''' Codes 1-3 are global axes, 4-5 are local in-plane axes, and 6 is the separate Z entry. This
    ''' enum is its own type, independent of the same-named enums in the other option classes.
    ''' </summary>
    Public Enum LoadDirections
        'GLOBAL COORDINATE SYSTEM
        GX = 1
        GY = 2
        GZ = 3

        'LOCAL COORDINATE SYSTEM
        LX = 4
        LY = 5

        'Global Z direction
        Z = 6
    End Enum

    ''' <summary>
    ''' Picks the element's x or y axis as the axis that the start and end values refer to. Members
    ''' start at 1, so the default value 0 is not a member.
    ''' </summary>
    Public Enum ElementAxisDirections
        X = 1
        Y = 2
    End Enum
#End Region

#Region "Private vars..."
    Private m_direction As LoadDirections
    Private m_axisDirection As ElementAxisDirections
    Private m_valueAtStart As Single
    Private m_valueAtEnd As Single
    ''' <summary>
    ''' The list passed in is kept by reference, so later changes by the caller show through
    ''' TargetItems.
    ''' </summary>
    Private m_targetItems As List(Of Integer)
#End Region

#Region "Constructor..."
    Public Sub New(ByVal direction As LoadDirections, ByVal axisDirection As ElementAxisDirections, ByVal valueAtStart As Single, ByVal valueAtEnd As Single, ByVal targetItems As List(Of Integer))
        MyBase.New(CLoadItemBase.LoadItemTypes.ElementLoad_Opt4)
        m_direction = direction
        m_axisDirection = axisDirection
        m_valueAtStart = valueAtStart
        m_valueAtEnd = valueAtEnd
        m_targetItems = targetItems
    End Sub
#End Region

#Region "Public interface..."
    Public Property [Direction]() As LoadDirections
        Get
            Return m_direction
        End Get
        Set(ByVal value As LoadDirections)
            m_direction = value
        End Set
    End Property

    Public ReadOnly Property AxisDirection() As ElementAxisDirections
        Get
            Return m_axisDirection
        End Get
    End Property

    Public Property ValueAtStart() As Single
        Get
            Return m_valueAtStart
        End Get
        Set(ByVal value As Single)
            m_valueAtStart = value
        End Set
    End Property

    Public Property ValueAtEnd() As Single
        Get
            Return m_valueAtEnd
        End Get
        Set(ByVal value As Single)
            m_valueAtEnd = value
        End Set
    End Property

    Public ReadOnly Property TargetItems() As List(Of Integer)
        Get
            Return m_targetItems
        End Get
    End Property

    Public Sub WriteGenieLoadSyntax(ByVal sw As StreamWriter, ByVal loadItemName As String, ByVal loadCaseName As String, ByVal model As CModel, ByVal element As CShell)
        Throw New Exception("CLoadItemElementOption4.WriteGenieLoadSyntax error: not yet implemented!")
    End Sub
#End Region

End Class
