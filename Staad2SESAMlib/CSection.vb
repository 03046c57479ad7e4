''' <summary>
''' Models beam cross-section profiles and renders each as a Genie section command. Every subclass
''' gets its dimensions in one of two ways. One constructor parses a string array with CSng and
''' scales it by the model's UnitManager.LengthFactorIn: lengths take the factor once, areas take it
''' squared and second moments take it to the fourth power. The other constructor copies values that
''' are already scaled. The base class keeps the section type, the raw name and the owning model,
''' derives the identifier GenieName from the name, and leaves GenieSyntax to each subclass, which
''' builds the command text with a StringBuilder from a subset of its properties.
''' </summary>
Public MustInherit Class CSectionBaseClass

    ''' <summary>
    ''' Fixed at construction and used by GenieName to choose its rule; only Standard takes the
    ''' split-and-reassemble path.
    ''' </summary>
    Private m_type As CSections.SectionTypes
    Private m_model As CModel
    Private m_name As String

    ''' <summary>
    ''' Each subclass returns one command text built from its own dimensions; CSectionStandard
    ''' throws instead of returning.
    ''' </summary>
    Public MustOverride Function GenieSyntax() As String

    Public Sub New(ByVal type As CSections.SectionTypes, ByVal name As String, model As CModel)
        m_type = type
        m_name = name
        m_model = model
    End Sub

    Public ReadOnly Property Type As CSections.SectionTypes
        Get
            Return m_type
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_name
        End Get
    End Property

    ''' <summary>
    ''' Same CModel the constructor received; the array constructors of the subclasses read their
    ''' unit factor from that model argument.
    ''' </summary>
    Public ReadOnly Property Model As CModel
        Get
            Return m_model
        End Get
    End Property

    ''' <summary>
    ''' Both branches turn '.' and '-' into '_'; they differ only in how the '@'-separated segments
    ''' of Name are kept or dropped.
    ''' </summary>
    Public ReadOnly Property GenieName As String
        Get
            Select Case m_type
                Case CSections.SectionTypes.Standard
                    ' Standard names need at least three '@'-separated segments, because splits(1)
                    ' and splits(2) are read unconditionally; fewer raise
                    ' IndexOutOfRangeException.
                    Dim splits() As String = Name.Split("@"c)
                    Dim sb As New Text.StringBuilder
                    ' Keeps at most the first three characters of the leading segment, so 'ABCDE'
                    ' becomes 'ABC' while a shorter segment such as 'AB' is kept whole.
                    If splits(0).Length >= 3 Then
                        sb.Append(splits(0).Substring(0, 3)) ' don't know why, but the first 3 letter are archived and used in adding the material type to the general definitions
                    Else
                        sb.Append(splits(0))
                    End If

                    ' startIdx counts matches, not positions: if index 1 is not TABLE but index 2
                    ' is ST, it still becomes 2, so segment 1 is dropped and ST is kept.
                    Dim startIdx As Integer = 1
                    If splits(1) = "TABLE" Then
                        startIdx += 1
                    End If
                    If splits(2) = "ST" Then
                        startIdx += 1
                    End If
                    ' Worked example: 'ABCDE@TABLE@ST@W8X31' gives startIdx 3, and the loop
                    ' appends only '_W8X31', producing 'ABC_W8X31'.
                    For i As Integer = startIdx To splits.Length - 1
                        sb.Append("_")
                        sb.Append(splits(i))
                    Next
                    ' The replacements run after reassembly, so a final segment 'W8.5' in the
                    ' example above would come out as 'ABC_W8_5'.
                    Return sb.ToString.Replace(".", "_").Replace("-", "_")
                Case Else
                    Return Name.Replace("@", "_").Replace(".", "_").Replace("-", "_")
            End Select
        End Get
    End Property


End Class

''' <summary>
''' Stores only a name and type; no dimensions are held for this kind.
''' </summary>
Public Class CSectionStandard : Inherits CSectionBaseClass
    Public Sub New(model As CModel, name As String)
        MyBase.New(CSections.SectionTypes.Standard, name, model)
    End Sub

    ''' <summary>
    ''' Throws on every call, so code that writes sections must check Type for Standard before
    ''' calling GenieSyntax through a base reference.
    ''' </summary>
    Public Overrides Function GenieSyntax() As String
        Throw New Exception("CSectionStandard.GenieSyntax error: standard section definitions must be handled separately.")
    End Function

