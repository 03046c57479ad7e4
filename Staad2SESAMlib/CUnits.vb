''' <summary>
''' Converts values read in a chosen length and force unit into metres and newtons, and back again.
''' The class keeps a current length unit and force unit, and whenever either changes it recomputes
''' a cached multiplier to SI. Each In function multiplies by a product of these two multipliers,
''' and the matching Out function divides by the same product. The defaults given to the constructor
''' are remembered so that Reset can return to them. The section classes read LengthFactorIn
''' directly and raise it to whatever power they need.
''' </summary>
Public Class CUnits

    ' Units
    Public Enum LengthUnits As Integer
        INCH = 1
        FEET = 2
        CM = 3
        METER = 4
        MMS = 5
        DME = 6
        KM = 7
    End Enum

    Public Enum ForceUnits As Integer
        KIP = 1
        POUND = 2
        KG = 3
        MTON = 4
        NEWTON = 5
        KNS = 6
        MNS = 7
        DNS = 8
    End Enum

    ' Constants
    Public Const GRAVITY As Single = 9.80665


#Region "Units"
    ' Length
    Private Const m_INCH2METER As Single = 0.0254
    Private Const m_FEET2METER As Single = 0.3048
    Private Const m_CM2METER As Single = 0.01
    Private Const m_METER2METER As Single = 1.0
    Private Const m_MMS2METER As Single = 0.001
    Private Const m_DME2METER As Single = 0.1
    Private Const m_KM2METER As Single = 1000.0
    ' Reverse
    Private Const m_METER2INCH As Single = 39.37008
    Private Const m_METER2FEET As Single = 3.28084
    Private Const m_METER2CM As Single = 100.0
    Private Const m_METER2MMS As Single = 999.99994
    Private Const m_METER2DME As Single = 10.0
    Private Const m_METER2KM As Single = 0.001
    ' Force
    Private Const m_KIP2NEWTON As Single = 4448.222
    Private Const m_POUND2NEWTON As Single = 4.448222
    ''' <summary>
    ''' KG input is converted using GRAVITY, so 1 KG becomes 9.80665 N. The MTON factor is 1000
    ''' times that value.
    ''' </summary>
    Private Const m_KG2NEWTON As Single = CUnits.GRAVITY
    Private Const m_MTON2NEWTON As Single = 9806.65
    Private Const m_NEWTON2NEWTON As Single = 1.0
    Private Const m_KNS2NEWTON As Single = 1000.0
    Private Const m_MNS2NEWTON As Single = 1000000.0
    Private Const m_DNS2NEWTON As Single = 10.0
    ' Reverse
    Private Const m_NEWTON2KIP As Single = 2.2480891000000003E-04
    Private Const m_NEWTON2POUND As Single = 0.22480892
    Private Const m_NEWTON2KG As Single = 0.10197162
    Private Const m_NEWTON2MTON As Single = 1.0197161500000001E-04
    Private Const m_NEWTON2KNS As Single = 0.001
    Private Const m_NEWTON2MNS As Single = 1.0E-06
    Private Const m_NEWTON2DNS As Single = 0.1
#End Region

#Region "Fields"
    ' Preserve defaults
    Private m_defaultLengthUnit As LengthUnits
    Private m_defaultForceUnit As ForceUnits

    Private m_currentLengthUnit As LengthUnits
    Private m_currentForceUnit As ForceUnits
    '
    Private m_lengthFactorIn As Single  ' length factor from input (m)
    Private m_forceFactorIn As Single     ' force factor from input (N)
#End Region

#Region "Constructor, Destructor and Reset"
    Public Sub New(Optional ByVal defaultLengthUnit As LengthUnits = LengthUnits.METER, _
                   Optional ByVal defaultForceUnit As ForceUnits = ForceUnits.NEWTON)
        m_defaultLengthUnit = defaultLengthUnit
        m_defaultForceUnit = defaultForceUnit
        ' Reset computes both factors, so they are valid as soon as the object exists.
        Me.Reset()
    End Sub
    Public Sub Reset()
        ' Set length unit to default and calculate factor
        m_currentLengthUnit = m_defaultLengthUnit
        ' The factor has to be recomputed after the unit changes; otherwise LengthFactorIn would
        ' still report the previous unit's multiplier.
        CalculateLengthFactorIn()

        ' Set force unit to default and calculate factor
        m_currentForceUnit = m_defaultForceUnit
        CalculateForceFactorIn()
    End Sub
#End Region

#Region "Length"
    ReadOnly Property LengthFactorIn As Single
        Get
            Return m_lengthFactorIn
        End Get
    End Property

    Property LengthUnit As LengthUnits
        Get
            Return m_currentLengthUnit
        End Get
        Set(ByVal value As LengthUnits)
            m_currentLengthUnit = value
            ' Recomputing the factor inside the setter keeps LengthFactorIn, and every conversion
            ' that uses it, in step with the unit just assigned.
            Me.CalculateLengthFactorIn()
        End Set
    End Property

    Private Sub CalculateLengthFactorIn()
        Select Case m_currentLengthUnit
            Case LengthUnits.INCH : m_lengthFactorIn = CUnits.m_INCH2METER
            Case LengthUnits.FEET : m_lengthFactorIn = CUnits.m_FEET2METER
            Case LengthUnits.CM : m_lengthFactorIn = CUnits.m_CM2METER
            Case LengthUnits.METER : m_lengthFactorIn = CUnits.m_METER2METER
            Case LengthUnits.MMS : m_lengthFactorIn = CUnits.m_MMS2METER
            Case LengthUnits.DME : m_lengthFactorIn = CUnits.m_DME2METER
            Case LengthUnits.KM : m_lengthFactorIn = CUnits.m_KM2METER
            ' Reached only for integer values that are not enum members, such as CType(99,
            ' LengthUnits).
            Case Else
                Throw New Exception("CUnits.CalculateLengthFactorIn error: length unit " & m_currentLengthUnit.ToString & " not recognized.")
        End Select

    End Sub
