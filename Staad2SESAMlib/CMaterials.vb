' Keeps a library of named materials, loads material definitions from parsed input records, and
' builds the set of materials that the model's elements actually use. The library is a dictionary
' keyed by upper-cased name, seeded in the constructor with three isotropic standard materials.
' ProcessInput reads isotropic ("ISO") and orthotropic ("2DO") blocks into CMaterialIsotropic and
' CMaterialOrthotropic objects, converting stresses and densities through the model's unit
' manager. GetReferencedMaterials then walks the model's elements, collecting their materials. For
' elements with per-element overrides it clones the isotropic material, reuses any value-equal
' material already collected, or adds a suffixed copy, and rewrites the element's material name in
' place.
Option Explicit On
Imports System.Text

Public Class CMaterials

    ''' <summary>
    ''' Shared model that supplies the element collection, the parser's comment and blank check, the
    ''' unit manager and the name-washing routine used by the methods below.
    ''' </summary>
    Private m_model As CModel
    ''' <summary>
    ''' Keys are upper-cased names. ProcessInput and SetupStandardMaterials add entries, and
    ''' GetReferencedMaterials looks them up using the element's material name exactly as stored.
    ''' </summary>
    Private m_materials As Dictionary(Of String, CMaterialBase)

    'Standard materials
    Private Const m_STD_MATERIAL_STEEL As String = "STEEL"
    ''' <summary>
    ''' These three names double as dictionary keys and as the only names ProcessInput lets an ISO
    ''' block reuse without failing.
    ''' </summary>
    Private Const m_STD_MATERIAL_CONCRETE As String = "CONCRETE"
    Private Const m_STD_MATERIAL_ALUMINUM As String = "ALUMINUM"

    ''' <summary>
    ''' Standard materials are seeded here, before any input is parsed, so that ProcessInput finds
    ''' the three standard names already present.
    ''' </summary>
    Public Sub New(ByVal model As CModel)
        m_model = model
        m_materials = New Dictionary(Of String, CMaterialBase)
        Call SetupStandardMaterials()
    End Sub

    ''' <summary>
    ''' Returns the live dictionary rather than a copy, so a caller's additions or removals change
    ''' this library directly.
    ''' </summary>
    Public ReadOnly Property Materials As Dictionary(Of String, CMaterialBase)
        Get
            Return m_materials
        End Get
    End Property

    ''' <summary>
    ''' The name is upper-cased to match how keys are stored, so "steel" and "Steel" both find
    ''' STEEL. A Nothing name throws when ToUpper is called on it.
    ''' </summary>
    Public Function HasMaterial(ByVal name As String) As Boolean
        Return m_materials.ContainsKey(name.ToUpper)

    End Function

    ''' <summary>
    ''' Returns a new dictionary of the materials referenced by elements, keyed by material name,
    ''' and reports through zeroMaterialCount how many elements carry no material name. It changes
    ''' element.MaterialName for elements with flexi properties, so a later call sees the renamed
    ''' materials.
    ''' </summary>
    Public Function GetReferencedMaterials(ByRef zeroMaterialCount As Integer) As Dictionary(Of String, CMaterialBase)

        Dim refMaterials As New Dictionary(Of String, CMaterialBase)
        Dim suffixCount As Integer

        ' Both counters start at zero on every call, so suffix numbering restarts with each call.
        suffixCount = 0
        zeroMaterialCount = 0

        For Each element As CElement In m_model.Elements.Values

            ' Elements without a material name are neither looked up nor collected; they only
            ' raise zeroMaterialCount.
            If element.MaterialName <> Nothing Then

                'Standard material
                If Not element.HasFlexiProperties Then

                    ' The first element that references a material adds the library's own object
                    ' under that name, and later elements with the same name add nothing more.
                    If Not refMaterials.ContainsKey(element.MaterialName) Then
                        refMaterials.Add(element.MaterialName, m_materials(element.MaterialName))
                    End If

                Else

                    'Material with flexi.properties

                    Select Case m_materials(element.MaterialName).Type

                        Case CMaterialBase.MaterialTypes.Isotropic

                            ' The isotropic library entry is cloned so that per-element overrides
                            ' never alter the shared material that other elements reference.
                            Dim flexiMaterial As CMaterialIsotropic = DirectCast(m_materials(element.MaterialName), CMaterialIsotropic).Clone
                            Dim renamedMaterial As CMaterialBase

                            ' Every FlexiPropertyItems value is visited, but only the items the
                            ' element actually has overwrite the cloned value. The rest keep the
                            ' library material's values.
                            For Each flexiItem As CElement.FlexiPropertyItems In [Enum].GetValues(GetType(CElement.FlexiPropertyItems))

                                If element.HasFlexiProperty(flexiItem) Then

                                    Select Case flexiItem

                                        Case CElement.FlexiPropertyItems.EModulus
                                            flexiMaterial.E = element(flexiItem)

                                        Case CElement.FlexiPropertyItems.GModulus
                                            flexiMaterial.G = element(flexiItem)

                                        Case CElement.FlexiPropertyItems.Poisson
                                            flexiMaterial.Poisson = element(flexiItem)

                                        Case CElement.FlexiPropertyItems.Density
                                            flexiMaterial.Density = element(flexiItem)

                                        Case CElement.FlexiPropertyItems.Alpha
                                            flexiMaterial.Alpha = element(flexiItem)

                                        Case CElement.FlexiPropertyItems.CDamp
                                            flexiMaterial.CDamp = element(flexiItem)

                                    End Select

                                End If

                            Next

                            ' Reset for each element so a match found for an earlier element
                            ' cannot leak into this one.
                            renamedMaterial = Nothing

                            'Check if a renamed material equal to the current one exist
                            For Each material In refMaterials.Values
                                ' Equals ignores Name and requires exact equality of every numeric
                                ' property. An override that produces values identical to an
                                ' already collected material, including an unmodified base
                                ' material, therefore reuses that material instead of creating a
                                ' copy. An orthotropic entry never matches, because its Equals
                                ' rejects an isotropic argument.
                                If material.Equals(flexiMaterial) Then
                                    renamedMaterial = material
                                    Exit For
                                End If
                            Next

                            'Does a renamed material equal to the current exist? -> Rename element
                            If Not renamedMaterial Is Nothing Then
                                ' The element is pointed at the existing equal material, and the
                                ' clone is discarded.
                                element.MaterialName = renamedMaterial.Name

                            Else
                                '... No. Save curr.material using a renamed material
                                'Create new name. Originally given name + _restNr. Ex crmat_1_1
                                Dim materialName As String

                                ' suffixCount is shared by all materials in one call, so suffixes
                                ' keep rising across materials. For example, crmat_1 becomes
                                ' crmat_1_1 and a later distinct copy of another material becomes
                                ' other_2. The loop skips suffixes already taken.
                                Do
                                    suffixCount += 1
                                    materialName = flexiMaterial.Name & "_" & suffixCount.ToString
                                Loop While refMaterials.ContainsKey(materialName)

                                ' The clone still carries the base material's name until this
                                ' point, which is why the suffix is built from flexiMaterial.Name.
                                ' For example, the first distinct override of STEEL becomes
                                ' STEEL_1.
                                flexiMaterial.Name = materialName
                                refMaterials.Add(flexiMaterial.Name, flexiMaterial)
                                ' The element now references the suffixed name, which exists only
                                ' in the returned dictionary and not in m_materials.
                                element.MaterialName = flexiMaterial.Name

                            End If

                        Case CMaterialBase.MaterialTypes.OrthoTropic

                    End Select

                End If

            Else
                ' Counted, not treated as an error; the caller decides what to do with the total.
                zeroMaterialCount += 1
            End If

        Next

        Return refMaterials

    End Function

    ''' <summary>
    ''' Reads material blocks from the record list and adds them to the library. It returns
    ''' ParseFailed on the first duplicate name that is not allowed, leaving materials parsed before
    ''' that point in the dictionary. Otherwise it returns ParseOK.
    ''' </summary>
    Public Function ProcessInput(ByVal records As List(Of String)) As CParser.ParsingOutcomeTypes

        ' The first and last records are never examined. Inside the loop the index is moved
        ' forward by the property readers, so the loop variable advances past records they have
        ' consumed.
        For index As Integer = 1 To records.Count - 2

            If Not m_model.Parser.ParseUtilities.IsCommentOrBlankRecord(records(index)) Then

                ' Tokens are split on single spaces, so the records are expected to be
                ' single-space separated; consecutive spaces would yield empty tokens in the
                ' positions read below.
                Dim tokens() As String = Split(records(index), " ")

                ' The block keyword may appear anywhere within the first token, whereas the
                ' property keywords below must start the token.
                If InStr(1, tokens(0), "ISO") > 0 Then

                    'Read isotropic material
                    Dim materialName As String = m_model.WashGenieName(tokens(1), "[A-Za-z0-9_@]", "_")

                    ' Tracks whether the object must be added at the end. A reused standard object
                    ' is already in the dictionary and would make Add throw.
                    Dim isNewMaterial As Boolean = False
                    Dim genieMaterial As CMaterialIsotropic

                    ' Only a name not yet in the library gets a fresh object. An existing name is
                    ' acceptable only if it is one of the three standard materials.
                    If Not m_materials.ContainsKey(materialName.ToUpper) Then
                        genieMaterial = New CMaterialIsotropic
                        isNewMaterial = True
                    Else

                        'Exist and must not be changed
                        Select Case materialName.ToUpper

                            ' The existing standard object is reused and filled in place below, so
                            ' its values are reset and then replaced by the block's values.
                            Case m_STD_MATERIAL_STEEL
                                genieMaterial = m_materials(m_STD_MATERIAL_STEEL)

                            Case m_STD_MATERIAL_CONCRETE
                                genieMaterial = m_materials(m_STD_MATERIAL_CONCRETE)

                            Case m_STD_MATERIAL_ALUMINUM
                                genieMaterial = m_materials(m_STD_MATERIAL_ALUMINUM)

                            Case Else
                                ' Any other repeated material name aborts the whole parse.
                                Return CParser.ParsingOutcomeTypes.ParseFailed

                        End Select

                    End If

                    ' Defaults are set before reading the block. G = -1 marks that no shear
                    ' modulus has been given yet, so the formula after the loop can fill it in. E
                    ' and Poisson are not reset here.
                    With genieMaterial
                        .Name = materialName.ToUpper
                        .G = -1
                        .Density = 0
                        .Alpha = 0
                        .CDamp = 0

                        ' Each record the reader inspects advances the outer index. On an
                        ' unrecognised keyword the index steps back one and the reader stops, so
                        ' the outer loop's Next lands on that record and processes it as a new
                        ' block. For example, with ISO at record 3, E at 4, POI at 5 and ISO at 6,
                        ' the index becomes 6, drops back to 5, and Next moves it to 6.
                        For index2 As Integer = index + 1 To records.Count - 2

                            index += 1

                            If Not m_model.Parser.ParseUtilities.IsCommentOrBlankRecord(records(index2)) Then

                                tokens = Split(records(index2), " ")

                                ' Keywords are matched only by their leading letters, and the
                                ' first matching branch wins, so "ELASTIC" is read as E and
                                ' "DENSITY" as DEN. Every property record needs at least a second
                                ' token.
                                If InStr(1, tokens(0), "E") = 1 Then
                                    .E = m_model.UnitManager.StressIn(tokens(1))

                                ElseIf InStr(1, tokens(0), "G") = 1 Then
                                    .G = m_model.UnitManager.StressIn(tokens(1))

                                ElseIf InStr(1, tokens(0), "POI") = 1 Then
                                    ' The token is converted implicitly to Single without unit
                                    ' conversion, and a non-numeric token throws.
                                    .Poisson = tokens(1)

                                ElseIf InStr(1, tokens(0), "DEN") = 1 Then
                                    .Density = m_model.UnitManager.DensityIn(tokens(1))

                                ElseIf InStr(1, tokens(0), "ALP") = 1 Then
                                    .Alpha = tokens(1)

                                ElseIf InStr(1, tokens(0), "DAM") = 1 Then
                                    .CDamp = tokens(1)

                                ElseIf InStr(1, tokens(0), "TYP") = 1 Then
                                    'Ignore


                                ElseIf InStr(1, tokens(0), "STR") = 1 Then

                                    ' Only a yield value given as "STR FY value" is used; other
                                    ' STR records are read but change nothing.
                                    If tokens(1) = "FY" Then
                                        .Yield = m_model.UnitManager.StressIn(tokens(2))
                                    End If

                                Else

                                    ' Steps back so that the record which ended this block is
                                    ' parsed by the outer loop.
                                    index -= 1
                                    Exit For

                                End If
                            End If

                        Next

                        'Set G if it has not been given
                        If .G < 0 Then
                            ' Uses G = E / (2(1 + Poisson)). For example, E = 2.05E11 with Poisson
                            ' 0.3 gives about 7.885E10. If no POI record was read for a new
                            ' material, Poisson is still 0 and G becomes E / 2.
                            .G = 0.5F * .E / (1 + .Poisson)
                        End If

                    End With

                    ' Standard materials reused in place are skipped here because their key
                    ' already exists.
                    If isNewMaterial Then
                        m_materials.Add(materialName.ToUpper, genieMaterial)
                    End If

                ElseIf InStr(1, tokens(0), "2DO") > 0 Then

                    'Read orthotropic material
                    Dim materialName As String = m_model.WashGenieName(tokens(1), "[A-Za-z0-9_@]", "_")

                    ' Unlike ISO blocks, an orthotropic block fails on any existing name, standard
                    ' names included.
                    If Not m_materials.ContainsKey(materialName.ToUpper) Then

                        Dim genieMaterial As New CMaterialOrthotropic

                        With genieMaterial
                            .Name = materialName.ToUpper
                            ' -1 marks that no shear modulus has been given yet, so the fallback
                            ' after the loop can tell whether it must derive one.
                            .G_XY_SHEAR = -1
                            .Density = 0
                            .Alpha_X = 0
                            .Alpha_Y = 0
                            .CDamp = 0

                            ' Same record-consuming scheme as the isotropic reader: each inspected
                            ' record advances the outer index, and an unrecognised keyword steps
                            ' it back by one.
                            For index2 As Integer = index + 1 To records.Count - 2

                                index += 1

                                If Not m_model.Parser.ParseUtilities.IsCommentOrBlankRecord(records(index2)) Then

                                    tokens = Split(records(index2), " ")

                                    If InStr(1, tokens(0), "E") = 1 Then

                                        ' Two tokens give equal moduli in X and Y, and three give
                                        ' separate values. Any other token count leaves both
                                        ' moduli unchanged.
                                        Select Case tokens.Length

                                            Case 2
                                                .E_X = m_model.UnitManager.StressIn(tokens(1))
                                                .E_Y = .E_X

                                            Case 3
                                                .E_X = m_model.UnitManager.StressIn(tokens(1))
                                                .E_Y = m_model.UnitManager.StressIn(tokens(2))

                                        End Select


                                    ElseIf InStr(1, tokens(0), "G") = 1 Then

                                        ' One value sets all three shear moduli. Two values set XY
                                        ' and YZ, and XZ copies XY. Three values set each modulus
                                        ' separately.
                                        Select Case tokens.Length

                                            Case 2
                                                .G_XY_SHEAR = m_model.UnitManager.StressIn(tokens(1))
                                                .G_YZ_SHEAR = .G_XY_SHEAR
                                                .G_XZ_SHEAR = .G_XY_SHEAR

                                            Case 3
                                                .G_XY_SHEAR = m_model.UnitManager.StressIn(tokens(1))
                                                .G_YZ_SHEAR = m_model.UnitManager.StressIn(tokens(2))
                                                .G_XZ_SHEAR = .G_XY_SHEAR

                                            Case 4
                                                .G_XY_SHEAR = m_model.UnitManager.StressIn(tokens(1))
                                                .G_YZ_SHEAR = m_model.UnitManager.StressIn(tokens(2))
                                                .G_XZ_SHEAR = m_model.UnitManager.StressIn(tokens(3))

                                        End Select

                                    ElseIf InStr(1, tokens(0), "POI") = 1 Then
                                        .Poisson = tokens(1)

                                    ElseIf InStr(1, tokens(0), "DEN") = 1 Then
                                        .Density = m_model.UnitManager.DensityIn(tokens(1))

                                    ElseIf InStr(1, tokens(0), "ALP") = 1 Then

                                        ' One value applies to both directions, and two values
                                        ' give separate X and Y values. Other token counts leave
                                        ' them unchanged.
                                        Select Case tokens.Length

                                            Case 2
                                                .Alpha_X = tokens(1)
                                                .Alpha_Y = .Alpha_X

                                            Case 3
                                                .Alpha_X = tokens(1)
                                                .Alpha_Y = tokens(2)

                                        End Select

                                    ElseIf InStr(1, tokens(0), "DAM") = 1 OrElse InStr(1, tokens(0), "CDA") = 1 Then
                                        .CDamp = tokens(1)

                                    ElseIf InStr(1, tokens(0), "TYP") = 1 Then
                                        'Do nothing


                                    ElseIf InStr(1, tokens(0), "STR") = 1 Then
                                        'Do nothing

                                    Else

                                        ' Steps back so that the record which ended this block is
                                        ' parsed by the outer loop.
                                        index -= 1
                                        Exit For

                                    End If

                                End If

                            Next

                            ' If no G record was read, all three shear moduli are derived from E_X
                            ' alone, using the same formula as for isotropic materials.
                            If .G_XY_SHEAR < 0 Then

                                .G_XY_SHEAR = 0.5F * .E_X / (1 + .Poisson)
                                .G_YZ_SHEAR = .G_XY_SHEAR
                                .G_XZ_SHEAR = .G_XY_SHEAR

                            End If

                        End With

                        m_materials.Add(materialName.ToUpper, genieMaterial)

                    Else
                        ' A repeated orthotropic name stops parsing with failure.
                        Return CParser.ParsingOutcomeTypes.ParseFailed
                    End If

                End If

            End If

        Next

        ' Reached only when every block's name was either new or an allowed standard name.
        Return CParser.ParsingOutcomeTypes.ParseOK

    End Function

    ''' <summary>
    ''' Creates the three standard isotropic materials under their constant names. Each G is derived
    ''' from E and Poisson rather than stored, so it is consistent with the ISO fallback formula.
    ''' </summary>
    Private Sub SetupStandardMaterials()

        'Steel
        Dim steelMaterial As New CMaterialIsotropic
        With steelMaterial
            .Name = CMaterials.m_STD_MATERIAL_STEEL
            .E = 205000000000.0
            .Poisson = 0.3
            .Density = 7833.412651
            .Alpha = 0.000012
            .CDamp = 0.03
            ' For steel this gives 0.5 × 2.05E11 / 1.3, which is about 7.885E10.
            .G = 0.5F * .E / (1 + .Poisson)

        End With
        m_materials.Add(CMaterials.m_STD_MATERIAL_STEEL, steelMaterial)

        'Concrete
        Dim concreteMaterial As New CMaterialIsotropic
        With concreteMaterial
            .Name = CMaterials.m_STD_MATERIAL_CONCRETE
            .E = 21718456000.0
            .Poisson = 0.17
            .Density = 2402.615721
            .Alpha = 0.00001
            .CDamp = 0.05
            .G = 0.5F * .E / (1 + .Poisson)

        End With
        m_materials.Add(CMaterials.m_STD_MATERIAL_CONCRETE, concreteMaterial)

        'Aluminum
        Dim aluminumMaterial As New CMaterialIsotropic
        With aluminumMaterial
            .Name = CMaterials.m_STD_MATERIAL_ALUMINUM
            .E = 68947575000.0
            .Poisson = 0.33
            .Density = 2712.630636
            .Alpha = 0.000023
            .CDamp = 0.03
            .G = 0.5F * .E / (1 + .Poisson)

        End With
        m_materials.Add(CMaterials.m_STD_MATERIAL_ALUMINUM, aluminumMaterial)

    End Sub

End Class

''' <summary>
''' Base class for library entries. Each subclass constructor sets Type, which
''' GetReferencedMaterials switches on before casting to the concrete class.
''' </summary>
Public MustInherit Class CMaterialBase

    Public Enum MaterialTypes
        Isotropic = 1
        OrthoTropic = 2
    End Enum

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get

        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _Type As MaterialTypes
    Public Property Type() As MaterialTypes
        Get
            Return _Type
        End Get
        Set(value As MaterialTypes)
            _Type = value
        End Set
    End Property

    ''' <summary>
    ''' When the flag is set, subclasses produce their Genie-style text; otherwise they produce a
    ''' labelled, human-readable summary.
    ''' </summary>
    Public MustOverride Function Formatted(Optional ByVal boolFormatGenieMaterial As Boolean = False) As String

End Class

''' <summary>
''' Isotropic material held as Single values. Clone and the value-based Equals support the override
''' handling in GetReferencedMaterials.
''' </summary>
Public Class CMaterialIsotropic
    Inherits CMaterialBase

    Private _E As Single
    Public Property E() As Single
        Get
            Return _E
        End Get
        Set(ByVal value As Single)
            _E = value
        End Set
    End Property

    Private _G As Single
    Public Property G() As Single
        Get
            Return _G
        End Get
        Set(ByVal value As Single)
            _G = value
        End Set
    End Property

    Private _Poisson As Single
    Public Property Poisson() As Single
        Get
            Return _Poisson
        End Get
        Set(ByVal value As Single)
            _Poisson = value
        End Set
    End Property

    Private _Density As Single
    Public Property Density() As Single
        Get
            Return _Density
        End Get
        Set(ByVal value As Single)
            _Density = value
        End Set
    End Property

    Private _Alpha As Single
    Public Property Alpha() As Single
        Get
            Return _Alpha
        End Get
        Set(ByVal value As Single)
            _Alpha = value
        End Set
    End Property

    Private _CDamp As Single
    Public Property CDamp() As Single
        Get
            Return _CDamp
        End Get
        Set(ByVal value As Single)
            _CDamp = value
        End Set
    End Property

    ''' <summary>
    ''' Indexes the six numeric properties for GetMaterialProperty. Yield has no entry.
    ''' </summary>
    Public Enum PropertyItems
        EModulus = 1
        GModulus = 2
        Poisson = 3
        Density = 4
        Alpha = 5
        CDamp = 6
    End Enum

    Private _Yield As Single
    Public Property Yield As Single
        Get
            Return _Yield
        End Get
        Set(value As Single)
            _Yield = value
        End Set
    End Property

    ''' <summary>
    ''' Sets Type so that callers switching on CMaterialBase.Type treat this object as isotropic,
    ''' and gives Yield a default that only an STR FY record replaces.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        MyBase.Type = MaterialTypes.Isotropic
        Me.Yield = 355000000.0F

    End Sub

    ''' <summary>
    ''' Builds a separate object with the same name and values, so later changes to the copy do not
    ''' reach the original.
    ''' </summary>
    Public Function Clone() As CMaterialIsotropic

        Dim newMat As New CMaterialIsotropic

        With newMat
            .Name = Me.Name
            .E = Me.E
            .G = Me.G
            .Poisson = Me.Poisson
            .Density = Me.Density
            .Alpha = Me.Alpha
            .CDamp = Me.CDamp
            .Yield = Me.Yield

        End With

        Return newMat

    End Function


    ''' <summary>
    ''' Compares only the numeric properties, exactly, and ignores Name and Yield. An obj that is
    ''' Nothing or not a CMaterialIsotropic compares unequal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

        ' TryCast yields Nothing for a Nothing argument or any other type, which the first test
        ' turns into False.
        Dim material_ISO As CMaterialIsotropic = TryCast(obj, CMaterialIsotropic)

        If material_ISO Is Nothing OrElse material_ISO.E <> Me.E OrElse material_ISO.G <> Me.G OrElse material_ISO.Poisson <> Me.Poisson OrElse _
            material_ISO.Density <> Me.Density OrElse material_ISO.Alpha <> Me.Alpha OrElse material_ISO.CDamp <> Me.CDamp Then
            Return False
        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' Both outputs use the current culture's number formatting.
    ''' </summary>
    Public Overrides Function Formatted(Optional ByVal boolFormatGenieMaterial As Boolean = False) As String

        Dim sb As New StringBuilder

        If boolFormatGenieMaterial Then

            ' Writes the values in the order yield, density, E, Poisson, alpha and damping. G is
            ' not included in this form.
            sb.Append("Material(")

            sb.Append(Me.Yield.ToString)
            sb.Append(", ")

            sb.Append(Me.Density.ToString)
            sb.Append(", ")

            sb.Append(Me.E.ToString)
            sb.Append(", ")

            sb.Append(Me.Poisson.ToString)
            sb.Append(", ")

            sb.Append(Me.Alpha.ToString)
            sb.Append(", ")

            sb.Append(Me.CDamp.ToString)
            sb.Append(")")

        Else
            ' Uses scientific notation with four decimals; for example, steel's E appears as
            ' 2.0500E+011. Poisson uses two fixed decimals.
            sb.Append("E:")
            sb.Append(Me.E.ToString("E4"))
            sb.Append(", ")

            sb.Append("G:")
            sb.Append(Me.G.ToString("E4"))
            sb.Append(", ")

            sb.Append("Poisson:")
            sb.Append(Me.Poisson.ToString("F2"))
            sb.Append(", ")

            sb.Append("Density:")
            sb.Append(Me.Density.ToString("E4"))
            sb.Append(", ")

            sb.Append("Alpha:")
            sb.Append(Me.Alpha.ToString("E4"))
            sb.Append(", ")

            sb.Append("CDamp:")
            sb.Append(Me.CDamp.ToString("E4"))

        End If


        Return sb.ToString

    End Function

    ''' <summary>
    ''' Maps each enum member to its property.
    ''' </summary>
    Public Function GetMaterialProperty(ByVal propertyItem As PropertyItems) As Single

        Select Case propertyItem
            Case PropertyItems.EModulus : Return Me.E
            Case PropertyItems.GModulus : Return Me.G
            Case PropertyItems.Poisson : Return Me.Poisson
            Case PropertyItems.Density : Return Me.Density
            Case PropertyItems.Alpha : Return Me.Alpha
            Case PropertyItems.CDamp : Return Me.CDamp
            Case Else
                ' Reached only for a value that was cast from an integer outside 1 to 6.
                Throw New Exception("CMaterialIsotropic.GetMaterialProperty error: property item " & propertyItem.ToString & " not recognized.")
        End Select

    End Function

