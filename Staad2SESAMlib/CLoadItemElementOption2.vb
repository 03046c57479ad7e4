' Describes an element load whose magnitude acts along the shell's local z axis and writes it as
' one GENIE statement. As in the global-direction variant, which of P1 and P2 are empty decides
' between a whole-element surface load, a rectangular patch and a point load, with corners
' measured along local x and y from the centroid. Each of the three statements ends with the
' element's local system syntax, so the written component is read in that frame.
Imports System.Drawing
Imports TelreTia

Public Class CLoadItemElementOption2
    Inherits CLoadItemBase

#Region "Private vars..."
    Private m_loadType As CLoadManager.ElementLoadTypes
    Private m_value As Single
    ''' <summary>
    ''' Uses the same local-offset convention as CLoadItemElementOption1, so a point at exactly
    ''' (0,0) counts as unset.
    ''' </summary>
    Private m_p1 As PointF           'Upper left corner...
    Private m_p2 As PointF           'Lower right corner...
    Private m_targetItems As List(Of Integer)
#End Region

#Region "Constructor..."
    Public Sub New(ByVal loadType As CLoadManager.ElementLoadTypes, ByVal value As Single, ByVal p1 As PointF, ByVal p2 As PointF, ByVal targetItems As List(Of Integer))
        MyBase.New(CLoadItemBase.LoadItemTypes.ElementLoad_Opt2)

        m_loadType = loadType
        m_value = value

        m_p1 = p1
        m_p2 = p2
        m_targetItems = targetItems
    End Sub
#End Region

#Region "Public interface..."
    Public ReadOnly Property LoadType() As CLoadManager.ElementLoadTypes
        Get
            Return m_loadType
        End Get
    End Property

    Public ReadOnly Property Value() As Single
        Get
            Return m_value
        End Get
    End Property

    Public ReadOnly Property P1() As PointF
        Get
            Return m_p1
        End Get
    End Property

    Public ReadOnly Property P2() As PointF
        Get
            Return m_p2
        End Get
    End Property

    Public ReadOnly Property TargetItems() As List(Of Integer)
        Get
            Return m_targetItems
        End Get
    End Property

    ''' <summary>
    ''' There is no direction field: the value always goes into the third Component2dConstant slot,
    ''' or the third force slot of PointLoad.
    ''' </summary>
    Public Sub WriteGenieLoadSyntax(ByVal sw As IO.StreamWriter, ByVal loadItemName As String, ByVal loadCaseName As String, ByVal model As CModel, ByVal element As CShell)
        If (m_p1.IsEmpty AndAlso m_p2.IsEmpty) Then
            ' In the whole-element case, the footprint comes from the shell's own vertices, with
            ' no offsets applied.
            Dim footprint As String = model.GetFootPrintPolygonGenieDefinition(element.Vertices, -1)
            sw.WriteLine(loadItemName & " = SurfaceLoad(" & loadCaseName & ", " & footprint & ", Component2dConstant(0, 0, " & m_value.ToString & "), " & element.LocalSystemGenieSyntax() & ");")

        ElseIf (Not m_p1.IsEmpty AndAlso Not m_p2.IsEmpty) Then
            'Push some points coordinates to a Point3d list...
            Dim points As New List(Of TelreTia.Point3D)
            ' For P1=(0.5,0.5) and P2=(1.5,-0.5), the corners are the offsets (0.5,0.5),
            ' (0.5,-0.5), (1.5,-0.5), (1.5,0.5), so the patch need not be centred on the centroid.
            points.Add(element.Centroid.OffsetBy(element.LocalX * m_p1.X).OffsetBy(element.LocalY * m_p1.Y))
            points.Add(element.Centroid.OffsetBy(element.LocalX * m_p1.X).OffsetBy(element.LocalY * m_p2.Y))
            points.Add(element.Centroid.OffsetBy(element.LocalX * m_p2.X).OffsetBy(element.LocalY * m_p2.Y))
            points.Add(element.Centroid.OffsetBy(element.LocalX * m_p2.X).OffsetBy(element.LocalY * m_p1.Y))
            Dim footprint As String = model.GetFootPrintPolygonGenieDefinition(points, -1)
            sw.WriteLine(loadItemName & " = SurfaceLoad(" & loadCaseName & ", " & footprint & ", Component2dConstant(0, 0, " & m_value.ToString & "), " & element.LocalSystemGenieSyntax() & ");")

        ElseIf m_p2.IsEmpty Then
            ' Reached when P1 is set and P2 is empty. The point is P1's local offset added to the
            ' centroid.
            Dim point As Point3D = element.Centroid.OffsetBy(element.LocalX * m_p1.X).OffsetBy(element.LocalY * m_p1.Y)
            ' Point coordinates are written with format F2, and the local system is appended after
            ' the six load values. Like the surface loads, the value acts along local z.
            sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", " & point.Formatted("F2", True) & ", 0, 0, " & m_value.ToString & ", 0, 0, 0, " & element.LocalSystemGenieSyntax() & ");")
        End If
    End Sub
#End Region

End Class
