Option Explicit On

Imports System
Imports System.Text

Imports TelreTia

''' <summary>
''' A beam or truss element with its local axes, end offsets and hinge releases, written out as the
''' analysis tool's modelling commands and kept consistent when the model is rotated.
''' </summary>
Public Class CMember
    Inherits CElement
    Implements IRotateGlobal

    ''' <summary>
    ''' Each release has its own bit, so one value holds any mix of released DOFs for one member
    ''' end; hinge output and Rotate test the bits with And.
    ''' </summary>
    Public Enum ReleaseFlags
        None = 0

        ReleaseFX = 1
        ReleaseFY = 2
        ReleaseFZ = 4
        ReleaseMX = 8
        ReleaseMY = 16
        ReleaseMZ = 32
    End Enum
    Public Enum EndReleaseOptions
        AtNone = 0

        AtStart = 1
        AtEnd = 2
        AtBoth = 3
    End Enum

    ''' <summary>
    ''' AtStart and AtEnd are separate bits that m_endOffsetFlag ORs together, so a member with
    ''' offsets at both ends holds 3, which has no name in this enum.
    ''' </summary>
    Public Enum EndOffsetTypes
        None = 0

        AtStart = 1
        AtEnd = 2
    End Enum
    Public Enum FootPrintTypes
        Line = 1
        Beam = 2
    End Enum

    Private m_releasesAtStart As ReleaseFlags
    Private m_releasesAtEnd As ReleaseFlags

    Private m_boolIsLocalOffsetAtStart As Boolean
    Private m_endOffsetAtStart As Vector3D

    Private m_boolIsLocalOffsetAtEnd As Boolean
    Private m_endOffsetAtEnd As Vector3D

    Private m_endOffsetFlag As EndOffsetTypes '' this variable to hold a combination of enums of above "AddEndOffset"


    Private m_section As CSectionBaseClass

    '' local axes, by convention x = alongmember, y = minor axis, z = major axis, all default local load directions to local axes
    Private m_localX As Vector3D
    Private m_localY As Vector3D
    Private m_localZ As Vector3D

    Private m_betaAngle As Single

    ''' <summary>
    ''' Needs at least two incidences whose nodes exist in parentModel.Coordinates; only the first
    ''' two set the axes. The axes are fixed here and change afterwards only through Rotate, so
    ''' moving a node does not recompute them.
    ''' </summary>
    Public Sub New(ByVal parentModel As CModel, ByVal externalIndex As Integer, ByVal internalIndex As Integer, ByVal elType As ElementTypes, ByVal incidences As List(Of Integer))
        MyBase.New(parentModel, externalIndex, internalIndex, elType, incidences)

        ' Relies on MyBase.New having set the parent model, since CalcMemberAxes reads
        ' ParentModel.ZUp.
        Me.CalcMemberAxes(parentModel.Coordinates(incidences(0)).Coord, parentModel.Coordinates(incidences(1)).Coord, m_localX, m_localY, m_localZ)
        Me.m_endOffsetFlag = EndOffsetTypes.None
    End Sub

    '' properties
    Public Overloads Property ElementType() As ElementTypes
        Get
            ' Re-exposes the base property publicly. Setting it does not change Name, whose prefix
            ' was chosen at construction.
            Return MyBase.ElementType
        End Get
        Set(ByVal value As ElementTypes)
            MyBase.ElementType = value
        End Set
    End Property
    Public ReadOnly Property LocalX() As Vector3D 'as Loads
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

    ''' <summary>
    ''' Recomputed from the current node coordinates on every call, unlike the local axes.
    ''' </summary>
    Public Function Length() As Single
        Dim parentModel As CModel = Me.ParentModel
        Dim vector As Vector3D = New Vector3D(parentModel.Coordinates(Me.Incidences(0)).Coord, parentModel.Coordinates(Me.Incidences(1)).Coord, False)
        Return vector.Length
    End Function
    Public Property BetaAngle() As Single
        Get
            Return m_betaAngle
        End Get
        Set(ByVal value As Single)
            m_betaAngle = value
        End Set
    End Property

    '' Member End offset (Type 'B' record) management routines
    Public Function AddEndOffset(ByVal boolIsLocal As Boolean, ByVal flag As EndOffsetTypes,
                 ByVal offset As Vector3D) As EndOffsetTypes
        '' no offsets for plates
        Select Case MyBase.ElementType
            ' Only Beam2 and Truss keep offsets; any other type stores nothing and returns None. A
            ' second call for the same end overwrites the earlier offset and its local/global
            ' choice.
            Case ElementTypes.Beam2, ElementTypes.Truss
                If flag = EndOffsetTypes.AtStart Then
                    Me.m_boolIsLocalOffsetAtStart = boolIsLocal
                    Me.m_endOffsetAtStart = offset
                ElseIf flag = EndOffsetTypes.AtEnd Then
                    Me.m_boolIsLocalOffsetAtEnd = boolIsLocal
                    Me.m_endOffsetAtEnd = offset
                End If
                ' Returns the accumulated set, so adding a start offset and then an end offset
                ' returns 3.
                Me.m_endOffsetFlag = Me.m_endOffsetFlag Or flag
                Return Me.m_endOffsetFlag
            Case Else
                Return EndOffsetTypes.None
        End Select
    End Function
    Public Function RemoveEndOffset(ByVal flag As EndOffsetTypes) As EndOffsetTypes
        ' The And result converts to Boolean, true when nonzero. Removing an end that has no
        ' offset changes nothing and returns the flag as it was.
        If (Me.m_endOffsetFlag And flag) Then
            If flag = EndOffsetTypes.AtStart Then
                Me.m_endOffsetAtStart.Reset()
            ElseIf flag = EndOffsetTypes.AtEnd Then
                Me.m_endOffsetAtEnd.Reset()
            End If
            ' Xor clears the bit here because the test above showed it set. The local/global
            ' choice for that end is left as it was.
            Me.m_endOffsetFlag = Me.m_endOffsetFlag Xor flag
        End If
        Return Me.m_endOffsetFlag
    End Function
    ''
    Default Public ReadOnly Property EndOffset(ByVal flag As EndOffsetTypes) As Vector3D
        Get
            ' Any flag other than AtStart reads the end offset.
            If flag = EndOffsetTypes.AtStart Then
                Return Me.m_endOffsetAtStart
            Else
                Return Me.m_endOffsetAtEnd
            End If
        End Get
    End Property
    ''' <summary>
    ''' Always returns a global-frame vector. Local offsets are converted through the current axes,
    ''' so after Rotate they follow the member without being stored rotated.
    ''' </summary>
    Public ReadOnly Property EndOffsetToGenie(ByVal flag As EndOffsetTypes) As Vector3D
        Get
            Dim eccVecGlobal As Vector3D
            If flag = EndOffsetTypes.AtStart Then
                If Me.m_boolIsLocalOffsetAtStart Then
                    eccVecGlobal = Me.ConvertOffsetsLocal2Global(Me.m_endOffsetAtStart)
                Else
                    eccVecGlobal = Me.m_endOffsetAtStart
                End If
            Else
                If Me.m_boolIsLocalOffsetAtEnd Then
                    eccVecGlobal = Me.ConvertOffsetsLocal2Global(Me.m_endOffsetAtEnd)
                Else
                    eccVecGlobal = Me.m_endOffsetAtEnd
                End If
            End If
            Return eccVecGlobal
        End Get
    End Property
    ''' <summary>
    ''' Multiplies by the matrix whose columns are the local axes. Example: with X=(0,0,1),
    ''' Y=(0,1,0), Z=(-1,0,0), local (0.2, 0, 0.1) gives global (-0.1, 0, 0.2).
    ''' </summary>
    Private Function ConvertOffsetsLocal2Global(ByVal eccVecLocal As Vector3D) As Vector3D
        Dim eccVecGlobal As Vector3D
        Dim ex As Single
        Dim ey As Single
        Dim ez As Single

        ex = Me.m_localX.x * eccVecLocal.x + Me.m_localY.x * eccVecLocal.y + Me.m_localZ.x * eccVecLocal.z
        ey = Me.m_localX.y * eccVecLocal.x + Me.m_localY.y * eccVecLocal.y + Me.m_localZ.y * eccVecLocal.z
        ez = Me.m_localX.z * eccVecLocal.x + Me.m_localY.z * eccVecLocal.y + Me.m_localZ.z * eccVecLocal.z

        eccVecGlobal = New Vector3D(ex, ey, ez, False)

        Return eccVecGlobal
    End Function


    Public ReadOnly Property IsEndOffsetLocal(ByVal flag As EndOffsetTypes) As Boolean
        Get
            If flag = EndOffsetTypes.AtStart Then
                Return Me.m_boolIsLocalOffsetAtStart
            Else
                Return Me.m_boolIsLocalOffsetAtEnd
            End If
        End Get
    End Property
    Public ReadOnly Property EndOffsetFlag() As EndOffsetTypes
        Get
            Return Me.m_endOffsetFlag
        End Get
    End Property

    Public Property ReleaseAtStart() As ReleaseFlags
        Get
            Return Me.m_releasesAtStart
        End Get
        Set(ByVal value As ReleaseFlags)
            Me.m_releasesAtStart = value
        End Set
    End Property
    Public Property ReleaseAtEnd() As ReleaseFlags
        Get
            Return Me.m_releasesAtEnd
        End Get
        Set(ByVal value As ReleaseFlags)
            Me.m_releasesAtEnd = value
        End Set
    End Property
    Public Property Section() As CSectionBaseClass
        Get
            Return Me.m_section
        End Get
        Set(ByVal value As CSectionBaseClass)
            Me.m_section = value
        End Set
    End Property
    ''' <summary>
    ''' For a Beam2 with external index 12 this gives "Bm12.localSystem()".
    ''' </summary>
    Public Function LocalSystemGenieSyntax() As String
        Return Me.Name & ".localSystem()"
    End Function
    ''' <summary>
    ''' Builds a new list on each call with one point per incidence, in incidence order; adding to
    ''' or removing from it does not change the element.
    ''' </summary>
    Public ReadOnly Property Vertices() As List(Of Point3D)
        Get
            Dim listVerts As List(Of Point3D) = New List(Of Point3D)
            Dim iInd As Integer
            For Each iInd In Me.Incidences
                listVerts.Add(Me.ParentModel.Coordinates(iInd).Coord)
            Next
            Return listVerts
        End Get
    End Property
    ''generate hinge commands
    Public Function FormatGenieHinge(ByVal whichEnd As EndReleaseOptions) As String
        ' Start is written as end 1 and end as end 2. AtNone and AtBoth throw, so both ends need
        ' two calls. Example: start flags ReleaseMY Or ReleaseMZ give ".setEndHinge(1, Hinge(1, 1,
        ' 1, 1, 0, 0));".
        Select Case whichEnd
            Case EndReleaseOptions.AtStart
                Return ".setEndHinge(1, Hinge(" & CMember.GetHingeFlagsFormatted(Me.m_releasesAtStart, False) & "));"
            Case EndReleaseOptions.AtEnd
                Return ".setEndHinge(2, Hinge(" & CMember.GetHingeFlagsFormatted(Me.m_releasesAtEnd, False) & "));"
            Case Else
                Throw New Exception("CModel.FormatGenieHinge error: incorrect beam end specification " & whichEnd.ToString)
        End Select
    End Function
    ''' <summary>
    ''' Order is FX, FY, FZ, MX, MY, MZ. ReleaseFX alone gives "0, 1, 1, 1, 1, 1", or "011111" in
    ''' compressed form; no release gives all 1s.
    ''' </summary>
    Public Shared Function GetHingeFlagsFormatted(ByVal releaseFlag As ReleaseFlags,
                                                  Optional boolReturnCompressedFormat As Boolean = False) As String
        Dim strBuilder As StringBuilder = New StringBuilder

        '' dof codes: 1 - dof intact, 0 - dof released
        '' uneven items are ends i and even items are ends j
        '' "no beam release" is achieved by setting BOTH the end1 and end2 dofs to 1 in the 
        '' following command: .setendHinge( number, type );
        '' The corresponding format is:
        'x, y, z, rotx, roty, rotz

        If Not boolReturnCompressedFormat Then
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseFX) <> 0, "0, ", "1, "))
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseFY) <> 0, "0, ", "1, "))
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseFZ) <> 0, "0, ", "1, "))
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseMX) <> 0, "0, ", "1, "))
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseMY) <> 0, "0, ", "1, "))
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseMZ) <> 0, "0", "1"))
        Else
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseFX) <> 0, "0", "1"))
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseFY) <> 0, "0", "1"))
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseFZ) <> 0, "0", "1"))
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseMX) <> 0, "0", "1"))
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseMY) <> 0, "0", "1"))
            strBuilder.Append(IIf((releaseFlag And ReleaseFlags.ReleaseMZ) <> 0, "0", "1"))
        End If

        Return strBuilder.ToString
    End Function

    ''helper functions
    Private Function CalcMemberAxes(ByVal pStart As Point3D, ByVal pEnd As Point3D, ByRef xl As Vector3D,
                                    ByRef yl As Vector3D, ByRef zl As Vector3D) As Single
        'Purpose: Determine the local axes X_l , Y_l , and Z_l for Member M

        Dim leng As Single

        ' Returns the member length and expects the two end nodes to differ, since every branch
        ' divides by leng. The axes are zeroed first so the axis-parallel branches only set their
        ' nonzero components.
        xl.SetZero()
        yl.SetZero()
        zl.SetZero()
        'For 3 dimensions
        '------------------
        Dim ex As Single, ey As Single, ez As Single, exp2 As Single, eyp2 As Single
        Dim ezp2 As Single, leng_xz As Single
        Dim leng_xy As Single, leng_yz As Single

        ex = pEnd.x - pStart.x            'Find the components of the element
        ey = pEnd.y - pStart.y            'in the global system
        ez = pEnd.z - pStart.z

        exp2 = CSng(ex ^ 2.0)
        eyp2 = CSng(ey ^ 2.0)
        ezp2 = CSng(ez ^ 2.0)

        ' Example: from (0,0,0) to (3,4,0) gives leng 5 and takes the general branch, with
        ' xl=(0.6,0.8,0), yl=(-0.8,0.6,0) and zl=(0,0,1).
        leng = CSng(Math.Sqrt(exp2 + eyp2 + ezp2))

        leng_xz = CSng(Math.Sqrt(exp2 + ezp2))
        leng_xy = CSng(Math.Sqrt(exp2 + eyp2))
        leng_yz = CSng(Math.Sqrt(eyp2 + ezp2))

        ' The axis-parallel tests use exact zero, so only exactly aligned members take them.
        ' Testing leng_xy first keeps the general formulas from dividing by zero for vertical
        ' members. Every branch gives zl = xl cross yl.
        If ParentModel.ZUp Then
            ' Vertical member: local x is along plus or minus global Z, local y is global +Y, and
            ' local z lies along global X with the opposite sign to xl.z.
            If leng_xy = 0 Then
                xl.z = ez / leng
                yl.y = 1
                zl.x = -xl.z
            ElseIf leng_xz = 0 Then
                xl.y = ey / leng
                yl.x = -xl.y
                zl.z = 1
            ElseIf leng_yz = 0 Then
                xl.x = ex / leng
                yl.y = xl.x
                zl.z = 1
            Else
                ' zl.z = leng_xy/leng is positive here, so local z has an upward global Z
                ' component for every non-vertical member.
                xl.x = ex / leng
                xl.y = ey / leng
                xl.z = ez / leng
                'Vector Yl = is found in the X-Y plane by rotating Xl clockwise 90 deg.
                yl.x = -ey / leng_xy
                yl.y = ex / leng_xy
                yl.z = 0
                'Vector Zl is the cross product of Xl and Yl
                zl.x = -(ez / leng) * (ex / leng_xy)
                zl.y = -(ez / leng) * (ey / leng_xy)
                zl.z = leng_xy / leng
            End If
        Else

            If leng_xy = 0 Then
                xl.z = ez / leng
                yl.y = 1
                zl.x = -xl.z
            ElseIf leng_xz = 0 Then
                xl.y = ey / leng
                yl.x = -xl.y
                zl.z = 1
            ElseIf leng_yz = 0 Then
                ' Unlike the ZUp branch, local y stays on +Y here and local z flips with the
                ' member direction.
                xl.x = ex / leng
                yl.y = 1
                zl.z = xl.x
            Else
                xl.x = ex / leng
                xl.y = ey / leng
                xl.z = ez / leng
                'Vector Zl is horizontal: the unit vector of Xl cross global Y
                zl.x = -ez / leng_xz
                zl.y = 0
                zl.z = ex / leng_xz
                'Vector Yl is the cross product of Zl and Xl
                yl = Vector3D.Cross(zl, xl)
            End If
        End If

        Return leng
    End Function

    ''' <summary>
    ''' Turns axes, global offsets and releases by the same transformation, so the member keeps its
    ''' meaning in the turned model.
    ''' </summary>
    Public Sub Rotate(ByVal trafo As CTrafoFromTo) Implements IRotateGlobal.Rotate
        Dim releaseVecOriginal As Vector3D
        Dim releaseVecTmp As Vector3D
        ''rotate local axes
        Me.m_localX = trafo.TransformForward(Me.m_localX)
        Me.m_localY = trafo.TransformForward(Me.m_localY)
        Me.m_localZ = trafo.TransformForward(Me.m_localZ)

        ''rotate global offsets
        If Not Me.m_boolIsLocalOffsetAtStart Then
            If Not Me.m_endOffsetAtStart.IsEmpty(0.000001) Then
                Me.m_endOffsetAtStart = trafo.TransformForward(Me.m_endOffsetAtStart)
            End If
        End If
        If Not Me.m_boolIsLocalOffsetAtEnd Then
            If Not Me.m_endOffsetAtEnd.IsEmpty(0.000001) Then
                Me.m_endOffsetAtEnd = trafo.TransformForward(Me.m_endOffsetAtEnd)
            End If
        End If

        ''rotate releases
        With Me
            ''construct members end release flags
            If .ReleaseAtStart > 0 Then
                Dim flagRotated As CMember.ReleaseFlags = CMember.ReleaseFlags.None
                '' member axial and shear dof releases
                '' construct vector; if it has 1 somewher on the 3 components then the member displacement was released...
                '' ... For example [1,0,0] means dof u is released, 0 means it was restrained.
                releaseVecOriginal = New Vector3D
                If (.ReleaseAtStart And CMember.ReleaseFlags.ReleaseFX) <> 0 Then
                    releaseVecOriginal.x = 1
                End If
                If (.ReleaseAtStart And CMember.ReleaseFlags.ReleaseFY) <> 0 Then
                    releaseVecOriginal.y = 1
                End If
                If (.ReleaseAtStart And CMember.ReleaseFlags.ReleaseFZ) <> 0 Then
                    releaseVecOriginal.z = 1
                End If
                ''rotate actual DOFs which are disconnected from the structure: u.x = 1: x is not connected
                ''vecNew = trafo*vecOriginal
                releaseVecTmp = trafo.TransformForward(releaseVecOriginal)
                ''now handle direction cosines that are not 0 or 1 (rotation through non-multiple of 90 degr)
                If Math.Abs(CInt(releaseVecTmp.x)) = 1 Then 'x dof released
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseFX
                End If
                If Math.Abs(CInt(releaseVecTmp.y)) = 1 Then 'y dof
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseFY
                End If
                If Math.Abs(CInt(releaseVecTmp.z)) = 1 Then 'z dof
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseFZ
                End If


                '' ''rotate bending releases
                releaseVecOriginal = New Vector3D
                If (.ReleaseAtStart And CMember.ReleaseFlags.ReleaseMX) <> 0 Then
                    releaseVecOriginal.x = 1
                End If
                If (.ReleaseAtStart And CMember.ReleaseFlags.ReleaseMY) <> 0 Then
                    releaseVecOriginal.y = 1
                End If
                If (.ReleaseAtStart And CMember.ReleaseFlags.ReleaseMZ) <> 0 Then
                    releaseVecOriginal.z = 1
                End If
                ''vecNew = trafo*vecOriginal
                releaseVecTmp = trafo.TransformForward(releaseVecOriginal)
                ''now handle direction cosines that are not 0 or 1 (rotation through non-multiple of 90 degr)
                If Math.Abs(CInt(releaseVecTmp.x)) = 1 Then 'x dof released
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseMX
                End If
                If Math.Abs(CInt(releaseVecTmp.y)) = 1 Then 'y dof
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseMY
                End If
                If Math.Abs(CInt(releaseVecTmp.z)) = 1 Then 'z dof
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseMZ
                End If

                ' Replaces the start flags completely with the rotated set.
                .ReleaseAtStart = flagRotated
            End If
            '' END if start releases

            If .ReleaseAtEnd > 0 Then
                Dim flagRotated As CMember.ReleaseFlags = CMember.ReleaseFlags.None
                '' member axial and shear dof releases, note, I am assuming that these are rotated
                '' a constant number of degrees, say 90, 180 etc but not arbitrary x,y angles
                '' and that's why I am thresholding the 0s and 1s, based on the sign of the value
                '' Otherwise there'd be no release: left free or restrained
                releaseVecOriginal = New Vector3D
                If (.ReleaseAtEnd And CMember.ReleaseFlags.ReleaseFX) <> 0 Then
                    releaseVecOriginal.x = 1
                End If
                If (.ReleaseAtEnd And CMember.ReleaseFlags.ReleaseFY) <> 0 Then
                    releaseVecOriginal.y = 1
                End If
                If (.ReleaseAtEnd And CMember.ReleaseFlags.ReleaseFZ) <> 0 Then
                    releaseVecOriginal.z = 1
                End If
                ''vecNew = trafo*vecOriginal
                releaseVecTmp = trafo.TransformForward(releaseVecOriginal)
                ''now handle direction cosines that are not 0 or 1 (rotation through non-multiple of 90 degr)
                If Math.Abs(CInt(releaseVecTmp.x)) = 1 Then 'x dof released
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseFX
                End If
                If Math.Abs(CInt(releaseVecTmp.y)) = 1 Then 'y dof
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseFY
                End If
                If Math.Abs(CInt(releaseVecTmp.z)) = 1 Then 'z dof
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseFZ
                End If


                '' ''rotate bending releases
                releaseVecOriginal = New Vector3D
                If (.ReleaseAtEnd And CMember.ReleaseFlags.ReleaseMX) <> 0 Then
                    releaseVecOriginal.x = 1
                End If
                If (.ReleaseAtEnd And CMember.ReleaseFlags.ReleaseMY) <> 0 Then
                    releaseVecOriginal.y = 1
                End If
                If (.ReleaseAtEnd And CMember.ReleaseFlags.ReleaseMZ) <> 0 Then
                    releaseVecOriginal.z = 1
                End If
                ''vecNew = trafo*vecOriginal
                releaseVecTmp = trafo.TransformForward(releaseVecOriginal)
                ''now handle direction cosines that are not 0 or 1 (rotate multiple of 90 degrees, otherwise release would be lost
                '' threshold the released dof: once again we do not allow non-multiple-of-90 degree rotations...
                If Math.Abs(CInt(releaseVecTmp.x)) = 1 Then 'x dof released
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseMX
                End If
                If Math.Abs(CInt(releaseVecTmp.y)) = 1 Then 'y dof
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseMY
                End If
                If Math.Abs(CInt(releaseVecTmp.z)) = 1 Then 'z dof
                    flagRotated = flagRotated Or CMember.ReleaseFlags.ReleaseMZ
                End If
                .ReleaseAtEnd = flagRotated
            End If
            ''end if end releases
        End With
    End Sub


End Class
