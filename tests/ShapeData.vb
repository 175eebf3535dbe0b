Imports System.Reflection
Imports System.Runtime.InteropServices
Imports MapTools
Imports TestShape

' Forms are made on one thread at a time: Mono's Windows Forms is not thread-safe.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Input shapefiles made with the project's own writer or the shapelib stand-in, and what the
''' program joins in Form1 for the jobs.
''' </summary>
Friend Module ShapeData
    ''' <summary>
    ''' WKT texts for the test systems; GSK has spaces after two of its commas, which the parser has
    ''' to step over.
    ''' </summary>
    Friend Const SK42 As String = "GEOGCS[""GCS_Pulkovo_1942"",DATUM[""D_Pulkovo_1942"",SPHEROID[""Krasovsky_1940"",6378245.0,298.3]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]"
    Friend Const SK95 As String = "GEOGCS[""GCS_Pulkovo_1995"",DATUM[""D_Pulkovo_1995"",SPHEROID[""Krasovsky_1940"",6378245.0,298.3]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]"
    Friend Const WGS84 As String = "GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]"
    Friend Const GSK As String = "GEOGCS[""GCS_RUSSIA_2011"",DATUM[""D_RUSSIA_2011"",SPHEROID[""S_RUSSIA_2011"", 6378136.5,298.2564151]], PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]"
    Friend Const GK7 As String = "PROJCS[""Pulkovo_1942_GK_Zone_7"",GEOGCS[""GCS_Pulkovo_1942"",DATUM[""D_Pulkovo_1942"",SPHEROID[""Krasovsky_1940"",6378245.0,298.3]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Gauss_Kruger""],PARAMETER[""False_Easting"",7500000.0],PARAMETER[""False_Northing"",0.0],PARAMETER[""Central_Meridian"",39.0],PARAMETER[""Scale_Factor"",1.0],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1.0]]"
    Friend Const TOKYO As String = "GEOGCS[""GCS_Tokyo"",DATUM[""D_Tokyo"",SPHEROID[""Bessel_1841"",6377397.155,299.1528128]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]"

    Friend Function NewFolder() As String
        ' The "N" form of the GUID (32 hex digits, no hyphens) keeps each test's folder apart. The
        ' path has no trailing separator, so folder & "Tmp" elsewhere names a sibling folder.
        Dim p As String = IO.Path.Combine(IO.Path.GetTempPath(), "ts" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(p)
        Return p
    End Function

    Friend Function Pts(ParamArray xy As Double()) As PointD()
        ' Values are taken as x, y pairs; integer division drops an odd last value, and an empty
        ' list gives an empty array because the upper bound is −1.
        Dim r(xy.Length \ 2 - 1) As PointD
        For i As Integer = 0 To r.Length - 1
            r(i) = New PointD(xy(2 * i), xy(2 * i + 1))
        Next
        Return r
    End Function

    ''' <summary>
    ''' One record a point list, through WriteSimpleShape; path has no extension.
    ''' </summary>
    Friend Sub WriteShape(path As String, type As ShapeLib.ShapeType, prj As String, ParamArray recs As PointD()())
        Dim w As New WriteSimpleShape
        ' Each record gets one integer ID field of width 5 that holds its index; a prj of Nothing
        ' leaves the set without a .prj.
        w.CreateShape(path, type, New List(Of dbfFieldDef) From {New dbfFieldDef("ID", ShapeLib.DBFFieldType.FTInteger, 5, 0)}, prj)
        For i As Integer = 0 To recs.Length - 1
            w.WriteRec(recs(i).ToList(), New List(Of Object) From {i})
        Next
        w.Close()
    End Sub

    ''' <summary>
    ''' One record of several parts, through the shapelib stand-in.
    ''' </summary>
    Friend Sub WriteParts(path As String, type As ShapeLib.ShapeType, prj As String, starts As Integer(), ParamArray xy As Double())
        Dim p As PointD() = Pts(xy)
        Dim x As Double() = p.Select(Function(q) q.x).ToArray(), y As Double() = p.Select(Function(q) q.y).ToArray()
        ' Every part is typed as a ring, so starts {0, 5} makes two rings in one polygon record.
        Dim types As ShapeLib.PartType() = starts.Select(Function(s) ShapeLib.PartType.SHPP_RING).ToArray()
        Dim h As IntPtr = ShapeLib.SHPCreate(path, type)
        ' In shapelib an id of −1 marks a new shape, and in SHPWriteObject it appends that shape
        ' as the next record.
        Dim o As IntPtr = ShapeLib.SHPCreateObject(type, -1, starts.Length, starts, types, x.Length, x, y, Nothing, Nothing)
        ShapeLib.SHPWriteObject(h, -1, o)
        ShapeLib.SHPDestroyObject(o)
        ShapeLib.SHPClose(h)
        IO.File.WriteAllText(path & ".prj", prj)
    End Sub

    ''' <summary>
    ''' Part starts and vertices of every record.
    ''' </summary>
    Friend Function ReadShape(path As String) As List(Of (Parts As Integer(), P As PointD()))
        Dim res As New List(Of (Parts As Integer(), P As PointD()))
        Dim h As IntPtr = ShapeLib.SHPOpen(path, "rb")
        Dim n As Integer, t As Integer
        ' Only the entity count is used; the bounds go into throwaway arrays.
        ShapeLib.SHPGetInfo(h, n, t, New Double(3) {}, New Double(3) {})
        For i As Integer = 0 To n - 1
            Dim ptr As IntPtr = ShapeLib.SHPReadObject(h, i)
            Dim o As New ShapeLib.SHPObject
            ' The native object's arrays are copied into managed ones before SHPDestroyObject
            ' frees it, because its pointers are invalid after that.
            Marshal.PtrToStructure(ptr, o)
            Dim parts(o.nParts - 1) As Integer, x(o.nVertices - 1) As Double, y(o.nVertices - 1) As Double
            ' A point record has no parts, which gives an empty parts array and skips the copy.
            If o.nParts > 0 Then Marshal.Copy(o.paPartStart, parts, 0, o.nParts)
            Marshal.Copy(o.padfX, x, 0, o.nVertices)
            Marshal.Copy(o.padfY, y, 0, o.nVertices)
            ShapeLib.SHPDestroyObject(ptr)
            res.Add((parts, x.Select(Function(v, j) New PointD(v, y(j))).ToArray()))
        Next
        ShapeLib.SHPClose(h)
        Return res
    End Function

    ''' <summary>
    ''' A private field of Form1 (the target system and its WKT, the rule list).
    ''' </summary>
    Friend Function Field(frm As Form1, name As String) As Object
        ' GetField gives Nothing for an unknown name, so a wrong name fails here with
        ' NullReferenceException instead of returning Nothing.
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
    End Function

    Friend Function Invoke(frm As Form1, name As String, ParamArray args As Object()) As Object
        ' Same lookup for a non-public instance method; args are passed to it in order.
        Return GetType(Form1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, args)
    End Function

    ''' <summary>
    ''' PacketProcess over a folder as StartTransformButton_Click builds and runs it, with the temp
    ''' folder beside it: the status of each file by its name.
    ''' </summary>
    Friend Function RunPacket(frm As Form1, mode As Form1.TransTypeCode, folder As String, Optional defPrj As String = "",
                              Optional rules As List(Of Form1.NotCoordFolderClass) = Nothing) As Dictionary(Of String, PacketProcess.FileProsessStatus)
        ' The temp folder is folder & "Tmp", beside the input folder; the target system and its
        ' WKT are taken from a live Form1.
        Dim pp As New PacketProcess(mode, defPrj, rules, folder, folder & "Tmp", Field(frm, "TargetCoordRef"), Field(frm, "TargetPRJ"))
        Dim res As New Dictionary(Of String, PacketProcess.FileProsessStatus)
        For i As Integer = 0 To pp.nFiles - 1
            ' Results are keyed by file name alone, so same-named sets in different subfolders
            ' share one entry and the later one wins.
            res(IO.Path.GetFileName(pp(i))) = pp.Process(i)
        Next
        Return res
    End Function

    Friend Sub Near(expX As Double, expY As Double, p As PointD, Optional tolDeg As Double = 0.00003)
        ' Both bounds are inclusive, so a tolDeg of 0 demands exact equality.
        Assert.InRange(p.x, expX - tolDeg, expX + tolDeg)
        Assert.InRange(p.y, expY - tolDeg, expY + tolDeg)
    End Sub
End Module
