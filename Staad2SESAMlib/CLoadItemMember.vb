''' <summary>
''' Holds one member (beam) load and writes it out as PointLoad or LineLoad statements for a given
''' beam. The constructor fixes the load category, direction and target member list. The thirteen
''' parameter slots F1 to F13 are filled afterwards, and each category reads only part of them.
''' WriteGenieLoadSyntax picks the statement form from the category and turns absolute distances
''' into fractions of beam.Length(). It then picks the vector component from DirSpec and appends the
''' beam's local system string only for the local directions. Projected directions and uniform
''' moments throw an exception instead of writing.
''' </summary>
Public Class CLoadItemMember
    Inherits CLoadItemBase

    ''' <summary>
    ''' Values 1 to 3 pick a component in the beam's local axes and 4 to 6 the same component in
    ''' global axes. Values 7 to 9 are accepted here, but every category branch of
    ''' WriteGenieLoadSyntax throws for them.
    ''' </summary>
    Enum DirSpecs
        XLocal = 1
        YLocal = 2
        ZLocal = 3
        ''' <summary>
        ''' Global directions write the same vector as the matching local one, but the statement
        ''' carries no local system argument.
        ''' </summary>
        XGlobal = 4
        YGlobal = 5
        ZGlobal = 6
        ''' <summary>
        ''' Projected directions can be stored, but no branch writes them; each load category ends
        ''' in an exception for them.
        ''' </summary>
        XProjected = 7
        YProjected = 8
        ZProjected = 9
    End Enum

    ''' <summary>
    ''' The category decides which parameters the writer reads: UNI uses F1 to F3, and CON and CMOM
    ''' share F5 and F6. LIN uses F7 to F9 and TRAP uses F10 to F13, while UMOM is always rejected
    ''' with an exception.
    ''' </summary>
    Enum LoadCategories
        UNI = 1
        UMOM = 2
        CON = 3
        ''' <summary>
        ''' Reuses the concentrated-load fields, reading F5 as the moment magnitude instead of a
        ''' force.
        ''' </summary>
        CMOM = 4
        LIN = 5
        TRAP = 6
    End Enum

    '=================================================================================
    ' ****** properties ******
    '=================================================================================

    '------------------------------------------------------
    ' data used by all load categories
    '------------------------------------------------------
    Private m_loadCategory As LoadCategories
    ''' <summary>
    ''' Unlike the category, this can be changed after construction through the DirSpec property.
    ''' </summary>
    Private m_dirSpec As DirSpecs
    '------------------------------------------------------
    ' UNIFORM load
    '------------------------------------------------------
    Private m_f1_uniformValue As Single
    ''' <summary>
    ''' Absolute distance from the member start. A negative value makes the writer use fraction 0,
    ''' the member start.
    ''' </summary>
    Private m_f2_distToLoadStart As Single
    ''' <summary>
    ''' A negative value makes the writer use fraction 1, so the load runs to the member end.
    ''' </summary>
    Private m_f3_distToLoadEnd As Single
    Private m_f4_distPerp As Single
    '------------------------------------------------------
    ' CONCENTRATED load
    '------------------------------------------------------
    Private m_f5_concentratedValue As Single
    ''' <summary>
    ''' A negative value places the load at mid-length (fraction 0.5). Zero or a positive value is
    ''' divided by the beam length.
    ''' </summary>
    Private m_f6_distToLoad As Single
    '------------------------------------------------------
    ' LINEARLY VARYING load
    '------------------------------------------------------
    Private m_f7_linValueAtStart As Single
    ''' <summary>
    ''' Together with F7, this is read only when F9 is NaN. The load then spans the whole member,
    ''' and no partial span is possible for LIN.
    ''' </summary>
    Private m_f8_linValueAtEnd As Single
    ''' <summary>
    ''' A given value, of any sign, makes the writer emit a symmetric triangle and ignore F7 and F8.
    ''' NaN, the marker for no given peak, selects the plain linear load from F7 to F8.
    ''' </summary>
    Private m_f9_triangValue As Single
    '------------------------------------------------------
    ' TRAPEZOIDAL load
    '------------------------------------------------------
    Private m_f10_trapValueStart As Single
    ''' <summary>
    ''' The writer varies the intensity linearly from F10 at the F12 position to this value at the
    ''' F13 position.
    ''' </summary>
    Private m_f11_trapValueEnd As Single
    ''' <summary>
    ''' A negative value means fraction 0, the member start.
    ''' </summary>
    Private m_f12_trapDistStart As Single
    ''' <summary>
    ''' A negative value means fraction 1, the member end.
    ''' </summary>
    Private m_f13_trapDistEnd As Single
    '------------------------------------------------------
    Private m_targetItems As List(Of Integer)

    '=================================================================================
    ' ****** functions ******
    '=================================================================================

    Public Sub New( _
                   loadCategory As LoadCategories, _
                   dirSpec As DirSpecs, _
                   targetItems As List(Of Integer))
        ' The base receives the member-load item type. The category is stored only here, since the
        ' Category property has no setter.
        MyBase.New(LoadItemTypes.MemberLoad)
        m_loadCategory = loadCategory
        m_dirSpec = dirSpec
        ' The list reference itself is stored, so later changes the caller makes to that list show
        ' through TargetItems.
        m_targetItems = targetItems
    End Sub

    ''' <summary>
    ''' Only the constructor sets this. WriteGenieLoadSyntax branches on it first to choose the
    ''' statement form.
    ''' </summary>
    Public ReadOnly Property Category As LoadCategories
        Get
            Return m_loadCategory
        End Get
    End Property

    Public Property DirSpec As DirSpecs
        Get
            Return m_dirSpec
        End Get
        Set(value As DirSpecs)
            m_dirSpec = value
        End Set
    End Property

    ''' <summary>
    ''' F1 to F13 are raw slots with no validation. What each holds depends on Category, as
    ''' described at the field declarations.
    ''' </summary>
    Public Property F1 As Single
        Get
            Return m_f1_uniformValue
        End Get
        Set(value As Single)
            m_f1_uniformValue = value
        End Set
    End Property

    ''' <summary>
    ''' Absolute distance, in the same units as beam.Length(), since the writer divides it by that
    ''' length.
    ''' </summary>
    Public Property F2 As Single
        Get
            Return m_f2_distToLoadStart
        End Get
        Set(value As Single)
            m_f2_distToLoadStart = value
        End Set
    End Property

    Public Property F3 As Single
        Get
            Return m_f3_distToLoadEnd
        End Get
        Set(value As Single)
            m_f3_distToLoadEnd = value
        End Set
    End Property

    Public Property F4 As Single
        Get
            Return m_f4_distPerp
        End Get
        Set(value As Single)
            m_f4_distPerp = value
        End Set
    End Property

    ''' <summary>
    ''' Shared by CON, where it is a force, and CMOM, where it is a moment.
    ''' </summary>
    Public Property F5 As Single
        Get
            Return m_f5_concentratedValue
        End Get
        Set(value As Single)
            m_f5_concentratedValue = value
        End Set
    End Property

    Public Property F6 As Single
        Get
            Return m_f6_distToLoad
        End Get
        Set(value As Single)
            m_f6_distToLoad = value
        End Set
    End Property

    Public Property F7 As Single
        Get
            Return m_f7_linValueAtStart
        End Get
        Set(value As Single)
            m_f7_linValueAtStart = value
        End Set
    End Property

    Public Property F8 As Single
        Get
            Return m_f8_linValueAtEnd
        End Get
        Set(value As Single)
            m_f8_linValueAtEnd = value
        End Set
    End Property

    ''' <summary>
    ''' NaN (no peak given) chooses the linear form, any other value the triangular one. Zero
    ''' itself counts as triangular and gives two segments with zero peak.
    ''' </summary>
    Public Property F9 As Single
        Get
            Return m_f9_triangValue
        End Get
        Set(value As Single)
            m_f9_triangValue = value
        End Set
    End Property

    ''' <summary>
    ''' TRAP values and distances. Unlike LIN, the span can be partial and the two end intensities
    ''' are independent.
    ''' </summary>
    Public Property F10 As Single
        Get
            Return m_f10_trapValueStart
        End Get
        Set(value As Single)
            m_f10_trapValueStart = value
        End Set
    End Property

    Public Property F11 As Single
        Get
            Return m_f11_trapValueEnd
        End Get
        Set(value As Single)
            m_f11_trapValueEnd = value
        End Set
    End Property

    Public Property F12 As Single
        Get
            Return m_f12_trapDistStart
        End Get
        Set(value As Single)
            m_f12_trapDistStart = value
        End Set
    End Property

    Public Property F13 As Single
        Get
            Return m_f13_trapDistEnd
        End Get
        Set(value As Single)
            m_f13_trapDistEnd = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same list passed to the constructor. There is no null check, so it is Nothing if
    ''' Nothing was passed.
    ''' </summary>
    Public ReadOnly Property TargetItems As List(Of Integer)
        Get
            Return m_targetItems
        End Get
    End Property

    '============================================================================
    ' Write GENie Syntax
    '============================================================================
    Public Sub WriteGenieLoadSyntax( _
                                sw As IO.StreamWriter, _
                                loadItemName As String, _
                                loadCaseName As String, _
                                model As CModel, _
                                beam As CMember)
        ' Scratch values shared across the category branches. Each branch assigns only the ones it
        ' needs.
        Dim mx, my As Single
        ' Fractions of the member length, not absolute distances, computed separately in each
        ' branch.
        Dim dist, dist1, dist2 As Single
        Dim beamLength As Single
        Dim fx_start, fx_end, fx_peak As Single
        Dim fx1, fx2, fx3 As Single

        ' A category value outside the enum matches no Case and writes nothing, without raising an
        ' exception.
        Select Case m_loadCategory

            '============================================================================
            ' Concentrated force load
            '============================================================================
            Case LoadCategories.CON
                ' F5 becomes the single nonzero force component on the axis chosen by DirSpec. The
                ' other two components are written as zero.
                fx3 = m_f5_concentratedValue
                fx2 = 0
                ' Example: F6 = 3 on a beam of length 12 gives 3 / 12 = 0.25, and F6 = -1 gives
                ' 0.5, the midpoint. A distance longer than the beam gives a fraction above 1,
                ' which is passed on unclamped.
                If m_f6_distToLoad >= 0 Then
                    dist = m_f6_distToLoad / beam.Length()
                Else
                    dist = 0.5
                End If
                Select Case m_dirSpec
                    ' - local axes
                    Case DirSpecs.XLocal
                        ' Local branches append beam.LocalSystemGenieSyntax as a final argument.
                        ' The global branches below write the same vector without it.
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(" & fx3.ToString & ", 0, 0), MomentOfForceVector3d(0,0,0)), " & beam.LocalSystemGenieSyntax & ");")
                    Case DirSpecs.YLocal
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(0, " & fx3.ToString & ", 0), MomentOfForceVector3d(0,0,0)), " & beam.LocalSystemGenieSyntax & ");")
                    Case DirSpecs.ZLocal
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(0, 0, " & fx3.ToString & "), MomentOfForceVector3d(0,0,0)), " & beam.LocalSystemGenieSyntax & ");")
                    ' - global axes
                    Case DirSpecs.XGlobal
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(" & fx3.ToString & ", 0, 0), MomentOfForceVector3d(0,0,0)));")
                    Case DirSpecs.YGlobal
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(0, " & fx3.ToString & ", 0), MomentOfForceVector3d(0,0,0)));")
                    Case DirSpecs.ZGlobal
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(0, 0, " & fx3.ToString & "), MomentOfForceVector3d(0,0,0)));")
                    ' - projected axes
                    Case Else
                        ' The throw happens before any line is written, so this item adds nothing
                        ' to the stream.
                        Throw New Exception("CModel.WriteGenieSyntax error: projected concentrated beam force loads not available.")
                End Select

                '============================================================================
                ' Concentrated moment load
                '============================================================================
            Case LoadCategories.CMOM
                ' The moment goes into MomentOfForceVector3d while the force vector stays all
                ' zero. The position rule is the same as for the concentrated force.
                mx = m_f5_concentratedValue
                my = 0
                ' As for CON, a negative F6 places the moment at mid-length.
                If m_f6_distToLoad >= 0 Then
                    dist = m_f6_distToLoad / beam.Length()
                Else
                    dist = 0.5
                End If
                Select Case m_dirSpec
                    ' - local axes
                    Case DirSpecs.XLocal
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(0,0,0), MomentOfForceVector3d(" & mx.ToString & ", 0, 0)), " & beam.LocalSystemGenieSyntax & ");")
                    Case DirSpecs.YLocal
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(0,0,0), MomentOfForceVector3d(0, " & mx.ToString & ", 0)), " & beam.LocalSystemGenieSyntax & ");")
                    Case DirSpecs.ZLocal
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(0,0,0), MomentOfForceVector3d(0, 0, " & mx.ToString & ")), " & beam.LocalSystemGenieSyntax & ");")
                    ' - global axes
                    Case DirSpecs.XGlobal
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(0,0,0), MomentOfForceVector3d(" & mx.ToString & ", 0, 0)));")
                    Case DirSpecs.YGlobal
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(0,0,0), MomentOfForceVector3d(0, " & mx.ToString & ", 0)));")
                    Case DirSpecs.ZGlobal
                        sw.WriteLine(loadItemName & " = PointLoad(" & loadCaseName & ", FootprintBeamPoint(" & beam.Name & "," & dist.ToString & "), PointForceMoment(ForceVector3d(0,0,0), MomentOfForceVector3d(0, 0, " & mx.ToString & ")));")
                    ' - projected axes
                    Case Else
                        Throw New Exception("CModel.WriteGenieSyntax error: projected concentrated beam moment loads not available.")
                End Select

                '============================================================================
                ' Uniform loads
                '============================================================================
            Case LoadCategories.UNI
                ' The same F1 is written at both ends of Component1dLinear, so the intensity is
                ' constant over the span.
                fx1 = m_f1_uniformValue
                fx2 = 0
                ' The length is read once and reused for both the start and end fractions.
                beamLength = beam.Length()
                ' Example: F2 = 2 and F3 = 8 on a beam of length 10 give dist1 = 0.2 and dist2 =
                ' 0.8. F2 = -1 and F3 = -1 give 0 and 1, the full length.
                If m_f2_distToLoadStart >= 0 Then
                    dist1 = m_f2_distToLoadStart / beamLength
                Else
                    dist1 = 0
                End If
                If m_f3_distToLoadEnd >= 0 Then
                    dist2 = m_f3_distToLoadEnd / beamLength
                Else
                    dist2 = 1
                End If
                Select Case m_dirSpec
                    ' - local axes
                    Case DirSpecs.XLocal
                        ' FootprintBeam takes the start and end fractions, and the two Vector3d
                        ' values are the intensities at those two points.
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(" & fx1.ToString & ", 0, 0), Vector3d(" & fx1.ToString & ", 0, 0)), " & beam.LocalSystemGenieSyntax & ");")
                    Case DirSpecs.YLocal
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(0, " & fx1.ToString & ", 0), Vector3d(0, " & fx1.ToString & ", 0)), " & beam.LocalSystemGenieSyntax & ");")
                    Case DirSpecs.ZLocal
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(0, 0, " & fx1.ToString & "), Vector3d(0, 0, " & fx1.ToString & ")), " & beam.LocalSystemGenieSyntax & ");")
                    ' - global axes
                    Case DirSpecs.XGlobal
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(" & fx1.ToString & ", 0, 0), Vector3d(" & fx1.ToString & ", 0, 0)));")
                    Case DirSpecs.YGlobal
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(0, " & fx1.ToString & ", 0), Vector3d(0, " & fx1.ToString & ", 0)));")
                    Case DirSpecs.ZGlobal
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(0, 0, " & fx1.ToString & "), Vector3d(0, 0, " & fx1.ToString & ")));")
                    ' - projected axes
                    Case Else
                        Throw New Exception("CModel.WriteGenieSyntax error: projected uniform beam force loads not available.")
                End Select

            Case LoadCategories.UMOM
                ' Uniform moments are rejected for every direction, before DirSpec is even looked
                ' at.
                Throw New Exception("CModel.WriteGenieSyntax error: uniform beam moment loads not available.")

                '============================================================================
                ' Linear loads
                '============================================================================
            Case LoadCategories.LIN
                ' F7 and F8 are loaded first, but both are overwritten with zero when a triangular
                ' peak is present.
                fx_start = m_f7_linValueAtStart
                fx_end = m_f8_linValueAtEnd
                ' Single fields start at 0, so F9 must be set to NaN explicitly to get the plain
                ' linear form. Left at its default, it produces a triangle with a zero peak.
                If Not Single.IsNaN(m_f9_triangValue) Then
                    ' Example: F9 = 6 writes _tri1 rising from 0 at fraction 0 to 6 at 0.5, and
                    ' _tri2 falling from 6 at 0.5 to 0 at 1.
                    fx_start = 0
                    fx_end = 0
                    fx_peak = m_f9_triangValue
                    Select Case m_dirSpec
                        ' - local axes
                        Case DirSpecs.XLocal
                            ' Two statements are written, with _tri1 and _tri2 appended to the
                            ' item name so that each half gets its own identifier.
                            sw.WriteLine(loadItemName & "_tri1 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 0.5), Component1dLinear(Vector3d(" & fx_start.ToString & ", 0, 0), Vector3d(" & fx_peak.ToString & ", 0, 0)), " & beam.LocalSystemGenieSyntax & ");")
                            sw.WriteLine(loadItemName & "_tri2 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.5, 1.0), Component1dLinear(Vector3d(" & fx_peak.ToString & ", 0, 0), Vector3d(" & fx_end.ToString & ", 0, 0)), " & beam.LocalSystemGenieSyntax & ");")
                        Case DirSpecs.YLocal
                            sw.WriteLine(loadItemName & "_tri1 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 0.5), Component1dLinear(Vector3d(0, " & fx_start.ToString & ", 0), Vector3d(0, " & fx_peak.ToString & ", 0)), " & beam.LocalSystemGenieSyntax & ");")
                            sw.WriteLine(loadItemName & "_tri2 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.5, 1.0), Component1dLinear(Vector3d(0, " & fx_peak.ToString & ", 0), Vector3d(0, " & fx_end.ToString & ", 0)), " & beam.LocalSystemGenieSyntax & ");")
                        Case DirSpecs.ZLocal
                            sw.WriteLine(loadItemName & "_tri1 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 0.5), Component1dLinear(Vector3d(0, 0, " & fx_start.ToString & "), Vector3d(0, 0, " & fx_peak.ToString & ")), " & beam.LocalSystemGenieSyntax & ");")
                            sw.WriteLine(loadItemName & "_tri2 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.5, 1.0), Component1dLinear(Vector3d(0, 0, " & fx_peak.ToString & "), Vector3d(0, 0, " & fx_end.ToString & ")), " & beam.LocalSystemGenieSyntax & ");")
                            ' - global axes
                        Case DirSpecs.XGlobal
                            sw.WriteLine(loadItemName & "_tri1 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 0.5), Component1dLinear(Vector3d(" & fx_start.ToString & ", 0, 0), Vector3d(" & fx_peak.ToString & ", 0, 0)));")
                            sw.WriteLine(loadItemName & "_tri2 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.5, 1.0), Component1dLinear(Vector3d(" & fx_peak.ToString & ", 0, 0), Vector3d(" & fx_end.ToString & ", 0, 0)));")
                        Case DirSpecs.YGlobal
                            sw.WriteLine(loadItemName & "_tri1 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 0.5), Component1dLinear(Vector3d(0, " & fx_start.ToString & ", 0), Vector3d(0, " & fx_peak.ToString & ", 0)));")
                            sw.WriteLine(loadItemName & "_tri2 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.5, 1.0), Component1dLinear(Vector3d(0, " & fx_peak.ToString & ", 0), Vector3d(0, " & fx_end.ToString & ", 0)));")
                        Case DirSpecs.ZGlobal
                            sw.WriteLine(loadItemName & "_tri1 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 0.5), Component1dLinear(Vector3d(0, 0, " & fx_start.ToString & "), Vector3d(0, 0, " & fx_peak.ToString & ")));")
                            sw.WriteLine(loadItemName & "_tri2 = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.5, 1.0), Component1dLinear(Vector3d(0, 0, " & fx_peak.ToString & "), Vector3d(0, 0, " & fx_end.ToString & ")));")
                            ' - projected axes
                        Case Else
                            ' The throw happens before either triangle half is written.
                            Throw New Exception("CModel.WriteGenieSyntax error: projected triangular beam force loads not available.")
                    End Select
                Else
                    ' Example: F7 = 2 and F8 = 5 give an intensity of 2 at fraction 0.0 that rises
                    ' linearly to 5 at fraction 1.0.
                    Select Case m_dirSpec
                        ' - local axes
                        Case DirSpecs.XLocal
                            sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 1.0), Component1dLinear(Vector3d(" & fx_start.ToString & ", 0, 0), Vector3d(" & fx_end.ToString & ", 0, 0)), " & beam.LocalSystemGenieSyntax & ");")
                        Case DirSpecs.YLocal
                            sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 1.0), Component1dLinear(Vector3d(0, " & fx_start.ToString & ", 0), Vector3d(0, " & fx_end.ToString & ", 0)), " & beam.LocalSystemGenieSyntax & ");")
                        Case DirSpecs.ZLocal
                            sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 1.0), Component1dLinear(Vector3d(0, 0, " & fx_start.ToString & "), Vector3d(0, 0, " & fx_end.ToString & ")), " & beam.LocalSystemGenieSyntax & ");")
                            ' - global axes
                        Case DirSpecs.XGlobal
                            sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 1.0), Component1dLinear(Vector3d(" & fx_start.ToString & ", 0, 0), Vector3d(" & fx_end.ToString & ", 0, 0)));")
                        Case DirSpecs.YGlobal
                            sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 1.0), Component1dLinear(Vector3d(0, " & fx_start.ToString & ", 0), Vector3d(0, " & fx_end.ToString & ", 0)));")
                        Case DirSpecs.ZGlobal
                            sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & ", 0.0, 1.0), Component1dLinear(Vector3d(0, 0, " & fx_start.ToString & "), Vector3d(0, 0, " & fx_end.ToString & ")));")
                            ' - projected axes
                        Case Else
                            Throw New Exception("CModel.WriteGenieSyntax error: projected linear beam force loads not available.")
                    End Select
                End If

                '============================================================================
                ' Trapezoidal loads
                '============================================================================
            Case LoadCategories.TRAP
                ' Unlike UNI, the start and end intensities can differ, so the line load varies
                ' linearly between them over the chosen span.
                fx1 = m_f10_trapValueStart
                fx2 = m_f11_trapValueEnd
                beamLength = beam.Length()
                ' Example: F12 = 1.5 and F13 = 4.5 on a beam of length 6 give 0.25 and 0.75. F10 =
                ' 2 and F11 = 4 are then written as the intensities at those fractions.
                If m_f12_trapDistStart >= 0 Then
                    dist1 = m_f12_trapDistStart / beamLength
                Else
                    dist1 = 0
                End If
                If m_f13_trapDistEnd >= 0 Then
                    dist2 = m_f13_trapDistEnd / beamLength
                Else
                    dist2 = 1
                End If
                Select Case m_dirSpec
                    ' - local axes
                    Case DirSpecs.XLocal
                        ' As in the other categories, local variants append the member's local
                        ' system and the global variants below omit it.
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(" & fx1.ToString & ", 0, 0), Vector3d(" & fx2.ToString & ", 0, 0)), " & beam.LocalSystemGenieSyntax & ");")
                    Case DirSpecs.YLocal
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(0, " & fx1.ToString & ", 0), Vector3d(0, " & fx2.ToString & ", 0)), " & beam.LocalSystemGenieSyntax & ");")
                    Case DirSpecs.ZLocal
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(0, 0, " & fx1.ToString & "), Vector3d(0, 0, " & fx2.ToString & ")), " & beam.LocalSystemGenieSyntax & ");")
                        ' - global axes
                    Case DirSpecs.XGlobal
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(" & fx1.ToString & ", 0, 0), Vector3d(" & fx2.ToString & ", 0, 0)));")
                    Case DirSpecs.YGlobal
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(0, " & fx1.ToString & ", 0), Vector3d(0, " & fx2.ToString & ", 0)));")
                    Case DirSpecs.ZGlobal
                        sw.WriteLine(loadItemName & " = LineLoad(" & loadCaseName & ", FootprintBeam(" & beam.Name & "," & dist1.ToString & ", " & dist2.ToString & "), Component1dLinear(Vector3d(0, 0, " & fx1.ToString & "), Vector3d(0, 0, " & fx2.ToString & ")));")
                        ' - projected axes
                    Case Else
                        ' Projected trapezoidal loads throw like the other categories, and nothing
                        ' is written for the item.
                        Throw New Exception("CModel.WriteGenieSyntax error: projected trapezoidal beam force loads not available.")
                End Select
        End Select
    End Sub

End Class
