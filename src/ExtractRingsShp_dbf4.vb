' Reads a shapefile and its dBASE table side by side through native ShapeLib handles, and can
' reproject vertices with Proj4Net as they are read. The constructor only derives the .dbf, .prj
' and .cpg paths next to the .shp. Open must run before any reader: it opens both handles, loads
' the column list, checks that both files hold the same number of records and builds the
' coordinate transform. ReadAttr and ReadSimpleShp then take a record index from 0 to kObjects -
' 1, and Close releases the handles. dbfFieldDef, Ring and Rings only hold column metadata and
' ring geometry.
Imports System.Runtime.InteropServices
Imports MapTools
Imports MapTools.ShapeLib
Friend Class SimpleShapeFile


    ''' <summary>
    ''' Nothing is opened here. Handles start at zero and kRows at -1, so isReady is False and
    ''' kObjects is -1 until Open gets that far. UTF-8 decoding of text attributes depends only on
    ''' whether a .cpg file exists; its contents are not read. An empty _TargetProj4Name means no
    ''' reprojection.
    ''' </summary>
    Public Sub New(ByVal _shpPath As String, ByVal _FlagDos As Boolean, ByVal _FlagRusNum As Boolean, _
                   Optional ByVal _TargetProj4Name As String = "")
        Me.shpPath = _shpPath
        hShp = 0
        kshpRows = -1
        dbfPath = IO.Path.ChangeExtension(_shpPath, "dbf")
        hDbf = 0
        Me.FlagDos = _FlagDos
        Me.FlagRusNum = _FlagRusNum
        Me.Flag_UTF8 = IO.File.Exists(IO.Path.ChangeExtension(_shpPath, "cpg"))
        kRows = -1
        Fields = New List(Of dbfFieldDef)
        prjPath = IO.Path.ChangeExtension(_shpPath, "prj")
        MyPrj = Nothing
        Me.TargetProj4Name = _TargetProj4Name
    End Sub

    Private TargetProj4Name As String
    Private prjPath As String
    Private MyPrj As String
    Public ReadOnly Property Extent As rRectangleD
        Get
            ' Width and height come from the header bounds read by Open. For example, minX 10 and
            ' maxX 25 give a width of 15. Before Open all four bounds are 0.
            Return New rRectangleD(minX, minY, maxX - minX, maxY - minY)
        End Get
    End Property

    Private TransPar As Proj4Net.ICoordinateTransform
    Public ReadOnly Property isReady As Boolean
        Get
            Return Not (hDbf.ToInt64 = 0 OrElse hShp.ToInt64 = 0)
        End Get
    End Property
    Private dbfPath As String
    Private hDbf As IntPtr
    Private Flag_UTF8 As Boolean
    Private FlagDos As Boolean
    Private FlagRusNum As Boolean
    Private Fields As List(Of dbfFieldDef)
    Private kRows As Integer
    Private shpPath As String

    Public ReadOnly Property kObjects As Integer
        Get
            Return kRows
        End Get
    End Property
    ''' <summary>
    ''' Default property: sf(i) gives the dBASE type of column i, in the order DBFGetFieldInfo
    ''' reported the columns.
    ''' </summary>
    Default Public ReadOnly Property TypeAttr(ByVal iField As Integer) As ShapeLib.DBFFieldType
        Get
            Return Fields(iField).FieldType
        End Get
    End Property
    Public ReadOnly Property TypeShp As Integer
        Get
            Return shpType
        End Get
    End Property
    Public ReadOnly Property PrjString As String
        Get
            If MyPrj Is Nothing Then
                Return Nothing
            Else
                Return Trim(MyPrj)
            End If
        End Get
    End Property
    Public ErrTxt As String

    'открытие пары SHP - dBF
    Public Function Open(Optional OnlyNotProjected As Boolean = True) As Boolean
        ErrTxt = ""
        MyPrj = Nothing
        ' Only the first line of the .prj is kept, and it is read as windows-1251.
        If IO.File.Exists(prjPath) Then
            Dim rPrj As IO.TextReader = New IO.StreamReader(prjPath, System.Text.Encoding.GetEncoding("windows-1251"))
            MyPrj = rPrj.ReadLine()
            rPrj.Close()
        End If
        'Shape-файл
        hShp = SHPOpen(shpPath, "rb")
        ' On the failures further down in this method, the handles already opened stay set, so
        ' Close is still needed to release them.
        If hShp.ToInt64 = 0 Then
            ErrTxt = "не открыт Shape-файл"
            Return False
        End If
        Dim adfMinBound, adfMaxBound As Double()
        adfMinBound = New Double(3) {}
        adfMaxBound = New Double(3) {}
        ' The bound arrays hold X, Y, Z and M in that order. Only X and Y are kept for Extent.
        SHPGetInfo(hShp, kshpRows, shpType, adfMinBound, adfMaxBound)
        minX = adfMinBound(0)
        minY = adfMinBound(1)
        maxX = adfMaxBound(0)
        maxY = adfMaxBound(1)

        'dBF    
        hDbf = DBFOpen(dbfPath, "rb")
        If hDbf.ToInt64 = 0 Then
            ErrTxt = "не открыт dBF-файл"
            Return False
        End If
        kRows = DBFGetRecordCount(hDbf)
        ' Record jRow of the table describes shape jRow, so the two counts must match. On a
        ' mismatch Open fails with kRows already set.
        If kRows <> kshpRows Then
            ErrTxt = "ошибки синхронизации dBF и Shp файлов"
            Return False
        End If

        Dim kField = DBFGetFieldCount(hDbf)

        For iField As Integer = 0 To kField - 1
            Dim FieldName As New System.Text.StringBuilder
            Dim Width As Integer
            Dim Decimals As Integer
            Dim FieldType As ShapeLib.DBFFieldType
            FieldType = DBFGetFieldInfo(hDbf, iField, FieldName, Width, Decimals)
            ' Names are upper-cased so that FindAttr, which upper-cases its argument, matches them
            ' in any case.
            Dim ss As String = FieldName.ToString.ToUpper
            Fields.Add(New dbfFieldDef(ss, FieldType, Width, Decimals))
        Next

        ' With no target name, coordinates pass through unchanged. Otherwise the .prj must exist,
        ' parse and yield a geographic Proj4 definition, and with OnlyNotProjected it must itself
        ' be unprojected. A projected source always gets a transform. An unprojected one gets a
        ' transform only when its geographic definition differs from the target name; equal
        ' strings leave TransPar as Nothing.
        If TargetProj4Name = "" Then
            TransPar = Nothing
        Else
            Dim sourceWKT As GeoWKTNameSpace.GeoWKT = Nothing
            If MyPrj Is Nothing Then
                ErrTxt = "файл Prj не найден или пуст"
                Return False
            End If

            sourceWKT = New GeoWKTNameSpace.GeoWKT(MyPrj)
            If sourceWKT.wktWithErrors Then
                ErrTxt = "Ошибки в файле Prj"
                Return False
            End If

            If (sourceWKT.Define_Geo_Proj4Def = "") OrElse (OnlyNotProjected AndAlso (sourceWKT.wktType <> GeoWKTNameSpace.GeoWKT.PRJType.NotProjected)) Then
                ErrTxt = "В файле Prj задана недопустимая проекция"
                Return False
            End If

            Dim FlagTransform As Boolean = False
            If sourceWKT.wktType = GeoWKTNameSpace.GeoWKT.PRJType.NotProjected Then
                Dim sourceProj4 As String = sourceWKT.Define_Geo_Proj4Def
                If sourceProj4 <> TargetProj4Name Then
                    FlagTransform = True
                End If
            Else
                FlagTransform = True
            End If
            If Not FlagTransform Then
                TransPar = Nothing
            Else
                Dim initCoordRefSystemFactory As Proj4Net.CoordinateReferenceSystemFactory = New Proj4Net.CoordinateReferenceSystemFactory()
                Dim pTarget As Proj4Net.CoordinateReferenceSystem = initCoordRefSystemFactory.CreateFromName(TargetProj4Name)
                ' The source is built from the WKT's full Proj4 parameters, while the comparison
                ' above used its geographic definition. The target is looked up by name.
                Dim pSource As Proj4Net.CoordinateReferenceSystem = initCoordRefSystemFactory.CreateFromParameters("My", sourceWKT.DefineProj4Def)

                Dim initTransFactory As Proj4Net.CoordinateTransformFactory = New Proj4Net.CoordinateTransformFactory()
                TransPar = initTransFactory.CreateTransform(pSource, pTarget)
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Works after a failed or repeated Open: each handle is closed only when nonzero, and then
    ''' both are zeroed so isReady turns False.
    ''' </summary>
    Public Sub Close()
        If hDbf.ToInt64() <> 0 Then DBFClose(hDbf)
        If hShp.ToInt64() <> 0 Then SHPClose(hShp)
        hDbf = 0
        hShp = 0
    End Sub
    ''' <summary>
    ''' Linear search that returns the first matching column index, or -1 when no column has that
    ''' name.
    ''' </summary>
    Public Function FindAttr(ByVal Name As String) As Integer
        Dim uName As String = Name.ToUpper
        For jj As Integer = 0 To Fields.Count - 1
            If uName = Fields(jj).FieldName Then Return jj
        Next
        Return -1
    End Function
    ''' <summary>
    ''' The column's dBASE type chooses the ShapeLib reader, and its result is returned boxed. Other
    ''' types give Nothing. OEM conversion is decided by this method's FlagDos parameter, which
    ''' defaults to False, not by the field set in the constructor.
    ''' </summary>
    Public Function ReadAttr(ByVal iField As Integer, ByVal jRow As Integer,
                             Optional ByVal FlagDos As Boolean = False) As Object
        Select Case Fields(iField).FieldType
            Case dbfFieldType.FTDate
                Return DBFReadDateAttribute(hDbf, jRow, iField)
            Case dbfFieldType.FTDouble
                Return DBFReadDoubleAttribute(hDbf, jRow, iField)
            Case dbfFieldType.FTInteger
                Return DBFReadIntegerAttribute(hDbf, jRow, iField)
            Case dbfFieldType.FTLogical
                Return DBFReadLogicalAttribute(hDbf, jRow, iField)
            Case dbfFieldType.FTString
                Dim s As String = DBFReadStringAttribute(hDbf, jRow, iField)
                ' When a .cpg exists, text is re-decoded as UTF-8. Otherwise it goes through
                ' OEM2Char, which changes it only when FlagDos is True.
                If Flag_UTF8 Then
                    Return utf8String_unicodeString(s)
                Else
                    Return OEM2CHAR.OEM2Char(s, FlagDos) 'Перекодировка из кодировки DOS (OEM) в русскую

                End If
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Assumes the string holds one character per raw byte under the system default code page.
    ''' Turning it back into bytes that way and decoding those bytes as UTF-8 rebuilds multi-byte
    ''' characters.
    ''' </summary>
    Private Function utf8String_unicodeString(utf8String As String) As String
        Dim toEncodingBytes As Byte() = System.Text.Encoding.Default.GetBytes(utf8String)
        Return System.Text.Encoding.UTF8.GetString(toEncodingBytes)
    End Function
    Private hShp As IntPtr
    Private shpType As Integer
    Private kshpRows As Integer
    Private minX As Double
    Private maxX As Double
    Private minY As Double
    Private maxY As Double
    ''' <summary>
    ''' The native object is marshalled into a managed SHPObject and its X and Y arrays are copied.
    ''' Each vertex is then reprojected when Open built a transform. A shape with more than one part
    ''' yields Nothing and sets ErrTxt. A single-part or part-less shape yields its vertices and
    ''' clears ErrTxt.
    ''' </summary>
    Public Function ReadSimpleShp(ByVal jRow As Integer) As List(Of PointD)
        Dim psShape = SHPReadObject(hShp, jRow)
        Dim shpObject = New MapTools.ShapeLib.SHPObject()
        Marshal.PtrToStructure(psShape, shpObject)
        Dim nParts As Integer = shpObject.nParts
        Dim nVertices As Integer = shpObject.nVertices
        Dim adVertexX As Double() = New Double(nVertices) {}
        Dim adVertexY As Double() = New Double(nVertices) {}
        Marshal.Copy(shpObject.padfX, adVertexX, 0, nVertices)
        Marshal.Copy(shpObject.padfY, adVertexY, 0, nVertices)
        Dim rz As List(Of PointD)
        If nParts > 1 Then
            rz = Nothing
            ErrTxt = "сложный Shape"
        Else
            ErrTxt = ""
            rz = New List(Of PointD)
            For j As Integer = 0 To nVertices - 1
                If TransPar Is Nothing Then
                    rz.Add(New PointD(adVertexX(j), adVertexY(j)))
                Else
                    Dim p1 = New Proj4Net.ProjCoordinate()
                    TransPar.Transform(New Proj4Net.ProjCoordinate(adVertexX(j), adVertexY(j)), p1)
                    rz.Add(New PointD(p1.X, p1.Y))
                End If
            Next
        End If
        shpObject = Nothing
        ' padfX and padfY point into the native object, so it is freed only after the copies. The
        ' returned list holds only managed copies.
        SHPDestroyObject(psShape)
        Return rz
    End Function
    Public Function ReadRingsShp(ByVal jRow As Integer) As Rings
        Dim rz As rings = New rings
        Dim psShape = SHPReadObject(hShp, jRow)
        Dim shpObject = New MapTools.ShapeLib.SHPObject()
        Marshal.PtrToStructure(psShape, shpObject)
        Dim nParts As Integer = shpObject.nParts
        Dim adPartStartIndex As Integer() = New Integer(nParts) {}
        Marshal.Copy(shpObject.paPartStart, adPartStartIndex, 0, nParts)
        Dim partTypes As ShapeLib.PartType() = New ShapeLib.PartType(nParts) {}
        Marshal.Copy(shpObject.paPartType, partTypes, 0, nParts)
        Dim nVertices As Integer = shpObject.nVertices
        Dim adVertexX As Double() = New Double(nVertices) {}
        Dim adVertexY As Double() = New Double(nVertices) {}
        Marshal.Copy(shpObject.padfX, adVertexX, 0, nVertices)
        Marshal.Copy(shpObject.padfY, adVertexY, 0, nVertices)
        For j As Integer = 0 To nParts - 1
            If partTypes(j) <> ShapeLib.PartType.SHPP_RING Then
                MsgBox("qq")
            End If
        Next
        shpObject = Nothing
        SHPDestroyObject(psShape)
        Return rz
    End Function


End Class
''' <summary>
''' Metadata for one dBASE column as Open reads it. FieldName is stored upper-cased, which FindAttr
''' relies on.
''' </summary>
Class dbfFieldDef
    Public FieldName As String
    Public FieldType As MapTools.ShapeLib.DBFFieldType
    Public FieldWidth As Integer
    Public FieldDecimals As Integer
    Public Sub New(ByVal _FieldName As String, _
                   ByVal _FieldType As MapTools.ShapeLib.DBFFieldType, _
                   ByVal _FieldWidth As Integer, _
                   ByVal _FieldDecimals As Integer)
        FieldName = _FieldName
        FieldType = _FieldType
        FieldWidth = _FieldWidth
        FieldDecimals = _FieldDecimals
    End Sub
End Class
Class Rings
    Public Els As List(Of Ring)
    Public Sub New()
        Els = New List(Of Ring)
    End Sub
End Class
Class Ring
    Public FlagInnerRing As Boolean
    Public Vertexes As List(Of PointD)
    Public Sub New()
        FlagInnerRing = False
        Vertexes = New List(Of PointD)
    End Sub
End Class