End Class

''' <summary>
''' Orthotropic material with separate X and Y moduli and thermal coefficients, three shear moduli,
''' and a single Poisson ratio, density and damping value.
''' </summary>
Public Class CMaterialOrthotropic
    Inherits CMaterialBase

    Private _E_X As Single
    Public Property E_X() As Single
        Get
            Return _E_X
        End Get
        Set(ByVal value As Single)
            _E_X = value
        End Set
    End Property

    Private _E_Y As Single
    Public Property E_Y() As Single
        Get
            Return _E_Y
        End Get
        Set(ByVal value As Single)
            _E_Y = value
        End Set
    End Property

    Private _G_XY_SHEAR As Single
    Public Property G_XY_SHEAR() As Single
        Get
            Return _G_XY_SHEAR
        End Get
        Set(ByVal value As Single)
            _G_XY_SHEAR = value
        End Set
    End Property

    Private _G_YZ_SHEAR As Single
    Public Property G_YZ_SHEAR() As Single
        Get
            Return _G_YZ_SHEAR
        End Get
        Set(ByVal value As Single)
            _G_YZ_SHEAR = value
        End Set
    End Property

    Private _G_XZ_SHEAR As Single
    Public Property G_XZ_SHEAR() As Single
        Get
            Return _G_XZ_SHEAR
        End Get
        Set(ByVal value As Single)
            _G_XZ_SHEAR = value
        End Set
    End Property


    Private _Poisson As Single
    Public Property Poisson() As Single
        Get
            Return _Poisson
        End Get
        Set(ByVal value As Single)
            _Poisson = value
        End Set
    End Property

    Private _Density As Single
    Public Property Density() As Single
        Get
            Return _Density
        End Get
        Set(ByVal value As Single)
            _Density = value
        End Set
    End Property

    Private _Alpha_X As Single
    Public Property Alpha_X() As Single
        Get
            Return _Alpha_X
        End Get
        Set(ByVal value As Single)
            _Alpha_X = value
        End Set
    End Property

    Private _Alpha_Y As Single
    Public Property Alpha_Y() As Single
        Get
            Return _Alpha_Y
        End Get
        Set(ByVal value As Single)
            _Alpha_Y = value
        End Set
    End Property


    Private _CDamp As Single
    Public Property CDamp() As Single
        Get
            Return _CDamp
        End Get
        Set(ByVal value As Single)
            _CDamp = value
        End Set
    End Property

    ''' <summary>
    ''' Indexes the ten numeric properties for GetMaterialProperty. YIELD has no entry.
    ''' </summary>
    Public Enum PropertyItems
        EXModulus = 1
        EYModulus = 2
        GXYModulus = 3
        GYZModulus = 4
        GXZModulus = 5
        Poisson = 6
        Density = 7
        AlphaX = 8
        AlphaY = 9
        CDamp = 10
    End Enum

    Private _YIELD As Single
    Public Property YIELD As Single
        Get
            Return _YIELD
        End Get
        Set(value As Single)
            _YIELD = value
        End Set
    End Property

    ''' <summary>
    ''' Sets Type so that GetReferencedMaterials treats this object as orthotropic, and gives YIELD
    ''' its default value.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.YIELD = 355000000.0F
        MyBase.Type = CMaterialBase.MaterialTypes.OrthoTropic

    End Sub

    ''' <summary>
    ''' Copies the name and the ten numeric properties into a new object; the copy's YIELD is the
    ''' constructor default.
    ''' </summary>
    Public Function Clone() As CMaterialOrthotropic

        Dim newMat As New CMaterialOrthotropic
        With newMat
            .Name = Me.Name
            .E_X = Me.E_X
            .E_Y = Me.E_Y
            .G_XY_SHEAR = Me.G_XY_SHEAR
            .G_YZ_SHEAR = Me.G_YZ_SHEAR
            .G_XZ_SHEAR = Me.G_XZ_SHEAR
            .Poisson = Me.Poisson
            .Density = Me.Density
            .Alpha_X = Me.Alpha_X
            .Alpha_Y = Me.Alpha_Y
            .CDamp = Me.CDamp

        End With

        Return newMat

    End Function


    ''' <summary>
    ''' Compares only the numeric properties, exactly, and ignores Name and YIELD. An obj that is
    ''' Nothing or not a CMaterialOrthotropic compares unequal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

        ' An argument that is Nothing or not orthotropic is unequal, which includes every
        ' isotropic material.
        Dim material_2DO As CMaterialOrthotropic = TryCast(obj, CMaterialOrthotropic)
        If material_2DO Is Nothing Then Return False

        With material_2DO

            If .E_X <> Me.E_X OrElse .E_Y <> Me.E_Y OrElse .G_XY_SHEAR <> Me.G_XY_SHEAR OrElse .G_YZ_SHEAR <> Me.G_YZ_SHEAR OrElse .G_XZ_SHEAR <> Me.G_XZ_SHEAR OrElse .Poisson <> Me.Poisson OrElse _
                .Density <> Me.Density OrElse .Alpha_X <> Me.Alpha_X OrElse .Alpha_Y <> Me.Alpha_Y OrElse .CDamp <> Me.CDamp Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

    Public Overrides Function Formatted(Optional boolFormatGenieMaterial As Boolean = False) As String

        Dim sb As New StringBuilder

        If boolFormatGenieMaterial Then

            sb.Append("Orthotropic material not implemented!")

        Else
            ' Each modulus, thermal coefficient and damping value is written in four-decimal
            ' scientific notation, and Poisson with two fixed decimals, in a labelled,
            ' comma-separated list.
            sb.Append("E_X:")
            sb.Append(Me.E_X.ToString("E4"))
            sb.Append(", ")

            sb.Append("E_Y:")
            sb.Append(Me.E_Y.ToString("E4"))
            sb.Append(", ")

            sb.Append("G_XY_SHEAR:")
            sb.Append(Me.G_XY_SHEAR.ToString("E4"))
            sb.Append(", ")

            sb.Append("G_YZ_SHEAR:")
            sb.Append(Me.G_YZ_SHEAR.ToString("E4"))
            sb.Append(", ")

            sb.Append("G_XZ_SHEAR:")
            sb.Append(Me.G_XZ_SHEAR.ToString("E4"))
            sb.Append(", ")

            sb.Append("Poisson:")
            sb.Append(Me.Poisson.ToString("F2"))
            sb.Append(", ")

            sb.Append("Density:")
            sb.Append(Me.Density.ToString("E4"))
            sb.Append(", ")

            sb.Append("Alpha_X:")
            sb.Append(Me.Alpha_X.ToString("E4"))
            sb.Append(", ")

            sb.Append("Alpha_Y:")
            sb.Append(Me.Alpha_Y.ToString("E4"))
            sb.Append(", ")

            sb.Append("CDamp:")
            sb.Append(Me.CDamp.ToString("E4"))

        End If

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Maps each enum member to its property, and throws for integers cast outside 1 to 10.
    ''' </summary>
    Public Function GetMaterialProperty(ByVal propertyItem As PropertyItems) As Single

        Select Case propertyItem
            Case PropertyItems.EXModulus : Return Me.E_X
            Case PropertyItems.EYModulus : Return Me.E_Y
            Case PropertyItems.GXYModulus : Return Me.G_XY_SHEAR
            Case PropertyItems.GYZModulus : Return Me.G_YZ_SHEAR
            Case PropertyItems.GXZModulus : Return Me.G_XZ_SHEAR
            Case PropertyItems.Poisson : Return Me.Poisson
            Case PropertyItems.Density : Return Me.Density
            Case PropertyItems.AlphaX : Return Me.Alpha_X
            Case PropertyItems.AlphaY : Return Me.Alpha_Y
            Case PropertyItems.CDamp : Return Me.CDamp
            Case Else
                Throw New Exception("CMaterialOrthotropic.GetMaterialProperty error: property item " & propertyItem.ToString & " not recognized.")
        End Select

    End Function

End Class