End Class

Public Class CSectionWideFlange : Inherits CSectionBaseClass
    ''' <summary>
    ''' inputParams needs at least ten numeric strings in the order AX, D, TW, WF, TF, IZ, IY, IX,
    ''' AY, AZ; a shorter array raises IndexOutOfRangeException, and text CSng cannot convert raises
    ''' InvalidCastException.
    ''' </summary>
    Public Sub New(model As CModel, name As String, inputParams() As String)
        MyBase.New(CSections.SectionTypes.WideFlange, name, model)

        ' The ^ operator yields a Double, which is narrowed back to Single on assignment; with a
        ' factor of 10, an area input of 2 becomes 200.
        AX = CSng(inputParams(0)) * model.UnitManager.LengthFactorIn ^ 2
        D = CSng(inputParams(1)) * model.UnitManager.LengthFactorIn
        TW = CSng(inputParams(2)) * model.UnitManager.LengthFactorIn
        WF = CSng(inputParams(3)) * model.UnitManager.LengthFactorIn
        TF = CSng(inputParams(4)) * model.UnitManager.LengthFactorIn
        ' Second moments take the factor to the fourth power: with a factor of 10, an input of 3
        ' becomes 30000.
        IZ = CSng(inputParams(5)) * model.UnitManager.LengthFactorIn ^ 4
        IY = CSng(inputParams(6)) * model.UnitManager.LengthFactorIn ^ 4
        IX = CSng(inputParams(7)) * model.UnitManager.LengthFactorIn ^ 4
        AY = CSng(inputParams(8)) * model.UnitManager.LengthFactorIn ^ 2
        AZ = CSng(inputParams(9)) * model.UnitManager.LengthFactorIn ^ 2
    End Sub

    ''' <summary>
    ''' Takes values already in model units; unlike the array constructor, nothing is scaled here.
    ''' </summary>
    Public Sub New(model As CModel, name As String, in_ax As Single, in_d As Single, in_tw As Single, in_wf As Single, in_tf As Single, in_iz As Single, in_iy As Single, in_ix As Single, in_ay As Single, in_az As Single)
        MyBase.New(CSections.SectionTypes.WideFlange, name, model)

        AX = in_ax
        D = in_d
        TW = in_tw
        WF = in_wf
        TF = in_tf
        IZ = in_iz
        IY = in_iy
        IX = in_ix
        AY = in_ay
        AZ = in_az
    End Sub

    ''' <summary>
    ''' The command takes only D, WF, TW and TF. Single.ToString follows the current culture, which
    ''' WriteGenieFile sets to the invariant one while it writes.
    ''' </summary>
    Public Overrides Function GenieSyntax() As String
        ' Writes D, WF, TW and TF in that order, so D=300, WF=150, TW=7 and TF=10 give
        ' 'ISection(300, 150, 7, 10)'.
        Dim sb As New Text.StringBuilder
        sb.Append("ISection(")
        sb.Append(D.ToString)
        sb.Append(", ")
        sb.Append(WF.ToString)
        sb.Append(", ")
        sb.Append(TW.ToString)
        sb.Append(", ")
        sb.Append(TF.ToString)
        sb.Append(")")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Auto-properties with public setters, so a dimension changed after construction is what the
    ''' next GenieSyntax call writes.
    ''' </summary>
    Public Property AX() As System.Single
    Public Property D() As System.Single
    Public Property TW() As System.Single
    Public Property WF() As System.Single
    Public Property TF() As System.Single
    Public Property IZ() As System.Single
    Public Property IY() As System.Single
    Public Property IX() As System.Single
    Public Property AY() As System.Single   ' shear area along y-axis    (Sesam x-axis)
    Public Property AZ() As System.Single   ' shear area along z-axis    (Sesam Y-axis)
End Class

