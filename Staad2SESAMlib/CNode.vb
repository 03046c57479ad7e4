Imports System.Text
Imports TelreTia
''' <summary>
''' A model node with external and internal indices, its coordinate and its support code. A new node
''' starts Free.
''' </summary>
Public Class CNode
    ''' <summary>
    ''' ExternalIndex and InternalIndex are set only by the constructor and cannot change
    ''' afterwards; this class never checks them against each other or for duplicates.
    ''' </summary>
    Private m_externalIndex As Integer
    Private m_internalIndex As Integer

    ''' <summary>
    ''' Replacing Coord changes what CMember.Length and CMember.Vertices return on their next call,
    ''' since both read the node's coordinate each time. It does not change a member's local axes,
    ''' which CMember computes once in its constructor.
    ''' </summary>
    Private m_coord As Point3D
    ''' <summary>
    ''' Holds CModel.DOFCodes bits. BoundaryFormatted reads it both by exact comparison with named
    ''' values and bit by bit with And.
    ''' </summary>
    Private m_boundary As CModel.DOFCodes

    Public Sub New(ByVal externalIndex As Integer, ByVal internalIndex As Integer, ByVal coord As Point3D)
        Me.m_externalIndex = externalIndex
        Me.m_internalIndex = internalIndex
        Me.m_coord = coord
        ' The constructor takes no support code, so callers set supports through Boundary
        ' afterwards.
        Me.m_boundary = CModel.DOFCodes.Free
    End Sub

    Public ReadOnly Property ExternalIndex() As Integer
        Get
            Return Me.m_externalIndex
        End Get
    End Property
    Public ReadOnly Property InternalIndex() As Integer
        Get
            Return Me.m_internalIndex
        End Get
    End Property
    Public Property Coord() As Point3D
        Get
            Return Me.m_coord
        End Get
        Set(ByVal value As Point3D)
            Me.m_coord = value
        End Set
    End Property
    Public Property Boundary() As CModel.DOFCodes
        Get
            Return Me.m_boundary
        End Get
        Set(ByVal value As CModel.DOFCodes)
            ' Any value is stored without checks, so one DOF can hold both its fixed and its
            ' enforced bit; BoundaryFormatted then reports that DOF as fixed.
            Me.m_boundary = value
        End Set
    End Property
    ''' <summary>
    ''' Formats the support as six entries in FX, FY, FZ, MX, MY, MZ order, either as a
    ''' parenthesised list for the modelling script or as a short label.
    ''' </summary>
    Public Function BoundaryFormatted(Optional boolReturnGenieFormat As Boolean = False) As String
        ' The builder is created only after the exact-match checks, so the named cases return
        ' without building a string.
        Dim strBuilder As StringBuilder

        ''in Genie format we have 6 items
        '' (Fixed, Fixed, Fixed, fixed, fixed, fixed) etc.

        If boolReturnGenieFormat Then

            ' These exact matches are checked first; a value with any other bit combination falls
            ' through to the per-DOF output.
            If Me.m_boundary = CModel.DOFCodes.Free Then Return "(Free, Free, Free, Free, Free, Free)"
            If Me.m_boundary = CModel.DOFCodes.All Then Return "(Fixed, Fixed, Fixed, Fixed, Fixed, Fixed)"
            If Me.m_boundary = CModel.DOFCodes.EnforcedAll Then Return "(Prescribed, Prescribed, Prescribed, Prescribed, Prescribed, Prescribed)"
            If Me.m_boundary = CModel.DOFCodes.Pinned Then Return "(Fixed, Fixed, Fixed, Free, Free, Free)"

            strBuilder = New StringBuilder

            '' displacements
            If (Me.m_boundary And CModel.DOFCodes.DofFX) Then
                ' Each And result converts to Boolean, true when nonzero. The fixed bit is tested
                ' before the enforced bit, so a DOF with both reads Fixed and a DOF with neither
                ' reads Free. The per-DOF output has no space after its commas, unlike the
                ' exact-match strings. For example, only DofFX and EnforcedMZ give
                ' "(Fixed,Free,Free,Free,Free,Prescribed)".
                strBuilder.Append("(Fixed,")
            ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedFX) Then
                strBuilder.Append("(Prescribed,")
            Else
                strBuilder.Append("(Free,")
            End If
            If (Me.m_boundary And CModel.DOFCodes.DofFY) Then
                strBuilder.Append("Fixed,")
            ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedFY) Then
                strBuilder.Append("Prescribed,")
            Else
                strBuilder.Append("Free,")
            End If
            If (Me.m_boundary And CModel.DOFCodes.DofFZ) Then
                strBuilder.Append("Fixed,")
            ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedFZ) Then
                strBuilder.Append("Prescribed,")
            Else
                strBuilder.Append("Free,")
            End If

            '' rotations
            If (Me.m_boundary And CModel.DOFCodes.DofMX) Then
                strBuilder.Append("Fixed,")
            ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedMX) Then
                strBuilder.Append("Prescribed,")
            Else
                strBuilder.Append("Free,")
            End If
            If (Me.m_boundary And CModel.DOFCodes.DofMY) Then
                strBuilder.Append("Fixed,")
            ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedMY) Then
                strBuilder.Append("Prescribed,")
            Else
                strBuilder.Append("Free,")
            End If
            If (Me.m_boundary And CModel.DOFCodes.DofMZ) Then
                ' The last entry closes the parenthesis instead of adding a comma.
                strBuilder.Append("Fixed)")
            ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedMZ) Then
                strBuilder.Append("Prescribed)")
            Else
                strBuilder.Append("Free)")
            End If

            Return strBuilder.ToString
        End If

        ' The short label joins tags with commas and no spaces, such as "fixFX,fixFY,enfMZ". When
        ' no per-DOF bit matches it returns an empty string.
        If Me.m_boundary = CModel.DOFCodes.Free Then Return "Free"
        ' Unlike the script form, the short label has no exact match for EnforcedAll, so that
        ' value is written out tag by tag.
        If Me.m_boundary = CModel.DOFCodes.All Then Return "All fixed"
        If Me.m_boundary = CModel.DOFCodes.Pinned Then Return "Pinned"


        strBuilder = New StringBuilder

        If (Me.m_boundary And CModel.DOFCodes.DofFX) Then
            ' The short label uses the same order of tests: a fixed bit hides an enforced bit on
            ' the same DOF, and a free DOF adds no tag.
            strBuilder.Append("fixFX")
        ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedFX) Then
            strBuilder.Append("enfFX")
        End If
        If (Me.m_boundary And CModel.DOFCodes.DofFY) Then
            ' A comma is added only after something has already been written, so the label never
            ' starts with a comma, whichever DOFs are set.
            If (strBuilder.Length > 0) Then strBuilder.Append(",")
            strBuilder.Append("fixFY")
        ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedFY) Then
            If (strBuilder.Length > 0) Then strBuilder.Append(",")
            strBuilder.Append("enfFY")
        End If
        If (Me.m_boundary And CModel.DOFCodes.DofFZ) Then
            If (strBuilder.Length > 0) Then strBuilder.Append(",")
            strBuilder.Append("fixFZ")
        ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedFZ) Then
            If (strBuilder.Length > 0) Then strBuilder.Append(",")
            strBuilder.Append("enfFZ")
        End If
        If (Me.m_boundary And CModel.DOFCodes.DofMX) Then
            If (strBuilder.Length > 0) Then strBuilder.Append(",")
            strBuilder.Append("fixMX")
        ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedMX) Then
            If (strBuilder.Length > 0) Then strBuilder.Append(",")
            strBuilder.Append("enfMX")
        End If
        If (Me.m_boundary And CModel.DOFCodes.DofMY) Then
            If (strBuilder.Length > 0) Then strBuilder.Append(",")
            strBuilder.Append("fixMY")
        ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedMY) Then
            If (strBuilder.Length > 0) Then strBuilder.Append(",")
            strBuilder.Append("enfMY")
        End If
        If (Me.m_boundary And CModel.DOFCodes.DofMZ) Then
            If (strBuilder.Length > 0) Then strBuilder.Append(",")
            strBuilder.Append("fixMZ")
        ElseIf (Me.m_boundary And CModel.DOFCodes.EnforcedMZ) Then
            If (strBuilder.Length > 0) Then strBuilder.Append(",")
            strBuilder.Append("enfMZ")
        End If
        Return strBuilder.ToString
    End Function

End Class
