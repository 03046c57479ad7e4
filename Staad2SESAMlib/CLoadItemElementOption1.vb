' Describes an element load that acts along a global axis and writes it as one GENIE script
' statement for a given shell. The constructor stores the direction, load kind, magnitude, two
' plane points and a list of target item numbers. WriteGenieLoadSyntax uses the shell's vertices,
' centroid and local axes, plus the model's footprint formatter, to write a whole-element surface
' load, a rectangular patch load or a point load. Which of these is written depends only on which
' of P1 and P2 are empty.
Imports System.Drawing
Imports System.IO
Imports TelreTia

Public Class CLoadItemElementOption1
    Inherits CLoadItemBase

#Region "Types..."
    Public Enum LoadDirections
        'GLOBAL COORDINATE SYSTEM
        GX = 1
        GY = 2
        GZ = 3
    End Enum
#End Region

#Region "Private vars..."
    Private m_direction As LoadDirections
    Private m_loadType As CLoadManager.ElementLoadTypes
    Private m_value As Single
    ''' <summary>
    ''' P1 and P2 are offsets along the shell's local x and y axes, measured from its centroid, not
    ''' global coordinates. PointF.IsEmpty is true only at (0,0), so a corner lying exactly on the
    ''' centroid reads as unset.
    ''' </summary>
    Private m_p1 As PointF           'Upper left corner...
    Private m_p2 As PointF           'Lower right corner...
    Private m_targetItems As List(Of Integer)
#End Region

#Region "Constructor..."
    Public Sub New(ByVal direction As LoadDirections, ByVal loadType As CLoadManager.ElementLoadTypes, ByVal value As Single, ByVal p1 As PointF, ByVal p2 As PointF, ByVal targetItems As List(Of Integer))
        MyBase.New(CLoadItemBase.LoadItemTypes.ElementLoad_Opt1)

        m_direction = direction
        m_loadType = loadType
        m_value = value

        m_p1 = p1
        m_p2 = p2
        m_targetItems = targetItems
    End Sub
#End Region

#Region "Public interface..."
    ''' <summary>
    ''' Changing the direction after construction only changes which Component2dConstant or
    ''' PointLoad slot receives the value.
    ''' </summary>
    Public Property [Direction]() As LoadDirections
        Get
            Return m_direction
        End Get
        Set(ByVal value As LoadDirections)
            m_direction = value
        End Set
    End Property

    Public ReadOnly Property LoadType() As CLoadManager.ElementLoadTypes
        Get
            Return m_loadType
        End Get
    End Property

    Public Property Value() As Single
        Get
            Return m_value
        End Get
        Set(ByVal value As Single)
            m_value = value
        End Set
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
    ''' Writes at most one statement named loadItemName into loadCaseName. The value is written with
    ''' Single.ToString, so its decimal separator follows the current culture.
    ''' </summary>
    Public Sub WriteGenieLoadSyntax(ByVal sw As StreamWriter, ByVal loadItemName As String, ByVal loadCaseName As String, ByVal model As CModel, ByVal element As CShell)
        ' With both points empty, the load covers the whole shell, using the element's own
        ' vertices as the footprint.
        If (m_p1.IsEmpty AndAlso m_p2.IsEmpty) Then
            Dim footprint As String = model.GetFootPrintPolygonGenieDefinition(element.Vertices, -1)
            ' A direction outside GX, GY and GZ matches no Case, and no line is written.
            Select Case m_direction
                Case LoadDirections.GX
                    ' The magnitude goes into the first, second or third slot of
                    ' Component2dConstant to select global x, y or z.
                    sw.WriteLine(loadItemName & " = SurfaceLoad(" & loadCaseName & ", " & footprint & ", Component2dConstant(" & m_value.ToString & ", 0, 0));")
                Case LoadDirections.GY
                    sw.WriteLine(loadItemName & " = SurfaceLoad(" & loadCaseName & ", " & footprint & ", Component2dConstant(0, " & m_value.ToString & ", 0));")
                Case LoadDirections.GZ
                    sw.WriteLine(loadItemName & " = SurfaceLoad(" & loadCaseName & ", " & footprint & ", Component2dConstant(0, 0, " & m_value.ToString & "));")
            End Select

        ElseIf (Not m_p1.IsEmpty AndAlso Not m_p2.IsEmpty) Then
            'Push some points coordinates to a Point3d list...
            Dim points As New List(Of TelreTia.Point3D)
            ' Corners are added in the order (x1,y1), (x1,y2), (x2,y2), (x2,y1), so the polygon
            ' goes around the rectangle instead of crossing itself. For example, P1=(-1,1) and
            ' P2=(1,-1) give local offsets (-1,1), (-1,-1), (1,-1), (1,1).
            points.Add(element.Centroid.OffsetBy(element.LocalX * m_p1.X).OffsetBy(element.LocalY * m_p1.Y))
            points.Add(element.Centroid.OffsetBy(element.LocalX * m_p1.X).OffsetBy(element.LocalY * m_p2.Y))
            points.Add(element.Centroid.OffsetBy(element.LocalX * m_p2.X).OffsetBy(element.LocalY * m_p2.Y))
            points.Add(element.Centroid.OffsetBy(element.LocalX * m_p2.X).OffsetBy(element.LocalY * m_p1.Y))
            Dim footprint As String = model.GetFootPrintPolygonGenieDefinition(points, -1)
            Select Case m_direction
                Case LoadDirections.GX
                    sw.WriteLine(loadItemName & " = SurfaceLoad(" & loadCaseName & ", " & footprint & ", Component2dConstant(" & m_value.ToString & ", 0, 0));")
                Case LoadDirections.GY
                    sw.WriteLine(loadItemName & " = SurfaceLoad(" & loadCaseName & ", " & footprint & ", Component2dConstant(0, " & m_value.ToString & ", 0));")
                Case LoadDirections.GZ
                    sw.WriteLine(loadItemName & " = SurfaceLoad(" & loadCaseName & ", " & footprint & ", Component2dConstant(0, 0, " & m_value.ToString & "));")
            End Select

        ElseIf m_p2.IsEmpty Then
            ' Reached when P1 is set and P2 is empty. The load is concentrated at P1's local
            ' offset from the centroid, coordinates are formatted to two decimals, and the last
            ' three numeric slots stay zero.
            Dim point As Point3D = element.Centroid.OffsetBy(element.LocalX * m_p1.X).OffsetBy(element.LocalY * m_p1.Y)
            Select Case m_direction
                Case LoadDirections.GX
                    sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", " & point.Formatted("F2", True) & ", " & m_value.ToString & ", 0, 0, 0, 0, 0);")
                Case LoadDirections.GY
                    sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", " & point.Formatted("F2", True) & ", 0, " & m_value.ToString & ", 0, 0, 0, 0);")
                Case LoadDirections.GZ
                    sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", " & point.Formatted("F2", True) & ", 0, 0, " & m_value.ToString & ", 0, 0, 0);")
            End Select
        End If
    End Sub
#End Region

End Class
