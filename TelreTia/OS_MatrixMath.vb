''' <summary>
''' Matrix operations on 1-based square matrices: indices 1 to UBound of each dimension are
''' used, index 0 is left alone.
''' </summary>
Public Module OS_MatrixMath
	''' <summary>
	''' Gauss-Jordan inversion with partial pivoting. flag is True when mat was inverted into
	''' inv, False when mat is singular (inv is then left unchanged). mat itself is not changed.
	''' </summary>
	Public Sub InvertMatrix(ByVal mat(,) As Single, ByRef inv(,) As Single, ByRef flag As Boolean)
		Const eps As Double = 0.000001
		Dim n As Integer = UBound(mat, 1)
		Dim a(n, n), b(n, n) As Double
		For i As Integer = 1 To n
			For j As Integer = 1 To n
				a(i, j) = mat(i, j)
			Next
			b(i, i) = 1.0
		Next
		flag = False
		For col As Integer = 1 To n
			Dim pivot As Integer = col
			For i As Integer = col + 1 To n
				If Math.Abs(a(i, col)) > Math.Abs(a(pivot, col)) Then pivot = i
			Next
			If Math.Abs(a(pivot, col)) < eps Then Return
			For j As Integer = 1 To n
				Dim t As Double = a(col, j) : a(col, j) = a(pivot, j) : a(pivot, j) = t
				t = b(col, j) : b(col, j) = b(pivot, j) : b(pivot, j) = t
			Next
			Dim d As Double = a(col, col)
			For j As Integer = 1 To n
				a(col, j) /= d
				b(col, j) /= d
			Next
			For i As Integer = 1 To n
				Dim f As Double = a(i, col)
				If i <> col Then
					For j As Integer = 1 To n
						a(i, j) -= f * a(col, j)
						b(i, j) -= f * b(col, j)
					Next
				End If
			Next
		Next
		For i As Integer = 1 To n
			For j As Integer = 1 To n
				inv(i, j) = CSng(b(i, j))
			Next
		Next
		flag = True
	End Sub
End Module
