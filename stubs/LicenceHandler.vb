' STAND-IN for the licence handler library that Staad2SESAM checks its licence with. The
' licence server cannot be had here, so this stand-in always refuses: CheckOut checks out no
' licence for any feature, and no key, setting or date changes that.
Namespace Global.DNVS.BRIX.Win.Toolbox
	Public Class LicenceHandler
		Private Shared ReadOnly m_instance As New LicenceHandler

		Public Shared ReadOnly Property LicenceHandlerInstance As LicenceHandler
			Get
				Return m_instance
			End Get
		End Property

		''' <summary>
		''' Returns the number of licences checked out: always 0, with the reason in result.
		''' </summary>
		Public Function CheckOut(ByVal feature As String, ByVal count As Integer, ByRef result As String) As Long
			result = "No licence server: " & feature & " not checked out."
			Return 0
		End Function
	End Class
End Namespace
