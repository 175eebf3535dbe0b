''' <summary>
''' Converts geodetic latitude, longitude and height between the coordinate systems listed in
''' GEOGCS, with GSK_2011 as the hub. The constructor fills a registry in which each system pairs an
''' Ellipsoid with a seven-parameter Helmert set. setTransformation then picks the source and target
''' systems and prepares the parameter set, and it must succeed before trans is called. trans
''' converts the point to Cartesian coordinates on the source ellipsoid, applies the Helmert
''' transform, and converts back on the target ellipsoid. It leaves the result in private fields
''' that lat, lon and height read, while the Shared helpers convert between decimal degrees and
''' degree-minute-second form.
''' </summary>
Friend Class GSK2011Trasform

    Private Const radians2grad As Double = 180 / Math.PI
    Private Const grad2radians As Double = Math.PI / 180
    ''' <summary>
    ''' One arc second in radians, used to turn Helmert rotation angles given in seconds into
    ''' radians.
    ''' </summary>
    Private Const sec2radians As Double = 1 / 3600 * grad2radians

    ''' <summary>
    ''' lat and lon convert the radian results of the last trans call into degrees; before any trans
    ''' call they read zero.
    ''' </summary>
    ReadOnly Property lat As Double
        Get
            lat = rB * radians2grad
        End Get
    End Property
    ReadOnly Property lon As Double
        Get
            lon = rL * radians2grad
        End Get
    End Property
    ReadOnly Property height As Double
        Get
            height = rH
        End Get
    End Property

    Enum GEOGCS
        GSK_2011
        SK_42
        SK_42_A
        SK_95
        PZ_90
        PZ_90_02
        PZ_90_11
        WGS_84
    End Enum

    ''' <summary>
    ''' Reference ellipsoid built from the semi-major axis and the inverse flattening; the squares
    ''' and e2 are cached so the conversions below do not recompute them.
    ''' </summary>
    Class Ellipsoid
        Public a As Double       ' Большая полуось
        Public b As Double      ' Малая полуось
        Public alpha As Double     ' сжатие
        Public e2 As Double ' Квадрат 1-го эксцентриситета эллипсоида
        Public a2 As Double
        Public b2 As Double

        ''' <summary>
        ''' Example: a = 6378245 and k_alpha = 298.3 give alpha ≈ 0.0033523, b ≈ 6356863.0 and e2 =
        ''' 2·alpha − alpha² ≈ 0.0066934.
        ''' </summary>
        Public Sub New(a As Double, k_alpha As Double)
            Me.a = a
            Me.alpha = 1 / k_alpha
            Me.b = Me.a - Me.a * Me.alpha
            Me.a2 = Me.a * Me.a
            Me.b2 = Me.b * Me.b
            Me.e2 = (Me.a2 - Me.b2) / Me.a2
        End Sub
        ''' <summary>
        ''' Geodetic to Cartesian: B and L in radians, H in meters above the ellipsoid; X, Y and Z
        ''' come back in meters with the origin at the ellipsoid centre.
        ''' </summary>
        Sub blh2xyz(ByVal B As Double, ByVal L As Double, ByVal H As Double,
                   ByRef X As Double, ByRef Y As Double, ByRef Z As Double)

            Dim sinB As Double
            Dim cosB As Double
            Dim sinL As Double
            Dim cosL As Double
            Dim nu As Double

            sinB = Math.Sin(B)
            cosB = Math.Cos(B)
            sinL = Math.Sin(L)
            cosL = Math.Cos(L)
            ' nu is the radius of curvature in the prime vertical; at B = 0 it equals a, so B = L
            ' = H = 0 gives X = a and Y = Z = 0.
            nu = a / Math.Sqrt(1.0 - e2 * sinB * sinB)

            X = (nu + H) * cosB * cosL
            Y = (nu + H) * cosB * sinL
            ' b2 / a2 equals 1 − e2, which shortens the Z component for the flattened ellipsoid.
            Z = (b2 / a2 * nu + H) * sinB
        End Sub 'blh2xyz

        ''' <summary>
        ''' Inverse of blh2xyz: returns B and L in radians and H in meters, with L in the range 0 to
        ''' 2π rather than −π to π.
        ''' </summary>
        Sub xyz2blh(ByVal X As Double, ByVal Y As Double, ByVal Z As Double,
                    ByRef B As Double, ByRef L As Double, ByRef H As Double)

            Dim L0 As Double
            Dim M As Double
            Dim delta As Double
            Dim diff As Double
            Dim sB0 As Double
            Dim sB1 As Double
            Dim Nu As Double
            Dim r As Double
            Dim p As Double
            Dim sinB As Double
            Dim sinBres As Double
            Dim cosB As Double

            ' r is the distance from the polar axis; r = 0 puts the point on the axis, where
            ' longitude is set to 0 and B to ±π/2 by the sign of Z.
            r = Math.Sqrt(X * X + Y * Y)
            If r = 0 Then
                B = 0.5 * Math.PI * (Z / Math.Abs(Z))
                L = 0
                H = (Z * Math.Sin(B) - a * Math.Sqrt(1 - e2 * Math.Sin(B) * Math.Sin(B)))
            Else
                ' Asin of |Y| / r gives only the first-quadrant angle; the branches below move it
                ' to the right quadrant, e.g. X < 0, Y > 0 gives π − L0 and X > 0, Y < 0 gives 2π
                ' − L0.
                L0 = Math.Abs(Math.Asin(Y / r))
                If (Y < 0) Then
                    If (X > 0) Then
                        L = 2 * Math.PI - L0
                    ElseIf (X < 0) Then
                        L = Math.PI + L0
                    Else
                        L = 2 * Math.PI - L0
                    End If
                Else
                    If (Y > 0) Then
                        If (X > 0) Then
                            L = L0
                        ElseIf (X < 0) Then
                            L = Math.PI - L0
                        Else
                            L = L0
                        End If
                    Else
                        If (X > 0) Then
                            L = 0
                        ElseIf (X < 0) Then
                            L = Math.PI
                        End If
                    End If
                End If
                ' On the equatorial plane the latitude is exactly 0 and the height is the distance
                ' from the axis minus the semi-major axis.
                If (Z = 0) Then
                    B = 0
                    H = (r - a)
                Else
                    M = Math.Sqrt(X * X + Y * Y + Z * Z)
                    ' Iteration starts from the geocentric latitude asin(Z / M); each pass
                    ' recomputes the correction delta from the current latitude and stops once two
                    ' successive corrections differ by no more than 1e-13 radians.
                    sB0 = Math.Asin(Z / M)
                    p = ((e2 * a) / (2 * M))
                    delta = 0
                    Do
                        sB1 = sB0 + delta
                        sinB = Math.Sin(sB1)
                        Nu = Math.Asin(p * Math.Sin(2 * sB1) / Math.Sqrt(1 - e2 * sinB * sinB))
                        diff = Math.Abs(Nu - delta)
                        If Not (diff > 10 ^ -13) Then
                            Exit Do
                        End If
                        delta = Nu
                    Loop
                    B = sB1
                    sinBres = Math.Sin(B)
                    cosB = Math.Cos(B)
                    ' Height is the projection of the point on the ellipsoid normal minus a·sqrt(1
                    ' − e2·sin²B), which equals a² / nu.
                    H = r * cosB + Z * sinBres - a * Math.Sqrt(1 - e2 * sinBres * sinBres)
                End If
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Seven-parameter Helmert set: shifts in meters, rotations stored in radians and scale stored
    ''' as a plain fraction.
    ''' </summary>
    Class HelmertParameters
        Public dX As Double
        Public dY As Double
        Public dZ As Double
        Public wX As Double
        Public wY As Double
        Public wZ As Double
        Public m As Double

        Sub New(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double,
                ByVal wX As Double, ByVal wY As Double, ByVal wZ As Double, ByVal m6 As Double)

            Me.dX = dX
            Me.dY = dY
            Me.dZ = dZ
            Me.wX = wX * sec2radians
            Me.wY = wY * sec2radians
            Me.wZ = wZ * sec2radians
            ' m6 is in parts per million: −0.2274 becomes −2.274e-7, so transform multiplies by 1
            ' − 0.0000002274.
            m = m6 * 10 ^ -6

        End Sub

        ''' <summary>
        ''' Copies a parameter set; any nonzero FlagInverce negates all seven values, which reverses
        ''' the direction to first order because the rotations and the scale are tiny.
        ''' </summary>
        Sub New(ByVal oldParms As HelmertParameters, Optional ByVal FlagInverce As Double = 0)
            Me.dX = oldParms.dX
            Me.dY = oldParms.dY
            Me.dZ = oldParms.dZ
            Me.wX = oldParms.wX
            Me.wY = oldParms.wY
            Me.wZ = oldParms.wZ
            Me.m = oldParms.m

            If (FlagInverce <> 0) Then
                Me.dX = -Me.dX
                Me.dY = -Me.dY
                Me.dZ = -Me.dZ
                Me.wX = -Me.wX
                Me.wY = -Me.wY
                Me.wZ = -Me.wZ
                Me.m = -Me.m
            End If
        End Sub
        ''' <summary>
        ''' Applies the shift plus a small-angle rotation matrix and the scale factor to a Cartesian
        ''' point; only first-order rotation terms appear, so the angles must stay small.
        ''' </summary>
        Sub transform(ByVal sX As Double, ByVal sY As Double, ByVal sZ As Double, ByRef rX As Double, ByRef rY As Double, ByRef rZ As Double)
            rX = Me.dX + (1.0 + Me.m) * (sX + Me.wZ * sY - Me.wY * sZ)
            rY = Me.dY + (1.0 + Me.m) * (-Me.wZ * sX + sY + Me.wX * sZ)
            rZ = Me.dZ + (1.0 + Me.m) * (Me.wY * sX - Me.wX * sY + sZ)
        End Sub
    End Class

    ''' <summary>
    ''' Links one GEOGCS value to its ellipsoid and to the Helmert set that takes its Cartesian
    ''' coordinates into GSK_2011.
    ''' </summary>
    Private Class GeoSystem
        Public GeoType As GEOGCS
        Public Ellipsoid As Ellipsoid
        Public HelmertParms As HelmertParameters
        Sub New(ByVal GeoType As GEOGCS, ByVal Ellipsoid As Ellipsoid, ByVal HelmertParms As HelmertParameters)
            Me.GeoType = GeoType
            Me.Ellipsoid = Ellipsoid
            Me.HelmertParms = HelmertParms
        End Sub
    End Class
    Private Class GeoSystems
        Private Els As List(Of GeoSystem)
        Sub New()
            Els = New List(Of GeoSystem)
        End Sub
        ''' <summary>
        ''' Linear search that returns the first system with the given type, or Nothing when that
        ''' type was never added.
        ''' </summary>
        Default ReadOnly Property GeoSystem(ByVal GeoType As GEOGCS) As GeoSystem
            Get
                For Each el In Els
                    If el.GeoType = GeoType Then Return el
                Next
                Return Nothing
            End Get
        End Property

        Sub add(ByVal newEl As GeoSystem)
            Els.Add(newEl)
        End Sub
    End Class

    Private myGeoSystems As New GeoSystems()


    ''' <summary>
    ''' Set by setTransformation and read by trans; both system fields must be non-Nothing before
    ''' trans runs.
    ''' </summary>
    Private Fr_GeoSystem As GeoSystem
    Private To_GeoSystem As GeoSystem
    Private HelmertParms As HelmertParameters


    ''' <summary>
    ''' Working values of the last trans call: the s fields hold the source point and the r fields
    ''' the result, with angles in radians and lengths in meters.
    ''' </summary>
    Private rB As Double, rL As Double, rH As Double
    Private sB As Double, sL As Double, sH As Double
    Private sX As Double, sY As Double, sZ As Double
    Private rX As Double, rY As Double, rZ As Double

    Sub New()
        ' GSK_2011 carries no Helmert set because every other system is converted to or from it.
        myGeoSystems.add(New GeoSystem(GEOGCS.GSK_2011, New Ellipsoid(6378136.5, 298.2564151), Nothing))
        myGeoSystems.add(New GeoSystem(GEOGCS.SK_42, New Ellipsoid(6378245, 298.3), New HelmertParameters(23.56, -140.86, -79.77, -0.001738, -0.346441, -0.794263, -0.2274)))
        myGeoSystems.add(New GeoSystem(GEOGCS.SK_95, New Ellipsoid(6378245, 298.3), New HelmertParameters(23.46, -130.8, -81.53, -0.001738, 0.003559, -0.134263, -0.2274)))
        myGeoSystems.add(New GeoSystem(GEOGCS.PZ_90, New Ellipsoid(6378136, 298.25784), New HelmertParameters(-1.443, 0.142, 0.23, -0.001738, 0.003559, -0.134263, -0.2274)))
        myGeoSystems.add(New GeoSystem(GEOGCS.PZ_90_02, New Ellipsoid(6378136, 298.25784), New HelmertParameters(-0.373, 0.172, 0.21, -0.001738, 0.003559, -0.004263, -0.0074)))
        myGeoSystems.add(New GeoSystem(GEOGCS.PZ_90_11, New Ellipsoid(6378136, 298.25784), New HelmertParameters(0, -0.014, 0.008, 0.000562, 0.000019, -0.000053, 0.0006)))
        myGeoSystems.add(New GeoSystem(GEOGCS.WGS_84, New Ellipsoid(6378137, 298.257223563), New HelmertParameters(-0.013, 0.092, 0.03, -0.001738, 0.003559, -0.004263, -0.0074)))
        myGeoSystems.add(New GeoSystem(GEOGCS.SK_42_A, New Ellipsoid(6378245, 298.3), New HelmertParameters(23.56, -140.86, -79.77, -0.002, -0.346, -0.794, -0.227)))
    End Sub

    ''' <summary>
    ''' Returns False when either type is missing from the registry or when neither side is
    ''' GSK_2011; a same-system pair succeeds with no parameters, and trans then copies the input.
    ''' </summary>
    Function setTransformation(ByVal Geo_Fr As GEOGCS, ByVal Geo_To As GEOGCS) As Boolean

        Fr_GeoSystem = myGeoSystems.GeoSystem(Geo_Fr)
        To_GeoSystem = myGeoSystems.GeoSystem(Geo_To)
        If Fr_GeoSystem Is Nothing OrElse To_GeoSystem Is Nothing Then Return False
        If Fr_GeoSystem.GeoType = To_GeoSystem.GeoType Then
            HelmertParms = Nothing
            Return True
        End If


        ' Only direct conversions to or from GSK_2011 pass; for example SK_42 to WGS_84 returns
        ' False.
        If Fr_GeoSystem.GeoType <> GEOGCS.GSK_2011 AndAlso To_GeoSystem.GeoType <> GEOGCS.GSK_2011 OrElse
            To_GeoSystem.GeoType <> GEOGCS.GSK_2011 AndAlso Fr_GeoSystem.GeoType <> GEOGCS.GSK_2011 Then
            Return False
        End If
        ' Each stored set maps its system into GSK_2011, so a conversion into GSK_2011 uses the
        ' source set unchanged and a conversion out of it uses the negated target set.
        If To_GeoSystem.GeoType = GEOGCS.GSK_2011 Then
            HelmertParms = New HelmertParameters(Fr_GeoSystem.HelmertParms)
        Else
            HelmertParms = New HelmertParameters(To_GeoSystem.HelmertParms, -1)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Input is in decimal degrees and meters; afterwards lat, lon and height hold the point in the
    ''' target system.
    ''' </summary>
    Sub trans(ByVal src_B_grad As Double, ByVal src_L_grad As Double, Optional ByVal src_H_meters As Double = 0)

        sB = src_B_grad * grad2radians
        sL = src_L_grad * grad2radians
        sH = src_H_meters
        If Fr_GeoSystem.GeoType = To_GeoSystem.GeoType Then
            rB = sB
            rL = sL
            rH = sH
        Else
            Fr_GeoSystem.Ellipsoid.blh2xyz(sB, sL, sH, sX, sY, sZ)
            HelmertParms.transform(sX, sY, sZ, rX, rY, rZ)
            To_GeoSystem.Ellipsoid.xyz2blh(rX, rY, rZ, rB, rL, rH)
        End If
    End Sub
    Shared Function GradMinSec2Decimal(ByVal Deg As Double, ByVal Min As Double, ByVal Sec As Double) As Double
        ' Example: 55, 45, 30 gives 55 + 0.75 + 0.008333 = 55.758333.
        GradMinSec2Decimal = Deg + Min / 60 + Sec / 3600
    End Function

    ''' <summary>
    ''' Splits decimal degrees into whole degrees, whole minutes and seconds rounded to five
    ''' decimals; 55.75 gives Deg 55, Min 45, Sec 0.
    ''' </summary>
    Shared Function Decimal2GradMinSec(ByVal CoordValue As Double) As String
        Dim Deg As Integer
        Dim Min As Integer
        Dim Sec As Double

        Dim dTmp As Double

        Deg = Math.Floor(CoordValue)
        dTmp = (CoordValue - Deg) * 60
        Min = Math.Floor(dTmp)
        Sec = Math.Round((dTmp - Min) * 60, 5)
        ' Rounding can push the seconds to 60, e.g. 59.999996 becomes 60; that is carried into the
        ' minutes, and a resulting 60 minutes is carried into the degrees.
        If Sec >= 60 Then
            Sec = 0
            Min = Min + 1
        End If
        If Min = 60 Then
            Min = 0
            Deg = Deg + 1
        End If

        ' Str always uses a period as the decimal separator and puts a leading space before
        ' non-negative numbers, which Trim removes.
        Decimal2GradMinSec = Trim(Str(Deg)) & "° " & Trim(Str(Min)) & "' " & Trim(Str(Sec)) & """ "
    End Function

End Class
