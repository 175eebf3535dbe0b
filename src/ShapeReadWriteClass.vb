' Copies the records of a source shapefile into a new shapefile, converting vertex coordinates
' into GSK-2011 or the caller's target system. Open reads the source .prj and picks one of three
' conversion modes from its datum and projection type. It then prepares the matching converter,
' opens the source and creates the result file. Callers then call ReadWrite_RingsShp once per
' record index below kObjects and finish with Close, which frees both native files. Failures are
' reported through ErrTxt and a False result.
Imports System.Runtime.InteropServices
Imports MapTools
Imports MapTools.ShapeLib
Imports Proj4Net
Imports TestShape.GeoWKTNameSpace

Friend Class ShapeReadWriteClass

    ''' <summary>
    ''' Conversion modes: NoTransform keeps coordinates as read, MyTransform uses myTransClass, and
    ''' Proj4Transform uses tr_Src_Tag from Proj4Net.
    ''' </summary>
    Enum TRANS_TYPE
        NoTransform
        MyTransform
        Proj4Transform
    End Enum
    ''' <summary>
    ''' Created once in New; Open only reconfigures it, and only for geographic SK-42, SK-95 or
    ''' WGS-84 sources.
    ''' </summary>
    Private myTransClass As GSK2011Trasform

    Public TransType As ShapeReadWriteClass.TRANS_TYPE
    Private src_wktType As GeoWKT.PRJType
    Private src_datumType As GeoWKTNameSpace.DATUM.splDatumType
    Private src_CoordRef As CoordinateReferenceSystem
    Private tag_CoordRef As CoordinateReferenceSystem
    ''' <summary>
    ''' Built by Open on the Proj4 path only; Clear and Close set it to Nothing.
    ''' </summary>
    Private tr_Src_Tag As ICoordinateTransform

    'SRC
    Private SRC_shpPath As String
    Private SRC_hShp As IntPtr
    Private shpType As Integer
    Private kshpRows As Integer
    Private SRC_minX As Double, SRC_maxX As Double
    Private SRC_minY As Double, SRC_maxY As Double
    'RES
    Private RES_shpPath As String
    Private RES_hShp As IntPtr
    Private RES_minX As Double, RES_maxX As Double
    Private RES_minY As Double, RES_maxY As Double

    Public ErrTxt As String

    ''' <summary>
    ''' Source record count, so valid record indices run from 0 to kObjects - 1; Clear sets it to -1
    ''' until Open reads the file.
    ''' </summary>
    Public ReadOnly Property kObjects As Integer
        Get
            Return kshpRows
        End Get
    End Property

    Public Sub New()
        myTransClass = New GSK2011Trasform()
        Call Clear()
    End Sub


    Public Function Open(ByVal SRC_shpPath As String, ByVal RES_shpPath As String, ByVal tag_CoordRef As CoordinateReferenceSystem) As Boolean

        ' Clear forgets the native handles without closing them, so files from an earlier Open
        ' stay open unless Close ran first.
        Call Clear()

        Me.SRC_shpPath = Trim(SRC_shpPath)
        Me.RES_shpPath = Trim(RES_shpPath)
        Me.tag_CoordRef = tag_CoordRef

        Dim S As String
        Dim MaxPoint(), MinPoint() As Double
        Dim SrcPrjDef As String

        'проверим наличие файла
        S = Me.SRC_shpPath & ".shp"
        If Not System.IO.File.Exists(S) Then
            ErrTxt = "исходный Shape-файл не найден"
            Return False
        End If

        S = Me.SRC_shpPath & ".prj"
        If Not System.IO.File.Exists(S) Then
            ErrTxt = "не найден файл проекции"
            Return False
        End If


        '---проверим файл проекции
        Dim srcWKTfile As String
        Dim tr As System.IO.TextReader
        ' The .prj is read as windows-1251 and its trimmed lines are joined with nothing between
        ' them, so a WKT spread over several lines becomes one string.
        srcWKTfile = "" : tr = New System.IO.StreamReader(S, System.Text.Encoding.GetEncoding("windows-1251"))
        S = tr.ReadLine()
        While Not S Is Nothing
            srcWKTfile = srcWKTfile & Trim(S)
            S = tr.ReadLine()
        End While
        tr.Close()
        srcWKTfile = Trim(srcWKTfile)

        If srcWKTfile = "" Then
            ErrTxt = "пустой файл проекции"
            Return False
        End If

        ' GeoWKT both validates and classifies the text; a parse error ends Open before any
        ' shapefile is opened.
        Dim WKT As New GeoWKT(srcWKTfile)
        If WKT.wktWithErrors Then
            ErrTxt = "ошибки в файле проекции"
            WKT = Nothing
            Return False
        End If
        src_wktType = WKT.wktType
        src_datumType = WKT.DefineDatumSplType()

        '--определим тип трансформации, (и собственный тип, если без проекций)
        Dim MyPrjName As GSK2011Trasform.GEOGCS
        ' A GSK-2011 datum needs no conversion. Geographic SK-42, SK-95 and WGS-84 go through the
        ' built-in converter. Any other datum, or any projected system, goes through Proj4.
        ' MyPrjName is set only on the built-in branch, the only one that reads it.
        If src_datumType = GeoWKTNameSpace.DATUM.splDatumType.GSK_2011 Then
            TransType = TRANS_TYPE.NoTransform
        Else
            If src_wktType = GeoWKT.PRJType.NotProjected Then
                Select Case src_datumType
                    Case GeoWKTNameSpace.DATUM.splDatumType.SK_42 : TransType = TRANS_TYPE.MyTransform : MyPrjName = GSK2011Trasform.GEOGCS.SK_42
                    Case GeoWKTNameSpace.DATUM.splDatumType.SK_95 : TransType = TRANS_TYPE.MyTransform : MyPrjName = GSK2011Trasform.GEOGCS.SK_95
                    Case GeoWKTNameSpace.DATUM.splDatumType.WGS_84 : TransType = TRANS_TYPE.MyTransform : MyPrjName = GSK2011Trasform.GEOGCS.WGS_84
                    Case Else : TransType = TRANS_TYPE.Proj4Transform
                End Select
            Else
                TransType = TRANS_TYPE.Proj4Transform
            End If
        End If

        '--инициализация трансформации
        Select Case TransType

            Case TRANS_TYPE.NoTransform

            Case TRANS_TYPE.MyTransform
                ' This path always converts into GSK-2011; tag_CoordRef is not used by it.
                myTransClass.setTransformation(MyPrjName, GSK2011Trasform.GEOGCS.GSK_2011)

            Case TRANS_TYPE.Proj4Transform
                SrcPrjDef = ""
                If WKT.wktType = GeoWKT.PRJType.NotProjected Then
                    SrcPrjDef = WKT.Define_Geo_Proj4Def()
                Else
                    SrcPrjDef = WKT.DefineProj4Def()
                End If
                ' When GeoWKT yields no definition, GDAL's OSR parses the same WKT through
                ' ExtWKTsrsClass and exports a Proj4 string instead.
                If SrcPrjDef = "" Then
                    Dim prj As New ExtWKTsrsClass()
                    prj.Init_From_WKT(srcWKTfile)
                    If prj.ErrTxt <> "" Then
                        ErrTxt = prj.ErrTxt
                        prj.Dispose()
                        Return False
                    Else
                        prj.CoordSystem.ExportToProj4(SrcPrjDef)
                        prj.Dispose()
                    End If
                End If

                ' Any exception while building the source system or the transform becomes ErrTxt
                ' and a False result.
                Try
                    Dim csFactory As New Proj4Net.CoordinateReferenceSystemFactory
                    ' A definition such as "EPSG:4326" is looked up by name; anything else is
                    ' parsed as Proj4 parameters under the name "src".
                    If SrcPrjDef.Contains("EPSG:") Then
                        src_CoordRef = csFactory.CreateFromName(SrcPrjDef)
                    Else
                        src_CoordRef = csFactory.CreateFromParameters("src", SrcPrjDef)
                    End If
                    csFactory = Nothing

                    Dim transformFactory As New Proj4Net.CoordinateTransformFactory()
                    tr_Src_Tag = transformFactory.CreateTransform(src_CoordRef, tag_CoordRef)
                    transformFactory = Nothing
                Catch ex As Exception
                    ErrTxt = ex.Message
                    Return False
                End Try
        End Select


        SRC_hShp = SHPOpen(Me.SRC_shpPath & ".shp", "rb")
        If SRC_hShp.ToInt64 = 0 Then
            ErrTxt = "не открыт исходный Shape-файл"
            Return False
        End If
        ' SHPGetInfo fills four bounds values per corner (X, Y, Z, M); only X and Y are kept.
        ReDim MinPoint(3), MaxPoint(3)
        SHPGetInfo(SRC_hShp, kshpRows, shpType, MinPoint, MaxPoint)
        SRC_minX = MinPoint(0) : SRC_minY = MinPoint(1)
        SRC_maxX = MaxPoint(0) : SRC_maxY = MaxPoint(1)

        ' The result file takes the source shape type, so each record can be copied with its parts
        ' unchanged.
        RES_hShp = SHPCreate(Me.RES_shpPath & ".shp", shpType)
        If RES_hShp.Equals(System.IntPtr.Zero) Then
            ErrTxt = "не открыт результирующий Shape-файл"
            Return False
        End If


        Return True
    End Function

    Public Sub Close()

        ' Each handle is closed only when non-zero, so Close may follow a failed Open or run
        ' twice.
        If SRC_hShp.ToInt64 <> 0 Then ShapeLib.SHPClose(SRC_hShp)
        SRC_hShp = Nothing

        If RES_hShp.ToInt64 <> 0 Then ShapeLib.SHPClose(RES_hShp)
        RES_hShp = Nothing

        tr_Src_Tag = Nothing
        src_CoordRef = Nothing
    End Sub

    ''' <summary>
    ''' Converts record jRow according to TransType and appends it with jRow as shape id. If a
    ''' vertex fails to convert, it returns False with ErrTxt set and writes nothing for that
    ''' record.
    ''' </summary>
    Public Function ReadWrite_RingsShp(ByVal jRow As Integer) As Boolean

        ErrTxt = ""
        Dim newRec As IntPtr
        Dim ApartP() As Integer
        Dim ApartT() As PartType
        Dim kPart As Integer
        Dim AvertexX(), AvertexY() As Double
        Dim vVertex As Integer
        Dim kVertex As Integer
        Dim P As IntPtr


        P = SHPReadObject(SRC_hShp, jRow)
        Dim sHObjectIn = New SHPObject()
        ' The native header is copied into a managed SHPObject; its part and vertex arrays are
        ' copied out before SHPDestroyObject frees the native memory.
        Marshal.PtrToStructure(P, sHObjectIn)


        kPart = sHObjectIn.nParts
        ' ReDim takes an upper bound, so each array has one slot more than kPart; only the first
        ' kPart are filled and passed on with the count.
        ReDim ApartP(kPart), ApartT(kPart)
        If kPart > 0 Then
            Marshal.Copy(sHObjectIn.paPartStart, ApartP, 0, kPart)
            Marshal.Copy(sHObjectIn.paPartType, ApartT, 0, kPart)
        End If

        kVertex = sHObjectIn.nVertices
        ReDim AvertexX(kVertex), AvertexY(kVertex)
        If kVertex > 0 Then
            Marshal.Copy(sHObjectIn.padfX, AvertexX, 0, kVertex)
            Marshal.Copy(sHObjectIn.padfY, AvertexY, 0, kVertex)

            ' Proj4 path: each vertex goes through Transform_Src_Tag, and a Nothing result sets
            ' ErrTxt and stops the loop.
            If TransType = TRANS_TYPE.Proj4Transform Then

                If Not tr_Src_Tag Is Nothing Then
                    Dim ping As Integer
                    Dim P1, P2 As PointD
                    ping = 0
                    For vVertex = 0 To kVertex - 1
                        ping = ping + 1
                        P1 = New PointD(AvertexX(vVertex), AvertexY(vVertex))
                        If src_wktType = GeoWKT.PRJType.NotProjected AndAlso P1.x > 180 Then
                            P2 = P1 : P2.x = P2.x - 360
                        End If
                        P2 = Transform_Src_Tag(P1)
                        If P2 Is Nothing Then
                            ErrTxt = "не прошло преобразование координат!"
                            Exit For
                        End If

                        ' Results below -5 are shifted by 360, so a longitude of -175 is stored as
                        ' 185.
                        If P2.x < -5 Then P2.x = P2.x + 360

                        AvertexX(vVertex) = P2.x : AvertexY(vVertex) = P2.y
                        ' ping reaches 101 after every 101 vertices, so a full garbage collection
                        ' runs that often during the loop.
                        If ping > 100 Then
                            GC.Collect()
                            ping = 0
                        End If
                    Next
                Else
                    For vVertex = 0 To kVertex - 1
                        If AvertexX(vVertex) < -5 Then AvertexX(vVertex) += 360
                    Next
                End If
            ElseIf TransType = TRANS_TYPE.MyTransform Then
                For vVertex = 0 To kVertex - 1

                    ' Longitudes above 180 are brought below it first, e.g. 190 becomes -170, and
                    ' a result below -5 is shifted back up by 360.
                    If AvertexX(vVertex) > 180 Then AvertexX(vVertex) -= 360
                    ' trans takes latitude (Y) before longitude (X); the converted values are read
                    ' back from its lat and lon.
                    Call myTransClass.trans(AvertexY(vVertex), AvertexX(vVertex), 0)
                    AvertexY(vVertex) = myTransClass.lat
                    AvertexX(vVertex) = myTransClass.lon

                    If AvertexX(vVertex) < -5 Then AvertexX(vVertex) += 360
                Next

            End If

        End If

        sHObjectIn = Nothing
        ' The native source record is freed before the ErrTxt check, so it is released on the
        ' failure path too.
        Call SHPDestroyObject(P)

        If ErrTxt <> "" Then Return False

        'запись объекта
        newRec = SHPCreateObject(shpType, jRow, kPart, ApartP, ApartT, kVertex, AvertexX, AvertexY, Nothing, Nothing)
        ' Index -1 makes SHPWriteObject append, so records land in the order ReadWrite_RingsShp is
        ' called.
        SHPWriteObject(RES_hShp, -1, newRec)
        SHPDestroyObject(newRec)


        Return True
    End Function

    Private Sub Clear()

        ErrTxt = ""

        tr_Src_Tag = Nothing
        src_CoordRef = Nothing

        'SRC
        SRC_shpPath = ""
        shpType = 0
        SRC_hShp = Nothing
        kshpRows = -1

        'RES
        RES_shpPath = ""
        RES_hShp = Nothing


    End Sub
    ''' <summary>
    ''' Any exception from Proj4Net becomes Nothing, which ReadWrite_RingsShp treats as a failed
    ''' vertex.
    ''' </summary>
    Private Function Transform_Src_Tag(ByVal SrcCoord As PointD) As PointD
        Dim retObj As Proj4Net.ProjCoordinate
        retObj = New Proj4Net.ProjCoordinate()

        Try
            tr_Src_Tag.Transform(New Proj4Net.ProjCoordinate(SrcCoord.x, SrcCoord.y), retObj)
        Catch ex As Exception
            Return Nothing
        End Try

        Return New PointD(retObj.X, retObj.Y)
    End Function

End Class
