Imports System.Math

''' <summary>
''' A chain of rigid transformations, kept as one rotation matrix and one translation:
''' Forward maps p to R*p + t, Backward undoes it.
''' </summary>
Public Class CGeneralTransformations

	Public Enum TransformDirections
		Forward
		Backward
	End Enum

	Private m_R(2, 2) As Double
	Private m_t(2) As Double
	Private m_boolRadians As Boolean

	''' <param name="boolAnglesInRadians">True: angles are given in radians; False: in degrees</param>
	Public Sub New(ByVal boolAnglesInRadians As Boolean)
		m_boolRadians = boolAnglesInRadians
		Reset()
	End Sub

	Private Sub Reset()
		m_R = New Double(2, 2) {{1, 0, 0}, {0, 1, 0}, {0, 0, 1}}
		m_t = New Double(2) {}
	End Sub

	''' <summary>
	''' Adds a rotation about the axis from p1 through p2.
	''' </summary>
	''' <param name="boolRightHanded">True: a positive angle turns counter-clockwise seen from p2
	''' towards p1 (right-hand rule); False: clockwise.</param>
	''' <param name="boolAppend">True: applied after the transformations added before; False:
	''' replaces them.</param>
	Public Sub AddRotationAboutAxis(ByVal p1 As Point3D, ByVal p2 As Point3D, ByVal angle As Single, _
			ByVal boolRightHanded As Boolean, ByVal boolAppend As Boolean)
		If Not boolAppend Then Reset()
		Dim u As New Vector3D(p1, p2, True)
		Dim a As Double = If(m_boolRadians, angle, angle * PI / 180.0)
		If Not boolRightHanded Then a = -a
		Dim c As Double = Cos(a), s As Double = Sin(a), k As Double = 1.0 - c
		Dim rot(,) As Double = { _
			{c + u.x * u.x * k, u.x * u.y * k - u.z * s, u.x * u.z * k + u.y * s}, _
			{u.y * u.x * k + u.z * s, c + u.y * u.y * k, u.y * u.z * k - u.x * s}, _
			{u.z * u.x * k - u.y * s, u.z * u.y * k + u.x * s, c + u.z * u.z * k}}
		'p' = p1 + rot*(p - p1): the translation part is p1 - rot*p1
		Dim p() As Double = {p1.x, p1.y, p1.z}
		Dim r(2, 2) As Double
		Dim t(2) As Double
		For i As Integer = 0 To 2
			t(i) = p(i)
			For j As Integer = 0 To 2
				t(i) += rot(i, j) * (m_t(j) - p(j))
				For k2 As Integer = 0 To 2
					r(i, j) += rot(i, k2) * m_R(k2, j)
				Next
			Next
		Next
		m_R = r
		m_t = t
	End Sub

	Public Function TransformPoint(ByVal p As Point3D, ByVal direction As TransformDirections) As Point3D
		Dim v() As Double = {p.x, p.y, p.z}
		Dim res(2) As Double
		For i As Integer = 0 To 2
			For j As Integer = 0 To 2
				If direction = TransformDirections.Forward Then
					res(i) += m_R(i, j) * v(j)
				Else
					'Inverse of a rotation is its transpose: R^T * (p - t)
					res(i) += m_R(j, i) * (v(j) - m_t(j))
				End If
			Next
			If direction = TransformDirections.Forward Then res(i) += m_t(i)
		Next
		Return New Point3D(CSng(res(0)), CSng(res(1)), CSng(res(2)))
	End Function
End Class