Public Class CSectionChannel : Inherits CSectionBaseClass
    ''' <summary>
    ''' Same order as the wide-flange array up to IX, then CZ at index 8, which shifts AY and AZ to
    ''' indexes 9 and 10; at least eleven entries are needed.
    ''' </summary>
    Public Sub New(model As CModel, name As String, inputParams() As String)
        MyBase.New(CSections.SectionTypes.Channel, name, model)
        AX = CSng(inputParams(0)) * model.UnitManager.LengthFactorIn ^ 2
        D = CSng(inputParams(1)) * model.UnitManager.LengthFactorIn
        TW = CSng(inputParams(2)) * model.UnitManager.LengthFactorIn
        WF = CSng(inputParams(3)) * model.UnitManager.LengthFactorIn
        TF = CSng(inputParams(4)) * model.UnitManager.LengthFactorIn
        IZ = CSng(inputParams(5)) * model.UnitManager.LengthFactorIn ^ 4
        IY = CSng(inputParams(6)) * model.UnitManager.LengthFactorIn ^ 4
        IX = CSng(inputParams(7)) * model.UnitManager.LengthFactorIn ^ 4
        ' CZ is a length, so it takes the factor once rather than squared.
        CZ = CSng(inputParams(8)) * model.UnitManager.LengthFactorIn
        AY = CSng(inputParams(9)) * model.UnitManager.LengthFactorIn ^ 2
        AZ = CSng(inputParams(10)) * model.UnitManager.LengthFactorIn ^ 2
    End Sub

    Public Sub New(model As CModel, name As String, in_ax As Single, in_d As Single, in_tw As Single, in_wf As Single, in_tf As Single, in_iz As Single, in_iy As Single, in_ix As Single, in_cz As Single, in_ay As Single, in_az As Single)
        MyBase.New(CSections.SectionTypes.Channel, name, model)

        AX = in_ax
        D = in_d
        TW = in_tw
        WF = in_wf
        TF = in_tf
        IZ = in_iz
        IY = in_iy
        IX = in_ix
        CZ = in_cz
        AY = in_ay
        AZ = in_az
    End Sub

    ''' <summary>
    ''' Uses the same argument order as the wide-flange command (D, WF, TW, TF); CZ, the inertias
    ''' and the shear areas are not written.
    ''' </summary>
    Public Overrides Function GenieSyntax() As String
        Dim sb As New Text.StringBuilder
        sb.Append("ChannelSection(")
        sb.Append(D.ToString)
        sb.Append(", ")
        sb.Append(WF.ToString)
        sb.Append(", ")
        sb.Append(TW.ToString)
        sb.Append(", ")
        sb.Append(TF.ToString)
        sb.Append(")")
        Return sb.ToString
    End Function

    Public Property AX() As System.Single
    Public Property D() As System.Single
    Public Property TW() As System.Single
    Public Property WF() As System.Single
    Public Property TF() As System.Single
    Public Property IZ() As System.Single
    Public Property IY() As System.Single
    Public Property IX() As System.Single
    Public Property CZ() As System.Single
    Public Property AY() As System.Single    ' shear area along y-axis    (Sesam x-axis)
    Public Property AZ() As System.Single    ' shear area along z-axis    (Sesam Y-axis)
End Class

Public Class CSectionAngle : Inherits CSectionBaseClass

    ''' <summary>
    ''' Angle input has six entries (D, WF, TF, R, AY, AZ) and carries no axial area or second
    ''' moments.
    ''' </summary>
    Public Sub New(model As CModel, name As String, inputParams() As String)
        MyBase.New(CSections.SectionTypes.Angle, name, model)
        D = CSng(inputParams(0)) * model.UnitManager.LengthFactorIn
        WF = CSng(inputParams(1)) * model.UnitManager.LengthFactorIn
        TF = CSng(inputParams(2)) * model.UnitManager.LengthFactorIn
        R = CSng(inputParams(3)) * model.UnitManager.LengthFactorIn
        AY = CSng(inputParams(4)) * model.UnitManager.LengthFactorIn ^ 2
        AZ = CSng(inputParams(5)) * model.UnitManager.LengthFactorIn ^ 2
    End Sub

    Public Sub New(model As CModel, name As String, in_d As Single, in_wf As Single, in_tf As Single, in_r As Single, in_ay As Single, in_az As Single)
        MyBase.New(CSections.SectionTypes.Angle, name, model)
        D = in_d
        WF = in_wf
        TF = in_tf
        R = in_r
        AY = in_ay
        AZ = in_az
    End Sub

    ''' <summary>
    ''' TF fills both of the last two arguments, so D=100, WF=75 and TF=8 give 'LSection(100, 75, 8,
    ''' 8)'; R, AY and AZ are not written.
    ''' </summary>
    Public Overrides Function GenieSyntax() As String
        Dim sb As New Text.StringBuilder
        sb.Append("LSection(")
        sb.Append(D.ToString)
        sb.Append(", ")
        sb.Append(WF.ToString)
        sb.Append(", ")
        sb.Append(TF.ToString)
        sb.Append(", ")
        sb.Append(TF.ToString)
        sb.Append(")")
        Return sb.ToString
    End Function

    Public Property D() As System.Single
    Public Property WF() As System.Single
    Public Property TF() As System.Single
    Public Property R() As System.Single
    Public Property AY() As System.Single  ' shear area along y-axis    (Sesam x-axis)
    Public Property AZ() As System.Single  ' shear area along z-axis    (Sesam Y-axis)
