Imports System.Math

Public Structure Point3D

  Dim x As Single
  Dim y As Single
  Dim z As Single

  Sub New(ByVal newX As Single, ByVal newY As Single, ByVal newZ As Single)
    x = newX
    y = newY
    z = newZ
  End Sub

  Public Function Formatted(Optional ByVal frmStr As String = "F2", _
          Optional ByVal boolReturnGenieFormat As Boolean = False) As String
    Dim str As New Text.StringBuilder()
    If Not boolReturnGenieFormat Then
      str.Append(Format(x, frmStr))
      str.Append(",")
      str.Append(Format(y, frmStr))
      str.Append(",")
      str.Append(Format(z, frmStr))
    Else
      str.Append("Point(")
      str.Append(Format(x, frmStr))
      str.Append(",")
      str.Append(Format(y, frmStr))
      str.Append(",")
      str.Append(Format(z, frmStr))
      str.Append(")")
    End If
    Return str.ToString
  End Function

  Public Function IsEmpty(Optional ByVal tol As Single = 0.000001F) As Boolean
    If (Math.Abs(x) <= tol) AndAlso (Math.Abs(y) <= tol) AndAlso (Math.Abs(z) <= tol) Then Return True

    Return False

  End Function
  Public Shared Function MidPoint(ByVal p1 As Point3D, ByVal p2 As Point3D) As Point3D
    Dim mp As New Point3D((p1.x + p2.x) / 2.0F, (p1.y + p2.y) / 2.0F, (p1.z + p2.z) / 2.0F)
    Return mp
  End Function
  Public Function OffsetBy(ByVal dX As Single, ByVal dY As Single, ByVal dZ As Single) As Point3D
    Return New Point3D(x + dX, y + dY, z + dZ)
  End Function
  Public Function OffsetBy(ByVal v As Vector3D) As Point3D
    Return New Point3D(x + v.x, y + v.y, z + v.z)
  End Function
  Public Sub Offset(ByVal dX As Single, ByVal dY As Single, ByVal dZ As Single)
    x += dX
    y += dY
    z += dZ
  End Sub
  Public Sub Offset(ByVal v As Vector3D)
    x += v.x
    y += v.y
    z += v.z
  End Sub
  Public Overloads Function [ToString]() As String
    Return x.ToString & "," & y.ToString & "," & z.ToString
  End Function
  ''' <summary>
  ''' The test is per axis with a strict &lt;, so it describes a box of half-width eps rather than a
  ''' sphere.
  ''' </summary>
  Public Overloads Function Equals(ByRef p As Point3D, Optional ByVal eps As Single = 0.001F) As Boolean
    If (Math.Abs(x - p.x) < eps) AndAlso _
      (Math.Abs(y - p.y) < eps) AndAlso _
      (Math.Abs(z - p.z) < eps) Then
      Return True
    Else
      Return False
    End If
  End Function
  Public Sub Scale(ByVal scalar As Single)
    x *= scalar
    y *= scalar
    z *= scalar
  End Sub
  Public Function Scaled(ByVal scalar As Single) As Point3D
    Return New Point3D(x * scalar, y * scalar, z * scalar)
  End Function
  Public Shared Operator +(ByVal a As Point3D, ByVal b As Point3D) As Point3D
    Dim c As New Point3D(a.x + b.x, a.y + b.y, a.z + b.z)
    Return c
  End Operator
  Public Shared Operator +(ByVal a As Point3D, ByVal b As Vector3D) As Point3D
    Dim c As New Point3D(a.x + b.x, a.y + b.y, a.z + b.z)
    Return c
  End Operator
  Public Shared Operator -(ByVal a As Point3D, ByVal b As Point3D) As Point3D
    Dim c As New Point3D(a.x - b.x, a.y - b.y, a.z - b.z)
    Return c
  End Operator
  Public Shared Operator -(ByVal a As Point3D, ByVal b As Vector3D) As Point3D
    Dim c As New Point3D(a.x - b.x, a.y - b.y, a.z - b.z)
    Return c
  End Operator
  Public Shared Operator *(ByVal a As Point3D, ByVal factor As Single) As Point3D
    Dim c As New Point3D(a.x * factor, a.y * factor, a.z * factor)
    Return c
  End Operator
  Public Shared Operator /(ByVal a As Point3D, ByVal factor As Single) As Point3D
    Dim c As New Point3D(a.x / factor, a.y / factor, a.z / factor)
    Return c
  End Operator
  Public Function ToGL() As Single()
    Dim v(2) As Single
    v(0) = x
    v(1) = y
    v(2) = z
    Return v
  End Function
  Public Function ToGLOffset(ByVal dx As Single, ByVal dy As Single, ByVal dz As Single) As Single()
    Dim v(2) As Single
    v(0) = x + dx
    v(1) = y + dy
    v(2) = z + dz
    Return v
  End Function
  Public Sub Reset()
    x = 0
    y = 0
    z = 0
  End Sub
