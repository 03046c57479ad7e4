''' <summary>
''' Contract for objects that rotate themselves using the TelreTia.CTrafoFromTo passed to Rotate.
''' </summary>
Public Interface IRotateGlobal
Sub Rotate(ByVal trafo As TelreTia.CTrafoFromTo)
End Interface
