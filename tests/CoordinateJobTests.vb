Imports MapTools
Imports TestShape
Imports Status = TestShape.PacketProcess.FileProsessStatus

Public Class CoordinateJobTests

    ''' <summary>
    ''' The default system as FindDefaultFileButton_Click reads it: the box gets the text only when
    ''' ErrTxt stays empty.
    ''' </summary>
    <Theory>
    <InlineData(SK42, "+ellps=krass", "")>
    <InlineData(GK7, "+proj=tmerc", "")>
    <InlineData(TOKYO, "+ellps=bessel", "")>
    <InlineData("", Nothing, "Пустой файл проекции")>
    <InlineData("GEOGCS[""x"",DATUM[", Nothing, "Ошибки в файле проекции")>
    Public Sub DefaultSystemIsReadFromPrj(prj As String, proj4Part As String, errTxt As String)
        Dim path As String = IO.Path.Combine(NewFolder(), "default.prj")
        IO.File.WriteAllText(path, prj, Text.Encoding.GetEncoding("windows-1251"))
        Dim myWKT As New ExtWKTsrsClass
        myWKT.Init(path, False)
        Dim box As String = If(myWKT.ErrTxt <> "", "", myWKT.Ext_Value)
        Assert.Equal(errTxt, myWKT.ErrTxt)
        ' For the readable files the box shows the file text unchanged, and the PROJ.4 form of the
        ' system contains the expected fragment, such as +ellps=krass for SK42; for the two faulty
        ' files the box stays empty, and proj4Part, given as Nothing, is never checked.
        If errTxt = "" Then
            Assert.Equal(prj, box)
            Dim proj4 As String = ""
            myWKT.CoordSystem.ExportToProj4(proj4)
            Assert.Contains(proj4Part, proj4)
        Else
            Assert.Equal("", box)
        End If
        myWKT.Dispose()
    End Sub

    <Fact>
    Public Sub RuleFileKeepsMatchingFilesFromTheDefaultPrj()
        Dim frm As New Form1()
        Dim rulePath As String = IO.Path.Combine(NewFolder(), "rule.NotDef")
        IO.File.WriteAllText(rulePath, "  старые  " & vbCrLf & vbCrLf & "old" & vbCrLf, Text.Encoding.GetEncoding("windows-1251"))
        Assert.True(Invoke(frm, "ReadNotCoordDef", rulePath))
        Dim rules As List(Of Form1.NotCoordFolderClass) = Field(frm, "NotCoordFolders")
        ' Each rule line is trimmed and upper-cased, and blank lines are dropped: "  старые  "
        ' becomes "СТАРЫЕ", so three lines give two rules.
        Assert.Equal({"СТАРЫЕ", "OLD"}, rules.Select(Function(r) r.BaseName))

        Dim dir As String = NewFolder()
        IO.Directory.CreateDirectory(IO.Path.Combine(dir, "Старые"))
        WriteShape(IO.Path.Combine(dir, "Старые", "a"), ShapeLib.ShapeType.Point, Nothing, Pts(37.6, 55.75))
        WriteShape(IO.Path.Combine(dir, "b"), ShapeLib.ShapeType.Point, Nothing, Pts(37.6, 55.75))
        ' Mode OnlyDefault, with SK42 as the default system, runs over both files at once.
        Dim res = RunPacket(frm, Form1.TransTypeCode.OnlyDefault, dir, SK42, rules)

        ' The rule "СТАРЫЕ" matches the folder "Старые" regardless of case, so a.shp inside it
        ' gets no status and no .prj, while b.shp beside it gets only the default system.
        Assert.Equal(Status.None, res("a.shp"))
        Assert.False(IO.File.Exists(IO.Path.Combine(dir, "Старые", "a.prj")))
        Assert.Equal(Status.OnlySetDefaultCoord, res("b.shp"))

        ' A rule file that cannot be opened leaves no list, so modes 1 and 2 refuse to start.
        Assert.False(Invoke(frm, "ReadNotCoordDef", dir))
        Assert.Null(Field(frm, "NotCoordFolders"))
        frm.Dispose()
    End Sub

End Class
