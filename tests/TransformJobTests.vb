Imports MapTools
Imports TestShape
Imports Status = TestShape.PacketProcess.FileProsessStatus

Public Class TransformJobTests

    <Fact>
    Public Sub Mode0TransformsEveryKnownSystemIntoGsk2011()
        ' An OnlyTrans run over one folder with a set of each kind: several source systems, one
        ' already in the target system, and one with no .prj.
        Dim frm As New Form1()
        Dim dir As String = NewFolder()
        Dim subDir As String = IO.Path.Combine(dir, "sub")
        IO.Directory.CreateDirectory(subDir)
        WriteShape(IO.Path.Combine(dir, "sk42"), ShapeLib.ShapeType.Point, SK42, Pts(37.6, 55.75))
        ' A set in a subfolder is picked up too, and its bare file name still keys the result.
        WriteShape(IO.Path.Combine(subDir, "sk95"), ShapeLib.ShapeType.PolyLine, SK95, Pts(37.6, 55.75, 37.7, 55.8))
        ' One polygon record with two rings, starting at vertex 0 and vertex 5; vertex 5, (37.6,
        ' 55.75), is checked after the run.
        WriteParts(IO.Path.Combine(dir, "wgs"), ShapeLib.ShapeType.PolyGon, WGS84, {0, 5},
                   37, 55, 37, 56, 38, 56, 38, 55, 37, 55, 37.6, 55.75, 37.7, 55.75, 37.7, 55.7, 37.6, 55.75)
        ' A Gauss–Kruger point in metres comes back as a geographic point, so projected input is
        ' unprojected as well as shifted.
        WriteShape(IO.Path.Combine(dir, "gk"), ShapeLib.ShapeType.Point, GK7, Pts(7412088.836, 6181724.276))
        ' Only the status of the Tokyo set is checked, not its coordinates.
        WriteShape(IO.Path.Combine(dir, "tokyo"), ShapeLib.ShapeType.Point, TOKYO, Pts(139.7, 35.7))
        WriteShape(IO.Path.Combine(dir, "gsk"), ShapeLib.ShapeType.Point, GSK, Pts(37.6, 55.75))
        WriteShape(IO.Path.Combine(dir, "noprj"), ShapeLib.ShapeType.Point, Nothing, Pts(37.6, 55.75))
        ' A .cpg beside the shapefile must survive the run with its text unchanged.
        IO.File.WriteAllText(IO.Path.Combine(dir, "sk42.cpg"), "UTF-8")
        Dim gskBytes As Byte() = IO.File.ReadAllBytes(IO.Path.Combine(dir, "gsk.shp"))

        Dim res = RunPacket(frm, Form1.TransTypeCode.OnlyTrans, dir)

        For Each name In {"sk42.shp", "sk95.shp", "wgs.shp", "gk.shp", "tokyo.shp"}
            Assert.Equal(Status.OnlyTransform, res(name))
        Next
        ' A set already in the target system is reported as not needing work and its bytes stay
        ' identical; a set with no .prj gets None and no .prj is created for it.
        Assert.Equal(Status.NotNeeed, res("gsk.shp"))
        Assert.Equal(Status.None, res("noprj.shp"))
        ' Expected points from PROJ's cct and cs2cs (Helmert of GSK2011Trasform's parameters; the .prj's Proj4 text).
        Near(37.59812825, 55.75004362, ReadShape(IO.Path.Combine(dir, "sk42"))(0).P(0))
        Near(37.59815935, 55.75006658, ReadShape(IO.Path.Combine(subDir, "sk95"))(0).P(0))
        Near(37.5981292, 55.75003744, ReadShape(IO.Path.Combine(dir, "gk"))(0).P(0))
        Dim wgs = ReadShape(IO.Path.Combine(dir, "wgs"))(0)
        ' Part starts survive the transform, so each ring is written back at the same vertex
        ' index.
        Assert.Equal({0, 5}, wgs.Parts)
        Near(37.60000279, 55.75000136, wgs.P(5))
        Assert.Equal(gskBytes, IO.File.ReadAllBytes(IO.Path.Combine(dir, "gsk.shp")))
        ' The transformed set's .prj now holds the target WKT, and its .dbf is still there.
        Assert.Equal(Field(frm, "TargetPRJ"), IO.File.ReadAllText(IO.Path.Combine(dir, "sk42.prj")))
        Assert.True(IO.File.Exists(IO.Path.Combine(dir, "sk42.dbf")))
        Assert.Equal("UTF-8", IO.File.ReadAllText(IO.Path.Combine(dir, "sk42.cpg")))
        Assert.False(IO.File.Exists(IO.Path.Combine(dir, "noprj.prj")))
        ' The temp folder is left empty once the batch ends.
        Assert.Empty(IO.Directory.GetFiles(dir & "Tmp"))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub DottedNamesAreSetsOfTheirOwn()
        Dim frm As New Form1()
        Dim dir As String = NewFolder()
        ' a and a.v2 are two separate sets; the metadata file a.shp.xml belongs to neither and
        ' must come through untouched.
        WriteShape(IO.Path.Combine(dir, "a"), ShapeLib.ShapeType.Point, SK42, Pts(37.6, 55.75))
        WriteShape(IO.Path.Combine(dir, "a.v2"), ShapeLib.ShapeType.Point, SK42, Pts(37.6, 55.75))
        IO.File.WriteAllText(IO.Path.Combine(dir, "a.shp.xml"), "<metadata/>")

        Dim res = RunPacket(frm, Form1.TransTypeCode.OnlyTrans, dir)

        Assert.Equal(Status.OnlyTransform, res("a.shp"))
        Assert.Equal(Status.OnlyTransform, res("a.v2.shp"))
        Near(37.59812825, 55.75004362, ReadShape(IO.Path.Combine(dir, "a"))(0).P(0))
        Near(37.59812825, 55.75004362, ReadShape(IO.Path.Combine(dir, "a.v2"))(0).P(0))
        Assert.Equal(Field(frm, "TargetPRJ"), IO.File.ReadAllText(IO.Path.Combine(dir, "a.v2.prj")))
        Assert.Equal("<metadata/>", IO.File.ReadAllText(IO.Path.Combine(dir, "a.shp.xml")))
        ' Tmp must contain a Src folder that is empty after the run; GetFiles would throw if that
        ' folder were missing.
        Assert.Empty(IO.Directory.GetFiles(IO.Path.Combine(dir & "Tmp", "Src")))
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' A file that cannot be deleted (chattr +i, as root) stops the swap; the source set is put back.
    ''' </summary>
    <Fact>
    Public Sub SourceSetIsPutBackWhenTheSwapFails()
        Dim frm As New Form1()
        Dim dir As String = NewFolder()
        WriteShape(IO.Path.Combine(dir, "a"), ShapeLib.ShapeType.Point, SK42, Pts(37.6, 55.75))
        ' Every file and its bytes are recorded so that the check after the run can require the
        ' folder exactly as it was.
        Dim before = IO.Directory.GetFiles(dir).ToDictionary(Function(f) f, Function(f) IO.File.ReadAllBytes(f))
        ' The last file in listing order, so the files before it are deleted before the swap stops.
        Dim locked As String = IO.Directory.GetFiles(dir).Last()
        ' chattr +i makes the file immutable; it needs root and a file system that supports the
        ' flag.
        Diagnostics.Process.Start("chattr", "+i " & locked).WaitForExit()
        Try
            Assert.Equal(Status.ErrProcess, RunPacket(frm, Form1.TransTypeCode.OnlyTrans, dir)("a.shp"))
        Finally
            ' The flag is cleared in Finally, even when the assertion fails, so the folder does
            ' not stay locked.
            Diagnostics.Process.Start("chattr", "-i " & locked).WaitForExit()
        End Try
        ' The same file names and the same bytes in each file show that the partly deleted set has
        ' been restored.
        Assert.Equal(before.Keys.OrderBy(Function(f) f), IO.Directory.GetFiles(dir).OrderBy(Function(f) f))
        For Each f In before.Keys
            Assert.Equal(before(f), IO.File.ReadAllBytes(f))
        Next
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' ShapeReadWriteClass as ProcessShape drives it, a row at a time.
    ''' </summary>
    <Fact>
    Public Sub RowsAreWrittenOneByOne()
        Dim frm As New Form1()
        Dim dir As String = NewFolder()
        WriteShape(IO.Path.Combine(dir, "gsk"), ShapeLib.ShapeType.Point, GSK, Pts(37.6, 55.75))
        ' The gk set has two records: the first, at 1.0E+30, cannot be transformed; the second is
        ' a valid Gauss–Kruger point.
        WriteShape(IO.Path.Combine(dir, "gk"), ShapeLib.ShapeType.Point, GK7, Pts(1.0E+30, 1.0E+30), Pts(7412088.836, 6181724.276))

        Dim rw As New ShapeReadWriteClass()
        Assert.True(rw.Open(IO.Path.Combine(dir, "gsk"), IO.Path.Combine(dir, "gskRes"), Field(frm, "TargetCoordRef")))
        ' Open decides the kind of transform from the source .prj; GSK to the target needs none,
        ' so rows are copied exactly, as the zero tolerance below checks.
        Assert.Equal(ShapeReadWriteClass.TRANS_TYPE.NoTransform, rw.TransType)
        Assert.True(rw.ReadWrite_RingsShp(0))
        rw.Close()
        Near(37.6, 55.75, ReadShape(IO.Path.Combine(dir, "gskRes"))(0).P(0), 0)

        ' The same object is opened again after Close for a second pair of files.
        Assert.True(rw.Open(IO.Path.Combine(dir, "gk"), IO.Path.Combine(dir, "gkRes"), Field(frm, "TargetCoordRef")))
        ' A failing row returns False and sets an error text, the next row still succeeds, and the
        ' output holds only the good row, hence Single.
        Assert.False(rw.ReadWrite_RingsShp(0))
        Assert.Equal("не прошло преобразование координат!", rw.ErrTxt)
        Assert.True(rw.ReadWrite_RingsShp(1))
        rw.Close()
        Near(37.5981292, 55.75003744, ReadShape(IO.Path.Combine(dir, "gkRes")).Single().P(0))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub Mode1GivesTheDefaultPrjThenTransforms()
        Dim frm As New Form1()
        Dim dir As String = NewFolder()
        IO.Directory.CreateDirectory(IO.Path.Combine(dir, "keep"))
        WriteShape(IO.Path.Combine(dir, "keep", "a"), ShapeLib.ShapeType.Point, Nothing, Pts(37.6, 55.75))
        WriteShape(IO.Path.Combine(dir, "b"), ShapeLib.ShapeType.Point, Nothing, Pts(37.6, 55.75))

        ' The rule "KEEP" matches the "keep" subfolder regardless of case, so that set gets no
        ' default .prj and reports None.
        Dim res = RunPacket(frm, Form1.TransTypeCode.TransAndDefault, dir, SK42, New List(Of Form1.NotCoordFolderClass) From {New Form1.NotCoordFolderClass("KEEP")})

        Assert.Equal(Status.None, res("a.shp"))
        Assert.False(IO.File.Exists(IO.Path.Combine(dir, "keep", "a.prj")))
        Assert.Equal(Status.SetDefaultCoordAndTransform, res("b.shp"))
        ' After the default is applied the set is transformed, so its final .prj is the target
        ' WKT, not SK42.
        Assert.Equal(Field(frm, "TargetPRJ"), IO.File.ReadAllText(IO.Path.Combine(dir, "b.prj")))
        Near(37.59812825, 55.75004362, ReadShape(IO.Path.Combine(dir, "b"))(0).P(0))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub Mode2OnlyGivesTheDefaultPrj()
        Dim frm As New Form1()
        Dim dir As String = NewFolder()
        WriteShape(IO.Path.Combine(dir, "c"), ShapeLib.ShapeType.Point, WGS84, Pts(37.6, 55.75))
        WriteShape(IO.Path.Combine(dir, "d"), ShapeLib.ShapeType.Point, Nothing, Pts(37.6, 55.75))
        Dim dBytes As Byte() = IO.File.ReadAllBytes(IO.Path.Combine(dir, "d.shp"))

        ' OnlyDefault with an empty rule list: a set that already has a .prj keeps it, and a set
        ' without one gets the default text while its geometry stays byte for byte the same.
        Dim res = RunPacket(frm, Form1.TransTypeCode.OnlyDefault, dir, SK42, New List(Of Form1.NotCoordFolderClass))

        Assert.Equal(Status.None, res("c.shp"))
        Assert.Equal(WGS84, IO.File.ReadAllText(IO.Path.Combine(dir, "c.prj")))
        Assert.Equal(Status.OnlySetDefaultCoord, res("d.shp"))
        Assert.Equal(SK42, IO.File.ReadAllText(IO.Path.Combine(dir, "d.prj")))
        Assert.Equal(dBytes, IO.File.ReadAllBytes(IO.Path.Combine(dir, "d.shp")))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub FolderWithoutShapefilesHasNothingToProcess()
        Dim frm As New Form1()
        Dim dir As String = NewFolder()
        IO.File.WriteAllText(IO.Path.Combine(dir, "readme.txt"), "")
        ' With no .shp in the folder there is nothing to run, so the result dictionary is empty.
        Assert.Empty(RunPacket(frm, Form1.TransTypeCode.OnlyTrans, dir))
        frm.Dispose()
    End Sub

End Class
