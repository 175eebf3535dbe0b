Imports MapTools
Imports TestShape
Imports TestShape.GeoWKTNameSpace

Public Class GeoWktTests

    <Fact>
    Public Sub ProjectedSystemIsParsed()
        ' GK7 is a PROJCS whose UNIT is Meter 1.0, which gives xy2m = 1, and its central meridian
        ' of 39 comes from the PARAMETER list.
        Dim wkt As New GeoWKT(GK7)
        Assert.False(wkt.wktWithErrors)
        Assert.Equal(GeoWKT.PRJType.Projected, wkt.wktType)
        Assert.Equal("D_Pulkovo_1942", wkt.DATUM)
        Assert.Equal(39.0, wkt.ProjectionCentralMeridian)
        Assert.Equal(1.0, wkt.xy2m)
        ' Parameter lookup ignores case ("false_easting" finds "False_Easting"), keeps the number
        ' as the text written in the WKT, and gives Nothing for a name that is not present.
        Assert.Equal("7500000.0", wkt("false_easting").Value.strValue)
        Assert.Null(wkt("azimuth"))
        Assert.Equal(GeoWKT.PRJType.NotProjected, New GeoWKT(SK42).wktType)
    End Sub

    ''' <summary>
    ''' ErrIndx is the zero-based character where parsing stopped: 0 when the text opens with
    ''' SPHEROID instead of a coordinate system, 11 at the D of DATUM where a comma was due (the
    ''' space before it is passed over), 41 at the ] of a SPHEROID holding one number, and 7 at a
    ''' name without quotes.
    ''' </summary>
    <Theory>
    <InlineData("SPHEROID[""S"",6378245,298.3]", 0)>
    <InlineData("GEOGCS[""A"" DATUM[", 11)>
    <InlineData("GEOGCS[""A"",DATUM[""D"",SPHEROID[""S"",6378245]]", 41)>
    <InlineData("GEOGCS[A,DATUM[", 7)>
    Public Sub ErrorIsPlacedAtItsPosition(wkt As String, errIndx As Integer)
        Dim parsed As New GeoWKT(wkt)
        Assert.True(parsed.wktWithErrors)
        Assert.Equal(errIndx, parsed.ErrIndx)
    End Sub

    ''' <summary>
    ''' A datum is recognised by its name in several spellings together with exact spheroid numbers:
    ''' "6378245" matches as well as "6378245.0", but a shortened inverse flattening, or Pulkovo
    ''' named with the WGS spheroid, gives NotSpl.
    ''' </summary>
    <Theory>
    <InlineData("D_Pulkovo_1942", "6378245.0", "298.3", CInt(DATUM.splDatumType.SK_42))>
    <InlineData("Pulkovo 1942", "6378245", "298.3", CInt(DATUM.splDatumType.SK_42))>
    <InlineData("D_Pulkovo_1995", "6378245.0", "298.3", CInt(DATUM.splDatumType.SK_95))>
    <InlineData("KRASOVSKY_1940", "6378245.0", "298.3", CInt(DATUM.splDatumType.KRASOVSKY_1940))>
    <InlineData("D_WGS_1984", "6378137.0", "298.257223563", CInt(DATUM.splDatumType.WGS_84))>
    <InlineData("D_WGS_1984", "6378137.0", "298.2572236", CInt(DATUM.splDatumType.NotSpl))>
    <InlineData("D_Pulkovo_1942", "6378137.0", "298.257223563", CInt(DATUM.splDatumType.NotSpl))>
    <InlineData("RUSSIA_2011", "6378136.5", "298.2564151", CInt(DATUM.splDatumType.GSK_2011))>
    Public Sub DatumIsKnownByNameAndSpheroid(name As String, a As String, rf As String, expected As Integer)
        Dim wkt As New GeoWKT("GEOGCS[""G"",DATUM[""" & name & """,SPHEROID[""S""," & a & "," & rf & "]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]")
        Assert.False(wkt.wktWithErrors)
        Assert.Equal(expected, CInt(wkt.DefineDatumSplType()))
    End Sub

    <Fact>
    Public Sub GaussKrugerGivesTmercProj4Text()
        ' The tmerc text takes lon_0 from Central_Meridian, x_0 from False_Easting and k from
        ' Scale_Factor, with krass as the ellipsoid.
        Assert.Equal("+proj=tmerc +lat_0=0.0 +lon_0=39.0 +k=1.0 +x_0=7500000.0 +y_0=0.0 +ellps=krass +towgs84=23.92,-141.27,-80.9,-0,0.35,0.82,-0.12 +units=m +no_defs",
                     New GeoWKT(GK7).DefineProj4Def())
        ' An empty string comes back for any projection other than Gauss_Kruger, for a missing
        ' Scale_Factor, and for a spheroid other than Krasovsky's.
        Assert.Equal("", New GeoWKT(GK7.Replace("Gauss_Kruger", "Lambert_Conformal_Conic")).DefineProj4Def())
        Assert.Equal("", New GeoWKT(GK7.Replace("PARAMETER[""Scale_Factor"",1.0],", "")).DefineProj4Def())
        Assert.Equal("", New GeoWKT(GK7.Replace("6378245.0,298.3", "6377397.155,299.1528128")).DefineProj4Def())
        ' EPSG:4284 is geographic Pulkovo 1942, the GEOGCS inside GK7.
        Assert.Equal("EPSG:4284", New GeoWKT(GK7).Define_Geo_Proj4Def())
    End Sub

    <Fact>
    Public Sub PartlyReadProjectedSystemAnswersEmpty()
        ' Only quoted text counts as a name, so the unquoted projection is an error; after it,
        ' parameter lookup gives Nothing and the derived values fall to −999 and 0.
        Dim noProjection As New GeoWKT(GK7.Replace("PROJECTION[""Gauss_Kruger""]", "PROJECTION[Gauss_Kruger]"))
        Assert.True(noProjection.wktWithErrors)
        Assert.Null(noProjection("central_meridian"))
        Assert.Equal(-999.0, noProjection.ProjectionCentralMeridian)
        Assert.Equal(0.0, noProjection.xy2m)
        Dim noName As New GeoWKT(GK7.Replace("""Pulkovo_1942_GK_Zone_7""", "Zone_7"))
        ' The type is already Projected from the PROJCS keyword even though the name after it
        ' could not be read, yet no geographic Proj4 text comes back.
        Assert.Equal(GeoWKT.PRJType.Projected, noName.wktType)
        Assert.Equal("", noName.Define_Geo_Proj4Def())
    End Sub

    <Fact>
    Public Sub NumbersAreReadWithADotUnderAnyCulture()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The thread culture is swapped here and restored in Finally, so later tests, which run
        ' one at a time, see the culture they started with.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Assert.Equal(DATUM.splDatumType.SK_42, New GeoWKT(SK42).DefineDatumSplType())
            Assert.Equal(39.0, New GeoWKT(GK7).ProjectionCentralMeridian)
            Assert.Equal(1.0, New GeoWKT(GK7).xy2m)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class

Public Class RuleTests

    <Fact>
    Public Sub Gsk2011TransformGivesKnownPointAndComesBack()
        Dim t As New GSK2011Trasform
        ' setTransformation reports whether a pair of systems is supported; the SK_42 to WGS_84
        ' pair at the end is refused.
        Assert.True(t.setTransformation(GSK2011Trasform.GEOGCS.SK_42, GSK2011Trasform.GEOGCS.GSK_2011))
        ' trans takes latitude before longitude, while PointD and Near take x as longitude and y
        ' as latitude.
        t.trans(55.75, 37.6, 0)
        ' PROJ's cct: cart on Krasovsky, Helmert (coordinate frame) of the SK-42 parameters, cart on GSK-2011.
        Near(37.59812825, 55.75004362, New PointD(t.lon, t.lat), 0.000001)
        ' The Helmert shift moves the ellipsoidal height as well, so a point given at height 0
        ' comes out about 5.1 m up.
        Assert.InRange(t.height, 5.06, 5.16)
        Dim lat As Double = t.lat, lon As Double = t.lon
        Assert.True(t.setTransformation(GSK2011Trasform.GEOGCS.GSK_2011, GSK2011Trasform.GEOGCS.SK_42))
        ' The reverse run starts from the transformed point and must land within 1e-7 degrees of
        ' where the forward run began.
        t.trans(lat, lon, 0)
        Near(37.6, 55.75, New PointD(t.lon, t.lat), 0.0000001)
        Assert.False(t.setTransformation(GSK2011Trasform.GEOGCS.SK_42, GSK2011Trasform.GEOGCS.WGS_84))
    End Sub

    <Fact>
    Public Sub RelationByYTellsAboveBelowAndIntersect()
        ' Read with the last two arguments as width and height, low spans y 0–4, high 5–10 and mid
        ' 3–7, so high is above low and mid overlaps both.
        Dim low As New rRectangleD(0, 0, 10, 4), high As New rRectangleD(0, 5, 10, 5), mid As New rRectangleD(0, 3, 10, 4)
        Assert.Equal(rRectangleD.yRel.Above, high.RelationByY(low))
        Assert.Equal(rRectangleD.yRel.Below, low.RelationByY(high))
        Assert.Equal(rRectangleD.yRel.Intersect, mid.RelationByY(high))
        Assert.Equal(rRectangleD.yRel.Intersect, mid.RelationByY(low))
    End Sub

    <Fact>
    Public Sub RuleMatchesThePathBelowTheMainFolder()
        Dim rule As New Form1.NotCoordFolderClass("old")
        ' The rule is matched regardless of case and only against the path below the main folder:
        ' "Golden" contains "old", while "/Old" as the main folder itself does not count.
        Assert.True(rule.myFile("/maps/Old/a.shp", "/maps"))
        Assert.True(rule.myFile("/maps/Golden/a.shp", "/maps"))
        Assert.False(rule.myFile("/Old/a.shp", "/Old"))
        Assert.False(rule.myFile("/maps/new/a.shp", "/maps"))
    End Sub

    <Fact>
    Public Sub ProcessShapeNamesWhatIsWrongAndLeavesTheSource()
        Dim frm As New Form1()
        Dim dir As String = NewFolder()
        ' The temp folder is dir & "Tmp", a sibling of dir rather than a folder inside it;
        ' constructing ProcessShape creates it.
        Dim ps As New ProcessShape(dir & "Tmp", "", Field(frm, "TargetCoordRef"), Field(frm, "TargetPRJ"))
        Assert.Equal("", ps.ErrTxt)
        Assert.True(IO.Directory.Exists(dir & "Tmp"))
        ' Passing Nothing for prj writes the set without a .prj, which is the first failure
        ' checked.
        WriteShape(IO.Path.Combine(dir, "a"), ShapeLib.ShapeType.Point, Nothing, Pts(37.6, 55.75))
        Dim shp As String = IO.Path.Combine(dir, "a.shp"), bytes As Byte() = IO.File.ReadAllBytes(shp)
        Dim tt As ShapeReadWriteClass.TRANS_TYPE
        Assert.False(ps.Process(shp, tt))
        Assert.Equal("отсутствует обязательный файл PRJ", ps.ErrTxt)
        IO.File.WriteAllText(IO.Path.Combine(dir, "a.prj"), "")
        Assert.False(ps.Process(shp, tt))
        Assert.Equal("пустой файл проекции", ps.ErrTxt)
        IO.File.WriteAllText(IO.Path.Combine(dir, "a.prj"), "GEOGCS[""x"",DATUM[")
        Assert.False(ps.Process(shp, tt))
        Assert.Equal("ошибки в файле проекции", ps.ErrTxt)
        ' Each failure leaves the source .shp byte for byte as it was and leaves nothing in the
        ' temp folder.
        Assert.Equal(bytes, IO.File.ReadAllBytes(shp))
        Assert.Empty(IO.Directory.GetFiles(dir & "Tmp"))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub FileStepsTakeEveryFileOfTheBaseName()
        Dim src As String = NewFolder(), dst As String = NewFolder()
        ' a.v2.shp and a.shp.xml start with "a" but do not have the base name "a", so the file
        ' steps must leave them alone.
        For Each name In {"a.shp", "a.dbf", "b.shp", "a.v2.shp", "a.shp.xml"}
            IO.File.WriteAllText(IO.Path.Combine(src, name), name)
        Next
        Assert.Equal(src & "\a", ProcessShape.FilePath2FilePathWithoutExtension(IO.Path.Combine(src, "a.shp")))
        Assert.True(ProcessShape.copyPath(src & "\a", dst & "\a"))
        Assert.Equal({"a.dbf", "a.shp"}, IO.Directory.GetFiles(dst).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f))
        ' Copying onto a set that is already there returns False.
        Assert.False(ProcessShape.copyPath(src & "\a", dst & "\a"))
        Assert.True(ProcessShape.clearPath(src & "\a"))
        Assert.Equal({"a.shp.xml", "a.v2.shp", "b.shp"}, IO.Directory.GetFiles(src).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub NormUnicodeReplacesSurrogatePairs()
        Dim pair As String = ChrW(&HD83D) & ChrW(&HDE00)
        Assert.Equal("a?b", WordReport.NormUnicode("a" & pair & "b"))
        ' Surrounding spaces are trimmed by default and passing False keeps them; a lone high
        ' surrogate passes through unchanged, and a single space stays a space rather than
        ' becoming empty.
        Assert.Equal("?", WordReport.NormUnicode(" " & pair & " "))
        Assert.Equal(" ?x ", WordReport.NormUnicode(" " & pair & "x ", False))
        Assert.Equal("a" & ChrW(&HD83D) & "b", WordReport.NormUnicode("a" & ChrW(&HD83D) & "b"))
        Assert.Equal(" ", WordReport.NormUnicode(" "))
    End Sub

End Class
