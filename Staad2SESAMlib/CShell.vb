Imports TelreTia

Public Class CShell
	Inherits CElement
	Implements IRotateGlobal

	''' <summary>
	''' Values are powers of two so several releases can be combined with Or; for example ReleaseFX
	''' Or ReleaseMZ = 33.
	''' </summary>
	Public Enum ReleaseFlags
		None = 0
		ReleaseFX = 1 'External Force node should be 1
		ReleaseFY = 2 'External Force node should be 2
		ReleaseFZ = 4 'External Force node should be 3
		ReleaseMX = 8 'External Moment node should be 4
		ReleaseMY = 16 'External Moment node should be 5
		ReleaseMZ = 32 'External Moment node should be 6
	End Enum

	Public Enum CornerReleaseIndexes
		AtNone = 0
		AtJ1 = 1
		AtJ2 = 2
		AtJ3 = 3
		AtJ4 = 4
	End Enum

	Public Class CElementReleaseData
		Public ReleaseFlag As ReleaseFlags
		Public CornerIndex As CornerReleaseIndexes

		Public Sub New(newReleaseFlag As ReleaseFlags, _
			newCornerIndex As CornerReleaseIndexes)
			ReleaseFlag = newReleaseFlag
			CornerIndex = newCornerIndex
		End Sub
	End Class

	'Plate data
	Private m_thickness As Single
	''' <summary>
	''' Stays Nothing until ReleaseData is set, so readers must check for Nothing.
	''' </summary>
	Private m_releaseData As CElementReleaseData

	'Calculated data when shell is created. No interface to set these values
	Private m_localX As Vector3D
	Private m_localY As Vector3D
	Private m_localZ As Vector3D
	Private m_centroid As Point3D

	Public Sub New(ByVal parentModel As CModel, ByVal externalIndex As Integer, _
	  ByVal internalIndex As Integer, ByVal elType As ElementTypes, _
	  ByVal incidences As List(Of Integer))
		MyBase.New(parentModel, externalIndex, internalIndex, elType, incidences)
		' After construction, only Rotate reassigns the axes and centroid.
		CalcElementAxes(incidences, m_localX, m_localY, m_localZ, m_centroid)
	End Sub

	Property Thickness() As Single
		Get
			Return m_thickness
		End Get
		Set(ByVal value As Single)
			m_thickness = value
		End Set
	End Property

	Property ReleaseData() As CElementReleaseData
		Get
			Return m_releaseData
		End Get
		Set(ByVal value As CElementReleaseData)
			m_releaseData = value
		End Set
	End Property

	Function LocalSystemGenieSyntax() As String
		' The expression is built from Name, so renaming the element changes it.
		Return Name & ".localSystem()"
	End Function

	Public ReadOnly Property LocalX() As Vector3D
		Get
			Return m_localX
		End Get
	End Property

	Public ReadOnly Property LocalY() As Vector3D
		Get
			Return m_localY
		End Get
	End Property

	Public ReadOnly Property LocalZ() As Vector3D
		Get
			Return m_localZ

		End Get
	End Property

	Public ReadOnly Property Centroid() As Point3D
		Get
			Return m_centroid
		End Get
	End Property

	Public ReadOnly Property Vertices() As List(Of Point3D) 'Returns the vertices of the shell in global coordinates
		Get
			' A new list is built on each call, in incidence order; adding or removing items does
			' not change the shell.
			Dim vertexList As New List(Of Point3D)
			Dim coordinateIndex As Integer
			For Each coordinateIndex In Me.Incidences
				vertexList.Add(ParentModel.Coordinates(coordinateIndex).Coord)
			Next
			Return vertexList
		End Get
	End Property

	''' <summary>
	''' Centroid is the average of the node coordinates. Local x runs from node 1 to node 2, local z
	''' is the normal by the right-hand rule over the node order (x cross node 1 to node 3), and
	''' local y = z cross x.
	''' </summary>
	Private Sub CalcElementAxes(ByVal incidences As List(Of Integer), ByRef xl As Vector3D, _
	  ByRef yl As Vector3D, ByRef zl As Vector3D, ByRef centroid As Point3D)
		centroid.Reset()
		For Each index As Integer In incidences
			centroid += ParentModel.Coordinates(index).Coord
		Next
		centroid /= incidences.Count

		Dim p1 As Point3D = ParentModel.Coordinates(incidences(0)).Coord
		xl = New Vector3D(p1, ParentModel.Coordinates(incidences(1)).Coord, True)
		zl = Vector3D.Cross(xl, New Vector3D(p1, ParentModel.Coordinates(incidences(2)).Coord), True)
		yl = Vector3D.Cross(zl, xl)
	End Sub

#Region "IRotateGlobal Members"

	''' <summary>
	''' All three axes and the centroid must use the same transformation, or the local frame would
	''' mix coordinate systems.
	''' </summary>
	Public Sub Rotate(ByVal trafo As CTrafoFromTo) Implements IRotateGlobal.Rotate
		m_localX = trafo.TransformForward(m_localX)
		m_localY = trafo.TransformForward(m_localY)
		m_localZ = trafo.TransformForward(m_localZ)

		m_centroid = trafo.TransformForward(m_centroid)
	End Sub
#End Region
End Class
