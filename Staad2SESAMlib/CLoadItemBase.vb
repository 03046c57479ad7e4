''' <summary>
''' Groups load items into a load case identified by an index, a load type and a title, and hands
''' out its item list for callers to fill. Each load item carries a kind tag that is fixed when it
''' is constructed. A joint load item maps load components to single-precision values and holds a
''' list of integer targets. A component that is absent reads as zero. Updating a component to zero
''' removes its entry, so updates never store zero values.
''' </summary>
Public Class CLoadCase
    Private m_index As Integer
    Private m_loadType As CLoadManager.LoadTypes
    Private m_title As String
    Private m_loadItems As List(Of CLoadItemBase)

    Public Sub New(ByVal index As Integer, ByVal loadType As CLoadManager.LoadTypes, ByVal title As String)
        m_index = index
        m_loadType = loadType
        m_title = title
        ' The list starts empty; items are added through LoadItems, which returns this same list
        ' rather than a copy.
        m_loadItems = New List(Of CLoadItemBase)
    End Sub

    Public ReadOnly Property Index() As Integer
        Get
            Return m_index
        End Get
    End Property

    Public ReadOnly Property LoadType() As CLoadManager.LoadTypes
        Get
            Return m_loadType
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return m_title
        End Get
    End Property

    Public ReadOnly Property LoadItems() As List(Of CLoadItemBase)
        Get
            Return m_loadItems
        End Get
    End Property
End Class


Public MustInherit Class CLoadItemBase

    Public Enum LoadItemTypes
        JointLoad = 1
        MemberLoad = 2
        ElementLoad_Opt1 = 3
        ElementLoad_Opt2 = 4
        ElementLoad_Opt3 = 5
        ElementLoad_Opt4 = 6
        ElementLoad_Opt5 = 7
        SelfWeight = 8
        Combination = 9
    End Enum

    Private m_type As LoadItemTypes

    ''' <summary>
    ''' Each subclass passes its own tag here; Type exposes it read-only, so it cannot change
    ''' afterwards.
    ''' </summary>
    Public Sub New(ByVal type As LoadItemTypes)
        m_type = type
    End Sub

    Public ReadOnly Property Type() As LoadItemTypes
        Get
            Return m_type
        End Get
    End Property

End Class

Public Class CLoadItemJoint
    Inherits CLoadItemBase

    Private m_loadValues As Dictionary(Of CLoadManager.LoadComponents, Single)
    Private m_targetItems As List(Of Integer)

    Public Sub New(ByVal loadValues As Dictionary(Of CLoadManager.LoadComponents, Single), ByVal targetItems As List(Of Integer))
        MyBase.New(LoadItemTypes.JointLoad)

        ' Both collections are stored as passed, so the caller and this item share the same
        ' dictionary and list.
        m_loadValues = loadValues
        m_targetItems = targetItems
    End Sub

    Public ReadOnly Property LoadValues() As Dictionary(Of CLoadManager.LoadComponents, Single)
        Get
            Return m_loadValues
        End Get
    End Property

    ''' <summary>
    ''' Default property: item(component) returns the stored value, or 0 when the component has no
    ''' entry.
    ''' </summary>
    Default Public ReadOnly Property LoadValue(ByVal component As CLoadManager.LoadComponents) As Single
        Get
            If m_loadValues.ContainsKey(component) Then
                Return m_loadValues(component)
            Else
                Return 0
            End If
        End Get
    End Property


    Public ReadOnly Property LoadValueFormatted(ByVal component As CLoadManager.LoadComponents, Optional ByVal fmt As String = "D5") As String
        Get
            If m_loadValues.ContainsKey(component) Then
                ' A present value prints with three decimals, so 12.5 gives "12.500"; an absent
                ' component gives "0.0".
                Return Format(m_loadValues(component), "0.000")
            Else
                Return "0.0"
            End If
        End Get
    End Property

    Public ReadOnly Property TargetItems() As List(Of Integer)
        Get
            Return m_targetItems
        End Get
    End Property

    ''' <summary>
    ''' Works on the item passed in: a nonzero value overwrites or adds the entry, and zero removes
    ''' an existing key, so setting an absent component to 0 changes nothing.
    ''' </summary>
    Public Sub UpdateLoadItemComponent(ByVal item As CLoadItemJoint, ByVal comp As CLoadManager.LoadComponents, ByVal value As Single)

        If item.LoadValues.ContainsKey(comp) Then
            If value <> 0 Then
                item.LoadValues(comp) = value
            Else
                item.LoadValues.Remove(comp)
            End If
        Else
            If value <> 0 Then item.LoadValues.Add(comp, value)
        End If

    End Sub
End Class
