''' <summary>
''' Groups a list of integers, named members, under one index for a model. The list passed in is
''' stored and returned by Members as the same reference, so changes made through either one show in
''' both. The model is kept but never read here.
''' </summary>
Public Class CPMember
    Private m_model As CModel
    Private m_index As Integer
    Private m_members As List(Of Integer)

    Public Sub New(ByVal model As CModel, ByVal index As Integer, ByVal members As List(Of Integer))
        Me.m_model = model
        Me.m_index = index
        Me.m_members = members
    End Sub

    Public ReadOnly Property Index() As Integer
        Get
            Return Me.m_index
        End Get
    End Property

    Public ReadOnly Property Members() As List(Of Integer)
        Get
            Return Me.m_members
        End Get
    End Property

End Class
