''' <summary>
''' Base for beam and shell elements. It holds the parent model link, indices, node incidences, a
''' script name and optional per-element material values.
''' </summary>
Public MustInherit Class CElement

    Private m_parentModel As CModel ''links to the parent model

    Public Enum FlexiPropertyItems
        EModulus = 1
        GModulus = 2
        Alpha = 3
        EXModulus = 4
        EYModulus = 5
        GXYModulus = 6
        GYZModulus = 7
        GXZModulus = 8
        AlphaX = 9
        AlphaY = 10
        Poisson = 11
        Density = 12
        CDamp = 13
    End Enum
    ''' <summary>
    ''' Each type is a single bit, so the group masks test membership with And; for example, Beam2
    ''' And AnyBeams is nonzero.
    ''' </summary>
    Public Enum ElementTypes
        Truss = 1 'truss element
        TrussCable = 2 'truss element with set compressive limit too low to matter
        TrussTension = 4 'truss element for tension members, has a very large set compressive limit
        TrussCompression = 8 'truss element for compression members, has set tension limit too low to matter
        Beam2 = 16 'beam
        Shell3 = 32 'plate element
        Shell4 = 64 'plate element
        Shell6 = 128
        Shell8 = 256
        '' common groupings of elements
        [Any] = 1 Or 2 Or 4 Or 8 Or 16 Or 32 Or 64 Or 128 Or 256
        AnyBeams = 1 Or 2 Or 4 Or 8 Or 16
        AnyShells = 32 Or 64 Or 128 Or 256
    End Enum
    Private Const m_GENIE_PREFIX_BEAMS As String = "Bm"
    Private Const m_GENIE_PREFIX_SHELL As String = "Pl"

    Private m_externalIndex As Integer
    Private m_internalIndex As Integer
    Private m_elementType As ElementTypes
    Private m_incidences As List(Of Integer)
    Private m_name As String

    '' support FLEXI propterties: we use key/value and store in a dictionary: enumerated property / its value
    Private m_flexiProperties As Dictionary(Of FlexiPropertyItems, Single)

    Private _MaterialName As String


    ''' <summary>
    ''' The incidences list is kept as the same reference the caller passes in, so later edits to
    ''' that list reach this element.
    ''' </summary>
    Public Sub New(ByVal parentModel As CModel, ByVal externalIndex As Integer, ByVal internalIndex As Integer,
                   ByVal elType As ElementTypes, ByVal incidences As List(Of Integer))
        Me.m_parentModel = parentModel
        Me.m_externalIndex = externalIndex

        Me.m_internalIndex = internalIndex
        Me.m_elementType = elType
        Me.m_incidences = incidences

        ' Name is set only here. Truss and Beam2 get "Bm" plus the external index, shells get
        ' "Pl", and the other truss kinds get no name. A later ElementType change does not rename
        ' the element.
        Select Case elType
            Case ElementTypes.Truss, ElementTypes.Beam2
                Me.m_name = CElement.m_GENIE_PREFIX_BEAMS & Me.m_externalIndex.ToString
            Case ElementTypes.Shell3, ElementTypes.Shell4, ElementTypes.Shell6, ElementTypes.Shell8
                Me.m_name = CElement.m_GENIE_PREFIX_SHELL & Me.m_externalIndex.ToString
        End Select
    End Sub

    ''properties
    Protected ReadOnly Property ParentModel() As CModel
        Get
            Return Me.m_parentModel
        End Get
    End Property
    Public ReadOnly Property ExternalIndex() As Integer
        Get
            Return Me.m_externalIndex
        End Get
    End Property
    Public ReadOnly Property InternalIndex() As Integer
        Get
            Return Me.m_internalIndex
        End Get
    End Property

    Protected Friend Property ElementType() As ElementTypes
        Get
            Return Me.m_elementType
        End Get
        Set(ByVal value As ElementTypes)
            Me.m_elementType = value
        End Set
    End Property
    Public ReadOnly Property Incidences() As List(Of Integer)
        Get
            Return Me.m_incidences
        End Get
    End Property
    Public Property MaterialName() As String
        Get
            Return Me._MaterialName
        End Get
        Set(ByVal value As String)
            Me._MaterialName = value
        End Set
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return Me.m_name
        End Get
    End Property

    ''''Flexi Property Functions
    Public Function HasFlexiProperties() As Boolean
        If (Me.m_flexiProperties IsNot Nothing) AndAlso (Me.m_flexiProperties.Count > 0) Then Return True
        Return False
    End Function
    ''returns true if property flexiPropertyItem is found, false otherwise
    Public Function HasFlexiProperty(ByVal flexiPropertyItem As CElement.FlexiPropertyItems) As Boolean
        If Me.HasFlexiProperties Then
            If Me.m_flexiProperties.ContainsKey(flexiPropertyItem) Then Return True
            Return False
        Else
            Return False
        End If
    End Function
    ''property for flexi material property handling, get/set interface
    Default Public Property FlexiProperty(ByVal flexiPropertyItem As FlexiPropertyItems) As Single
        Get
            'If so then read from the dictionnary
            If Me.m_flexiProperties.ContainsKey(flexiPropertyItem) Then
                'return existing key-value pair already stored
                Return (Me.m_flexiProperties.Item(flexiPropertyItem))
            Else
                ' Reading a missing key throws, so check HasFlexiProperty first; it also returns
                ' False when no value was ever set.
                Throw New Exception("CElement.FlexiProperty error: property type " & flexiPropertyItem.ToString & " not found in collection.")
            End If
        End Get
        Set(ByVal value As Single)
            ' The dictionary is created on the first set. Setting an existing key overwrites its
            ' value.
            If Me.m_flexiProperties Is Nothing Then Me.m_flexiProperties = New Dictionary(Of CElement.FlexiPropertyItems, Single)
            If Me.m_flexiProperties.ContainsKey(flexiPropertyItem) Then
                'key exists, overwrite the stored value
                Me.m_flexiProperties.Item(flexiPropertyItem) = value
            Else
                '' key does not exist, add key-value
                Me.m_flexiProperties.Add(flexiPropertyItem, value)
            End If
        End Set
    End Property
    ''delete a flexi material property
    Public Sub DeleteFlexiProperty(ByVal flexiPropertyItem As FlexiPropertyItems)
        If Me.m_flexiProperties IsNot Nothing Then
            If Me.m_flexiProperties.ContainsKey(flexiPropertyItem) Then Me.m_flexiProperties.Remove(flexiPropertyItem)
            ' Dropping the empty dictionary makes HasFlexiProperties return False again.
            If Me.m_flexiProperties.Count = 0 Then Me.m_flexiProperties = Nothing
        End If
    End Sub


End Class
