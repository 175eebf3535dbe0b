' Parses a WKT coordinate-system string into a tree of element objects, then reads simple facts
' and a proj4-style definition from that tree. GeoWKT holds the text, a shared cursor (fIndx) and
' an error position (ErrIndx). Each element constructor takes that GeoWKT, checks its keyword with
' ReadKey, moves past the '[' via fIndxNew, reads its fields with NamePar, NumberPar, child
' constructors and ReadDelimiter, and leaves the cursor just past its own ']'. Parsing stops at
' the first failure: that step sets ErrIndx to a non-negative position, and every caller checks it
' before going on. After construction, the properties and Define* functions walk the resulting
' PROJCS or GEOGCS root.
Namespace GeoWKTNameSpace
Friend Class GeoWKT

    ''' <summary>
    ''' ErrorType is reported when no root was built or the root is neither GEOGCS nor PROJCS.
    ''' </summary>
    Public Enum PRJType
        Projected
        NotProjected
        ErrorType
    End Enum

    ''' <summary>
    ''' The whole WKT text; the parser only reads it and never changes it.
    ''' </summary>
    Public WKTString As String
    ''' <summary>
    ''' Shared read cursor. Each element reads from here and leaves it after the text it used, so
    ''' the next element starts in the right place.
    ''' </summary>
    Public fIndx As Integer
    ''' <summary>
    ''' Position just after the '[' found by the last ReadKey call. The caller copies it into fIndx
    ''' only once the keyword matches, which lets ReadKey work as a look-ahead.
    ''' </summary>
    Public fIndxNew As Integer
    ''' <summary>
    ''' -1 means no error; otherwise it is the cursor position where parsing failed.
    ''' </summary>
    Public ErrIndx As Integer

    ''' <summary>
    ''' Decided only by the runtime type of ResPar. A partly built root still reports its type, so
    ''' callers should also check wktWithErrors.
    ''' </summary>
    ReadOnly Property wktType As PRJType
        Get
            If ResPar Is Nothing Then Return PRJType.ErrorType
            If TypeOf ResPar Is GEOGCS Then Return PRJType.NotProjected
            If TypeOf ResPar Is PROJCS Then Return PRJType.Projected
            Return PRJType.ErrorType
        End Get
    End Property

    ReadOnly Property wktWithErrors As Boolean
        Get
            ' Any non-negative ErrIndx marks a failure, including one at position 0.
            Return ErrIndx >= 0
        End Get
    End Property

    Public Sub New(ByVal _WKTString As String)
        WKTString = _WKTString
        fIndx = 0
        ErrIndx = -1
        ResPar = Nothing
        ' Only looks at the root keyword without moving the cursor; the GEOGCS or PROJCS
        ' constructor reads it again and consumes it.
        Dim key As String = ReadKey()
        If key = "GEOGCS" Then
            ResPar = New GEOGCS(Me)
        ElseIf key = "PROJCS" Then
            ResPar = New PROJCS(Me)
        Else
            ' An unknown or missing root keyword leaves ResPar as Nothing and records the failure
            ' at the current cursor, here 0.
            ErrIndx = fIndx
        End If
    End Sub

    ''' <summary>
    ''' Default property, so a caller can write wkt("scale_factor"). It returns the first parameter
    ''' whose name matches without regard to case, or Nothing when the root is not projected or has
    ''' no such parameter.
    ''' </summary>
    Default Public ReadOnly Property ProjectionParameter(ByVal ParName As String) As PARAMETER
        Get
            If wktType <> PRJType.Projected Then Return Nothing
            Dim TmpRes_PROJCS As PROJCS = CType(ResPar, PROJCS)
            If TmpRes_PROJCS.Parameters Is Nothing Then Return Nothing
            For i As Integer = 0 To TmpRes_PROJCS.Parameters.Count - 1
                ' Comparing the upper-cased forms makes "Central_Meridian" and "central_meridian"
                ' equal.
                If TmpRes_PROJCS.Parameters(i).Name.Name.ToUpper = ParName.ToUpper Then
                    Return TmpRes_PROJCS.Parameters(i)
                End If
            Next
            Return Nothing
        End Get
    End Property


    Public ReadOnly Property ProjectionCentralMeridian As Double
        Get
            Dim centralMeridian As PARAMETER = ProjectionParameter("central_meridian")
            ' -999 means no central_meridian parameter. A value that is present but not numeric
            ' still makes Double.Parse throw.
            If centralMeridian Is Nothing Then Return -999
            ' WKT numbers always use a decimal dot, so they are parsed with the invariant culture.
            Return Double.Parse(centralMeridian.Value.strValue, Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    Public ReadOnly Property xy2m As Double
        Get
            ' 0 means no usable linear unit: the root is not projected, the unit is missing, or
            ' its conversion factor is missing.
            If wktType <> PRJType.Projected Then Return 0
            Dim TmpRes_PROJCS As PROJCS = CType(ResPar, PROJCS)
            If TmpRes_PROJCS.Linear_unit Is Nothing OrElse TmpRes_PROJCS.Linear_unit.ConversionFactor Is Nothing Then Return 0
            ' The unit's conversion factor as written, for example "1" for metres, parsed with the
            ' invariant culture.
            Return Double.Parse(TmpRes_PROJCS.Linear_unit.ConversionFactor.strValue, Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    ''' <summary>
    ''' Returns the datum name for either root type, and "" when there is no root or no datum.
    ''' </summary>
    Public ReadOnly Property DATUM As String
        Get
            Dim Tmp_GEOGCS As GEOGCS = Nothing
            If ResPar Is Nothing Then Return ""
            If TypeOf ResPar Is GEOGCS Then
                Tmp_GEOGCS = CType(ResPar, GEOGCS)
            Else
                ' ResPar is only ever set to GEOGCS or PROJCS here, so anything that is not a
                ' GEOGCS is treated as PROJCS.
                Dim TmpRes_PROJCS As PROJCS = CType(ResPar, PROJCS)
                Tmp_GEOGCS = TmpRes_PROJCS.Geographic_cs
            End If
            If Not Tmp_GEOGCS Is Nothing AndAlso
               Not Tmp_GEOGCS.Datum Is Nothing Then
                Return Tmp_GEOGCS.Datum.Name.Name
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Passes the call to the root. A projected root asks its GEOGCS, and a geographic root asks
    ''' its DATUM.
    ''' </summary>
    Function DefineDatumSplType() As DATUM.splDatumType
        If wktType = PRJType.Projected Then
            Dim TmpRes_PROJCS As PROJCS = CType(ResPar, PROJCS)
            Return TmpRes_PROJCS.DefineDatumSplType()
        ElseIf wktType = PRJType.NotProjected Then
            Dim TmpRes_GEOGCS As GEOGCS = CType(ResPar, GEOGCS)
            Return TmpRes_GEOGCS.DefineDatumSplType()
        End If
        ' Used when there is no recognised root.
        Return TestShape.GeoWKTNameSpace.DATUM.splDatumType.NotSpl
    End Function

    ''' <summary>
    ''' For a projected root this gives the full tmerc definition from PROJCS.DefineProj4Def; for a
    ''' geographic root it gives the datum's definition.
    ''' </summary>
    Function DefineProj4Def() As String
        If wktType = PRJType.Projected Then
            Dim TmpRes_PROJCS As PROJCS = CType(ResPar, PROJCS)
            Return TmpRes_PROJCS.DefineProj4Def()
        ElseIf wktType = PRJType.NotProjected Then
            Dim TmpRes_GEOGCS As GEOGCS = CType(ResPar, GEOGCS)
            Return TmpRes_GEOGCS.DefineProj4Def()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Unlike DefineProj4Def, this always returns only the geographic part, even for a projected
    ''' root.
    ''' </summary>
    Function Define_Geo_Proj4Def() As String
        If wktType = PRJType.Projected Then
            Dim TmpRes_PROJCS As PROJCS = CType(ResPar, PROJCS)
            If TmpRes_PROJCS.Geographic_cs Is Nothing Then Return ""
            Return TmpRes_PROJCS.Geographic_cs.DefineProj4Def()
        ElseIf wktType = PRJType.NotProjected Then
            Dim TmpRes_GEOGCS As GEOGCS = CType(ResPar, GEOGCS)
            Return TmpRes_GEOGCS.DefineProj4Def()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Root of the parsed tree, or Nothing when the root keyword was not recognised.
    ''' </summary>
    Public ResPar As KeyPar

    ''' <summary>
    ''' Look-ahead: returns the trimmed text from fIndx up to the next '[' and stores the position
    ''' after that bracket in fIndxNew. fIndx itself is left unchanged.
    ''' </summary>
    Function ReadKey() As String
        ' Only running past the end counts as an error here; a missing bracket returns "" without
        ' setting ErrIndx.
        If fIndx >= WKTString.Length Then
            ErrIndx = fIndx
            Return ""
        End If
        ' Example: with fIndx=0 on "GEOGCS[...", brckt is 6, so the key is "GEOGCS" and fIndxNew
        ' becomes 7.
        Dim brckt As Integer = WKTString.IndexOf("[", fIndx)
        ' A '[' as the very last character cannot start an element, so it is treated like having
        ' no bracket at all.
        If brckt < 0 OrElse brckt = WKTString.Length - 1 Then
            fIndxNew = fIndx
            Return ""
        End If
        fIndxNew = brckt + 1
        Return Trim(WKTString.Substring(fIndx, brckt - fIndx))
    End Function

    ''' <summary>
    ''' Skips spaces, then takes one ',' or ']' and returns True only for ']'. maybeEndKey allows
    ''' ']' and maybeComma allows ','; a delimiter that is not allowed, or any other character, sets
    ''' ErrIndx.
    ''' </summary>
    Function ReadDelimiter(Optional ByVal maybeEndKey As Boolean = False, Optional ByVal maybeComma As Boolean = True) As Boolean
        If fIndx >= WKTString.Length Then
            ErrIndx = fIndx
            Return False
        End If
        ' Only the space character is skipped; tabs or line breaks next to a delimiter are treated
        ' as errors.
        For iSp As Integer = fIndx To WKTString.Length - 1
            If WKTString.Substring(iSp, 1) <> " " Then
                fIndx = iSp
                Exit For
            End If
        Next
        If fIndx >= WKTString.Length Then
            ErrIndx = fIndx
            Return False
        End If
        Dim d As String = WKTString.Substring(fIndx, 1)
        Dim RBr As Boolean
        ' A comma as the last character is an error, because nothing could follow it.
        Select Case d
            Case ","
                If maybeComma Then
                    If fIndx = WKTString.Length - 1 Then
                        ErrIndx = fIndx
                    Else
                        fIndx += 1
                    End If
                Else
                    ErrIndx = fIndx
                End If
                RBr = False
            ' When ']' is reported but not allowed, the cursor stays on it and ErrIndx points at
            ' it.
            Case "]"
                If maybeEndKey Then
                    fIndx += 1
                Else
                    ErrIndx = fIndx
                End If
                RBr = True
            Case Else
                ErrIndx = fIndx
                RBr = False
        End Select
        ' After a delimiter is taken, spaces are skipped so the next reader starts on real text.
        ' After a comma, a single character left before the end counts as an error.
        If ErrIndx < 0 Then
            For iSp As Integer = fIndx To WKTString.Length - 1
                If WKTString.Substring(iSp, 1) <> " " Then
                    fIndx = iSp
                    Exit For
                End If
            Next
            If Not RBr AndAlso fIndx = WKTString.Length - 1 Then ErrIndx = fIndx
        End If
        Return RBr
    End Function

End Class

''' <summary>
''' Common base type only; it declares no members.
''' </summary>
Friend MustInherit Class WKT_Par
End Class

''' <summary>
''' A quoted name. The cursor must be on the opening quote, and it ends just past the closing quote.
''' </summary>
Friend Class NamePar
    Inherits WKT_Par

    Public Name As String = ""

    Sub New(ByVal ctrl As GeoWKT)
        ' At least two characters must remain, enough for an empty name "".
        If ctrl.fIndx > ctrl.WKTString.Length - 2 Then ctrl.ErrIndx = ctrl.fIndx : Return
        If ctrl.WKTString.Substring(ctrl.fIndx, 1) <> """" Then ctrl.ErrIndx = ctrl.fIndx : Return
        ' No escape handling: the name ends at the very next quote.
        Dim closingQuote As Integer = ctrl.WKTString.IndexOf("""", ctrl.fIndx + 1)
        If closingQuote < 0 Then ctrl.ErrIndx = ctrl.fIndx : Return
        ' Example: on "WGS 84", the name is WGS 84 and fIndx moves past the second quote.
        Name = ctrl.WKTString.Substring(ctrl.fIndx + 1, closingQuote - ctrl.fIndx - 1)
        ctrl.fIndx = closingQuote + 1
    End Sub

End Class

''' <summary>
''' A bare value kept as text, not converted to a number. It runs up to the nearest ',' or ']'.
''' </summary>
Friend Class NumberPar
    Inherits WKT_Par
    Public strValue As String = ""

    Sub New(ByVal ctrl As GeoWKT)
        If ctrl.fIndx = ctrl.WKTString.Length Then ctrl.ErrIndx = ctrl.fIndx : Return
        ' The nearer of the two delimiters ends the value. For "0.9996]" the ']' ends it, giving
        ' "0.9996".
        Dim nextRBr As Integer = ctrl.WKTString.IndexOf("]", ctrl.fIndx)
        Dim nextComma As Integer = ctrl.WKTString.IndexOf(",", ctrl.fIndx)
        If nextRBr < 0 AndAlso nextComma < 0 Then ctrl.ErrIndx = ctrl.fIndx : Return
        Dim lastIndx As Integer
        If nextRBr < 0 Then
            lastIndx = nextComma
        ElseIf nextComma < 0 Then
            lastIndx = nextRBr
        Else
            lastIndx = Math.Min(nextRBr, nextComma)
        End If
        strValue = Trim(ctrl.WKTString.Substring(ctrl.fIndx, lastIndx - ctrl.fIndx))
        ' The cursor stops on the delimiter, not after it, so the caller's ReadDelimiter can take
        ' it.
        ctrl.fIndx = lastIndx
    End Sub

End Class

''' <summary>
''' Base type of all bracketed elements; ResPar is declared with this type.
''' </summary>
Friend Class KeyPar
    Inherits WKT_Par
End Class

''' <summary>
''' A projected coordinate system, read in fixed order: name, GEOGCS, PROJECTION, any number of
''' PARAMETERs, UNIT, then either two AXIS elements with an optional AUTHORITY, or an AUTHORITY
''' alone.
''' </summary>
Friend Class PROJCS
    Inherits KeyPar
    Public Name As NamePar
    Public Geographic_cs As GEOGCS
    Public Projection As PROJECTION
    Public Parameters As List(Of PARAMETER)
    Public Linear_unit As UNIT
    Public Twin_axes1 As AXIS
    Public Twin_axes2 As AXIS
    Public Authority As AUTHORITY
    Public Proj4Def As String = ""
    ''' <summary>
    ''' Cached result of the last DefineDatumSplType call.
    ''' </summary>
    Public DatumSplType As DATUM.splDatumType = DATUM.splDatumType.NotSpl

    Sub New(ByVal ctrl As GeoWKT)
        ' Checks the keyword again so this constructor also works when called directly.
        If ctrl.ReadKey <> "PROJCS" Then ctrl.ErrIndx = ctrl.fIndx : Return
        ctrl.fIndx = ctrl.fIndxNew
        Name = New NamePar(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ' The comma after the name; the default arguments make ']' an error at this point.
        ctrl.ReadDelimiter()
        If ctrl.ErrIndx >= 0 Then Return
        Geographic_cs = New GEOGCS(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ctrl.ReadDelimiter()
        If ctrl.ErrIndx >= 0 Then Return
        Projection = New PROJECTION(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ctrl.ReadDelimiter()
        If ctrl.ErrIndx >= 0 Then Return
        ' Parameters is created only after the name, GEOGCS and PROJECTION were read, so a
        ' non-Nothing list also means Projection was built.
        Parameters = New List(Of PARAMETER)
        Dim Par1 As PARAMETER
        ' Look-ahead that decides whether another PARAMETER follows. The first other keyword ends
        ' the loop, and that element must be a UNIT.
        Dim NexKey As String = ctrl.ReadKey()
        Do While NexKey = "PARAMETER"
            Par1 = New PARAMETER(ctrl)
            If ctrl.ErrIndx >= 0 Then Return
            Parameters.Add(Par1)
            ctrl.ReadDelimiter()
            If ctrl.ErrIndx >= 0 Then Return
            NexKey = ctrl.ReadKey()
        Loop
        Linear_unit = New UNIT(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ' True means the PROJCS's own ']' came right after the unit and has already been taken.
        Dim Toend As Boolean = ctrl.ReadDelimiter(True)
        If ctrl.ErrIndx >= 0 Then Return
        If Not Toend Then
            ' ReadKey is called again in the ElseIf; that is harmless because it does not move
            ' fIndx.
            If ctrl.ReadKey() = "AXIS" Then
                Twin_axes1 = New AXIS(ctrl)
                If ctrl.ErrIndx >= 0 Then Return
                ctrl.ReadDelimiter()
                If ctrl.ErrIndx >= 0 Then Return
                Twin_axes2 = New AXIS(ctrl)
                If ctrl.ErrIndx >= 0 Then Return
                Toend = ctrl.ReadDelimiter(True)
                If ctrl.ErrIndx >= 0 Then Return
                If Not Toend Then
                    Authority = New AUTHORITY(ctrl)
                    If ctrl.ErrIndx >= 0 Then Return
                End If
            ElseIf ctrl.ReadKey() = "AUTHORITY" Then
                ' An AUTHORITY with no axes before it.
                Authority = New AUTHORITY(ctrl)
                If ctrl.ErrIndx >= 0 Then Return
            Else
                ' Any other keyword after the unit makes the whole string fail.
                ctrl.ErrIndx = ctrl.fIndx
                Return
            End If
        End If
        If Not Toend Then
            ' Takes the closing ']' when an earlier ReadDelimiter did not; a comma here is an
            ' error. Its result is not checked here, but ErrIndx carries any failure to the
            ' caller.
            ctrl.ReadDelimiter(True, False)
        End If
    End Sub

    ''' <summary>
    ''' Passes the call to the geographic system and caches the result.
    ''' </summary>
    Function DefineDatumSplType() As DATUM.splDatumType
        DatumSplType = DATUM.splDatumType.NotSpl
        If Not Geographic_cs Is Nothing Then DatumSplType = Geographic_cs.DefineDatumSplType()
        Return DatumSplType
    End Function

    ''' <summary>
    ''' Builds a tmerc definition for the two projection names handled here, combining the five
    ''' projection parameters with the datum terms from the GEOGCS. It returns "" whenever any part
    ''' is missing or unsupported.
    ''' </summary>
    Function DefineProj4Def() As String
        '+proj=tmerc
        '+lat_0=0
        '+lon_0=21
        '+k=0.999999
        '+x_0=4328000
        '+y_0=0
        ' +ellps=krass 
        '+towgs84=23.92,-141.27,-80.9,-0,0.35,0.82,-0.12
        '+units=m +no_defs
        Proj4Def = ""
        If Parameters Is Nothing Then Return Proj4Def
        ' The name check ignores case; any other projection, such as one named
        ' Lambert_Conformal_Conic, gives "".
        If Projection.Name.Name.ToLower <> "gauss_kruger" AndAlso
                Projection.Name.Name.ToLower <> "transverse_mercator" Then
            Proj4Def = ""
            Return Proj4Def
        End If
        Dim proj4G As String = ""
        ' The geographic part comes from GEOGCS.DefineProj4Def and so from the DATUM element.
        If Not Geographic_cs Is Nothing Then proj4G = Geographic_cs.DefineProj4Def()
        If proj4G = "" Then
            Proj4Def = ""
            Return Proj4Def
        End If
        Dim proj4Geog As String = ""
        ' When the datum gives an "EPSG:" code, only the four exact strings below are turned into
        ' proj4 terms. Any other code, or extra text around the code, ends with "".
        If proj4G.Contains("EPSG:") Then
            Dim ifSupEpsg As Boolean = False
            Dim toWGS As String = ""
            Dim ellipsoid As String = ""
            Dim datum As String = ""
            Select Case proj4G
                Case "EPSG:4284"
                    toWGS = "+towgs84=23.92,-141.27,-80.9,-0,0.35,0.82,-0.12"
                    ellipsoid = "+ellps=krass"
                    ifSupEpsg = True
                Case "EPSG:4200"
                    toWGS = "+towgs84=24.82,-131.21,-82.66,-0,-0,0.16,-0.12"
                    ellipsoid = "+ellps=krass"
                    ifSupEpsg = True
                Case "EPSG:4024"
                    ellipsoid = "+ellps=krass"
                    ifSupEpsg = True
                Case "EPSG:4326"
                    toWGS = "+towgs84=0,0,0,0,0,0,0"
                    ellipsoid = "+ellps=WGS84"
                    datum = "+datum=WGS84"
                    ifSupEpsg = True
            End Select
            ' Example: "EPSG:4024" builds "+proj=longlat +ellps=krass +no_defs".
            If ifSupEpsg Then
                proj4Geog = "+proj=longlat"
                If ellipsoid <> "" Then proj4Geog &= " " & ellipsoid
                If datum <> "" Then proj4Geog &= " " & datum
                If toWGS <> "" Then proj4Geog &= " " & toWGS
                proj4Geog &= " +no_defs"
            Else
                Proj4Def = ""
                Return Proj4Def
            End If
        Else
            ' Text that is not an EPSG code is used as given, only trimmed.
            proj4Geog = Trim(proj4G)
        End If
        ' Removes the longlat and no_defs terms, so only the datum, ellipsoid and towgs84 terms go
        ' into the projected string.
        proj4Geog = proj4Geog.Replace("+proj=longlat", "")
        proj4Geog = proj4Geog.Replace("+no_defs", "")
        proj4Geog = Trim(proj4Geog)

        ' Each of the five values is kept as text exactly as written in the WKT.
        Dim proj4scale_factor As String = ""
        Dim proj4latitude As String = ""
        Dim proj4central_meridian As String = ""
        Dim proj4false_easting As String = ""
        Dim proj4false_northing As String = ""
        For i As Integer = 0 To Parameters.Count - 1
            ' Parameter names are compared in lower case. If a name appears twice, the later value
            ' wins.
            Dim ParName As String = Parameters(i).Name.Name.ToLower
            Select Case ParName
                Case "scale_factor"
                    proj4scale_factor = Trim(Parameters(i).Value.strValue)
                Case "latitude_of_origin"
                    proj4latitude = Trim(Parameters(i).Value.strValue)
                Case "central_meridian"
                    proj4central_meridian = Trim(Parameters(i).Value.strValue)
                Case "false_easting"
                    proj4false_easting = Trim(Parameters(i).Value.strValue)
                Case "false_northing"
                    proj4false_northing = Trim(Parameters(i).Value.strValue)
            End Select
        Next
        ' All five values are required; if any is missing, Proj4Def stays "".
        If proj4scale_factor = "" OrElse proj4latitude = "" OrElse proj4central_meridian = "" OrElse proj4false_easting = "" OrElse proj4false_northing = "" Then
        Else
            ' Example: lat 0, meridian 27, scale 1, easting 500000, northing 0 and datum terms
            ' "+ellps=krass" give "+proj=tmerc +lat_0=0 +lon_0=27 +k=1 +x_0=500000 +y_0=0
            ' +ellps=krass +units=m +no_defs".
            Proj4Def = "+proj=tmerc +lat_0=" & proj4latitude & " +lon_0=" & proj4central_meridian & " +k=" & proj4scale_factor & " +x_0=" & proj4false_easting & " +y_0=" & proj4false_northing & " " & proj4Geog & " +units=m +no_defs"
        End If


        Return Proj4Def
    End Function
End Class


''' <summary>
''' A geographic coordinate system, read in fixed order: name, DATUM, PRIMEM, UNIT, then the same
''' optional AXIS/AUTHORITY tail as PROJCS.
''' </summary>
Friend Class GEOGCS
    Inherits KeyPar
    Public Name As NamePar
    Public Datum As DATUM
    Public Prime_meridian As PRIMEM
    Public Angular_unit As UNIT
    Public Twin_axes1 As AXIS
    Public Twin_axes2 As AXIS
    Public Authority As AUTHORITY
    Public Proj4Def As String = ""
    Public DatumSplType As DATUM.splDatumType = DATUM.splDatumType.NotSpl
    Sub New(ByVal ctrl As GeoWKT)
        ' When built as a child of PROJCS, this check is what makes the second element there have
        ' to be GEOGCS.
        If ctrl.ReadKey <> "GEOGCS" Then ctrl.ErrIndx = ctrl.fIndx : Return
        ctrl.fIndx = ctrl.fIndxNew
        Name = New NamePar(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ctrl.ReadDelimiter()
        If ctrl.ErrIndx >= 0 Then Return
        Datum = New DATUM(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ctrl.ReadDelimiter()
        If ctrl.ErrIndx >= 0 Then Return
        Prime_meridian = New PRIMEM(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ctrl.ReadDelimiter()
        If ctrl.ErrIndx >= 0 Then Return
        Angular_unit = New UNIT(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ' True means this element's ']' directly followed the angular unit.
        Dim Toend As Boolean = ctrl.ReadDelimiter(True)
        If ctrl.ErrIndx >= 0 Then Return
        If Not Toend Then
            ' Look-ahead only; the AXIS or AUTHORITY constructor reads the keyword itself.
            If ctrl.ReadKey() = "AXIS" Then
                Twin_axes1 = New AXIS(ctrl)
                If ctrl.ErrIndx >= 0 Then Return
                ctrl.ReadDelimiter()
                If ctrl.ErrIndx >= 0 Then Return
                Twin_axes2 = New AXIS(ctrl)
                If ctrl.ErrIndx >= 0 Then Return
                Toend = ctrl.ReadDelimiter(True)
                If ctrl.ErrIndx >= 0 Then Return
                If Not Toend Then
                    Authority = New AUTHORITY(ctrl)
                    If ctrl.ErrIndx >= 0 Then Return
                End If
            ElseIf ctrl.ReadKey() = "AUTHORITY" Then
                Authority = New AUTHORITY(ctrl)
                If ctrl.ErrIndx >= 0 Then Return
            Else
                ctrl.ErrIndx = ctrl.fIndx
                Return
            End If
        End If
        ' Takes the closing ']' when the optional tail was present.
        If Not Toend Then
            ctrl.ReadDelimiter(True, False)
        End If
    End Sub

    ''' <summary>
    ''' Takes its result from the DATUM element and caches it; without a datum the result is NotSpl.
    ''' </summary>
    Function DefineDatumSplType() As DATUM.splDatumType
        DatumSplType = DATUM.splDatumType.NotSpl
        If Not Datum Is Nothing Then DatumSplType = Datum.DefineDatumSplType()
        Return DatumSplType
    End Function

    ''' <summary>
    ''' The result is whatever the DATUM element gives, either proj4 terms or an "EPSG:" code.
    ''' PROJCS.DefineProj4Def handles both forms.
    ''' </summary>
    Function DefineProj4Def() As String
        Proj4Def = ""
        If Not Datum Is Nothing Then Proj4Def = Datum.DefineProj4Def()
        Return Proj4Def
    End Function

End Class


''' <summary>
''' A named value: PARAMETER["name",value].
''' </summary>
Friend Class PARAMETER
    Inherits KeyPar
    Public Name As NamePar
    Public Value As NumberPar
    ''' <summary>
    ''' The keyword was already checked by the PROJCS loop, but it is checked again before fIndxNew
    ''' is used.
    ''' </summary>
    Sub New(ByVal ctrl As GeoWKT)
        If ctrl.ReadKey <> "PARAMETER" Then ctrl.ErrIndx = ctrl.fIndx : Return
        ctrl.fIndx = ctrl.fIndxNew
        Name = New NamePar(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ctrl.ReadDelimiter()
        If ctrl.ErrIndx >= 0 Then Return
        Value = New NumberPar(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ' The value must be followed by ']'; a second comma makes the parameter fail.
        ctrl.ReadDelimiter(True, False)
    End Sub

End Class

''' <summary>
''' The projection name plus an optional AUTHORITY.
''' </summary>
Friend Class PROJECTION
    Inherits KeyPar
    Public Name As NamePar
    Public authority As AUTHORITY
    Sub New(ByVal ctrl As GeoWKT)
        If ctrl.ReadKey <> "PROJECTION" Then ctrl.ErrIndx = ctrl.fIndx : Return
        ctrl.fIndx = ctrl.fIndxNew
        Name = New NamePar(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ' True means the projection ends right after its name, with no authority.
        Dim Toend As Boolean = ctrl.ReadDelimiter(True)
        If ctrl.ErrIndx >= 0 Then Return
        If Not Toend Then
            authority = New AUTHORITY(ctrl)
            If ctrl.ErrIndx >= 0 Then Return
            ctrl.ReadDelimiter(True, False)
        End If
    End Sub

End Class

Friend Class AXIS
    Inherits KeyPar
    Public Name As NamePar
    Public Spec As String
    ''' <summary>
    ''' A named axis whose direction is a bare word: AXIS["Easting",EAST].
    ''' </summary>
    Sub New(ByVal ctrl As GeoWKT)
        If ctrl.ReadKey <> "AXIS" Then ctrl.ErrIndx = ctrl.fIndx : Return
        ctrl.fIndx = ctrl.fIndxNew
        Name = New NamePar(ctrl)
        If ctrl.ErrIndx >= 0 Then Return
        ' The direction runs to the next ']' and takes its own closing bracket, so no
        ' ReadDelimiter follows here.
        Dim nextRBr As Integer = ctrl.WKTString.IndexOf("]", ctrl.fIndx)
        ' Fails when ']' comes straight after the name, leaving no room for a direction.
        If nextRBr <= ctrl.fIndx Then ctrl.ErrIndx = ctrl.fIndx : Return
        ' Skips exactly one character after the name, expected to be the comma. For ',EAST]' this
        ' gives "EAST".
        Spec = Trim(ctrl.WKTString.Substring(ctrl.fIndx + 1, nextRBr - ctrl.fIndx - 1))
        ' Only these seven upper-case words are accepted; "east" or any other word makes the parse
        ' fail.
        Select Case Spec
            Case "NORTH", "SOUTH", "EAST", "WEST", "UP", "DOWN", "OTHER"
                ctrl.fIndx = nextRBr + 1
            Case Else
                ctrl.ErrIndx = ctrl.fIndx
        End Select
    End Sub

End Class

End Namespace
