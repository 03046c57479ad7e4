' Holds a structural model in memory and writes it out in two text formats. The constructor
' creates every collection and a CParser that is given this model, and Parse fills the model
' through that parser while the thread culture is set to invariant. WriteGenieFile emits a Genie
' script in a fixed order: units and tolerances, optional Z-up rotation, materials, sections,
' beams with truss types and hinges, thicknesses and shells, supports, sets, load cases and
' combinations, physical members and unparsed records. Objects created early in that script, such
' as hinges, thicknesses and load cases, are referred to later by names built from the shared
' prefix constants, so both sides must use the same rule. WritePreFIXFile writes nodes, lines,
' surfaces and sets as bracketed sections whose headers carry their item counts.
Imports System.Text
Imports TelreTia
Imports TelreTia.OS_MatrixMath
Imports TelreTia.basicFunctions

''' <summary>
''' ABSTRACT data structures for facilitating operations on a structural model.
''' Staad INPUT-related data structures reside in CParser.vb
''' </summary>
Public Class CModel
	''' <summary>
	''' Built in the constructor with this model passed in, so Parse reads into the collections of
	''' this instance.
	''' </summary>
	Private m_parser As CParser
	Private m_nl As Integer
	''' <summary>
	''' When True, WriteGenieFile skips the Z-up rotation and builds each beam's local system from
	''' LocalX and LocalZ instead of LocalX and LocalY.
	''' </summary>
	Private m_boolZUp As Boolean = False
	''' <summary>
	''' Starts as metre and newton; AddCoordinate passes every input coordinate through it, and
	''' PrintSummary reports its units.
	''' </summary>
	Private m_units As CUnits

	''' <summary>
	''' Cleared by the constructor; no code in this class reads it.
	''' </summary>
	Private _HasType As Boolean
	Property HasType() As Boolean
		Get
			Return _HasType
		End Get
		Set(ByVal value As Boolean)
			_HasType = value
		End Set
	End Property

       Private _ModelType As ModelTypes
	''' <summary>Model type</summary>
	''' <remarks>Set in CParser</remarks>
	Property ModelType() As ModelTypes
		Get
			Return _ModelType
		End Get
		Set(ByVal value As ModelTypes)
			_ModelType = value
		End Set
	End Property

	Private _Title As String
	''' <summary>JOB Title</summary>
	''' <remarks>Set in CParser</remarks>
	Property Title() As String
		Get
			Return _Title
		End Get
		Set(ByVal value As String)
			_Title = value
		End Set
	End Property

       ''' <summary>
       ''' PrintSummary prints each entry after a blank line, and only when the list is not empty.
       ''' </summary>
       Private _JobInfo As System.Collections.Generic.List(Of String)
	''' <summary>Job info record</summary>
	''' <remarks>Set in CParser</remarks>
	Property JobInfo() As Generic.List(Of String)
		Get
			Return _JobInfo
		End Get
		Set(ByVal value As Generic.List(Of String))
			_JobInfo = value
		End Set
	End Property

	''' <summary>
	''' Creates every collection, so the accessors hand out live, empty containers until parsing
	''' fills them.
	''' </summary>
	Public Sub New()
           HasType = False
           ' At this point the collection fields assigned below are still Nothing, so the parser
           ' must not use them from its own constructor.
           m_parser = New CParser(Me)
           JobInfo = New System.Collections.Generic.List(Of String)
           ' Default units; the coordinates that AddCoordinate stores pass through this object's
           ' LengthIn.
           m_units = New CUnits(CUnits.LengthUnits.METER, CUnits.ForceUnits.NEWTON)
           m_coordinates = New Dictionary(Of Integer, CNode)
           m_elements = New Dictionary(Of Integer, CElement)
           m_materials = New CMaterials(Me)
           m_sections = New CSections(Me)
           m_groups = New CGroups(Me)
           m_pMembers = New Dictionary(Of Integer, CPMember)
           m_loadManager = New CLoadManager(Me)
           m_unparsedRecords = New List(Of String)
       End Sub

	''' <summary>
	''' Rotate model so that local axis system (entered as origin and two points) transforms to global ("this") axis system
       ''' (Typically used to convert pseudoglobal axes to regular SESAM axes (not a real "local" system)
	''' </summary>
	''' <param name="fromFrame">Model to convert</param>
	''' <param name="toFrame">SESAM global axes</param>
	''' <remarks>Only line incidences are reversed, not flipped (at present)</remarks>
	Public Function RotateModel(ByVal fromFrame As TelreTia.Vector3D(), ByVal toFrame As TelreTia.Vector3D()) As Boolean
		' Only the first three vectors of each frame are read, so a shorter array throws
		' IndexOutOfRangeException. The same transformation is applied to nodes, element data and
		' loads so that they stay consistent with each other.
		Dim trfFromTo As New TelreTia.CTrafoFromTo(fromFrame(0), fromFrame(1), fromFrame(2), toFrame(0), toFrame(1), toFrame(2))

		'Loop over all nodes and transform coordinates. Adjust boundary codes accordingly:
		For Each n As CNode In m_coordinates.Values
			' Replaces the stored coordinate, so the model itself is changed and keeps the
			' rotation afterwards.
			n.Coord = trfFromTo.TransformForward(n.Coord)
			' Boundary is a DOFCodes bit set, and Free nodes are left alone. newBCCode is rebuilt
			' from the six Dof flags only, so Enforced bits of the old code are not carried into
			' the new one.
			If n.Boundary > 0 Then
				Dim newBCCode As CModel.DOFCodes = CModel.DOFCodes.Free
				' Each fixed translation becomes a unit component of a vector, which is rotated
				' like a direction. A component that rounds to magnitude 1 sets the matching flag.
				' For example, if the rotation maps y onto minus z, a fixed FY gives (0,0,-1) and
				' becomes DofFZ.
				Dim dirs As New Vector3D
				If (n.Boundary And CModel.DOFCodes.DofFX) Then
					dirs.x = 1
				End If
				If (n.Boundary And CModel.DOFCodes.DofFY) Then
					dirs.y = 1
				End If
				If (n.Boundary And CModel.DOFCodes.DofFZ) Then
					dirs.z = 1
				End If
				dirs = trfFromTo.TransformForward(dirs)
				' CInt rounds to the nearest integer, so a result like 0.9999 or -1.0001 still
				' counts as 1, while 0 and values that round to 2 give no flag.
				If Math.Abs(CInt(dirs.x)) = 1 Then
					newBCCode = newBCCode Or CModel.DOFCodes.DofFX
				End If
				If Math.Abs(CInt(dirs.y)) = 1 Then
					newBCCode = newBCCode Or CModel.DOFCodes.DofFY
				End If
				If Math.Abs(CInt(dirs.z)) = 1 Then
					newBCCode = newBCCode Or CModel.DOFCodes.DofFZ
				End If
				' Fixed rotations are mapped the same way as the forces, using their own vector,
				' so force and moment flags never mix.
				Dim momdir As New Vector3D
				If (n.Boundary And CModel.DOFCodes.DofMX) Then
					momdir.x = 1
				End If
				If (n.Boundary And CModel.DOFCodes.DofMY) Then
					momdir.y = 1
				End If
				If (n.Boundary And CModel.DOFCodes.DofMZ) Then
					momdir.z = 1
				End If
				momdir = trfFromTo.TransformForward(momdir)

				If Math.Abs(CInt(momdir.x)) = 1 Then
					newBCCode = newBCCode Or CModel.DOFCodes.DofMX
				End If
				If Math.Abs(CInt(momdir.y)) = 1 Then
					newBCCode = newBCCode Or CModel.DOFCodes.DofMY
				End If
				If Math.Abs(CInt(momdir.z)) = 1 Then
					newBCCode = newBCCode Or CModel.DOFCodes.DofMZ
				End If

				n.Boundary = newBCCode
			End If
		Next

		'Loop over all memmbers and shells and adjust element end coordinates/directions accordingly:
		For Each el As CElement In m_elements.Values
			' This is a bitwise test against the grouped flag, and any shared bit converts to
			' True. Elements that match neither group are not rotated.
			If el.ElementType And CElement.ElementTypes.AnyBeams Then
				CType(el, CMember).Rotate(trfFromTo)
			ElseIf el.ElementType And CElement.ElementTypes.AnyShells Then
				CType(el, CShell).Rotate(trfFromTo)
			End If
		Next
		' Loads are turned with the same transformation, so their directions match the rotated
		' geometry.
		m_loadManager.Rotate(trfFromTo)
		' Returns True whenever no exception has been raised above.
		Return True
	End Function

	''' <summary>
	''' Count the number of elements of the given type(s) in the model
	''' </summary>
	''' <returns>Number of elements</returns>
	''' <remarks>Loops over all elements.</remarks>
	Public Function ElementCount(ByVal elementType As CElement.ElementTypes) As Integer
		' The argument may combine several flags, and an element counts if it shares any bit. For
		' example, Truss Or TrussTension counts elements of either type.
		Dim cc As Integer = 0
		For Each el As CElement In m_elements.Values
			If (el.ElementType And elementType) Then
				cc += 1
			End If
		Next
		Return cc
	End Function

       ''' <summary>
       ''' Check for valid end releases
       ''' </summary>
       ''' <returns>True/False depending (also tests for beams only)</returns>
       ''' <remarks>At least one hinge or releases is requried</remarks>
       Private Function HasEndReleases() As Boolean
           ' Only elements whose type equals Beam2 are tested, so trusses never make this True.
           ' WriteGenieFile uses the result to decide whether to write the hinge blocks.
           For Each el As CElement In m_elements.Values
               If (el.ElementType = CElement.ElementTypes.Beam2) Then
                   Dim m As CMember = CType(el, CMember)
                   ' Returns at the first beam that has a release at either end.
                   If ((m.ReleaseAtStart > 0) OrElse (m.ReleaseAtEnd > 0)) Then
                       Return True
                   End If
                   m = Nothing
               End If
           Next

           Return False
       End Function

	''' <summary>
	''' Holds a single saved culture. Save and Restore must be paired and not nested, because a
	''' second save would store the invariant culture and the outer restore would leave it in place.
	''' </summary>
	Private m_userCulture As Globalization.CultureInfo

	Private Sub SaveUserCulture()
		' Switching to the invariant culture makes numbers format and parse with a point as the
		' decimal separator, so 0.5 is written "0.5" whatever the user's regional settings are.
		m_userCulture = Threading.Thread.CurrentThread.CurrentCulture
		Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
	End Sub
	Private Sub RestoreUserCulture()
		Threading.Thread.CurrentThread.CurrentCulture = m_userCulture
	End Sub

	''' <summary>
	''' Open Staad input file and build equivalent memory model
	''' </summary>
	''' <param name="inputFile">Staad input file name</param>
	''' <param name="outputFile">Ignored</param>
	''' <param name="options">Parse options</param>
	''' <returns>True/False depending on results of parse</returns>
	Public Function Parse(ByVal inputFile As String, ByVal outputFile As String, ByVal options As CParser.ParseOptions) As Boolean
		' The culture is switched before the parser runs, so numbers in the input file are read
		' the invariant way.
		SaveUserCulture()

		Try
			' Any exception from the parser becomes a False result without a message. The Finally
			' block restores the culture on both paths.
			Parse = m_parser.Parse(inputFile, outputFile, options)
		Catch ex As Exception
			Parse = False
		Finally
			RestoreUserCulture()
		End Try

	End Function

       ''' <summary>
       ''' WriteGenieFile writes each entry as a comment line near the end of the script;
       ''' PrintSummary does not list them.
       ''' </summary>
       Private m_unparsedRecords As System.Collections.Generic.List(Of String)
	''' <summary>
	''' Accessor method for unparsed Staad records
	''' </summary>
	ReadOnly Property UnparsedRecords() As System.Collections.Generic.List(Of String)
		Get
			Return m_unparsedRecords
		End Get
	End Property
	''' <summary>
	''' Only read when WriteGenieFile writes its heading comment.
	''' </summary>
	Private m_sourceFile As String
	Property SourceFile() As String
		Get
			Return m_sourceFile
		End Get
		Set(ByVal value As String)
			m_sourceFile = value
		End Set
	End Property

       ''' <summary>
       ''' Keyed by the input (external) node index. Each CNode also stores its internal index,
       ''' which is its 1-based position in insertion order.
       ''' </summary>
       Private m_coordinates As Dictionary(Of Integer, CNode)
	''' <summary>
	''' Add line end point to the model
	''' </summary>
	''' <param name="externalIndex">Point index</param>
	''' <param name="x">x value of point</param>
	''' <param name="y">y value of point</param>
	''' <param name="z">z value of point</param>
	''' <returns>Returns the internal index of the new point, or of the existing point with this index</returns>
	''' <remarks>Method needs to be expanded to ensure that only existing duplicates are bypassed (in addition to scaling, we need to check tolerances of points)</remarks>
	Public Function AddCoordinate(ByVal externalIndex As Integer, ByVal x As Single, ByVal y As Single, ByVal z As Single) As Integer
		' A repeated external index returns the existing internal index, and the new coordinates
		' are ignored. For example, adding node 10, then node 20, then node 10 again returns 1, 2
		' and 1.
		If Not m_coordinates.ContainsKey(externalIndex) Then
			' The internal index is the count after insertion, so the third distinct node gets 3.
			Dim ii As Integer = m_coordinates.Count + 1
               ' Each value is converted from input units by the unit manager before it is stored.
               m_coordinates.Add(externalIndex, New CNode(externalIndex, ii, New Point3D(m_units.LengthIn(x), m_units.LengthIn(y), m_units.LengthIn(z))))
			Return ii
		Else
			Return m_coordinates(externalIndex).InternalIndex
		End If
	End Function

	''' <param name="name">External index of node</param>
	''' <param name="p">Point</param>
	Public Function AddCoordinate(ByVal name As String, ByVal p As Point3D) As Integer
		' name is converted to Integer implicitly, so "12" becomes external index 12, and a
		' non-numeric name throws InvalidCastException.
		Return Me.AddCoordinate(name, p.x, p.y, p.z)
	End Function

	Public Function AddCoordinates(ByVal rec As String, Optional ByVal delimiter As String = ";") As Integer
           Throw New Exception("CModel.AddCoordinates error: no implemented!")
	End Function

	''' <summary>
	''' Add model line (beam typically)
	''' </summary>
	''' <param name="externalIndex">Input index of line</param>
	''' <param name="incidences">Point incidences</param>
	Public Function AddElement(ByVal externalIndex As Integer, ByVal incidences As System.Collections.Generic.List(Of Integer)) As Integer
		' A repeated external index returns the existing internal index without checking the
		' incidence count. Otherwise the class is chosen by count: 2 gives a CMember of type
		' Beam2, and 3, 4, 6 or 8 give a CShell of the matching type. The incidences are node
		' external indices, because the writers look them up in m_coordinates.
		If Not m_elements.ContainsKey(externalIndex) Then
			Dim ii As Integer = m_elements.Count + 1
			If incidences.Count = 2 Then
                   m_elements.Add(externalIndex, New CMember(Me, externalIndex, ii, CElement.ElementTypes.Beam2, incidences))
			ElseIf incidences.Count = 3 Then
                   m_elements.Add(externalIndex, New CShell(Me, externalIndex, ii, CElement.ElementTypes.Shell3, incidences))
			ElseIf incidences.Count = 4 Then
                   m_elements.Add(externalIndex, New CShell(Me, externalIndex, ii, CElement.ElementTypes.Shell4, incidences))
			ElseIf incidences.Count = 6 Then
                   m_elements.Add(externalIndex, New CShell(Me, externalIndex, ii, CElement.ElementTypes.Shell6, incidences))
			ElseIf incidences.Count = 8 Then
                   m_elements.Add(externalIndex, New CShell(Me, externalIndex, ii, CElement.ElementTypes.Shell8, incidences))
			Else
				' Thrown before anything is added, so the model is left unchanged for a count such
				' as 5.
				Throw New Exception("CModel.AddElement error: element type not recognized; incidence count=" & incidences.Count)
			End If

			' The new element's internal index, numbered the same way as nodes: 1-based insertion
			' order.
			Return ii
		Else
			Return m_elements(externalIndex).InternalIndex
		End If

	End Function

       ''' <summary>
       ''' Keyed by the input element index. Groups, loads and physical members refer to elements
       ''' through this key.
       ''' </summary>
       Private m_elements As Dictionary(Of Integer, CElement)
	''' <summary>
	''' Accessor for node collection
	''' </summary>
	ReadOnly Property Coordinates As Generic.Dictionary(Of Integer, CNode)
		Get
			Return m_coordinates
		End Get
	End Property
       ''' <summary>
       ''' Returns the live dictionary, so changes made through it affect every writer.
       ''' </summary>
       ReadOnly Property Elements As Generic.Dictionary(Of Integer, CElement)
           Get
               Return m_elements
           End Get
       End Property

       ''' <summary>
       ''' Returns a new list on each call.
       ''' Despite the name it returns any element whose type shares a bit with requiredType,
       ''' including shells if asked for.
       ''' </summary>
       ReadOnly Property GetBeamElements(Optional ByVal requiredType As CElement.ElementTypes = CElement.ElementTypes.AnyBeams) As System.Collections.Generic.List(Of CElement)
           Get
               Dim ar As New Generic.List(Of CElement)

               For Each el As CElement In m_elements.Values
                   If (el.ElementType And requiredType) Then ar.Add(el)
               Next
               Return ar
           End Get
       End Property

       ''' <summary>
       ''' Counts the same way as ElementCount: an element counts if it shares any bit with flag.
       ''' </summary>
       Public Function ItemCount(ByVal flag As CElement.ElementTypes) As Integer
           Dim cc As Integer = 0
           For Each el As CElement In m_elements.Values
               If (el.ElementType And flag) Then cc += 1
           Next

           Return cc
       End Function

	Private m_materials As CMaterials
	ReadOnly Property Materials As CMaterials
		Get
			Return m_materials
		End Get
	End Property

	Private m_sections As CSections
	''' <summary>
	''' Accessor method for sections collection
	''' </summary>
	ReadOnly Property Sections As CSections
		Get
			Return m_sections
		End Get
	End Property

	Private m_groups As CGroups
	''' <summary>
	''' Accessor method for Groups collection
	''' </summary>
	ReadOnly Property Groups As CGroups
		Get
			Return m_groups
		End Get
	End Property

	''' <summary>
	''' Keyed by physical member index. Each entry lists element keys that WriteGenieFile joins into
	''' a single beam.
	''' </summary>
	Private m_pMembers As System.Collections.Generic.Dictionary(Of Integer, CPMember)

	ReadOnly Property PMembers As System.Collections.Generic.Dictionary(Of Integer, CPMember)
		Get
			Return m_pMembers
		End Get
	End Property

	Private m_loadManager As CLoadManager
	''' <summary>
	''' Accessor method for load managaer
	''' </summary>
       ReadOnly Property LoadManager() As CLoadManager
		Get
			Return m_loadManager
		End Get
	End Property

	''' <summary>
	''' True tells WriteGenieFile that the model is already Z-up, so no rotation is applied.
	''' </summary>
	Property ZUp() As Boolean
		Get
			Return m_boolZUp
		End Get
		Set(ByVal value As Boolean)
			m_boolZUp = value
		End Set
	End Property

	''' <summary>
	''' Writes the summary lines in a fixed order between SuspendLayout and ResumeLayout. The
	''' per-item listings appear only when boolPrintDetails is set; the counts are always printed.
	''' </summary>
	Public Sub PrintSummary(ByVal rt As System.Windows.Forms.RichTextBox, Optional ByVal boolPrintDetails As Boolean = False)
		rt.SuspendLayout()

		ShowInfo(rt, "Model summary:")
		ShowInfo(rt, "Type=" & Me.ModelType.ToString)
		ShowInfo(rt, "Title=" & Me.Title)
		If JobInfo.Count > 0 Then
			ShowInfo(rt, "")
			For Each msg As String In JobInfo
				ShowInfo(rt, msg)
			Next
		End If

		ShowInfo(rt, "")
		ShowInfo(rt, "Coordinates: " & m_coordinates.Count)
		If boolPrintDetails Then
			For Each n As CNode In m_coordinates.Values
				' PadLeft(5) right-aligns the index, so node 7 begins with four spaces before the
				' 7.
				ShowInfo(rt, n.ExternalIndex.ToString.PadLeft(5) & ", " & n.Coord.Formatted("F2") & ", BC= " & n.BoundaryFormatted)
			Next
		End If

		If boolPrintDetails Then ShowInfo(rt, "")
		ShowInfo(rt, "Elements: " & m_elements.Count)

		' Printed even when zero; the later block lists the same sections only when there are any.
		ShowInfo(rt, "Sections: " & m_sections.Sections.Count)

		If m_materials.Materials.Count > 0 Then
			If boolPrintDetails Then
				ShowInfo(rt, "")
			End If

			ShowInfo(rt, "Materials: " & m_materials.Materials.Count.ToString)
			If boolPrintDetails Then
				For Each mat As CMaterialBase In m_materials.Materials.Values
					ShowInfo(rt, "Material " & mat.Name & ", type " & mat.Type.ToString)
					ShowInfo(rt, mat.Formatted)
				Next
			End If
		Else
			ShowInfo(rt, "No materials!")
		End If

		If m_sections.UPTables.Count > 0 Then
			If boolPrintDetails Then
				ShowInfo(rt, "")
			End If

			ShowInfo(rt, "UPTables: " & m_sections.UPTables.Count)
			If boolPrintDetails Then
				' UPTables maps a table number to a dictionary of sections keyed by name, and ii
				' numbers the entries within each table starting at 1.
				For Each itable As Integer In m_sections.UPTables.Keys
					ShowInfo(rt, vbTab & "UPTable: " & itable & " has " & m_sections.UPTables(itable).Count & " items")
					Dim ii As Integer = 0
					For Each sectKey As String In m_sections.UPTables(itable).Keys
						ii += 1
						Dim sect As CSectionBaseClass
						sect = m_sections.UPTables(itable)(sectKey)
						ShowInfo(rt, vbTab & ii.ToString.PadLeft(3) & " = " & sect.Name & ", type = " & sect.Type.ToString)
						sect = Nothing
					Next
				Next
			End If
		End If

		If m_sections.Sections.Count > 0 Then
			If boolPrintDetails Then
				ShowInfo(rt, "")
			End If

			ShowInfo(rt, "Standard sections used: " & m_sections.Sections.Count)
			If boolPrintDetails Then
				Dim ii As Integer = 0
				For Each sectKey As String In m_sections.Sections.Keys
					ii += 1
					Dim sect As CSectionBaseClass
					sect = m_sections.Sections(sectKey)
					ShowInfo(rt, vbTab & ii.ToString.PadLeft(3) & " = " & sect.Name & ", type = " & sect.Type.ToString)
					sect = Nothing
				Next
			End If
		End If

		If boolPrintDetails AndAlso m_elements.Values.Count > 0 Then
			ShowInfo(rt, "")
			' The Select matches only Beam2 and Truss exactly, so other truss types get no section
			' line, yet every element gets a Material line.
			For Each el As CElement In m_elements.Values
				Select Case el.ElementType
					Case CElement.ElementTypes.Beam2, CElement.ElementTypes.Truss
						Dim em As CMember = CType(el, CMember)
						If em.Section IsNot Nothing Then
							' EndOffsetFlag is a bit set. The combined value AtStart Or AtEnd is
							' its own case, which prints both offsets on one line.
							Select Case em.EndOffsetFlag
								Case CMember.EndOffsetTypes.AtStart
									ShowInfo(rt, "Element " & em.ExternalIndex & " type " & em.ElementType.ToString & ", sect=" & em.Section.Name & ", offset-start: " & em.EndOffset(CMember.EndOffsetTypes.AtStart).Formatted("F2"))
								Case CMember.EndOffsetTypes.AtEnd
									ShowInfo(rt, "Element " & em.ExternalIndex & " type " & em.ElementType.ToString & ", sect=" & em.Section.Name & ", offset-end: " & em.EndOffset(CMember.EndOffsetTypes.AtEnd).Formatted("F2"))
								Case CMember.EndOffsetTypes.AtStart Or CMember.EndOffsetTypes.AtEnd
									ShowInfo(rt, "Element " & em.ExternalIndex & " type " & em.ElementType.ToString & ", sect=" & em.Section.Name & ", offset-start: " & em.EndOffset(CMember.EndOffsetTypes.AtStart).Formatted("F2") & ",-end: " & em.EndOffset(CMember.EndOffsetTypes.AtEnd).Formatted("F2"))
								Case CMember.EndOffsetTypes.None
									If Not em.Section Is Nothing Then
										ShowInfo(rt, "Element " & em.ExternalIndex & " type " & em.ElementType.ToString & ", sect=" & em.Section.Name & ", no end offsets defined!")
									Else
										ShowInfo(rt, "Element " & em.ExternalIndex & " type " & em.ElementType.ToString & ", (no section), no end offsets defined!")
									End If
							End Select
						Else
							ShowInfo(rt, "Element " & em.ExternalIndex & " type " & em.ElementType.ToString & ", has no section defined!")
						End If
						em = Nothing
				End Select
				ShowInfo(rt, "Material: " & el.MaterialName)
			Next
		End If

		If boolPrintDetails Then ShowInfo(rt, "")
		ShowInfo(rt, "Length unit: " & m_units.LengthUnit.ToString.ToUpper)
		ShowInfo(rt, "Force unit: " & m_units.ForceUnit.ToString.ToUpper)

		If m_groups.Groups.Count > 0 Then
			ShowInfo(rt, "Groups: " & m_groups.Groups.Count)
			If boolPrintDetails Then
				ShowInfo(rt, "")
				For Each grp As CGroup In m_groups.Groups.Values
					ShowInfo(rt, "Group " & grp.Name & " has " & grp.Items.Count & " item(s):")
					For Each item As CGroup.GroupItem In grp.Items
						ShowInfo(rt, vbTab & "item " & item.Index & " type " & item.Type.ToString)
					Next
				Next
			End If
		End If

		If m_loadManager.LoadCases.Count > 0 Then
			If boolPrintDetails Then ShowInfo(rt, "")
			' Combinations are stored in the same dictionary as basic cases, so the basic count is
			' the total minus the combinations. For example, 5 entries with 2 combinations gives
			' 3.
			ShowInfo(rt, "Basic load cases: " & (m_loadManager.LoadCases.Count - m_loadManager.LoadCombCount).ToString)
			If boolPrintDetails Then
				ShowInfo(rt, "")
				For Each lcase As CLoadCase In m_loadManager.LoadCases.Values
					If lcase.LoadType <> CLoadManager.LoadTypes.Combination Then
						ShowInfo(rt, "Load case " & lcase.Index.ToString & " has " & lcase.LoadItems.Count & " item(s):")
						Dim kk As Integer = 0
						For Each loaditem As CLoadItemBase In lcase.LoadItems
							kk += 1
							ShowInfo(rt, vbTab & "item " & kk.ToString & " is type " & loaditem.Type.ToString)
						Next
					End If
				Next
			End If
			If m_loadManager.LoadCombCount > 0 Then
				If boolPrintDetails Then ShowInfo(rt, "")
				ShowInfo(rt, "Load combinations: " & m_loadManager.LoadCombCount.ToString)
				If boolPrintDetails Then
					ShowInfo(rt, "")
					For Each lcomb As CLoadCase In m_loadManager.LoadCases.Values
						If lcomb.LoadType = CLoadManager.LoadTypes.Combination Then
							' A combination keeps its factors in its first load item, cast to
							' CLoadCombination. An empty LoadItems list would throw here.
							Dim combItems As Dictionary(Of Integer, CLoadCombination.LoadCombItem) = CType(lcomb.LoadItems(0), CLoadCombination).Items
							ShowInfo(rt, "Load combination " & lcomb.Index.ToString & " has " & combItems.Count & " item(s):")
							For Each combItem As CLoadCombination.LoadCombItem In combItems.Values
								ShowInfo(rt, vbTab & "index = " & combItem.Index.ToString & ", factor = " & combItem.Factor.ToString)
							Next
						End If
					Next
				End If
			End If
		End If

		rt.ResumeLayout()
	End Sub

	''' <summary>
	''' Appends msg to the end of the box, followed by CRLF unless boolAppendLine is False.
	''' </summary>
	Private Sub ShowInfo(ByVal rt As System.Windows.Forms.RichTextBox, ByVal msg As String, Optional ByVal boolAppendLine As Boolean = True)
		If boolAppendLine Then
			rt.AppendText(msg & vbCrLf)
		Else
			rt.AppendText(msg)
		End If
	End Sub

	Public ReadOnly Property Parser As CParser
		Get
			Return m_parser
		End Get
	End Property

	Public ReadOnly Property UnitManager As CUnits
		Get
			Return m_units
		End Get
	End Property

	''' <summary>
	''' Write input file for iMesh based instance generator based on the in-core model data 
	''' </summary>
	''' <param name="fileName">Output file name</param>
	Public Sub WritePreFIXFile(ByVal fileName As String)
		' No file is created unless the model has both nodes and elements.
		If m_coordinates.Count > 0 AndAlso m_elements.Count > 0 Then
			Dim sw As New System.IO.StreamWriter(fileName)
			Try
				' As in WriteGenieFile, numbers are written in the invariant culture.
				SaveUserCulture()
				sw.WriteLine("[Format1]")
				sw.WriteLine("[Coordinates:" & m_coordinates.Count.ToString & "]")
				' The Integer keys are turned into Strings for ptKey and back with CInt for the
				' lookup. Each point is written as "P" plus the external index, with coordinates
				' scaled by 1000 in E6 format; for example, 1.5 becomes 1500 before formatting.
				For Each ptKey As String In m_coordinates.Keys
					sw.WriteLine("P" & ptKey & "," & m_coordinates(CInt(ptKey)).Coord.Scaled(1000).Formatted("E6"))
				Next

				' Lines and surfaces are collected first, because each section header must state
				' its count before the entries follow.
				Dim lines As New List(Of LineData)
				Dim surfaces As New List(Of SurfaceData)
				' One running counter numbers beam lines and shell edges alike, so the names L1,
				' L2 and so on are unique across both.
				Dim kk As Integer = 0

				For Each el As CElement In m_elements.Values
					With el
						Select Case el.ElementType
							Case CElement.ElementTypes.Beam2, CElement.ElementTypes.Truss
								kk += 1
								' Only Beam2 and plain Truss become lines. Their end points are
								' written as node internal indices.
								lines.Add(New LineData("L" & kk.ToString, m_coordinates(.Incidences(0)).InternalIndex.ToString, m_coordinates(.Incidences(1)).InternalIndex.ToString, 1))

							Case CElement.ElementTypes.Shell3, CElement.ElementTypes.Shell4, CElement.ElementTypes.Shell6, CElement.ElementTypes.Shell8
								Dim shl As CShell = CType(el, CShell)
								' Named "S" plus the element's external index, which the Shell set
								' items further down also use. Material, element type and normal
								' fields take the same fixed values for every surface.
								Dim surf As New SurfaceData("S" & el.ExternalIndex.ToString, 1, shl.Thickness, 9, 1)
								' SurfaceData is a Structure, so the list holds a copy. Segments
								' added afterwards still show up in that copy, because both share
								' the same Segments list object.
								surfaces.Add(surf)

								' Adds one edge for each pair of consecutive corners, and the
								' closing edge follows the loop. For a Shell4 with corners a, b,
								' c, d this gives a-b, b-c, c-d and then d-a. That makes four
								' lines and four segments, each segment keyed by its edge's
								' starting corner.
								For ii As Integer = 0 To .Incidences.Count - 2
									kk += 1
									lines.Add(New LineData("L" & kk.ToString, m_coordinates(.Incidences(ii)).InternalIndex.ToString, m_coordinates(.Incidences(ii + 1)).InternalIndex.ToString, 1))
									surf.Segments.Add(New SegmentData("L" & kk.ToString, m_coordinates(.Incidences(ii)).InternalIndex, 1))
								Next

								'Close the polygon (last corner back to first corner):
								kk += 1
								lines.Add(New LineData("L" & kk.ToString, m_coordinates(.Incidences(.Incidences.Count - 1)).InternalIndex.ToString, m_coordinates(.Incidences(0)).InternalIndex.ToString, 1))
								surf.Segments.Add(New SegmentData("L" & kk.ToString, m_coordinates(.Incidences(.Incidences.Count - 1)).InternalIndex, 1))
						End Select
					End With
				Next

				' Each line is written as name, first point, second point and division count.
				sw.WriteLine("[Lines:" & lines.Count.ToString & "]")
				For Each ld As LineData In lines
					sw.WriteLine(ld.Name & "," & ld.P1 & "," & ld.P2 & "," & ld.Division.ToString)
				Next

				sw.WriteLine("[Surfaces:" & surfaces.Count.ToString & "]")
				For Each sd As SurfaceData In surfaces
					sw.WriteLine("[Surface Nseg:" & sd.Segments.Count.ToString & "]")
					' Each surface record is preceded by a header giving its segment count, and
					' its thickness is written with two decimals.
					sw.WriteLine(sd.Name & "," & sd.MaterialIndex.ToString & "," & sd.Thickness.ToString("F2") & "," & sd.Eltype.ToString & "," & sd.NormalDirection.ToString)
					For Each seg As SegmentData In sd.Segments
						sw.WriteLine(seg.SegmentID & "," & seg.CornerIndex.ToString & "," & seg.CornerType.ToString)
					Next
				Next

				' kk is reused here and restarts at 0 to number the sets from 1.
				If m_groups.Groups.Count > 0 Then
					sw.WriteLine("[Sets:" & m_groups.Groups.Count.ToString & "]")
					kk = 0
					For Each grp As CGroup In m_groups.Groups.Values
						kk += 1
						With grp
							sw.WriteLine("[Set #" & kk.ToString & ":" & .Items.Count.ToString & "]")
							sw.WriteLine(.Name)
							For Each itm As CGroup.GroupItem In .Items
								Select Case itm.Type
									Case CGroup.EntityTypes.Member
										' A group item whose element index is not in
										' m_elements raises KeyNotFoundException, which the
										' Catch below hands on to the caller.
										sw.WriteLine("L" & m_elements(itm.Index).InternalIndex.ToString & ",2")
									Case CGroup.EntityTypes.Shell
										' Shell items use the same "S" plus external index as
										' their surface record.
										sw.WriteLine("S" & m_elements(itm.Index).ExternalIndex.ToString & ",4")
								End Select
							Next
						End With
					Next
				End If

				sw.WriteLine("[eof]")
			Catch ex As Exception
				' Rethrows with the original stack, so the caller receives the exception after the
				' Finally block runs.
				Throw
			Finally
				' Any exception above reaches the caller. The writer is still closed, so the
				' file can be left without the [eof] record.
				sw.Close()
				RestoreUserCulture()
			End Try
		End If
	End Sub

	''' <summary>
	''' One line record. P1 and P2 hold node internal indices as text, and Division is written as
	''' the last field.
	''' </summary>
	Public Structure LineData
           Public Name As String
           Public P1 As String
           Public P2 As String
           Public Division As Integer

           Public Sub New(ByVal newName As String, ByVal newP1 As String, ByVal newP2 As String, ByVal newDivision As Integer)
               Name = newName
               P1 = newP1
               P2 = newP2
               Division = newDivision
           End Sub
       End Structure

       ''' <summary>
       ''' Segments is only created by this constructor. A SurfaceData built with New SurfaceData
       ''' and no arguments has Segments set to Nothing.
       ''' </summary>
       Public Structure SurfaceData
           Public Name As String
           Public MaterialIndex As Integer
           Public Thickness As Single
           Public Eltype As Integer
           Public NormalDirection As Integer

           Public Segments As Generic.List(Of SegmentData)
           Public Sub New(ByVal newName As String, ByVal newMaterialIndex As Integer, ByVal newThickness As Single, ByVal newEltype As Integer, ByVal newNormalDirection As Integer)
               Name = newName
               MaterialIndex = newMaterialIndex
               Thickness = newThickness
               Eltype = newEltype
               NormalDirection = newNormalDirection
               Segments = New Generic.List(Of SegmentData)
           End Sub
       End Structure

       ''' <summary>
       ''' One edge of a surface: the line name, the internal index of the edge's starting corner,
       ''' and a corner type that every caller here sets to 1.
       ''' </summary>
       Public Structure SegmentData
           Public SegmentID As String
           Public CornerIndex As Integer
           Public CornerType As Integer

           Public Sub New(ByVal newSegmentID As String, ByVal newCornerIndex As Integer, ByVal newCornerType As Integer)
               SegmentID = newSegmentID
               CornerIndex = newCornerIndex
               CornerType = newCornerType
           End Sub
       End Structure

	''' <summary>
	''' Different DOF types
	''' </summary>
	Public Enum DOFCodes
		''' <summary>
		''' Powers of two, so codes are combined with Or and tested with And. For example, FX with
		''' FZ and MY gives 1+4+16 = 21, Pinned is 7 and All is 63.
		''' </summary>
		Free = 0
		DofFX = 1
		DofFY = 2
		DofFZ = 4
		DofMX = 8
		DofMY = 16
		DofMZ = 32
		Pinned = DofFX Or DofFY Or DofFZ
		All = DofFX Or DofFY Or DofFZ Or DofMX Or DofMY Or DofMZ

		' Given code
		EnforcedFX = 64
		EnforcedFY = 128
		EnforcedFZ = 256
		EnforcedMX = 512
		EnforcedMY = 1024
		EnforcedMZ = 2048
		EnforcedAll = EnforcedFX Or EnforcedFY Or EnforcedFZ Or EnforcedMX Or EnforcedMY Or EnforcedMZ
	End Enum

	''' <summary>
	''' Parse options for Genie output
	''' </summary>
	Public Structure GenieOptions
		''' <summary>
		''' WriteGenieFile writes PointTolerance as is, writes UseTolerantModeling in lower case,
		''' and uses RotateZUp to decide whether to call RotateModel.
		''' </summary>
		Dim PointTolerance As Single
		Dim UseTolerantModeling As Boolean
		Dim RotateZUp As Boolean
	End Structure

	''' <summary>
	''' Model types
	''' </summary>
	Public Enum ModelTypes
		PLANE = 1
		SPACE = 2
		TRUSS = 3
		FLOOR = 4
	End Enum

	''' <summary>
	''' Write complete Genie input file in "text" format; use classes from CModel as well as the "root" model.
	''' </summary>
	''' <param name="fileName">Output file name</param>
	''' <param name="parseOptions">Parse options (need to be specified even here)</param>
	''' <param name="genieOptions">Genie conversion options</param>
	Public Sub WriteGenieFile(ByVal fileName As String, ByVal parseOptions As CParser.ParseOptions, ByVal genieOptions As CModel.GenieOptions)
           ' Writes nothing unless the model has nodes and elements. Unlike WritePreFIXFile, any
           ' exception here is shown in a message box and not passed on, so the caller cannot tell
           ' a partial file from a complete one.
           If m_coordinates.Count > 0 AndAlso m_elements.Count > 0 Then
               Dim sw As New System.IO.StreamWriter(fileName)
               Try
                   ' Numbers written from here on use the invariant format, so a tolerance of
                   ' 0.001 appears as "0.001".
                   SaveUserCulture()
                   ' The text contains a line break followed by "// ", so the second line of this
                   ' header is also a comment.
                   WriteBlockHeader(sw, "Genie input file printed by " & My.User.Name & " on " & Now.ToShortDateString & " at " & Now.ToShortTimeString & vbCrLf & "// based on input file " & m_sourceFile)

                   'Set default units:
                   sw.WriteLine("GenieRules.Units.setInputUnit(Angle, ""deg"");")
                   sw.WriteLine("GenieRules.Units.setInputUnit(Force, ""N"");")
                   sw.WriteLine("GenieRules.Units.setInputUnit(Length, ""m"");")
                   sw.WriteLine("GenieRules.Units.setInputUnit(TempDiff, ""delC"");")

                   'Set point tolerance (Staad: Set_Parameter 3 3 0.001;)
                   sw.WriteLine()
                   sw.WriteLine("GenieRules.Tolerances.pointTolerance = " & genieOptions.PointTolerance.ToString & ";")
                   ' Boolean.ToString gives "True" or "False", and it is lowered to the "true" or
                   ' "false" form written to the script.
                   sw.WriteLine("GenieRules.Tolerances.useTolerantModelling = " & genieOptions.UseTolerantModeling.ToString.ToLower & ";")

                   'If user wants model in current Staad "pseudoglobal" system to be translated/rotated to Z-up (PDS/SESAM), do so at this point (translate points/geometry and model data as needed)
                   If genieOptions.RotateZUp AndAlso Not m_boolZUp Then
                       WriteBlockHeader(sw, "Model has been rotated to Z-up")
                       ' The first frame is mapped onto the unit axes. This changes the model in
                       ' memory, so nodes, elements and loads stay rotated after the file is
                       ' written.
                       Me.RotateModel({New Vector3D(1, 0, 0), New Vector3D(0, 0, 1), New Vector3D(0, -1, 0)}, {New Vector3D(1, 0, 0), New Vector3D(0, 1, 0), New Vector3D(0, 0, 1)})
                   End If

                   'Get the list of materials used in the model to avoid writing unused materials in Genie file:
                   Dim nUndefinedMaterials As Integer = 0
                   Dim referencedMaterials As System.Collections.Generic.Dictionary(Of String, CMaterialBase) = Me.Materials.GetReferencedMaterials(nUndefinedMaterials)

                   If nUndefinedMaterials > 0 Then WriteBlockHeader(sw, "Number of elements without material: " & nUndefinedMaterials.ToString)

                   'Write defined materials:
                   If referencedMaterials.Count > 0 Then
                       WriteBlockHeader(sw, "Materials (referenced by at least one element)")
                       ' The material name becomes the Genie identifier that the beam and shell
                       ' material assignments below refer to. Only isotropic materials become
                       ' objects; any other type is written as a comment line.
                       For Each mat As CMaterialBase In referencedMaterials.Values
                           Select Case mat.Type
                               Case CMaterialBase.MaterialTypes.Isotropic
                                   Dim iso As CMaterialIsotropic = CType(mat, CMaterialIsotropic)
                                   ' Argument order: yield, density, E, Poisson's ratio, alpha,
                                   ' damping.
                                   sw.WriteLine(iso.Name & " = Material(" & iso.Yield.ToString & ", " & iso.Density.ToString & ", " & iso.E.ToString & ", " & iso.Poisson.ToString & ", " & iso.Alpha.ToString & ", " & iso.CDamp.ToString & ");")
                                   iso = Nothing
                               Case Else
                                   'Orthotropic material ignored
                                   sw.WriteLine("// Orthotropic material " & mat.Name & " ignored")
                           End Select
                       Next
                   End If

                   'First write standard sections (using dummy data) as Genie section objects:
                   If m_sections.Sections.Count > 0 Then
                       WriteBlockHeader(sw, "Sections - standard table input (represented by nearest guess)")
                       ' Only entries of type Standard are written from this collection. GenieName
                       ' must match the name used later for the beam section assignments.
                       For Each sect As CSectionBaseClass In m_sections.Sections.Values
                           Select Case (sect.Type)
                               Case CSections.SectionTypes.Standard
                                   Dim genieSectionName As String = sect.GenieName
                                   sw.WriteLine(genieSectionName & " = " & m_sections.BestGuessGenieSection(sect, "BoxSection(0.3m,0.2m,0.02m,0.03m)") & ";")
                                   sw.WriteLine(genieSectionName & ".description = """ & "dummy profile representing nearest guess " & genieSectionName & """;")
                           End Select
                       Next
                   End If

                   'Then write profiles defined using user provided table (UPT):
                   If m_sections.UPTables.Count > 0 Then
                       WriteBlockHeader(sw, "Sections - user provided table input (represented by nearest guess)")
                       For Each upTableIndex As Integer In m_sections.UPTables.Keys
                           ' Every section in every user table is written, whatever its type.
                           For Each sect As CSectionBaseClass In m_sections.UPTables(upTableIndex).Values
                               Dim genieSectionName As String = sect.GenieName

                               sw.WriteLine(genieSectionName & " = " & m_sections.BestGuessGenieSection(sect, "BoxSection(0.3m,0.2m,0.02m,0.03m)") & ";")
                               sw.WriteLine(genieSectionName & ".description = """ & "dummy profile representing nearest guess " & genieSectionName & """;")
                           Next
                       Next

                   End If

                   'Then write geometry:
                   If ElementCount(CElement.ElementTypes.AnyBeams) > 0 Then
                       WriteBlockHeader(sw, "Beams")

                       For Each el As CElement In m_elements.Values
                           Select Case (el.ElementType)
                               ' These four types are written as beams; an element that matches
                               ' AnyBeams but none of these cases writes nothing.
                               Case CElement.ElementTypes.Truss, CElement.ElementTypes.TrussTension, CElement.ElementTypes.TrussCompression, CElement.ElementTypes.Beam2
                                   Dim m As CMember = CType(el, CMember)

                                   ' A beam whose ends coincide within 0.001 is written only as an
                                   ' IGNORED comment. Its section, material, offsets and rotation
                                   ' are then skipped as well.
                                   Dim boolTooShort As Boolean = m_coordinates(m.Incidences(0)).Coord.Equals(m_coordinates(m.Incidences(1)).Coord, 0.001)

                                   If Not boolTooShort Then
                                       sw.WriteLine(m.Name & " = Beam(Point(" & m_coordinates(m.Incidences(0)).Coord.Formatted("F2") & "), Point(" & m_coordinates(m.Incidences(1)).Coord.Formatted("F2") & "), geAllowOverlap);")

                                       If Not m.Section Is Nothing Then
                                           sw.WriteLine(m.Name & ".section = " & m.Section.GenieName & ";")
                                       End If

                                       'Set element LCS:
                                       If m_boolZUp Then
                                           ' In a Z-up model the second vector is LocalZ,
                                           ' otherwise LocalY; both are formatted with two
                                           ' decimals.
                                           sw.WriteLine(m.Name & ".localSystem(LocalSystem(" & m.LocalX.Formatted("F2", True) & ", " & m.LocalZ.Formatted("F2", True) & "));")
                                       Else
                                           sw.WriteLine(m.Name & ".localSystem(LocalSystem(" & m.LocalX.Formatted("F2", True) & ", " & m.LocalY.Formatted("F2", True) & "));")
                                       End If

                                       'Assign element material data:
                                       If m.MaterialName <> Nothing Then
                                           sw.WriteLine(m.Name & ".material = " & m.MaterialName & ";")
                                       End If

                                       'Set element end offsets:
                                       If m.EndOffsetFlag > 0 Then
                                           If m.EndOffsetFlag And CMember.EndOffsetTypes.AtStart Then
                                               sw.WriteLine(m.Name & ".setEndOffset(1, " & m.EndOffsetToGenie(CMember.EndOffsetTypes.AtStart).Formatted("F2", True) & ");")
                                           End If
                                           If m.EndOffsetFlag And CMember.EndOffsetTypes.AtEnd Then
                                               sw.WriteLine(m.Name & ".setEndOffset(2, " & m.EndOffsetToGenie(CMember.EndOffsetTypes.AtEnd).Formatted("F2", True) & ");")
                                           End If
                                       End If

                                       '...and local LCS(local X) angle
                                       If m.BetaAngle <> 0 Then
                                           sw.WriteLine(m.Name & ".rotateLocalX(" & m.BetaAngle.ToString("F2") & ");")
                                       End If
                                   Else
                                       sw.WriteLine("// IGNORED: " & m.Name & " = Beam(Point(" & m_coordinates(m.Incidences(0)).Coord.Formatted("F2") & "), Point(" & m_coordinates(m.Incidences(1)).Coord.Formatted("F2") & "), geAllowOverlap);")
                                   End If

                                   m = Nothing
                           End Select
                       Next

                       ' Writes three shared beam types once and then points each truss at the
                       ' matching one.
                       If ElementCount(CElement.ElementTypes.Truss Or CElement.ElementTypes.TrussTension Or CElement.ElementTypes.TrussCompression) > 0 Then
                           WriteBlockHeader(sw, "Type definition for Truss")
                           sw.WriteLine("TrussDefault = BeamTypeTruss();")
                           sw.WriteLine("TrussDefaultTension = BeamTypeTruss(btTensionOnly);")
                           sw.WriteLine("TrussDefaultCompression = BeamTypeTruss(btCompressionOnly);")
                           For Each el As CElement In m_elements.Values
                               Select Case (el.ElementType)
                                   Case CElement.ElementTypes.Truss
                                       Dim m As CMember = CType(el, CMember)
                                       ' Repeats the coincident-ends test from the beam loop, so
                                       ' no beam type is set on a beam that was only written as a
                                       ' comment.
                                       If Not m_coordinates(m.Incidences(0)).Coord.Equals(m_coordinates(m.Incidences(1)).Coord, 0.001) Then
                                           sw.WriteLine(m.Name & ".beamType = TrussDefault;")
                                       End If
                                       m = Nothing
                                   Case CElement.ElementTypes.TrussTension
                                       Dim m As CMember = CType(el, CMember)
                                       If Not m_coordinates(m.Incidences(0)).Coord.Equals(m_coordinates(m.Incidences(1)).Coord, 0.001) Then
                                           sw.WriteLine(m.Name & ".beamType = TrussDefaultTension;")
                                       End If
                                       m = Nothing
                                   Case CElement.ElementTypes.TrussCompression
                                       Dim m As CMember = CType(el, CMember)
                                       If Not m_coordinates(m.Incidences(0)).Coord.Equals(m_coordinates(m.Incidences(1)).Coord, 0.001) Then
                                           sw.WriteLine(m.Name & ".beamType = TrussDefaultCompression;")
                                       End If
                                       m = Nothing
                               End Select
                           Next
                       End If

                       'Then write element hinges/end releases - beams with end releases will have the assosiated hinges pre-defined:
                       If HasEndReleases() Then
                           WriteBlockHeader(sw, "Member hinge definitions")

                           ' One Hinge object per distinct release value; members that share a
                           ' release value refer to the same object.
                           Dim hingeList As System.Collections.Generic.List(Of CMember.ReleaseFlags) = GetListOfUniqueHinges()

                           For Each hr As CMember.ReleaseFlags In hingeList
                               ' Hinge objects are named m_GENIE_PREFIX_HINGES plus the formatted
                               ' flags, and the assignments below refer to them by that name.
                               sw.WriteLine(m_GENIE_PREFIX_HINGES & CMember.GetHingeFlagsFormatted(hr, True) & " = Hinge(" & CMember.GetHingeFlagsFormatted(hr, False) & ");")
                           Next

                           WriteBlockHeader(sw, "Member hinge assignments")

                           For Each el As CElement In m_elements.Values
                               Select Case el.ElementType
                                   Case CElement.ElementTypes.Beam2
                                       Dim m As CMember = CType(el, CMember)
                                       ' ReleaseAtStart goes to end 1 and ReleaseAtEnd to end 2,
                                       ' and the name is built the same way as in the definitions
                                       ' above, so it resolves to one of them.
                                       If (m.ReleaseAtStart > 0) Then
                                           sw.WriteLine(m.Name & ".setEndHinge(1, " & m_GENIE_PREFIX_HINGES & CMember.GetHingeFlagsFormatted(m.ReleaseAtStart, True) & ");")
                                       End If
                                       If (m.ReleaseAtEnd > 0) Then
                                           sw.WriteLine(m.Name & ".setEndHinge(2, " & m_GENIE_PREFIX_HINGES & CMember.GetHingeFlagsFormatted(m.ReleaseAtEnd, True) & ");")
                                       End If
                                       m = Nothing
                               End Select
                           Next
                       End If
                   End If

                   If ElementCount(CElement.ElementTypes.AnyShells) > 0 Then
                       WriteBlockHeader(sw, "Plate thickness definitions")

                       ' Keyed by thickness text with "." replaced by "_". The invariant culture
                       ' makes 0.02 give "0_02".
                       Dim thknList As System.Collections.Generic.Dictionary(Of String, Single) = GetListOfUniqueThicknesses()

                       For Each str As String In thknList.Keys
                           ' Rebuilds the number from the key and multiplies it by 1000 for the
                           ' name. "0_02" gives 20 and the name Thk20, while 0.0125 gives 12.5 and
                           ' the name Thk12_5. The stored Single is written as the thickness
                           ' value.
                           Dim genieThknString As String = (CSng(str.Replace("_", ".")) * 1000).ToString().Replace(".", "_")
                           sw.WriteLine(m_GENIE_PREFIX_THICKNESS & genieThknString & " = Thickness(" & thknList(str).ToString & ");")
                       Next

                       WriteBlockHeader(sw, "Shells")
                       For Each el As CElement In m_elements.Values
                           Select Case (el.ElementType)
                               Case CElement.ElementTypes.Shell3, CElement.ElementTypes.Shell4, CElement.ElementTypes.Shell6, CElement.ElementTypes.Shell8
                                   Dim sb As New System.Text.StringBuilder
                                   Dim boolFirst As Boolean = False
                                   Dim kk As Integer

                                   ' kk is the node key of each corner in turn. The first corner
                                   ' also writes the "name = Plate(" prefix, and each later corner
                                   ' is preceded by a comma. Three corners give "name =
                                   ' Plate(Point(a), Point(b), Point(c));".
                                   For Each kk In el.Incidences
                                       If sb.Length = 0 Then
                                           sb.Append(el.Name)
                                           sb.Append(" = Plate(")
                                           boolFirst = True 'Reset (first point is written using "Point(x,y,z)")
                                       End If
                                       If boolFirst Then
                                           sb.Append("Point(")
                                           sb.Append(m_coordinates(kk).Coord.Formatted("F2"))
                                           sb.Append(")")
                                           boolFirst = False
                                       Else
                                           sb.Append(", Point(")
                                           sb.Append(m_coordinates(kk).Coord.Formatted("F2"))
                                           sb.Append(")")
                                       End If
                                   Next

                                   sb.Append(");")
                                   sw.WriteLine(sb.ToString)

                                   ' As with beams, Nothing and "" are treated alike here, so
                                   ' neither writes a material line.
                                   If Not el.MaterialName = Nothing Then
                                       sw.WriteLine(el.Name & ".material = " & el.MaterialName & ";")
                                   End If

                                   Dim thknCurr As Single = CType(el, CShell).Thickness
                                   ' Derived by the same rule as the keys of
                                   ' GetListOfUniqueThicknesses, and that list was built from
                                   ' these same four shell types. The lookup therefore finds the
                                   ' thickness of each shell handled here.
                                   Dim thknString As String = thknCurr.ToString.Replace(".", "_")

                                   'Get genie thickness name (integer in mm):
                                   If thknList.ContainsKey(thknString) Then
                                       Dim genieThknString As String = (CSng(thknString.Replace("_", ".")) * 1000).ToString().Replace(".", "_")
                                       sw.WriteLine(el.Name & ".thickness = " & m_GENIE_PREFIX_THICKNESS & genieThknString & ";")
                                   End If
                           End Select
                       Next
                   End If

                   ' Counts nodes with any nonzero Boundary, including codes that carry only
                   ' Enforced bits.
                   If SupportCount() > 0 Then
                       WriteBlockHeader(sw, "Supports")

                       For Each n As CNode In m_coordinates.Values
                           If n.Boundary <> CModel.DOFCodes.Free Then
                               ' Names the support by external node index, so node 12 becomes
                               ' Bnd12.
                               Dim nname As String = m_GENIE_PREFIX_SUPPORTS & n.ExternalIndex.ToString
                               sw.WriteLine(nname & " = SupportPoint(" & n.Coord.Formatted("F2", True) & ");")
                               sw.WriteLine(nname & ".boundary = BoundaryCondition" & n.BoundaryFormatted(True) & ";")
                           End If
                       Next
                   End If

                   If m_groups.Groups.Count > 0 Then
                       WriteBlockHeader(sw, "Sets")
                       For Each grp As CGroup In m_groups.Groups.Values
                           ' Only "-" is replaced, so "G-1" becomes "G_1". Other characters pass
                           ' through unchanged.
                           Dim gname As String = grp.Name.Replace("-", "_")
                           sw.WriteLine(gname & " = Set();")

                           For Each itm As CGroup.GroupItem In grp.Items
                               Select Case itm.Type
                                   ' Geometry, Member and Shell items are added by element name,
                                   ' and itm.Index must be an element key. Items of other types
                                   ' are skipped.
                                   Case CGroup.EntityTypes.Geometry, CGroup.EntityTypes.Member, CGroup.EntityTypes.Shell
                                       sw.WriteLine(gname & ".add(" & m_elements(itm.Index).Name & ");")
                               End Select
                           Next
                       Next
                   End If

                   'Create load cases and assign load values:
                   If m_loadManager.LoadCases.Count > 0 Then
                       WriteBlockHeader(sw, "Basic load cases")

                       ' Both counters run across all load cases, so the PLoad and LLoad names are
                       ' unique in the file. Member loads and element loads share the LLoad
                       ' counter.
                       Dim kk_pLoad As Integer = 0, kk_LLoad As Integer = 0

                       For Each lc As CLoadCase In m_loadManager.LoadCases.Values
                           If lc.LoadType <> CLoadManager.LoadTypes.Combination Then
                               Dim sLCase As String = m_GENIE_PREFIX_LOADCASES & lc.Index.ToString

                               sw.WriteLine(sLCase & " = LoadCase();")
                               sw.WriteLine(sLCase & ".setCurrent();")
                               For Each li As CLoadItemBase In lc.LoadItems
                                   Select Case li.Type
                                       Case CLoadItemBase.LoadItemTypes.JointLoad
                                           Dim pload As CLoadItemJoint = CType(li, CLoadItemJoint)

                                           ' Built once per joint load item: the six components
                                           ' follow the coordinate, and the text ends with ");".
                                           ' It is then reused for every target node.
                                           Dim sb As New System.Text.StringBuilder
                                           sb.Append(", ")
                                           sb.Append(pload.LoadValueFormatted(CLoadManager.LoadComponents.ForceX, "D5"))
                                           sb.Append(", ")
                                           sb.Append(pload.LoadValueFormatted(CLoadManager.LoadComponents.ForceY, "D5"))
                                           sb.Append(", ")
                                           sb.Append(pload.LoadValueFormatted(CLoadManager.LoadComponents.ForceZ, "D5"))
                                           sb.Append(", ")
                                           sb.Append(pload.LoadValueFormatted(CLoadManager.LoadComponents.MomentX, "D5"))
                                           sb.Append(", ")
                                           sb.Append(pload.LoadValueFormatted(CLoadManager.LoadComponents.MomentY, "D5"))
                                           sb.Append(", ")
                                           sb.Append(pload.LoadValueFormatted(CLoadManager.LoadComponents.MomentZ, "D5"))
                                           sb.Append(");")

                                           'Loop over all target "nodes" (point indices) and insert load values:
                                           Dim pointLoadString As String = sb.ToString
                                           ' Each target node gets its own PointLoad object, so an
                                           ' item applied to three nodes produces three numbered
                                           ' loads.
                                           For Each ptIndex As Integer In pload.TargetItems
                                               Dim pt As CNode = m_coordinates(ptIndex)
                                               kk_pLoad += 1
                                               sw.WriteLine(m_GENIE_PREFIX_LOAD_JOINT & kk_pLoad.ToString & " = PointLoad(" & sLCase & ", " & pt.Coord.Formatted("F2", True) & pointLoadString)
                                               pt = Nothing
                                           Next

                                       Case CLoadItemBase.LoadItemTypes.MemberLoad
                                           Dim mLoad As CLoadItemMember = CType(li, CLoadItemMember)
                                           For Each mbrIndex As Integer In mLoad.TargetItems

                                               ' The target must be a member; an element that is
                                               ' not a CMember throws InvalidCastException. The
                                               ' load item writes its own syntax, given the load
                                               ' name, case name, model and member.
                                               Dim mbr As CMember = CType(m_elements(mbrIndex), CMember)

                                               kk_LLoad += 1
                                               mLoad.WriteGenieLoadSyntax(sw, m_GENIE_PREFIX_LOAD_MEMBER & kk_LLoad.ToString, sLCase, Me, mbr)
                                           Next

                                       Case CLoadItemBase.LoadItemTypes.SelfWeight
                                           'Write self wight for active direction(s)
                                           Dim mloadSW As CLoadItemSelfWeight = CType(li, CLoadItemSelfWeight)
                                           ' Acceleration is LoadValue times CUnits.GRAVITY on one
                                           ' axis, so a value of -1 on Y gives (0, -GRAVITY, 0).
                                           ' With any other direction no acceleration line is
                                           ' written, but the two include lines still follow.
                                           Dim selfWeight As Single = mloadSW.LoadValue * CUnits.GRAVITY

                                           Select Case mloadSW.Direction
                                               Case CLoadManager.LoadDirections.X
                                                   sw.WriteLine(sLCase & ".setAcceleration(Vector3d(" & selfWeight.ToString & ", 0, 0));")
                                               Case CLoadManager.LoadDirections.Y
                                                   sw.WriteLine(sLCase & ".setAcceleration(Vector3d(0, " & selfWeight.ToString & ", 0));")
                                               Case CLoadManager.LoadDirections.Z
                                                   sw.WriteLine(sLCase & ".setAcceleration(Vector3d(0, 0, " & selfWeight.ToString & "));")
                                           End Select

                                           sw.WriteLine(sLCase & ".includeSelfWeight();")
                                           sw.WriteLine(sLCase & ".includeStructureMassWithRotationField();")

                                       Case CLoadItemBase.LoadItemTypes.ElementLoad_Opt1
                                           'Staad syntax: ELEMENT LOAD <elemlist> <Load_Dir> <Load_Value> [<Load_Vector> <Start_Ratio><End_Ratio> | GLOBAL ] [<Loadtype>]
                                           Dim mloadGlobal As CLoadItemElementOption1 = CType(li, CLoadItemElementOption1)

                                           ' Each target is cast to CShell and numbered from the
                                           ' shared LLoad counter; the item writes its own syntax,
                                           ' as for members.
                                           For Each mbrIndex As Integer In mloadGlobal.TargetItems
                                               Dim mshell As CShell = CType(m_elements(mbrIndex), CShell)

                                               kk_LLoad += 1

                                               mloadGlobal.WriteGenieLoadSyntax(sw, m_GENIE_PREFIX_LOAD_MEMBER & kk_LLoad.ToString, sLCase, Me, mshell)
                                           Next

                                       Case CLoadItemBase.LoadItemTypes.ElementLoad_Opt2
                                           Dim mloadLocal As CLoadItemElementOption2 = CType(li, CLoadItemElementOption2)
                                           For Each mbrIndex As Integer In mloadLocal.TargetItems
                                               kk_LLoad += 1
                                               mloadLocal.WriteGenieLoadSyntax(sw, m_GENIE_PREFIX_LOAD_MEMBER & kk_LLoad.ToString, sLCase, Me, CType(m_elements(mbrIndex), CShell))
                                           Next

                                       Case CLoadItemBase.LoadItemTypes.ElementLoad_Opt3
                                           Dim mloadInPlane As CLoadItemElementOption3 = CType(li, CLoadItemElementOption3)
                                           For Each mbrIndex As Integer In mloadInPlane.TargetItems
                                               kk_LLoad += 1
                                               mloadInPlane.WriteGenieLoadSyntax(sw, m_GENIE_PREFIX_LOAD_MEMBER & kk_LLoad.ToString, sLCase, Me, CType(m_elements(mbrIndex), CShell))
                                           Next

                                       Case CLoadItemBase.LoadItemTypes.ElementLoad_Opt4
                                           'Staad syntax: ELEMENT LOAD ... [AREA <Area>] PRESSURE <Pressure_Value> ... [<Load_Type>]

                                       Case CLoadItemBase.LoadItemTypes.ElementLoad_Opt5
                                           'Staad syntax: ELEMENT LOAD <elemlist> PR GY -1.575 - 4.34

                                           Dim mloadDistributed As CLoadItemElementOption5 = CType(li, CLoadItemElementOption5)

                                           ' Same pattern as the other element loads: one numbered
                                           ' LLoad per target shell, written by the load item.
                                           For Each mbrIndex As Integer In mloadDistributed.TargetItems
                                               Dim mshell As CShell = CType(m_elements(mbrIndex), CShell)

                                               kk_LLoad += 1

                                               'Distributed shell load defines load value per area:
                                               mloadDistributed.WriteGenieLoadSyntax(sw, m_GENIE_PREFIX_LOAD_MEMBER & kk_LLoad.ToString, sLCase, Me, mshell)
                                           Next

                                   End Select
                               Next
                           End If
                       Next

                       'Create load combinations:
                       If m_loadManager.LoadCombCount > 0 Then
                           WriteBlockHeader(sw, "Load combinations")
                           For Each lc As CLoadCase In m_loadManager.LoadCases.Values
                               If lc.LoadType = CLoadManager.LoadTypes.Combination Then
                                   Dim sLCase As String = m_GENIE_PREFIX_LOAD_COMBINATIONS & lc.Index.ToString
                                   sw.WriteLine(sLCase & " = LoadCombination();")

                                   Dim loadCombItems As Dictionary(Of Integer, CLoadCombination.LoadCombItem) = CType(lc.LoadItems(0), CLoadCombination).Items
                                   For Each combItem As CLoadCombination.LoadCombItem In loadCombItems.Values
                                       ' The basic cases were named with m_GENIE_PREFIX_LOADCASES
                                       ' above.
                                       sw.WriteLine(sLCase & ".addCase(" & m_GENIE_PREFIX_LOADCASES & combItem.Index.ToString & ", " & combItem.Factor.ToString & ");")
                                   Next
                               End If
                           Next
                       End If
                   End If

                   ' Only written when the parse options enable PMEMBER handling and at least one
                   ' physical member exists.
                   If parseOptions.ParsePMember AndAlso m_pMembers.Count > 0 Then
                       WriteBlockHeader(sw, "Physical member definitions (PMEMBER)")

                       For Each pm As CPMember In m_pMembers.Values
                           sw.WriteLine("//")
                           sw.WriteLine("// Defining PMEMBER " & pm.Index.ToString)
                           sw.WriteLine("//")
                           ' The first listed member is the reference: every other member is
                           ' joined into it, and the result is renamed to "pBm" plus the index. A
                           ' physical member with an empty list throws here.
                           Dim refChild As String = CType(m_elements(pm.Members.Item(0)), CMember).Name
                           For ki As Integer = 1 To pm.Members.Count - 1
                               sw.WriteLine(refChild & ".joinBeams(" & CType(m_elements(pm.Members(ki)), CMember).Name & ");")
                           Next
                           sw.WriteLine("Rename(" & refChild & ",""pBm" & pm.Index.ToString & """);")
                           pm = Nothing
                       Next
                   End If

                   If m_unparsedRecords.Count > 0 Then
                       WriteBlockHeader(sw, "Unparsed records (" & m_unparsedRecords.Count.ToString & ") - for reference")
                       For Each rec As String In m_unparsedRecords
                           sw.WriteLine("// " & rec)
                       Next
                   End If

                   ' The closing header is the last thing written; an exception before it means
                   ' the file ends early.
                   WriteBlockHeader(sw, "eof")
               Catch ex As Exception
                   ' The error is reported and the method returns normally. The Finally block then
                   ' closes the writer and restores the culture.
                   MsgBox("Error writing Genie file: " & ex.Message, MsgBoxStyle.Exclamation)
               Finally
                   sw.Close()
                   RestoreUserCulture()
               End Try
           End If
	End Sub

       ''' <summary>
       ''' The prefix constants name the objects in the Genie script. Every name is a prefix
       ''' followed by an index or formatted value, and later blocks rebuild the same names to refer
       ''' back to earlier ones.
       ''' </summary>
       Private Const m_GENIE_PREFIX_SUPPORTS As String = "Bnd" 'This prefix makes it easier to automatically detect boundary objects in Genie (user is not allowed to enter name for referred boundary condition for supports, only value)
       Private Const m_GENIE_PREFIX_HINGES As String = "Hinge"
       Private Const m_GENIE_PREFIX_THICKNESS As String = "Thk"
       Private Const m_GENIE_PREFIX_LOADCASES As String = "LCase"
       Private Const m_GENIE_PREFIX_LOAD_JOINT As String = "PLoad"
       Private Const m_GENIE_PREFIX_LOAD_MEMBER As String = "LLoad"
       Private Const m_GENIE_PREFIX_LOAD_COMBINATIONS As String = "LComb"

       Private Const m_GENIE_BEAM_TYPE_TRUSS As String = "TypeTruss"


	''' <summary>
	''' Only Beam2 elements are scanned, the same filter used by HasEndReleases and the hinge
	''' assignments. Values keep their first-seen order and appear once each.
	''' </summary>
	Private Function GetListOfUniqueHinges() As List(Of CMember.ReleaseFlags)
		Dim hingeList As New List(Of CMember.ReleaseFlags)

		'Loop over all elements, get list of used hinge types:
		For Each el As CElement In m_elements.Values
			Select Case el.ElementType
				Case CElement.ElementTypes.Beam2
					Dim m As CMember = CType(el, CMember)
					If m.ReleaseAtStart > 0 AndAlso Not hingeList.Contains(m.ReleaseAtStart) Then
						hingeList.Add(m.ReleaseAtStart)
					End If
					If m.ReleaseAtEnd > 0 AndAlso Not hingeList.Contains(m.ReleaseAtEnd) Then
						hingeList.Add(m.ReleaseAtEnd)
					End If
					m = Nothing
			End Select
		Next

		Return hingeList
	End Function

	''' <summary>
	''' The first shell with a given thickness text stores its value. Thicknesses whose text is the
	''' same share one entry.
	''' </summary>
	Private Function GetListOfUniqueThicknesses() As Dictionary(Of String, Single)
		Dim thknList As New Dictionary(Of String, Single)

		For Each el As CElement In m_elements.Values
			Select Case el.ElementType
				Case CElement.ElementTypes.Shell3, CElement.ElementTypes.Shell4, CElement.ElementTypes.Shell6, CElement.ElementTypes.Shell8
					Dim shl As CShell = CType(el, CShell)
					Dim thknString As String = shl.Thickness.ToString.Replace(".", "_")

					If Not thknList.ContainsKey(thknString) Then
						thknList.Add(thknString, shl.Thickness)
					End If
					shl = Nothing
			End Select
		Next
		Return thknList
	End Function

	''' <summary>
	''' Convert polygon to Genie syntax
	''' </summary>
	''' <param name="vertices">Vertices</param>
	''' <returns>String with pointIDs on the form FootprintPolygon(p1, p2, ... , p6)</returns>
	Public Function GetFootPrintPolygonGenieDefinition(ByVal vertices As Generic.List(Of TelreTia.Point3D), Optional ByVal count As Integer = -1) As String
		' A count of -1 means all vertices, and a count larger than the list throws. Two vertices
		' give "FootprintPolygon(a,b)" with no spaces.
		Dim sb As New StringBuilder()
		sb.Append("FootprintPolygon(")
		If count = -1 Then count = vertices.Count

		For ii As Integer = 0 To count - 1
			If ii > 0 Then sb.Append(",")
			sb.Append(vertices(ii).Formatted("F2", True))
		Next
		sb.Append(")")
		Return sb.ToString
	End Function

	''' <summary>
	''' Writes rec between two "//" lines. rec must keep any continuation lines commented itself, as
	''' the file header does.
	''' </summary>
	Private Sub WriteBlockHeader(ByVal sw As System.IO.StreamWriter, ByVal rec As String)
		sw.WriteLine("//")
		sw.WriteLine("// " & rec)
		sw.WriteLine("//")
	End Sub

	''' <summary>
	''' Any Boundary other than Free counts, matching the filter used when the supports are written.
	''' </summary>
	Private Function SupportCount() As Integer
		Dim cc As Integer = 0
		For Each n As CNode In m_coordinates.Values
			Select Case n.Boundary
				Case DOFCodes.Free 'No code present, don't create support in Genie in that case
				Case Else
					cc += 1
			End Select
		Next
		Return cc
	End Function

	''' <summary>
	''' Counts Truss and Beam2 members whose beta angle is nonzero.
	''' </summary>
	Private Function BetaAngleCount() As Integer
		Dim cc As Integer = 0
		For Each el As CElement In m_elements.Values
			Select Case (el.ElementType)
				Case CElement.ElementTypes.Truss, CElement.ElementTypes.Beam2
					If CType(el, CMember).BetaAngle <> 0.0! Then
						cc += 1
					End If
			End Select
		Next

		Return cc
	End Function

       ''' <summary>
       ''' A Like pattern that matches one character: letters, digits, underscore or @.
       ''' </summary>
       Private Const m_LEGAL_GENIE_CHARACTERS As String = "[A-Za-z0-9_@]"

	''' <summary>
	''' Make sure string is "Genie friendly" (suitable as an identifier)
	''' </summary>
	Public Function WashGenieName(ByVal name As String, Optional ByVal legalChars As String = m_LEGAL_GENIE_CHARACTERS, Optional ByVal repl As String = "_") As String
		' For Each walks the original string, so reassigning name does not disturb the loop. Each
		' illegal character is replaced everywhere at once, so "A-B C" becomes "A_B_C". An empty
		' name is returned unchanged.
		For Each c As Char In name
			If Not c Like legalChars Then
				name = name.Replace(c, repl)
			End If
		Next
		Return name
	End Function
End Class
