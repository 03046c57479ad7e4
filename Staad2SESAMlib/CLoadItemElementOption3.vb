' Describes an in-plane element load along the shell's local x or y axis and writes it as one
' surface load over the whole plate. No footprint polygon is built: the plate is referenced by
' name with its psFront side. The element's local system is appended, so the Component2dConstant
' slots refer to local axes.
Imports System.IO

Public Class CLoadItemElementOption3
    Inherits CLoadItemBase

#Region "Types..."
    ''' <summary>
    ''' There are only two members; any other value matches no Case in WriteGenieLoadSyntax, and
    ''' nothing is written.
    ''' </summary>
    Public Enum LoadDirections
        LX = 1
        LY = 2
    End Enum
#End Region

#Region "Private vars..."
    Private m_direction As LoadDirections
    Private m_value As Single
    Private m_targetItems As List(Of Integer)
#End Region

#Region "Constructor..."
    Public Sub New(ByVal direction As LoadDirections, ByVal value As Single, ByVal targetItems As List(Of Integer))
        MyBase.New(CLoadItemBase.LoadItemTypes.ElementLoad_Opt3)
        m_direction = direction
        m_value = value
        m_targetItems = targetItems
    End Sub
#End Region

#Region "Public interface..."
    Public ReadOnly Property Direction() As LoadDirections
        Get
            Return m_direction
        End Get
    End Property

    Public ReadOnly Property Value() As Single
        Get
            Return m_value
        End Get
    End Property

    Public ReadOnly Property TargetItems() As List(Of Integer)
        Get
            Return m_targetItems
        End Get
    End Property

    Public Sub WriteGenieLoadSyntax(ByVal sw As StreamWriter, ByVal loadItemName As String, ByVal loadCaseName As String, ByVal model As CModel, ByVal element As CShell)
        Select Case m_direction
            Case LoadDirections.LX
                ' LX puts the value in the first slot and LY in the second, while the third slot
                ' stays zero.
                sw.WriteLine(loadItemName & " = SurfaceLoad(" & loadCaseName & ", FootprintPlate(" & element.Name & ", psFront), Component2dConstant(" & m_value.ToString & ", 0, 0), " & element.LocalSystemGenieSyntax() & ");")
            Case LoadDirections.LY
                sw.WriteLine(loadItemName & " = SurfaceLoad(" & loadCaseName & ", FootprintPlate(" & element.Name & ", psFront), Component2dConstant(0, " & m_value.ToString & ", 0), " & element.LocalSystemGenieSyntax() & ");")
        End Select
    End Sub
#End Region

End Class