End Structure
Public Structure Vector3D

  Dim x As Single
  Dim y As Single
  Dim z As Single

  Sub New(ByVal newX As Single, ByVal newY As Single, ByVal newZ As Single, _
            Optional ByVal boolNormalize As Boolean = False)
    x = newX
    y = newY
    z = newZ
    If boolNormalize Then Normalize()
  End Sub
  Sub New(ByVal p1 As Point3D, ByVal p2 As Point3D, _
          Optional ByVal boolNormalize As Boolean = False)
    x = p2.x - p1.x
    y = p2.y - p1.y
    z = p2.z - p1.z
    If boolNormalize Then Normalize()
  End Sub
  Sub New(ByVal v As Vector3D, Optional ByVal boolNormalize As Boolean = False)
    x = v.x
    y = v.y
    z = v.z
    If boolNormalize Then Normalize()
  End Sub
  Public Sub SetVector(ByVal newX As Single, ByVal newY As Single, ByVal newZ As Single)
    x = newX
    y = newY
    z = newZ
  End Sub
  Public Sub SetVector(ByVal v As Vector3D)
    x = v.x
    y = v.y
    z = v.z
  End Sub
  Public Sub SetZero()
    x = 0.0F
    y = 0.0F
    z = 0.0F
  End Sub

  Public Function Formatted(Optional ByVal frmStr As String = "F2", _
                  Optional ByVal boolReturnGenieFormat As Boolean = False) As String
    Dim str As New Text.StringBuilder()
    If Not boolReturnGenieFormat Then
      str.Append(Format(x, frmStr))
      str.Append(",")
      str.Append(Format(y, frmStr))
      str.Append(",")
      str.Append(Format(z, frmStr))
    Else
      str.Append("Vector3d(")
      str.Append(Format(x, frmStr))
      str.Append(",")
      str.Append(Format(y, frmStr))
      str.Append(",")
      str.Append(Format(z, frmStr))
      str.Append(")")
    End If
    Return str.ToString
  End Function

  Public Overloads Function [ToString]() As String
    Return x.ToString & "," & y.ToString & "," & z.ToString
  End Function

  Public Function IsEmpty(Optional ByVal tol As Single = 0.000001F) As Boolean
    If (Math.Abs(x) <= tol) AndAlso (Math.Abs(y) <= tol) AndAlso (Math.Abs(z) <= tol) Then Return True
    Return False
  End Function

  Public Overloads Function Equals(ByRef v As Vector3D, Optional ByVal eps As Single = 0.00001F) As Boolean
    If (Math.Abs(x - v.x) < eps) AndAlso _
      (Math.Abs(y - v.y) < eps) AndAlso (Math.Abs(z - v.z) < eps) Then
      Return True
    Else
      Return False
    End If
  End Function
  ''' <summary>
  ''' Both vectors must be unit vectors, because the dot product is compared with ±1. The result is
  ''' 1 for the same direction, -1 for opposite directions and 0 otherwise.
  ''' </summary>
  Public Function IsParallel(ByVal v As Vector3D, Optional ByVal eps As Single = 0.00001F) As Integer
    Dim c As Single = Me.Dot(v)
    If Math.Abs(Math.Abs(c) - 1.0F) < eps Then
      If Math.Sign(c) > 0 Then Return 1
      Return -1
    End If
    Return 0
  End Function
  Public Sub Flip()
    x = -x
    y = -y
    z = -z
  End Sub
  Public Function Flipped() As Vector3D
    Return New Vector3D(-x, -y, -z)
  End Function
  ''' <summary>
  ''' A zero vector is left unchanged rather than divided by zero.
  ''' </summary>
  Public Sub Normalize()
    Dim length As Single = x * x + y * y + z * z
    If length > 0.0F Then
      length = CSng(Sqrt(length))
      x /= length
      y /= length
      z /= length
    End If
  End Sub
  Public Sub Scale(ByVal scalar As Single)
    x *= scalar
    y *= scalar
    z *= scalar
  End Sub
  Public Function Scaled(ByVal scalar As Single) As Vector3D
    Return New Vector3D(x * scalar, y * scalar, z * scalar)
  End Function
  Public Function Length() As Single
    Return CSng(Sqrt(x * x + y * y + z * z))
  End Function
  Public Function Dot(ByVal v As Vector3D) As Single
    Return x * v.x + y * v.y + z * v.z
  End Function
  Public Shared Function Dot(ByVal v1 As Vector3D, ByVal v2 As Vector3D) As Single
    Return v1.x * v2.x + v1.y * v2.y + v1.z * v2.z
  End Function
  Public Shared Operator +(ByVal a As Vector3D, ByVal b As Vector3D) As Vector3D
    Return New Vector3D(a.x + b.x, a.y + b.y, a.z + b.z)
  End Operator
  Public Shared Operator +(ByVal a As Vector3D, ByVal b As Point3D) As Vector3D
    Return New Vector3D(a.x + b.x, a.y + b.y, a.z + b.z)
  End Operator
  Public Shared Operator -(ByVal a As Vector3D, ByVal b As Vector3D) As Vector3D
    Return New Vector3D(a.x - b.x, a.y - b.y, a.z - b.z)
  End Operator
  Public Shared Operator -(ByVal a As Vector3D, ByVal b As Point3D) As Vector3D
    Return New Vector3D(a.x - b.x, a.y - b.y, a.z - b.z)
  End Operator
  Public Shared Operator *(ByVal a As Vector3D, ByVal factor As Single) As Vector3D
    Return New Vector3D(a.x * factor, a.y * factor, a.z * factor)
  End Operator
  Public Shared Operator /(ByVal a As Vector3D, ByVal factor As Single) As Vector3D
    Return New Vector3D(a.x / factor, a.y / factor, a.z / factor)
  End Operator

  Public Shared Function Cross(ByVal v1 As Vector3D, ByVal v2 As Vector3D, _
        Optional ByVal boolNormalize As Boolean = False) As Vector3D
    If Not boolNormalize Then
      Return New Vector3D( _
        v1.y * v2.z - v1.z * v2.y, _
        v1.z * v2.x - v1.x * v2.z, _
        v1.x * v2.y - v1.y * v2.x)
    Else
      Dim vResult As New Vector3D( _
          v1.y * v2.z - v1.z * v2.y, _
          v1.z * v2.x - v1.x * v2.z, _
          v1.x * v2.y - v1.y * v2.x)
      vResult.Normalize()
      Return vResult
    End If
  End Function

  Public Sub Reset()
    x = 0
    y = 0
    z = 0
  End Sub
End Structure
''' <summary>
''' Collection of typical calculations in 3D vector
''' algebra.
''' </summary>
Public Class CLinAlg3D

  Private Const m_PI_HALF As Double = PI / 2

  Public Enum FilletStatusCodes
    LinesAreParallel = 1
    LinesDoNotIntersect = 3
    Singularity = 4
    GeneralError = 5
  End Enum
  ''' <summary>
  ''' Calculates a list of points characterising a fillet curve
  ''' that joins line P1-P2 with line P3-P4. Vectors must not be
  ''' parallel. Start- and endpoint of fillet need be tangential
  ''' to the two given lines.
  ''' </summary>
  ''' <param name="p1">Start point of first segment</param>
  ''' <param name="p2">End point of first segment</param>
  ''' <param name="p3">Start point of second segment</param>
  ''' <param name="p4">End point of second segment</param>
  ''' <param name="radius">Radius of fillet</param>
  ''' <param name="spacing">Approximate spacing between arc-points in
  ''' degrees. Spacing is adjusted automatically.</param>
  ''' <param name="eps">Tolerance on numerical calculations</param>
  ''' <returns>List of Point3D points approximating the circular arc.</returns>
  Public Shared Function CalculateFilletPoints(ByVal p1 As Point3D, ByVal p2 As Point3D, _
          ByVal p3 As Point3D, ByVal p4 As Point3D, ByVal radius As Single, _
          ByRef status As FilletStatusCodes, _
          Optional ByVal spacing As Single = 10.0F, Optional ByVal eps As Single = 0.001F) As List(Of Point3D)

    ' The lines are p1→p2 and p3→p4, and their directions are normalised before any angle test.
    ' The checks run in a fixed order: parallel first, then skew distance, then intersection. On
    ' any failure the result is Nothing and status holds the reason, so callers must test for
    ' Nothing before using the list. On success the list holds ptCutV1, nPoints-1 rotated points
    ' and ptCutV2, which is nPoints+1 points in all.
    Dim v1 As New Vector3D(p1, p2)
    Dim v1Length As Single = v1.Length
    v1.Normalize()

    Dim v2 As New Vector3D(p3, p4)
    Dim v2Length As Single = v2.Length
    v2.Normalize()

    ' Die beiden Vektoren müssen voneinander abweichen,
    ' die Bedingung muss unbedingt überprüft werden, zu
    ' Beginn der Prozedur:
    If CLinAlg3D.VectorsAreParallel(v1, v2) Then
      status = FilletStatusCodes.LinesAreParallel
      Return Nothing
    End If

    ' Falls v1 und v2 nicht parallel sind, haben die beiden
    ' Geraden einen Schnittpunkt. Ich muss ihn feststellen.
    ' wenn distanzGeraeden != 0, dann darf das Blechteil nicht
    ' gezeichnet werden:
    Dim distance As Single = CLinAlg3D.DistanceLineLine(p1, p2, p3, p4)
    If distance > eps Then
      status = FilletStatusCodes.LinesDoNotIntersect
      Return Nothing
    End If

    Dim lPoint As Point3D
    lPoint = IntersectionLineLine(p1, p2, p3, p4, status)

    If status = FilletStatusCodes.LinesAreParallel Then
      status = FilletStatusCodes.Singularity
      Return Nothing
    End If
    If status = 2 Then
      status = FilletStatusCodes.GeneralError
      Return Nothing
    End If

    ' Den Winkel, um den die beiden Vektoren gedreht sind:
    Dim winkelKappa As Single = CLinAlg3D.VectorAngle(v1, v2)

    ' In der Regel Punkte berechnen, die auf den Schenkeln V1
    ' und V2 liegen:
    Dim vRot As Vector3D = Vector3D.Cross(v1, v2)
    vRot.Normalize()

    Dim mVp As Vector3D = v1 + v2
    mVp.Normalize()
    ' The centre is moved away from the intersection along the normalised v1+v2 by
    ' radius/sin(kappa/2). For example, with perpendicular directions and radius 10, the offset is
    ' 10/sin(45°) ≈ 14.14.
    Dim mp As Point3D = lPoint.OffsetBy( _
          mVp * CSng(radius / Sin(winkelKappa / 2.0F)))

    ' Kreismittelpunkt auf die Schenkel abrollen:
    Dim v1n As Vector3D = Vector3D.Cross(vRot, v1)
    v1n.Normalize()
    Dim ptCutV1 As Point3D = mp.OffsetBy(v1n * (-radius))

    Dim v2n As Vector3D = Vector3D.Cross(v2, vRot)
    v2n.Normalize()
    Dim ptCutV2 As Point3D = mp.OffsetBy(v2n * (-radius))

    ' This is the arc sweep in degrees. For example, a winkelKappa of 60° (1.047 rad) gives 120°.
    Dim angleKappa As Single = 180.0! - winkelKappa * CSng(180 / PI)

    ' CInt rounds half to even, and spacing is then recomputed so the steps divide the sweep
    ' evenly. For example, a sweep of 85° with spacing 10 gives CInt(8.5) = 8 steps of 10.625°.
    Dim nPoints As Integer = CInt(angleKappa / spacing)
    spacing = angleKappa / nPoints
    Dim transfo As New CGeneralTransformations(False)

    transfo.AddRotationAboutAxis(mp, mp.OffsetBy(vRot), -spacing, True, True)
    Dim pList As New List(Of Point3D)
    pList.Add(ptCutV1)
    Dim previous As Point3D = ptCutV1
    For index As Integer = 1 To nPoints - 1
      previous = transfo.TransformPoint(previous, CGeneralTransformations.TransformDirections.Forward)
      pList.Add(previous)
    Next
    pList.Add(ptCutV2)

    Return pList

  End Function
  ''' <summary>
  ''' Intersection point of line segments. This routine needs to know
  ''' whether lines are parallel or not. If lines are known to
  ''' be parallel the routine will not resolve the singularity
  ''' but any return value is spurious.
  ''' </summary>
  ''' <param name="p1">Point 1 on line 1</param>
  ''' <param name="p2">Point 2 on line 1</param>
  ''' <param name="p3">Point 1 on line 2</param>
  ''' <param name="p4">Point 2 on line 2</param>
  ''' <param name="t1">t1 = IntersectionPoint= p1+t1*(p2-p1) relative to line segment p1-p2</param>
  ''' <param name="t2">t2 = IntersectionPoint= p3+t2*(p4-p3) relative to line segment p3-p4</param>
  ''' <returns>Intersection point as Point3D object</returns>
  Public Shared Function IntersectionLineLine(ByVal p1 As Point3D, ByVal p2 As Point3D, _
       ByVal p3 As Point3D, ByVal p4 As Point3D, ByRef Status As Integer, _
       Optional ByVal boolReturnParameters As Boolean = False, _
       Optional ByRef t1 As Single = 0.0F, Optional ByRef t2 As Single = 0.0F) As Point3D
    Status = 0

    Try
      Dim mat(2, 2) As Single
      Dim inv(2, 2) As Single
      Dim inverted As Boolean
      Dim v1 As Single
      Dim v2 As Single

      Dim vecV1 As Vector3D
      Dim vecV2 As Vector3D
      Dim l1 As Single
      Dim l2 As Single


      If boolReturnParameters Then
        vecV1 = New Vector3D(p1, p2)
        vecV2 = New Vector3D(p3, p4)
        l1 = vecV1.Length
        l2 = vecV2.Length
        If l1 > 0.0F Then vecV1.Normalize()
        If l2 > 0.0F Then vecV2.Normalize()

      Else
        vecV1 = New Vector3D(p1, p2, True)
        vecV2 = New Vector3D(p3, p4, True)
      End If

      mat(1, 1) = CSng(vecV1.x ^ 2 + vecV1.y ^ 2 + vecV1.z ^ 2)
      mat(1, 2) = -(vecV1.x * vecV2.x + vecV1.y * vecV2.y + vecV1.z * vecV2.z)

      mat(2, 1) = mat(1, 2)
      mat(2, 2) = CSng(vecV2.x ^ 2 + vecV2.y ^ 2 + vecV2.z ^ 2)

      v1 = vecV1.x * (p3.x - p1.x) + vecV1.y * (p3.y - p1.y) + vecV1.z * (p3.z - p1.z)
      v2 = -(vecV2.x * (p3.x - p1.x) + vecV2.y * (p3.y - p1.y) + vecV2.z * (p3.z - p1.z))

      InvertMatrix(mat, inv, inverted)

      Status = CInt(Not inverted)

      If Status = 0 Then
        Dim distanceFromP1 As Single = inv(1, 1) * v1 + inv(1, 2) * v2

        Dim intersection As Point3D = p1.OffsetBy(vecV1.Scaled(distanceFromP1))
        If boolReturnParameters Then
          If l1 > 0.0F Then
            t1 = distanceFromP1 / l1
          Else
            t1 = distanceFromP1
          End If
          If l2 > 0.0F Then
            t2 = (inv(2, 1) * v1 + inv(2, 2) * v2) / l2
          Else
            t2 = inv(2, 1) * v1 + inv(2, 2) * v2
          End If
        End If
        Return intersection

      Else
        Status = 1
        Return Nothing
      End If

    Catch ex As Exception

    End Try

    ' If we exit here, we know that we could not invert the Matrix
    ' to determine the intersection point of any plain.

  End Function
  Public Shared Function DistancePointPoint(ByVal p1 As Point3D, ByVal p2 As Point3D) As Single
    Return CSng(Sqrt((p2.x - p1.x) ^ 2 + (p2.y - p1.y) ^ 2 + (p2.z - p1.z) ^ 2))
  End Function
  ''' <summary>
  ''' Calculates the distance of a Point from a line
  ''' segment
  ''' </summary>
  ''' <param name="pUsr">Point of reference, distance calculated
  ''' from this point.</param>
  ''' <param name="pEnd1">Start point of segment</param>
  ''' <param name="pEnd2">End point of segment</param>
  ''' <returns>Perpendicular distance of point from segment</returns>
  Public Shared Function DistancePointLine(ByVal pUsr As Point3D, _
          ByVal pEnd1 As Point3D, ByVal pEnd2 As Point3D) As Single
    ' With v1 as a unit vector, |v1 × v2| is the distance to the infinite line through both ends.
    ' It is not clamped to the segment. For example, ends (0,0,0) and (10,0,0) with pUsr (20,3,0)
    ' give 3.
    Dim v1 As New Vector3D(pEnd1, pEnd2, True)
    Dim v2 As New Vector3D(pEnd1, pUsr)
    Return Vector3D.Cross(v1, v2).Length

    ' Line-Segment::=  p1 = point A
    '                  p2-p1 = vector V

    ' Line Point-Point ::= p1 = point A
    '                      v = vector V
  End Function

  Public Shared Function DistanceLineLine(ByVal p1 As Point3D, ByVal p2 As Point3D, _
        ByVal p3 As Point3D, ByVal p4 As Point3D) As Single
    ' Die Gerade im Raum ist durch (p1, v) und (p3, w) definiert.
    ' Die Gerade von p1 nachhe p3 bezeichnen wir mit u,
    ' d.h. u = p3 - p1.
    Dim v As New Vector3D(p1, p2, True)
    Dim w As New Vector3D(p3, p4, True)
    ' When the lines are parallel, v × w is near zero and the formula below would divide by it.
    ' The distance from p1 to the other line is used instead.
    If VectorsAreParallel(v, w) Then Return DistancePointLine(p1, p3, p4)


    ' Der Abstand der beiden Geraden ist dann
    ' d = (u*v × w)/(|vxw|) ::=Einheitsvektor und Länge der Geraden
    Dim u As New Vector3D(p1, p3)
    Dim vCrossW As Vector3D = Vector3D.Cross(v, w)
    Dim distance As Single = Math.Abs(u.Dot(vCrossW))


    ' |u·(v×w)|/|v×w| is the length of the common perpendicular. It is zero only when the lines
    ' meet.
    Return distance / vCrossW.Length

    ' Line-Segment::=  p1 = point A
    '                  p2-p1 = vector V

    ' Line Point-Point ::= p1 = point A
    '                      v = vector V
  End Function

  ''' <summary>
  ''' Calculates the coefficients of a plane equation
  ''' c.x*x+c.y*y+c.z*z+c.d = 0.0.
  ''' </summary>
  ''' <param name="p1">First point for plane equation</param>
  ''' <param name="p2">Second point for plane equation</param>
  ''' <param name="p3">Third point for plane equation</param>
  ''' <param name="coeffs">a,b,c,d - Coefficients for plane
  ''' equation a*x+b*y+c*z+d = 0.0. Note: Coeffs(0)-coeffX, etc.
  ''' => Supply Dim c(0 to 3) as double, and always test return
  ''' value. Do not dim coeffs in calling routine. Return value
  ''' becomes spurious if PlaneEqation returns FALSE.</param>
  ''' <returns>TRUE if coefficients are distinct; FALSE if
  ''' the three points are in a line</returns>
  Public Shared Function PlaneEquation(ByRef p1 As Point3D, _
                  ByRef p2 As Point3D, ByRef p3 As Point3D, _
                  ByRef coeffs As Double()) As Boolean
    ' The first three coefficients are the components of (p2-p1)×(p3-p1) and are not normalised.
    ' Evaluating the equation at a point therefore gives the signed distance times the normal's
    ' length. ReDim replaces whatever array the caller passed in.
    If Not PointsInLine(p1, p2, p3) Then
      ReDim coeffs(3)
      coeffs(0) = p1.y * (p2.z - p3.z) + p2.y * (p3.z - p1.z) _
              + p3.y * (p1.z - p2.z)
      coeffs(1) = p1.z * (p2.x - p3.x) + p2.z * (p3.x - p1.x) _
              + p3.z * (p1.x - p2.x)
      coeffs(2) = p1.x * (p2.y - p3.y) + p2.x * (p3.y - p1.y) _
              + p3.x * (p1.y - p2.y)
      coeffs(3) = -(p1.x * (p2.y * p3.z - p3.y * p2.z) _
              + p2.x * (p3.y * p1.z - p1.y * p3.z) + p3.x * (p1.y * p2.z - p2.y * p1.z))
      Return True
    Else
      Return False
    End If
  End Function
  ''' <summary>
  ''' Calculates the coefficients of a plane equation a*x+b*y+c*z+d = 0.0
  ''' PPn-ormale of plane and PA-Point on plane.
  ''' </summary>
  ''' <param name="n">Normal vector of plane</param>
  ''' <param name="p">Point on plane</param>
  ''' <returns>a, b, c, d - Coefficients for plane equation a*x+b*y+c*z+d = 0.0. 
  ''' Note: Coeffs(0)- coeffX, etc.
  ''' Supply Dim c(0 to 3)</returns>
  Public Shared Function PlaneEquation(ByRef n As Vector3D, ByRef p As Point3D) As Double()
    Dim coeffs(3) As Double
    coeffs(0) = n.x
    coeffs(1) = n.y
    coeffs(2) = n.z
    ' d = -n·p, so the plane passes through p. For example, n = (0,0,1) and p = (0,0,5) give d =
    ' -5.
    coeffs(3) = -(coeffs(0) * p.x + coeffs(1) * p.y + coeffs(2) * p.z)

    Return coeffs
  End Function
  ''' <summary>
  ''' Tests for points lying in a line. The function is used to later
  ''' check that a plane equation can be calculated. Points p1, p2 and
  ''' p3 may not be in a line.
  ''' </summary>
  ''' <param name="p1">First point</param>
  ''' <param name="p2">Second point</param>
  ''' <param name="p3">Third point</param>
  ''' <returns>TRUE if points are in line; FALSE if not in a line</returns>
  Public Shared Function PointsInLine(ByRef p1 As Point3D, ByRef p2 As Point3D, _
          ByRef p3 As Point3D, Optional ByVal eps As Single = 0.00001F) As Boolean
    ' Coincident points give a zero vector, because Normalize leaves it at zero. The dot product
    ' is then 0 and the angle PI/2, so the points count as not in line.
    Dim v1 As New Vector3D(p1, p2, True)
    Dim v2 As New Vector3D(p1, p3, True)
    Dim angle As Single = VectorAngle(v1, v2)
    If (Math.Abs(angle) < eps) OrElse (Math.Abs(angle - PI) < eps) Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Calculates the angle between two unit vectors 
  ''' (Note: Result for parallel or anti parallel vectors
  ''' is either PI of 0 but might not be exact due to numerical
  ''' inaccuracies).
  ''' </summary>
  ''' <param name="v1Unit">First vector, must be unit vector</param>
  ''' <param name="v2Unit">Second vector, must be unit vector</param>
  ''' <returns>Angle between two vectors</returns>
  Public Shared Function VectorAngle(ByVal v1Unit As Vector3D, _
          ByVal v2Unit As Vector3D) As Single
    ' The result is in radians, from 0 to PI. The formula only holds for unit vectors, because the
    ' dot product is used as the cosine directly.
    Dim cosine As Single = Vector3D.Dot(v1Unit, v2Unit)
    If Math.Abs(Math.Abs(cosine) - 1.0F) > 0.000001F Then
      ' Atan(-x/Sqrt(1-x²)) + PI/2 equals Acos(x). For example, cosine = 0.5 gives -0.5236 + 1.5708 =
      ' 1.0472 rad (60°). The else branch keeps the Sqrt away from zero when |cosine| is within 1e-6
      ' of 1: a dot product near +1 is an angle of 0, one near -1 an angle of PI.
      Return CSng(Atan(-cosine / Sqrt(-cosine * cosine + 1)) + m_PI_HALF)
    Else
      If cosine > 0 Then
        Return 0
      Else
        Return CSng(PI)
      End If
    End If

    ' Der eingeschlossene Winkel ist entweder acos() oder 
    ' acos() = Pi - acos(). Welche der beiden Richtungen
    ' gerade anliegt, kann man durch das Vorzeichen des
    ' Skalarprodukts feststellen: ist es positiv, liegt der
    ' eingeschlossene WInkel im vierten Quadranten und
    ' acos() Winkel ist größer als 90°.
  End Function

  ''' <summary>
  ''' Calculate acute angle between two vectors. The angle can
  ''' range from 0 to PI/2. The measurement is direction
  ''' independent!!
  ''' </summary>
  ''' <param name="v1">First unit vector</param>
  ''' <param name="v2">Second unit vector</param>
  Public Shared Function VectorAngleAcute(ByVal v1 As Vector3D, _
          ByVal v2 As Vector3D) As Single
    ' Both inputs must be unit vectors. A dot product that drifts past ±1 makes Acos return NaN.
    ' For example, a dot of -0.5 gives 120°, which is folded to 60°.
    Dim angle As Single = Vector3D.Dot(v1, v2)

    angle = CSng(Acos(angle))
    If angle > m_PI_HALF Then angle = CSng(PI - angle)
    ' acute angle, always smaller PI/2 (smaller than 90°)
    Return angle
  End Function

  ''' <summary>
  ''' Tests whether two vectors are parallel or whether
  ''' they are rather antiparallel.
  ''' </summary>
  ''' <param name="v1">First vector to be tested</param>
  ''' <param name="v2">Second vector to be tested</param>
  ''' <param name="boolAllowOppositeDirections">If TRUE, then accounts for 
  ''' antiparallel directions, too.</param>
  ''' <param name="tol">Tolerance on unit vector test (is
  ''' dot-product of unit vectors a one until an accuracy of +/- tol)</param>
  ''' <returns>TRUE if vectors are parallel, FALSE if not.</returns>
  Public Shared Function VectorsAreParallel(ByVal v1 As Vector3D, _
      ByVal v2 As Vector3D, Optional ByVal boolAllowOppositeDirections As Boolean = True, _
                                              Optional ByVal tol As Single = 0.001F) As Boolean
    ' VectorAngle expects unit vectors, so non-unit input gives a wrong angle here. tol is in
    ' radians, and 0.001 is about 0.057°.
    Dim angle As Single = VectorAngle(v1, v2)
    If boolAllowOppositeDirections Then
      Return (Math.Abs(angle) < tol) Or (Math.Abs(Math.Abs(angle - PI)) < tol)
    Else
      Return (Math.Abs(angle) < tol)
    End If
  End Function

  ''' <summary>
  ''' Tests for point lying within the boundary of
  ''' line segment.
  ''' </summary>
  ''' <param name="p">Point to test</param>
  ''' <param name="p1">Object point of line segment (start point)</param>
  ''' <param name="p2">Object point of line segment (end point)</param>
  ''' <param name="segmentLength">Object length of line segment</param>
  ''' <param name="tol">Tolerance on distance test</param>
  ''' <returns>TRUE if point is within bounds, FALSE if not</returns>
  Public Shared Function PointWithinSegment(ByVal p As Point3D, _
      ByVal p1 As Point3D, ByVal p2 As Point3D, ByVal segmentLength As Single, _
      Optional ByVal tol As Single = 0.001F) As Boolean
    ' This is an ellipse test, not a line test: a point slightly off the line can still pass. For
    ' example, with a segment of length 10 and a point 0.05 off its middle, d1+d2 = 10.0005, which
    ' is inside with tol 0.001. segmentLength must be the distance between p1 and p2.
    Dim d1 As Single = CLinAlg3D.DistancePointPoint(p, p1)
    Dim d2 As Single = CLinAlg3D.DistancePointPoint(p, p2)
    If (d1 + d2) <= (segmentLength + tol) Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Point containment test. Test for a point lying inside a line
  ''' segment or at its boundary.
  ''' </summary>
  ''' <param name="p">Point to test</param>
  ''' <param name="p1">Start point</param>
  ''' <param name="p2">End point</param>
  ''' <param name="segmentLength">Length of line segment</param>
  ''' <param name="flag">RETURNs 0 if v lies outside the segment interval,
  ''' 1 if v lies at P1, 2 if p lies at p2 and 3 if p lies within line segment</param>
  ''' <returns>TRUE if flag is not 0 else FALSE</returns>
  Public Shared Function PointWithinSegment(ByVal p As Point3D, _
      ByVal p1 As Point3D, ByVal p2 As Point3D, ByVal segmentLength As Single, _
          ByRef flag As SegmentMatchTypes, Optional ByVal tol As Single = 0.001F) As Boolean

    ' RETURN Parameter: Flag
    '   Bit   Decimal    Meaning
    '   00        0       No match
    '   01        1       Match equal to one end of line
    '   10        2       Match equal to other end of line
    '   11        3       Inside, not including the ends


    Dim d1 As Single = CLinAlg3D.DistancePointPoint(p, p1)
    Dim d2 As Single = CLinAlg3D.DistancePointPoint(p, p2)
    If (d1 + d2) <= (segmentLength + tol) Then
      ' It's within the bounds, but WHERE within the bounds?
      If d1 < tol Then
        flag = SegmentMatchTypes.AtEnd1
        Return True
      End If
      If d2 < tol Then
        flag = SegmentMatchTypes.AtEnd2
        Return True
      End If

      flag = SegmentMatchTypes.Inside
      Return True
    End If
    flag = SegmentMatchTypes.OutSide
    Return False
  End Function

  ''' <summary>
  ''' The values 0..3 match the bit table in PointWithinSegment.
  ''' </summary>
  Public Enum SegmentMatchTypes
    OutSide
    AtEnd1
    AtEnd2
    Inside
  End Enum


End Class
''' <summary>
''' Class added to give the STREAM reader the capability to reset 
''' to a previous offset in the stream. This allows for reading long
''' lines in a random manner, without having to drop doen on the 
''' binary stream-reader completely.
''' </summary>
Public Class COSStreamReader
  Inherits System.IO.StreamReader
  ''' <summary>
  ''' Position is counted one per character read through ReadLine, but ResetPos sets it from a byte
  ''' offset. The two agree only where each character takes one byte. Calls to Read made by the
  ''' caller do not advance it.
  ''' </summary>
  Private m_position As Long

  Public Sub New(ByVal path As String)
    MyBase.New(path)
  End Sub

  Public Sub New(ByVal path As String, ByVal enc As Text.Encoding)
    MyBase.New(path, enc)
  End Sub

  Public Function ResetPos(ByVal position As Long, _
            Optional ByVal origin As System.IO.SeekOrigin = IO.SeekOrigin.Begin) As Long
    ' StreamReader reads ahead into its own buffer. Without discarding it, the next read would
    ' return text from before the seek.
    Me.DiscardBufferedData()
    m_position = Me.BaseStream.Seek(position, origin)
    Return m_position
  End Function
  ''' <summary>
  ''' A line ends only where two feed characters (13 or 10) follow each other. Both are consumed and
  ''' left out of the result. At end of stream this returns an empty string, not Nothing, so callers
  ''' must test EndOfStream to stop reading.
  ''' </summary>
  Public Overrides Function ReadLine() As String
    Dim c As Char ' ChrW(int)
    Dim i As Integer ' result of reader.read()
    Dim str As New System.Text.StringBuilder()

    i = MyBase.Read()
    While i <> -1
      c = ChrW(i)
      m_position += 1

      If IsFeed(i) Then
        i = MyBase.Peek()
        ' Linefeed/Carriagereturn always together and are two separate
        ' commands, the user is not interested in them
        If i <> -1 AndAlso IsFeed(i) Then
          ' Consume it from the stream
          i = MyBase.Read()
          m_position += 1
          Exit While
        End If
      End If

      str.Append(c)
      i = MyBase.Read()
    End While

    Return str.ToString
  End Function
  Private Function IsFeed(ByRef i As Integer) As Boolean
    If Not i = 13 AndAlso Not i = 10 Then Return False
    Return True
  End Function
  Public ReadOnly Property Position() As Long
    Get
      Return m_position
    End Get
  End Property
End Class

Public Class CPicToBitmap
  Private Declare Auto Function BitBlt Lib "GDI32.DLL" (ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean

  ''' <summary>
  ''' The bitmap has the size of the whole picture box. The region is copied to its top-left corner,
  ''' and the rest stays blank. The copy is taken from the control's screen surface.
  ''' </summary>
  Public Function copyRect(ByVal src As PictureBox, ByVal rect As Rectangle) As Bitmap
    Dim g1, g2 As Graphics
    Dim hdcSource, hdcDest As IntPtr
    Dim Bmp As Bitmap

    g1 = src.CreateGraphics()
    Bmp = New Bitmap(src.Width, src.Height, g1)
    g2 = Graphics.FromImage(Bmp)
    hdcSource = g1.GetHdc
    hdcDest = g2.GetHdc

    ' &HCC0020 is the GDI raster operation SRCCOPY, a plain source copy.
    BitBlt(hdcDest, 0, 0, rect.Width, rect.Height, hdcSource, rect.X, rect.Y, &HCC0020)
    ' The clone is taken while both device contexts are still held, before they are released
    ' below.
    copyRect = CType(Bmp.Clone(), Bitmap)

    g1.ReleaseHdc(hdcSource)
    g2.ReleaseHdc(hdcDest)
    g1.Dispose()
    g2.Dispose()
    Bmp.Dispose()

    Return copyRect

  End Function
End Class

Public Class CTrafoFromTo
  Public Enum DOFIndexes
    NXX
    NXY
    NXZ
    MXX
    MXY
    MXZ
  End Enum
  ''' <summary>
  ''' m_T(i,j) is the dot product of From axis j with To axis i. Forward maps components given in
  ''' the From frame into the To frame. Backward applies the transpose, which is the inverse only
  ''' when both frames are orthonormal. Points are only rotated; no origin shift is applied.
  ''' </summary>
  Private m_T(2, 2) As Double
  Private m_xlFrom As Vector3D
  Private m_ylFrom As Vector3D
  Private m_zlFrom As Vector3D
  Private m_xlTo As Vector3D
  Private m_ylTo As Vector3D
  Private m_zlTo As Vector3D
  Public Sub New(ByVal xlFrom As Vector3D, ByVal ylFrom As Vector3D, ByVal zlFrom As Vector3D, _
          ByVal xlTo As Vector3D, ByVal ylTo As Vector3D, ByVal zlTo As Vector3D)
    m_xlFrom = xlFrom
    m_ylFrom = ylFrom
    m_zlFrom = zlFrom

    m_xlTo = xlTo
    m_ylTo = ylTo
    m_zlTo = zlTo

    ' For example, with standard From axes and To axes rotated 90° about z (xlTo = (0,1,0), ylTo =
    ' (-1,0,0)), m_T(1,0) is -1. The From x axis therefore comes out as (0,-1,0).
    m_T(0, 0) = xlFrom.Dot(xlTo)
    m_T(1, 0) = xlFrom.Dot(ylTo)
    m_T(2, 0) = xlFrom.Dot(zlTo)

    m_T(0, 1) = ylFrom.Dot(xlTo)
    m_T(1, 1) = ylFrom.Dot(ylTo)
    m_T(2, 1) = ylFrom.Dot(zlTo)

    m_T(0, 2) = zlFrom.Dot(xlTo)
    m_T(1, 2) = zlFrom.Dot(ylTo)
    m_T(2, 2) = zlFrom.Dot(zlTo)

  End Sub
  Public Function TransformForward(ByVal v As Vector3D) As Vector3D
    Return New Vector3D( _
            CSng(m_T(0, 0) * v.x + m_T(0, 1) * v.y + m_T(0, 2) * v.z), _
            CSng(m_T(1, 0) * v.x + m_T(1, 1) * v.y + m_T(1, 2) * v.z), _
            CSng(m_T(2, 0) * v.x + m_T(2, 1) * v.y + m_T(2, 2) * v.z))
  End Function
  Public Function TransformForward(ByVal p As Point3D) As Point3D
    Return New Point3D( _
      CSng(m_T(0, 0) * p.x + m_T(0, 1) * p.y + m_T(0, 2) * p.z), _
      CSng(m_T(1, 0) * p.x + m_T(1, 1) * p.y + m_T(1, 2) * p.z), _
      CSng(m_T(2, 0) * p.x + m_T(2, 1) * p.y + m_T(2, 2) * p.z))
  End Function
  Public Function TransformBackward(ByVal v As Vector3D) As Vector3D
    Return New Vector3D( _
            CSng(m_T(0, 0) * v.x + m_T(1, 0) * v.y + m_T(2, 0) * v.z), _
            CSng(m_T(0, 1) * v.x + m_T(1, 1) * v.y + m_T(2, 1) * v.z), _
            CSng(m_T(0, 2) * v.x + m_T(1, 2) * v.y + m_T(2, 2) * v.z))
  End Function
  Public Function TransformBackward(ByVal p As Point3D) As Point3D
    Return New Point3D( _
      CSng(m_T(0, 0) * p.x + m_T(1, 0) * p.y + m_T(2, 0) * p.z), _
      CSng(m_T(0, 1) * p.x + m_T(1, 1) * p.y + m_T(2, 1) * p.z), _
      CSng(m_T(0, 2) * p.x + m_T(1, 2) * p.y + m_T(2, 2) * p.z))
  End Function
  Public ReadOnly Property XlFrom() As Vector3D
    Get
      Return m_xlFrom
    End Get
  End Property
  Public ReadOnly Property YlFrom() As Vector3D
    Get
      Return m_ylFrom
    End Get
  End Property
  Public ReadOnly Property ZlFrom() As Vector3D
    Get
      Return m_zlFrom
    End Get
  End Property
  Public ReadOnly Property XlTo() As Vector3D
    Get
      Return m_xlTo
    End Get
  End Property
  Public ReadOnly Property YlTo() As Vector3D
    Get
      Return m_ylTo
    End Get
  End Property
  Public ReadOnly Property ZlTo() As Vector3D
    Get
      Return m_zlTo
    End Get
  End Property
End Class
