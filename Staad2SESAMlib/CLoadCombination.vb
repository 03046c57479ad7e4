''' <summary>
''' Holds one load combination: a numeric index, a combining option, a title and a dictionary of
''' items, each pairing an index with a single-precision factor. The constructor tags the base class
''' as a Combination item, and afterwards the index, title and item dictionary are only exposed
''' through read-only properties. The dictionary is the caller's own instance, so entries can still
''' be added or changed through Items.
''' </summary>
Public Class CLoadCombination
    Inherits CLoadItemBase

#Region "Constants..."
    'Value must not be higher than this or GENIE will most likey crash!
    Public Const MAX_LOAD_COMB_INDEX As Integer = 100000
#End Region

#Region "Types..."
    Public Enum LoadCombOptions
        Normal = 0
        SRSS = 1
        ABS = 2
    End Enum
#End Region

#Region "Private vars..."
    Private m_index As Integer
    Private m_lcOption As LoadCombOptions
    Private m_title As String
    Private m_items As Dictionary(Of Integer, LoadCombItem)
#End Region

#Region "Constructor & destructor..."
    Public Sub New(ByVal index As Integer, ByVal lcOption As LoadCombOptions, ByVal title As String, ByVal items As Dictionary(Of Integer, LoadCombItem))
        MyBase.New(LoadItemTypes.Combination)
        m_index = index
        m_lcOption = lcOption
        ' In VB, comparing a string with = Nothing is also true for an empty string, so both a
        ' null and an empty title become the placeholder.
        If title = Nothing Then
            m_title = "NO TITLE"
        Else
            m_title = title
        End If
        ' The reference is kept as given, so later edits by the caller show up here.
        m_items = items
    End Sub
#End Region

#Region "Public interface..."
    Public ReadOnly Property Index() As Integer
        Get
            Return m_index
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return m_title
        End Get
    End Property


    Public ReadOnly Property Items() As Dictionary(Of Integer, LoadCombItem)
        Get
            Return m_items
        End Get
    End Property

#End Region

#Region "LoadCombItem"
    Public Structure LoadCombItem
        Public Index As Integer
        Public Factor As Single

        Public Sub New(ByVal newIndex As Integer, ByVal newFactor As Single)
            Index = newIndex
            Factor = newFactor
        End Sub
    End Structure
#End Region

End Class
