''' <summary>
''' Window metrics that the Windows API gives; here taken from the managed SystemInformation.
''' </summary>
Public Module basWin32API
	''' <summary>
	''' Width and height of the border that a control of the given style draws on each side.
	''' </summary>
	Public Function GetWindowBorderWidths(ByVal style As BorderStyle) As Size
		Select Case style
			Case BorderStyle.FixedSingle
				Return SystemInformation.BorderSize
			Case BorderStyle.Fixed3D
				Return SystemInformation.Border3DSize
			Case Else
				Return Size.Empty
		End Select
	End Function
End Module
