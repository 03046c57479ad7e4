''' <summary>
''' Holds a general beam section given by sixteen scalar values plus an optional list of outline
''' points, and turns it into a one-line GeneralSection(...) string. Values arrive either as text
''' tokens, which the first constructor parses and scales with the model's UnitManager, or as
''' numbers through the second constructor, which stores them unchanged. ProcessPoints fills the
''' point list separately, after construction. GenieSyntax writes only AX, IX, IY, IZ, AY, AZ, SY
''' and SZ, and pads the remaining argument positions with zeros.
''' </summary>
Public Class CSectionGeneral
    Inherits CSectionBaseClass

    ''' <summary>
    ''' Stays Nothing until ProcessPoints first runs; later calls clear and refill this same list
    ''' instead of creating a new one.
    ''' </summary>
    Private m_points As List(Of System.Drawing.PointF)


    Public Property AX As Single
    Public Property D As Single
    Public Property TD As Single
    Public Property B As Single
    Public Property TB As Single
    Public Property IZ As Single
    Public Property IY As Single
    Public Property IX As Single
    Public Property SZ As Single
    Public Property SY As Single
    Public Property AY As Single
    Public Property AZ As Single
    Public Property PZ As Single
    Public Property PY As Single
    Public Property HSS As Single
    Public Property DEE As Single

    Public Sub New(ByVal model As CModel, _
                   ByVal name As String, _
                   ByVal inputParams As String())
        ' Needs at least 16 tokens: a shorter array throws IndexOutOfRangeException, and a
        ' non-numeric token makes CSng throw. CSng parses with the current culture.
        MyBase.New(CSections.SectionTypes.General, name, model)

        ' Each value is multiplied by LengthFactorIn raised to its dimension, which is 1, 2, 3 or
        ' 4. For example, with FEET input an AX token of 2 becomes 2 × 0.3048² ≈ 0.1858.
        Me.AX = CSng(inputParams(0)) * model.UnitManager.LengthFactorIn ^ 2
        Me.D = CSng(inputParams(1)) * model.UnitManager.LengthFactorIn
        Me.TD = CSng(inputParams(2)) * model.UnitManager.LengthFactorIn
        Me.B = CSng(inputParams(3)) * model.UnitManager.LengthFactorIn
        Me.TB = CSng(inputParams(4)) * model.UnitManager.LengthFactorIn
        Me.IZ = CSng(inputParams(5)) * model.UnitManager.LengthFactorIn ^ 4
        Me.IY = CSng(inputParams(6)) * model.UnitManager.LengthFactorIn ^ 4
        Me.IX = CSng(inputParams(7)) * model.UnitManager.LengthFactorIn ^ 4
        Me.SZ = CSng(inputParams(8)) * model.UnitManager.LengthFactorIn ^ 3
        Me.SY = CSng(inputParams(9)) * model.UnitManager.LengthFactorIn ^ 3
        Me.AY = CSng(inputParams(10)) * model.UnitManager.LengthFactorIn ^ 2
        Me.AZ = CSng(inputParams(11)) * model.UnitManager.LengthFactorIn ^ 2
        Me.PZ = CSng(inputParams(12)) * model.UnitManager.LengthFactorIn ^ 3
        Me.PY = CSng(inputParams(13)) * model.UnitManager.LengthFactorIn ^ 3
        ' HSS is the only value stored as read, without unit scaling.
        Me.HSS = CSng(inputParams(14))
        Me.DEE = CSng(inputParams(15)) * model.UnitManager.LengthFactorIn
    End Sub


    Public Sub New(ByVal model As CModel, _
                   ByVal name As String, _
                   ByVal in_ax As Single, _
                   ByVal in_d As Single, _
                   ByVal in_td As Single, _
                   ByVal in_b As Single, _
                   ByVal in_tb As Single, _
                   ByVal in_iz As Single, _
                   ByVal in_iy As Single, _
                   ByVal in_ix As Single, _
                   ByVal in_sz As Single, _
                   ByVal in_sy As Single, _
                   ByVal in_ay As Single, _
                   ByVal in_az As Single, _
                   ByVal in_pz As Single, _
                   ByVal in_py As Single, _
                   ByVal in_hss As Single, _
                   ByVal in_dee As Single)
        ' No UnitManager scaling happens here, so the caller must pass values that are already
        ' converted.
        MyBase.New(CSections.SectionTypes.General, name, model)

        Me.AX = in_ax
        Me.D = in_d
        Me.TD = in_td
        Me.B = in_b
        Me.TB = in_tb
        Me.IZ = in_iz
        Me.IY = in_iy
        Me.IX = in_ix
        Me.SZ = in_sz
        Me.SY = in_sy
        Me.AY = in_ay
        Me.AZ = in_az
        Me.PZ = in_pz
        Me.PY = in_py
        Me.HSS = in_hss
        Me.DEE = in_dee
    End Sub

    Public Sub ProcessPoints(ByVal data As String())
        Dim n As Integer = data.Length
        ' An odd token count throws before the list is touched, so any earlier points are kept.
        ' Zero tokens counts as even and leaves an empty list.
        If ((n Mod 2) = 0) Then
            ' create or clear list of points
            If m_points Is Nothing Then
                m_points = New List(Of System.Drawing.PointF)()
            Else
                m_points.Clear()
            End If
            '
            ' length of data is even. Loop data entries in pairs
            Dim i As Integer
            For i = 0 To n - 1 Step 2
                ' Tokens pair up as (x, y), so {"0","0","1","2"} gives (0,0) and (1,2). The
                ' coordinates are parsed with CSng but are not scaled by the length factor.
                m_points.Add(New System.Drawing.PointF(CSng(data(i)), CSng(data(i + 1))))
            Next

        Else
            Throw New Exception("CSectionGeneral.ProcessPoints error: number of profile points must be even, number is " & n.ToString)
        End If
    End Sub

    Public ReadOnly Property Points As List(Of System.Drawing.PointF)
        Get
            ' Returns the internal list itself, not a copy. It is Nothing before ProcessPoints
            ' runs, and any edits a caller makes change this section's points.
            Return Me.m_points
        End Get
    End Property


    Public Overrides Function GenieSyntax() As String
        Dim bld As New System.Text.StringBuilder()
        bld.Append("GeneralSection(")
        ' Single.ToString follows the current culture, which WriteGenieFile sets to the invariant
        ' one while it writes.
        bld.Append(Me.AX.ToString)
        bld.Append(", ")
        bld.Append(Me.IX.ToString)
        bld.Append(", ")
        bld.Append(Me.IY.ToString)
        bld.Append(", ")
        bld.Append(Me.IZ.ToString)
        bld.Append(", ")
        ' These four zeros and the two after AZ fill fixed argument positions. D, TD, B, TB, PZ,
        ' PY, HSS, DEE and the points are never written.
        bld.Append(CSng(0).ToString)
        bld.Append(", ")
        bld.Append(CSng(0).ToString)
        bld.Append(", ")
        bld.Append(CSng(0).ToString)
        bld.Append(", ")
        bld.Append(CSng(0).ToString)
        bld.Append(", ")
        bld.Append(Me.AY.ToString)
        bld.Append(", ")
        bld.Append(Me.AZ.ToString)
        bld.Append(", ")
        bld.Append(CSng(0).ToString)
        bld.Append(", ")
        bld.Append(CSng(0).ToString)
        bld.Append(", ")
        bld.Append(Me.SY.ToString)
        bld.Append(", ")
        bld.Append(Me.SZ.ToString)
        bld.Append(")")

        Return bld.ToString
    End Function

End Class