#End Region

#Region "Force"
    Property ForceUnit As ForceUnits
        Get
            Return m_currentForceUnit
        End Get
        Set(ByVal value As ForceUnits)
            m_currentForceUnit = value
            ' Follows the same pattern as LengthUnit: the force factor is updated as soon as the
            ' unit is set.
            Me.CalculateForceFactorIn()
        End Set
    End Property

    Private Sub CalculateForceFactorIn()
        Select Case m_currentForceUnit
            Case ForceUnits.KIP : m_forceFactorIn = CUnits.m_KIP2NEWTON
            Case ForceUnits.POUND : m_forceFactorIn = CUnits.m_POUND2NEWTON
            Case ForceUnits.KG : m_forceFactorIn = CUnits.m_KG2NEWTON
            Case ForceUnits.MTON : m_forceFactorIn = CUnits.m_MTON2NEWTON
            Case ForceUnits.NEWTON : m_forceFactorIn = CUnits.m_NEWTON2NEWTON
            Case ForceUnits.KNS : m_forceFactorIn = CUnits.m_KNS2NEWTON
            Case ForceUnits.MNS : m_forceFactorIn = CUnits.m_MNS2NEWTON
            Case ForceUnits.DNS : m_forceFactorIn = CUnits.m_DNS2NEWTON
            Case Else
                Throw New Exception("CUnits.CalculateForceFactorIn error: length unit " & m_currentForceUnit.ToString & " not recognized.")
        End Select
    End Sub

    ReadOnly Property ForceFactorIn As Single
        Get
            Return m_forceFactorIn
        End Get
    End Property
#End Region


#Region "Length, Force and others"
    ''' <summary>
    ''' Convert length input to length as SI (meter) unit
    ''' </summary>
    ''' <param name="value">input length value</param>
    ''' <returns>length value in meter</returns>
    Public Function LengthIn(ByVal value As Single) As Single
        Return value * m_lengthFactorIn
    End Function

    Public Function LengthOut(ByVal value As Single) As Single
        ' Inverse of LengthIn: with FEET, 1 m gives 1 / 0.3048 ≈ 3.2808. Every factor is a nonzero
        ' constant, so this never divides by zero.
        Return value / m_lengthFactorIn
    End Function

    ''' <summary>
    ''' Convert force input to force as SI (Newton) unit
    ''' </summary>
    ''' <param name="value">input force value</param>
    ''' <returns>force value in newton</returns>
    Public Function ForceIn(ByVal value As Single) As Single
        Return value * m_forceFactorIn
    End Function

    Public Function ForceOut(ByVal value As Single) As Single
        Return value / m_forceFactorIn
    End Function


    Public Function PressureIn(ByVal value As Single) As Single
        ' The factor is force per length squared. With KNS and CM it is 1000 / 0.0001 = 1e7, so an
        ' input of 2 becomes 2e7 N/m². StressIn uses the identical factor.
        Return value * (m_forceFactorIn / m_lengthFactorIn ^ 2)
    End Function

    Public Function PressureOut(ByVal value As Single) As Single
        Return value / (m_forceFactorIn / m_lengthFactorIn ^ 2)
    End Function


    Public Function StressIn(ByVal value As Single) As Single
        Return value * (m_forceFactorIn / m_lengthFactorIn ^ 2)
    End Function

    Public Function StressOut(ByVal value As Single) As Single
        Return value / (m_forceFactorIn / m_lengthFactorIn ^ 2)
    End Function


    Public Function MomentIn(ByVal value As Single) As Single
        ' The factor is force times length: KIP with FEET gives 4448.222 × 0.3048 ≈ 1355.8 N·m per
        ' input unit.
        Return value * (m_forceFactorIn * m_lengthFactorIn)
    End Function

    Public Function MomentOut(ByVal value As Single) As Single
        Return value / (m_forceFactorIn * m_lengthFactorIn)
    End Function


    Public Function DensityIn(ByVal value As Single) As Single
        ' Dividing by GRAVITY turns a weight per volume into a mass per volume. With KNS and
        ' METER, an input of 78.5 becomes 78500 / 9.80665 ≈ 8004.8.
        Return value * (m_forceFactorIn / m_lengthFactorIn ^ 3 / GRAVITY)
    End Function

    Public Function DensityOut(ByVal value As Single) As Single
        Return value / (m_forceFactorIn / m_lengthFactorIn ^ 3 / GRAVITY)
    End Function


#End Region

    Public ReadOnly Property AreaFactorIn As Single
        Get
            ' These are the same powers the section constructors apply inline: the square here,
            ' and the fourth power in MomentOfInertiaIn.
            Return Me.m_lengthFactorIn ^ 2
        End Get
    End Property

    Public ReadOnly Property MomentOfInertiaIn As Single
        Get
            Return Me.m_lengthFactorIn ^ 4
        End Get
    End Property

End Class
