''' <summary>
''' Holds a prismatic section given by eight values and writes it as a solid bar whose square side
''' is derived from AX alone. The text constructor parses eight tokens and scales them by powers of
''' the model's length factor. The numeric constructor stores its values unchanged.
''' </summary>
Public Class CSectionPrismatic
    Inherits CSectionBaseClass

    Public Property AX As Single
    Public Property IZ As Single
    Public Property IY As Single
    Public Property IX As Single
    Public Property AY As Single
    Public Property AZ As Single
    Public Property YD As Single
    Public Property ZD As Single

    Public Sub New(ByVal model As CModel, _
                   ByVal name As String, _
                   ByVal inputParams As String())
        MyBase.New(CSections.SectionTypes.Prismatic, name, model)
        ' Requires at least eight tokens. AX, AY and AZ are scaled by the factor squared, IZ, IY
        ' and IX by its fourth power, and YD and ZD by the factor itself.
        Me.AX = CSng(inputParams(0)) * model.UnitManager.LengthFactorIn ^ 2
        Me.IZ = CSng(inputParams(1)) * model.UnitManager.LengthFactorIn ^ 4
        Me.IY = CSng(inputParams(2)) * model.UnitManager.LengthFactorIn ^ 4
        Me.IX = CSng(inputParams(3)) * model.UnitManager.LengthFactorIn ^ 4
        Me.AY = CSng(inputParams(4)) * model.UnitManager.LengthFactorIn ^ 2
        Me.AZ = CSng(inputParams(5)) * model.UnitManager.LengthFactorIn ^ 2
        Me.YD = CSng(inputParams(6)) * model.UnitManager.LengthFactorIn
        Me.ZD = CSng(inputParams(7)) * model.UnitManager.LengthFactorIn
    End Sub

    Public Sub New(ByVal model As CModel, _
                   ByVal name As String, _
                   ByVal in_ax As Single, _
                   ByVal in_iz As Single, _
                   ByVal in_iy As Single, _
                   ByVal in_ix As Single, _
                   ByVal in_ay As Single, _
                   ByVal in_az As Single, _
                   ByVal in_yd As Single, _
                   ByVal in_zd As Single)
        MyBase.New(CSections.SectionTypes.Prismatic, name, model)
        ' Values are stored as given, without unit scaling.
        Me.AX = in_ax
        Me.IZ = in_iz
        Me.IY = in_iy
        Me.IX = in_ix
        Me.AY = in_ay
        Me.AZ = in_az
        Me.YD = in_yd
        Me.ZD = in_zd
    End Sub

    Public Overrides Function GenieSyntax() As String
        ' s is the side of a square with area AX: AX = 0.01 gives s = 0.1 and the output
        ' BarSection(0.1, 0.1). A negative AX yields NaN. The other seven values are not written.
        Dim s As Single = CSng(System.Math.Sqrt(Me.AX))
        Dim bld As New System.Text.StringBuilder()
        bld.Append("BarSection(")
        bld.Append(s.ToString)
        bld.Append(", ")
        bld.Append(s.ToString)
        bld.Append(")")

        Return bld.ToString
    End Function

End Class
