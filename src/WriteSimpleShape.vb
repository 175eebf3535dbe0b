' Writes a point, line or polygon shapefile through ShapeLib's native handles. CreateShape opens
' the .shp and .dbf files, adds the attribute fields and optionally writes a .prj file. WriteRec
' then appends one shape and its attribute row per call, and Close releases both handles. `iShape`
' counts rows written so each dbf row matches the shape appended with it.
Imports MapTools
Imports Proj4Net
Class WriteSimpleShape


    'Выходной файл
    Dim TargetProj4Name As String
    Dim prjPath As String
    Dim TransPar As Proj4Net.ICoordinateTransform
    Dim dbfPath As String
    Dim hDbf As IntPtr
    Dim Flag_UTF8 As Boolean
    Dim FlagDos As Boolean
    Dim FlagRusNum As Boolean
    Dim Fields As List(Of dbfFieldDef)
    Dim kRows As Integer
    Dim shpPath As String = ""
    Dim hShp As IntPtr
    Dim shpType As ShapeLib.ShapeType
    Dim iShape As Integer
    Public ErrTxt As String

    ' Проверка, что таблица для записи возможна (файл не существует)
    ' Запись заголовка
    Public Function CreateShape(_shpName As String, _shpType As ShapeLib.ShapeType, ByVal _Fields As List(Of dbfFieldDef),
                                Optional MyProj As String = Nothing) As Boolean
        ' Проверка
        Dim i As Integer
        Dim wr As IO.TextWriter

        shpPath = _shpName
        shpType = _shpType
        Fields = _Fields
        ' The extensions are added here, so pass the path without them.
        hShp = ShapeLib.SHPCreate(shpPath & ".shp", shpType)

        If hShp.Equals(IntPtr.Zero) Then Return False
        hDbf = ShapeLib.DBFCreate(shpPath & ".dbf")
        ' When the .dbf cannot be created, the .shp handle is closed before returning False.
        If hDbf.Equals(IntPtr.Zero) Then ShapeLib.SHPClose(hShp) : Return False
        For i = 0 To Fields.Count - 1
            ShapeLib.DBFAddField(hDbf, Fields(i).FieldName, Fields(i).FieldType, Fields(i).FieldWidth, Fields(i).FieldDecimals)
        Next

        If MyProj IsNot Nothing AndAlso Trim(MyProj) <> "" Then
            ' Overwrites any existing .prj, encoded as windows-1251.
            wr = New IO.StreamWriter(shpPath & ".prj", False, System.Text.Encoding.GetEncoding("windows-1251"))
            wr.Write(MyProj)
            wr.Close()
        End If
        iShape = 0
        Return True
    End Function
    Public Sub WriteRec(ByVal Geometry As List(Of PointD), ByVal Attrs As List(Of Object))
        Dim cRecord As Integer = Geometry.Count
        Dim hObj As IntPtr
        ' VB array bounds make each array one element longer than the point count. Only `cRecord`
        ' points are passed, and z stays 0.
        Dim x(cRecord) As Double, y(cRecord) As Double, z(cRecord) As Double
        Dim i As Integer
        For i = 0 To Geometry.Count - 1
            x(i) = Geometry.Item(i).x
            y(i) = Geometry.Item(i).y
        Next
        hObj = ShapeLib.SHPCreateSimpleObject(shpType, cRecord, x, y, z)
        ' Index -1 appends a new shape.
        ShapeLib.SHPWriteObject(hShp, -1, hObj)
        ShapeLib.SHPDestroyObject(hObj)
        For i = 0 To Fields.Count - 1
            ' `Attrs` must line up with `Fields` by position. Field types not listed here are left
            ' unwritten.
            Select Case Fields(i).FieldType
                Case ShapeLib.DBFFieldType.FTInteger
                    ShapeLib.DBFWriteIntegerAttribute(hDbf, iShape, i, CInt(Attrs(i)))
                Case ShapeLib.DBFFieldType.FTDouble
                    ShapeLib.DBFWriteDoubleAttribute(hDbf, iShape, i, CDbl(Attrs(i)))
                Case ShapeLib.DBFFieldType.FTLogical
                    ShapeLib.DBFWriteLogicalAttribute(hDbf, iShape, i, CBool(Attrs(i)))
                Case ShapeLib.DBFFieldType.FTString
                    ShapeLib.DBFWriteStringAttribute(hDbf, iShape, i, CStr(Attrs(i)))
                Case ShapeLib.DBFFieldType.FTDate
                    ShapeLib.DBFWriteDateAttribute(hDbf, iShape, i, CDate(Attrs(i)))
            End Select
        Next
        ' Advances the dbf row so it stays in step with the appended shapes.
        iShape += 1
    End Sub
    ' Закрытие файлов
    Public Sub Close()
        Call ShapeLib.SHPClose(hShp)
        Call ShapeLib.DBFClose(hDbf)
    End Sub
End Class
