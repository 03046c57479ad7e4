' Holds an element load defined by a direction, four magnitudes F3 to F6, and a list of target
' items. The direction and all four values stay writable through their properties after
' construction.
Imports System.IO

Public Class CLoadItemElementOption5
    Inherits CLoadItemBase

#Region "Types..."
    ''' <summary>
    ''' Codes 1-3 are global axes and 4-5 are local axes. This is the class's own enum, distinct
    ''' from the same-named enums in the sibling classes.
    ''' </summary>
    Public Enum LoadDirections
        'GLOBAL COORDINATE SYSTEM
        GX = 1
        GY = 2
        GZ = 3

        'LOCAL COORDINATE SYSTEM
        LX = 4
        LY = 5
    End Enum

    ''' <summary>
    ''' Bundles a direction and the four F values into one value type with the same layout as this
    ''' class's fields.
    ''' </summary>
    Public Structure ElLoadData_Option5
        Public Direction As LoadDirections
        Public F3, F4, F5, F6 As Single
    End Structure
#End Region

#Region "Private vars..."
    Private m_direction As LoadDirections
    Private m_f3 As Single
    Private m_f4 As Single
    Private m_f5 As Single
    Private m_f6 As Single
    Private m_targetItems As List(Of Integer)
#End Region

#Region "Constructor..."
    ''' <summary>
    ''' The arguments map in order onto F3, F4, F5 and F6, and none of them is range-checked.
    ''' </summary>
    Public Sub New(ByVal direction As LoadDirections, ByVal valueF3 As Single, ByVal valueF4 As Single, ByVal valueF5 As Single, ByVal valueF6 As Single, ByVal targetItems As List(Of Integer))
        MyBase.New(CLoadItemBase.LoadItemTypes.ElementLoad_Opt5)
        m_direction = direction
        m_f3 = valueF3
        m_f4 = valueF4
        m_f5 = valueF5
        m_f6 = valueF6
        ' The caller's list is stored by reference, not copied.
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

    Public Property ValueF3() As Single
        Get
            Return m_f3
        End Get
        Set(ByVal value As Single)
            m_f3 = value
        End Set
    End Property

    Public Property ValueF4() As Single
        Get
            Return m_f4
        End Get
        Set(ByVal value As Single)
            m_f4 = value
        End Set
    End Property

    Public Property ValueF5() As Single
        Get
            Return m_f5
        End Get
        Set(ByVal value As Single)
            m_f5 = value
        End Set
    End Property

    Public Property ValueF6() As Single
        Get
            Return m_f6
        End Get
        Set(ByVal value As Single)
            m_f6 = value
        End Set
    End Property

    Public ReadOnly Property TargetItems() As List(Of Integer)
        Get
            Return m_targetItems
        End Get
    End Property

    Public Sub WriteGenieLoadSyntax(ByVal sw As StreamWriter, ByVal loadItemName As String, ByVal loadCaseName As String, ByVal model As CModel, ByVal element As CShell)
    End Sub
#End Region

End Class