End Class

Public Class CSectionDoubleAngle : Inherits CSectionBaseClass
    ''' <summary>
    ''' Needs ten entries in the order D, WF, TF, SP, IZ, IY, IX, CY, AY, AZ.
    ''' </summary>
    Public Sub New(model As CModel, name As String, inputParams() As String)
        MyBase.New(CSections.SectionTypes.DoubleAngle, name, model)
        D = CSng(inputParams(0)) * model.UnitManager.LengthFactorIn
        WF = CSng(inputParams(1)) * model.UnitManager.LengthFactorIn
        TF = CSng(inputParams(2)) * model.UnitManager.LengthFactorIn
        SP = CSng(inputParams(3)) * model.UnitManager.LengthFactorIn
        IZ = CSng(inputParams(4)) * model.UnitManager.LengthFactorIn ^ 4
        IY = CSng(inputParams(5)) * model.UnitManager.LengthFactorIn ^ 4
        IX = CSng(inputParams(6)) * model.UnitManager.LengthFactorIn ^ 4
        CY = CSng(inputParams(7)) * model.UnitManager.LengthFactorIn
        AY = CSng(inputParams(8)) * model.UnitManager.LengthFactorIn ^ 2
        AZ = CSng(inputParams(9)) * model.UnitManager.LengthFactorIn ^ 2
    End Sub

    Public Sub New(model As CModel, name As String, in_d As Single, in_wf As Single, in_tf As Single, in_sp As Single, in_iz As Single, in_iy As Single, in_ix As Single, in_cy As Single, in_ay As Single, in_az As Single)
        MyBase.New(CSections.SectionTypes.DoubleAngle, name, model)
        D = in_d
        WF = in_wf
        TF = in_tf
        SP = in_sp
        IZ = in_iz
        IY = in_iy
        IX = in_ix
        CY = in_cy
        AY = in_ay
        AZ = in_az
    End Sub

    ''' <summary>
    ''' Produces the same text as CSectionAngle.GenieSyntax from D, WF and TF; SP, CY and the
    ''' inertias do not appear in it.
    ''' </summary>
    Public Overrides Function GenieSyntax() As String
        Dim sb As New Text.StringBuilder
        sb.Append("LSection(")
        sb.Append(D.ToString)
        sb.Append(", ")
        sb.Append(WF.ToString)
        sb.Append(", ")
        sb.Append(TF.ToString)
        sb.Append(", ")
        sb.Append(TF.ToString)
        sb.Append(")")
        Return sb.ToString
    End Function


    Public Property D() As System.Single
    Public Property WF() As System.Single
    Public Property TF() As System.Single
    Public Property SP() As System.Single
    Public Property IZ() As System.Single
    Public Property IY() As System.Single
    Public Property IX() As System.Single
    Public Property CY() As System.Single
    Public Property AY() As System.Single  ' shear area along y-axis    (Sesam x-axis)
    Public Property AZ() As System.Single  ' shear area along z-axis    (Sesam Y-axis)
End Class

Public Class CSectionTee : Inherits CSectionBaseClass
    ''' <summary>
    ''' Tee input lists WF and TF before TW, unlike the wide flange where TW comes first; it needs
    ''' eleven entries, with CY at index 8.
    ''' </summary>
    Public Sub New(model As CModel, name As String, inputParams() As String)
        MyBase.New(CSections.SectionTypes.Tee, name, model)
        AX = CSng(inputParams(0)) * model.UnitManager.LengthFactorIn ^ 2
        D = CSng(inputParams(1)) * model.UnitManager.LengthFactorIn
        WF = CSng(inputParams(2)) * model.UnitManager.LengthFactorIn
        TF = CSng(inputParams(3)) * model.UnitManager.LengthFactorIn
        TW = CSng(inputParams(4)) * model.UnitManager.LengthFactorIn
        IZ = CSng(inputParams(5)) * model.UnitManager.LengthFactorIn ^ 4
        IY = CSng(inputParams(6)) * model.UnitManager.LengthFactorIn ^ 4
        IX = CSng(inputParams(7)) * model.UnitManager.LengthFactorIn ^ 4
        CY = CSng(inputParams(8)) * model.UnitManager.LengthFactorIn
        AY = CSng(inputParams(9)) * model.UnitManager.LengthFactorIn ^ 2
        AZ = CSng(inputParams(10)) * model.UnitManager.LengthFactorIn ^ 2
    End Sub

    Public Sub New(model As CModel, name As String, in_ax As Single, in_d As Single, in_wf As Single, in_tf As Single, in_tw As Single, in_iz As Single, in_iy As Single, in_ix As Single, in_cy As Single, in_ay As Single, in_az As Single)
        MyBase.New(CSections.SectionTypes.Tee, name, model)

        AX = in_ax
        D = in_d
        WF = in_wf
        TF = in_tf
        TW = in_tw
        IZ = in_iz
        IY = in_iy
        IX = in_ix
        CY = in_cy
        AY = in_ay
        AZ = in_az
    End Sub

    ''' <summary>
    ''' Writes eight arguments: D, TW, WF, WF / 2, TF, TW and two fixed literals; D=200, TW=8,
    ''' WF=150 and TF=12 give 'UnsymISection(200, 8, 150, 75, 12, 8, 0, 0.001)'.
    ''' </summary>
    Public Overrides Function GenieSyntax() As String
        Dim sb As New Text.StringBuilder
        sb.Append("UnsymISection(")
        sb.Append(D.ToString)
        sb.Append(", ")
        sb.Append(TW.ToString)
        sb.Append(", ")
        sb.Append(WF.ToString)
        sb.Append(", ")
        ' WF / 2 stays a Single; the second ToString acts on the resulting String and returns it
        ' unchanged.
        sb.Append((WF / 2).ToString.ToString)
        sb.Append(", ")
        sb.Append(TF.ToString)
        sb.Append(", ")
        sb.Append(TW.ToString)
        sb.Append(", ")
        ' These two values are written the same for every tee, whatever its dimensions.
        sb.Append((0.0F).ToString)
        sb.Append(", ")
        sb.Append((0.001F).ToString)
        sb.Append(")")
        Return sb.ToString
    End Function

    Public Property AX() As System.Single
    Public Property D() As System.Single
    Public Property WF() As System.Single
    Public Property TF() As System.Single
    Public Property TW() As System.Single
    Public Property IZ() As System.Single
    Public Property IY() As System.Single
    Public Property IX() As System.Single
    Public Property CY() As System.Single
    Public Property AY() As System.Single   ' shear area along y-axis    (Sesam x-axis)
    Public Property AZ() As System.Single   ' shear area along z-axis    (Sesam Y-axis)
End Class

Public Class CSectionPipe : Inherits CSectionBaseClass

    ''' <summary>
    ''' Needs four entries in the order OD, ID, AY, AZ; the diameters are lengths and the shear
    ''' areas take the factor squared.
    ''' </summary>
    Public Sub New(model As CModel, name As String, inputParams() As String)
        MyBase.New(CSections.SectionTypes.Pipe, name, model)
        OD = CSng(inputParams(0)) * model.UnitManager.LengthFactorIn
        ID = CSng(inputParams(1)) * model.UnitManager.LengthFactorIn
        AY = CSng(inputParams(2)) * model.UnitManager.LengthFactorIn ^ 2
        AZ = CSng(inputParams(3)) * model.UnitManager.LengthFactorIn ^ 2
    End Sub

    Public Sub New(model As CModel, name As String, in_od As Single, in_id As Single, in_ay As Single, in_az As Single)
        MyBase.New(CSections.SectionTypes.Pipe, name, model)
        OD = in_od
        ID = in_id
        AY = in_ay
        AZ = in_az
    End Sub

    ''' <summary>
    ''' Writes the outside diameter and a wall thickness derived as half the difference of the
    ''' diameters, so OD=100 and ID=90 give 'PipeSection(100, 5)'.
    ''' </summary>
    Public Overrides Function GenieSyntax() As String
        Dim sb As New Text.StringBuilder
        sb.Append("PipeSection(")
        sb.Append(OD.ToString)
        sb.Append(", ")
        ' Equal diameters give a thickness of 0, and an ID above OD gives a negative value that is
        ' passed through as is.
        sb.Append(((OD - ID) / 2).ToString)
        sb.Append(")")
        Return sb.ToString
    End Function

    Public Property OD() As System.Single
    Public Property ID() As System.Single
    Public Property AY() As System.Single  ' shear area along y-axis    (Sesam x-axis)
    Public Property AZ() As System.Single  ' shear area along z-axis    (Sesam Y-axis)
End Class

Public Class CSectionTube : Inherits CSectionBaseClass
    ''' <summary>
    ''' Needs nine entries in the order AX, D, WF, TF, IZ, IY, IX, AY, AZ; there is no separate web
    ''' thickness.
    ''' </summary>
    Public Sub New(model As CModel, name As String, inputParams() As String)
        MyBase.New(CSections.SectionTypes.Tube, name, model)
        AX = CSng(inputParams(0)) * model.UnitManager.LengthFactorIn ^ 2
        D = CSng(inputParams(1)) * model.UnitManager.LengthFactorIn
        WF = CSng(inputParams(2)) * model.UnitManager.LengthFactorIn
        TF = CSng(inputParams(3)) * model.UnitManager.LengthFactorIn
        IZ = CSng(inputParams(4)) * model.UnitManager.LengthFactorIn ^ 4
        IY = CSng(inputParams(5)) * model.UnitManager.LengthFactorIn ^ 4
        IX = CSng(inputParams(6)) * model.UnitManager.LengthFactorIn ^ 4
        AY = CSng(inputParams(7)) * model.UnitManager.LengthFactorIn ^ 2
        AZ = CSng(inputParams(8)) * model.UnitManager.LengthFactorIn ^ 2
    End Sub

    Public Sub New(model As CModel, name As String, in_ax As Single, in_d As Single, in_wf As Single, in_tf As Single, in_iz As Single, in_iy As Single, in_ix As Single, in_ay As Single, in_az As Single)
        MyBase.New(CSections.SectionTypes.Tube, name, model)
        AX = in_ax
        D = in_d
        WF = in_wf
        TF = in_tf
        IZ = in_iz
        IY = in_iy
        IX = in_ix
        AY = in_ay
        AZ = in_az
    End Sub

    ''' <summary>
    ''' The single thickness TF fills both thickness arguments, so D=200, WF=100 and TF=6 give
    ''' 'BoxSection(200, 100, 6, 6)'.
    ''' </summary>
    Public Overrides Function GenieSyntax() As String
        Dim sb As New Text.StringBuilder
        sb.Append("BoxSection(")
        sb.Append(D.ToString)
        sb.Append(", ")
        sb.Append(WF.ToString)
        sb.Append(", ")
        sb.Append(TF.ToString)
        sb.Append(", ")
        sb.Append(TF.ToString)
        sb.Append(")")
        Return sb.ToString
    End Function

    Public Property AX() As System.Single
    Public Property D() As System.Single
    Public Property WF() As System.Single
    Public Property TF() As System.Single
    Public Property IZ() As System.Single
    Public Property IY() As System.Single
    Public Property IX() As System.Single
    Public Property AY() As System.Single   ' shear area along y-axis    (Sesam x-axis)
    Public Property AZ() As System.Single   ' shear area along z-axis    (Sesam Y-axis)
End Class
