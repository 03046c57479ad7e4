''' <summary>
''' Holds an I-section given by ten values and writes it as one ISection(...) string. The text
''' constructor parses ten tokens and scales them by powers of the model's length factor, while the
''' numeric constructor stores its values unchanged. GenieSyntax collapses each pair of related
''' values into one average, so the output has a single height, a single width and a single
''' TFF-based thickness.
''' </summary>
Public Class CSectionIsection
    Inherits CSectionBaseClass


    Public Property DWW As Single

    Public Property TWW As Single

    Public Property DWW1 As Single

    Public Property BFF As Single


    Public Property TFF As Single

    Public Property BFF1 As Single

    Public Property TFF1 As Single

    Public Property AYF As Single

    Public Property AZF As Single

    Public Property XIF As Single

    Public Sub New(ByVal model As CModel, _
                   ByVal name As String, _
                   ByVal inputParams As String())
        MyBase.New(CSections.SectionTypes.Isection, name, model)
        ' Needs at least 10 tokens. The first seven are scaled by the length factor, AYF and AZF
        ' by its square, and XIF by its fourth power.
        Me.DWW = CSng(inputParams(0)) * model.UnitManager.LengthFactorIn
        Me.TWW = CSng(inputParams(1)) * model.UnitManager.LengthFactorIn
        Me.DWW1 = CSng(inputParams(2)) * model.UnitManager.LengthFactorIn
        Me.BFF = CSng(inputParams(3)) * model.UnitManager.LengthFactorIn
        Me.TFF = CSng(inputParams(4)) * model.UnitManager.LengthFactorIn
        Me.BFF1 = CSng(inputParams(5)) * model.UnitManager.LengthFactorIn
        Me.TFF1 = CSng(inputParams(6)) * model.UnitManager.LengthFactorIn
        Me.AYF = CSng(inputParams(7)) * model.UnitManager.LengthFactorIn ^ 2
        Me.AZF = CSng(inputParams(8)) * model.UnitManager.LengthFactorIn ^ 2
        Me.XIF = CSng(inputParams(9)) * model.UnitManager.LengthFactorIn ^ 4
    End Sub


    Public Sub New(ByVal model As CModel, _
                   ByVal name As String, _
                   ByVal in_dww As Single, _
                   ByVal in_tww As Single, _
                   ByVal in_dww1 As Single, _
                   ByVal in_bff As Single, _
                   ByVal in_tff As Single, _
                   ByVal in_bff1 As Single, _
                   ByVal in_tff1 As Single, _
                   ByVal in_ayf As Single, _
                   ByVal in_azf As Single, _
                   ByVal in_xif As Single)
        MyBase.New(CSections.SectionTypes.Isection, name, model)
        ' No unit scaling happens here, so the values must already be converted.
        Me.DWW = in_dww
        Me.TWW = in_tww
        Me.DWW1 = in_dww1
        Me.BFF = in_bff
        Me.TFF = in_tff
        Me.BFF1 = in_bff1
        Me.TFF1 = in_tff1
        Me.AYF = in_ayf
        Me.AZF = in_azf
        Me.XIF = in_xif
    End Sub


    Public Overrides Function GenieSyntax() As String
        ' Each output dimension is the mean of a pair; for example, DWW 0.4 and DWW1 0.3 give h =
        ' 0.35. TWW is written directly, and AYF, AZF and XIF are not written.
        Dim h As Single = (Me.DWW + Me.DWW1) / 2
        Dim b As Single = (Me.BFF + Me.BFF1) / 2
        Dim tf As Single = (Me.TFF + Me.TFF1) / 2

        Dim bld As New System.Text.StringBuilder()
        bld.Append("ISection(")
        bld.Append(h.ToString)
        bld.Append(", ")
        bld.Append(b.ToString)
        bld.Append(", ")
        bld.Append(Me.TWW.ToString)
        bld.Append(", ")
        bld.Append(tf.ToString)
        bld.Append(")")

        Return bld.ToString
    End Function


End Class
