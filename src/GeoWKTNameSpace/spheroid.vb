' Parses the DATUM, SPHEROID, PRIMEM, UNIT, AUTHORITY and TOWGS84 elements of a WKT
' coordinate-system description and recognises a few known datums. Each constructor reads from a
' shared GeoWKT cursor: it checks its keyword with ReadKey, moves fIndx to fIndxNew, then builds
' its child parameters in fixed order with ReadDelimiter calls between them. After every step it
' checks ctrl.ErrIndx and stops once that is zero or more, so a failed child leaves the later
' fields Nothing and the error position set for the caller. DATUM then classifies itself from its
' spheroid's numbers and its name and maps the result to a proj definition.
Namespace GeoWKTNameSpace
''' <summary>
''' Expects a name, then a SPHEROID, then optionally TOWGS84, AUTHORITY, or TOWGS84 followed by
''' AUTHORITY.
''' </summary>
Friend Class DATUM
    Inherits KeyPar

    Public Name As NamePar
    Public Spheroid As SPHEROID
    Public To_wgs84 As TOWGS84
    Public Authority As AUTHORITY

    Sub New(ctrl As GeoWKT)
        Dim isDelimiter As Boolean
        ' A wrong keyword records the current position as the error and leaves every field
        ' Nothing.
        If ctrl.ReadKey() <> "DATUM" Then
            ctrl.ErrIndx = ctrl.fIndx
            Exit Sub
        End If
        ctrl.fIndx = ctrl.fIndxNew
        Name = New NamePar(ctrl)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        ctrl.ReadDelimiter(False, True)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        Spheroid = New SPHEROID(ctrl)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        ' When this returns False an optional element is expected next and is chosen by its
        ' keyword; any keyword other than TOWGS84 or AUTHORITY is an error at the current
        ' position.
        isDelimiter = ctrl.ReadDelimiter(True, True)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        If Not isDelimiter Then
            If ctrl.ReadKey() = "TOWGS84" Then
                To_wgs84 = New TOWGS84(ctrl)
                If ctrl.ErrIndx >= 0 Then Exit Sub
                isDelimiter = ctrl.ReadDelimiter(True, True)
                If ctrl.ErrIndx >= 0 Then Exit Sub
                ' AUTHORITY may follow TOWGS84, but TOWGS84 is not accepted after AUTHORITY.
                If Not isDelimiter Then
                    Authority = New AUTHORITY(ctrl)
                    If ctrl.ErrIndx >= 0 Then Exit Sub
                End If
            ElseIf ctrl.ReadKey() = "AUTHORITY" Then
                Authority = New AUTHORITY(ctrl)
                If ctrl.ErrIndx >= 0 Then Exit Sub
            Else
                ctrl.ErrIndx = ctrl.fIndx
                Exit Sub
            End If
        End If
        ' The closing ReadDelimiter(True, False) runs only after a trailing AUTHORITY has been
        ' parsed; when the last ReadDelimiter(True, True) returned True it is skipped.
        If Not isDelimiter Then
            ctrl.ReadDelimiter(True, False)
        End If
    End Sub

    Public Enum splDatumType
        GSK_2011
        SK_42
        SK_95
        KRASOVSKY_1940
        WGS_84
        NotSpl
    End Enum
    ''' <summary>
    ''' A datum is recognised only when two checks agree: the spheroid numbers must match a known
    ''' ellipsoid exactly, and the trimmed, upper-cased name must be one of the aliases for it.
    ''' Example: the name Pulkovo_1942 on a 6378245 / 298.3 spheroid gives SK_42, while the same
    ''' name on a WGS 1984 spheroid gives NotSpl.
    ''' </summary>
    Function DefineDatumSplType() As splDatumType
        Dim ChSplDatumName As String
        ' A DATUM whose parse stopped early can lack its spheroid or its name, and is then
        ' reported as NotSpl.
        If Me.Spheroid Is Nothing OrElse Me.Name Is Nothing Then
            Return splDatumType.NotSpl
        End If
        ChSplDatumName = Trim(Me.Name.Name.ToUpper())
        Select Case Me.Spheroid.MyType
            Case SPHEROID.SpheroidType.Krasovsky_1940
                ' Krasovsky 1940
                Select Case ChSplDatumName
                    Case "D_PULKOVO", "D_PULKOVO_1942", "D_PULKOVO_42", "PULKOVO 1942", "PULKOVO_1942", "PULKOVO_42", "PULKOVO"
                        Return splDatumType.SK_42
                    Case "D_PULKOVO_1995", "D_PULKOVO_95", "PULKOVO 1995", "PULKOVO_1995", "PULKOVO_95"
                        Return splDatumType.SK_95
                    Case "D_KRASOVSKY_1940", "D_KRASOVSKY_40", "KRASOVSKY 1940", "KRASOVSKY_1940", "KRASOVSKY_40"
                        Return splDatumType.KRASOVSKY_1940
                    Case Else
                        Return splDatumType.NotSpl
                End Select
            Case SPHEROID.SpheroidType.WGS_1984
                ' WGS 1984
                Select Case ChSplDatumName
                    Case "D_WGS_1984", "D_WGS_84", "WGS 1984", "WGS_1984", "WGS_84"
                        Return splDatumType.WGS_84
                    Case Else
                        Return splDatumType.NotSpl
                End Select
            Case SPHEROID.SpheroidType.Russia_2011
                ' Russia 2011
                Select Case ChSplDatumName
                    Case "D_RUSSIA_2011", "D_RUSSIA_11", "RUSSIA 2011", "RUSSIA_2011", "RUSSIA_11"
                        Return splDatumType.GSK_2011
                    Case Else
                        Return splDatumType.NotSpl
                End Select
            Case Else
                Return splDatumType.NotSpl
        End Select
    End Function
    ''' <summary>
    ''' Returns an EPSG identifier for the recognised Krasovsky and WGS datums, an explicit proj
    ''' string for GSK_2011, and an empty string otherwise, so callers must check for the empty
    ''' result.
    ''' </summary>
    Function DefineProj4Def() As String
        Select Case Me.DefineDatumSplType
            Case splDatumType.SK_42
                Return "EPSG:4284"
            Case splDatumType.SK_95
                Return "EPSG:4200"
            Case splDatumType.KRASOVSKY_1940
                Return "EPSG:4024"
            Case splDatumType.WGS_84
                Return "EPSG:4326"
            Case splDatumType.GSK_2011
                ' The +b value equals a − a / 298.2564151, the same semi-minor axis that the
                ' Ellipsoid class in GSK2011Trasform derives from these two numbers.
                Return "+proj=longlat +a=6378136.5 +b=6356751.757955603 +towgs84=0.013,-0.092,-0.03,-0.001738,0.003559,-0.004263,0.0074 +no_defs"
            Case Else
                Return ""
        End Select
    End Function
End Class
''' <summary>
''' Holds a name, the semi-major axis and the inverse flattening, followed by an optional AUTHORITY.
''' </summary>
Friend Class SPHEROID
    Inherits KeyPar

    Public Name As NamePar
    Public Semi_major_axis As NumberPar
    Public Inverse_flattening As NumberPar
    Public Authority As AUTHORITY

    Sub New(ctrl As GeoWKT)
        Dim isDelimiter As Boolean
        If ctrl.ReadKey() <> "SPHEROID" Then
            ctrl.ErrIndx = ctrl.fIndx
            Exit Sub
        End If
        ctrl.fIndx = ctrl.fIndxNew
        Name = New NamePar(ctrl)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        ctrl.ReadDelimiter(False, True)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        Semi_major_axis = New NumberPar(ctrl)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        ctrl.ReadDelimiter(False, True)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        Inverse_flattening = New NumberPar(ctrl)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        ' When this returns False an AUTHORITY must follow, and the closing ReadDelimiter(True,
        ' False) is then made here.
        isDelimiter = ctrl.ReadDelimiter(True, True)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        If Not isDelimiter Then
            Authority = New AUTHORITY(ctrl)
            If ctrl.ErrIndx >= 0 Then Exit Sub
            ctrl.ReadDelimiter(True, False)
        End If
    End Sub

    Enum SpheroidType
        Krasovsky_1940
        WGS_1984
        Russia_2011
        Unknown
    End Enum

    ''' <summary>
    ''' Classifies the ellipsoid by exact equality of the parsed numbers, which are read with the
    ''' invariant culture so a period is the decimal separator; "6378245" and "298.3" give
    ''' Krasovsky_1940, while 298.2999 gives Unknown.
    ''' </summary>
    ReadOnly Property MyType As SpheroidType
        Get
            Dim flattening, semiMajor As Double
            ' A spheroid whose parse stopped before its numbers is Unknown.
            If Semi_major_axis Is Nothing OrElse Inverse_flattening Is Nothing Then Return SpheroidType.Unknown
            semiMajor = Double.Parse(Semi_major_axis.strValue, Globalization.CultureInfo.InvariantCulture)
            flattening = Double.Parse(Inverse_flattening.strValue, Globalization.CultureInfo.InvariantCulture)
            If semiMajor = 6378245 AndAlso flattening = 298.3 Then Return SpheroidType.Krasovsky_1940
            If semiMajor = 6378137 AndAlso flattening = 298.257223563 Then Return SpheroidType.WGS_1984
            If semiMajor = 6378136.5 AndAlso flattening = 298.2564151 Then Return SpheroidType.Russia_2011
            Return SpheroidType.Unknown
        End Get
    End Property
End Class
''' <summary>
''' Same layout as SPHEROID but with a single number, the meridian longitude, before the optional
''' AUTHORITY.
''' </summary>
Friend Class PRIMEM
    Inherits KeyPar

    Public Name As NamePar
    Public Longitude As NumberPar
    Public Authority As AUTHORITY

    Sub New(ctrl As GeoWKT)
        Dim isDelimiter As Boolean
        If ctrl.ReadKey() <> "PRIMEM" Then
            ctrl.ErrIndx = ctrl.fIndx
            Exit Sub
        End If
        ctrl.fIndx = ctrl.fIndxNew
        Name = New NamePar(ctrl)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        ctrl.ReadDelimiter(False, True)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        Longitude = New NumberPar(ctrl)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        isDelimiter = ctrl.ReadDelimiter(True, True)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        If Not isDelimiter Then
            Authority = New AUTHORITY(ctrl)
            If ctrl.ErrIndx >= 0 Then Exit Sub
            ctrl.ReadDelimiter(True, False)
        End If
    End Sub
End Class
''' <summary>
''' Reads a unit name and its conversion factor, then an optional AUTHORITY, following the same
''' delimiter pattern as PRIMEM.
''' </summary>
Friend Class UNIT
    Inherits KeyPar

    Public Name As NamePar
    Public ConversionFactor As NumberPar
    Public Authority As AUTHORITY

    Sub New(ctrl As GeoWKT)
        Dim isDelimiter As Boolean
        If ctrl.ReadKey() <> "UNIT" Then
            ctrl.ErrIndx = ctrl.fIndx
            Exit Sub
        End If
        ctrl.fIndx = ctrl.fIndxNew
        Name = New NamePar(ctrl)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        ctrl.ReadDelimiter(False, True)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        ConversionFactor = New NumberPar(ctrl)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        isDelimiter = ctrl.ReadDelimiter(True, True)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        If Not isDelimiter Then
            Authority = New AUTHORITY(ctrl)
            If ctrl.ErrIndx >= 0 Then Exit Sub
            ctrl.ReadDelimiter(True, False)
        End If
    End Sub
End Class
''' <summary>
''' Reads two name values, the authority name and its code, then closes the element; unlike the
''' others it has no optional part.
''' </summary>
Friend Class AUTHORITY
    Inherits KeyPar

    Public Name As NamePar
    Public Code As NamePar

    Sub New(ctrl As GeoWKT)
        If ctrl.ReadKey() <> "AUTHORITY" Then
            ctrl.ErrIndx = ctrl.fIndx
            Exit Sub
        End If
        ctrl.fIndx = ctrl.fIndxNew
        Name = New NamePar(ctrl)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        ctrl.ReadDelimiter(False, True)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        Code = New NamePar(ctrl)
        If ctrl.ErrIndx >= 0 Then Exit Sub
        ctrl.ReadDelimiter(True, False)
    End Sub
End Class
Friend Class TOWGS84
    Inherits KeyPar

    ''' <summary>
    ''' par7(6) declares indices 0 to 6, so seven numbers in total.
    ''' </summary>
    Public par7(6) As NumberPar

    Sub New(ctrl As GeoWKT)
        If ctrl.ReadKey() <> "TOWGS84" Then
            ctrl.ErrIndx = ctrl.fIndx
            Exit Sub
        End If
        ctrl.fIndx = ctrl.fIndxNew
        ' Reads seven numbers with a separator before each one after the first; a failure partway
        ' leaves the remaining entries Nothing.
        For i As Integer = 0 To 6
            If i > 0 Then
                ctrl.ReadDelimiter(False, True)
                If ctrl.ErrIndx >= 0 Then Exit Sub
            End If
            par7(i) = New NumberPar(ctrl)
            If ctrl.ErrIndx >= 0 Then Exit Sub
        Next
        ctrl.ReadDelimiter(True, False)
    End Sub
End Class
End Namespace
