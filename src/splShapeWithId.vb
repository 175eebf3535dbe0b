Imports MapTools

Friend Class splShapeWithId
    Inherits BrokenLineWithId
    Public shpType As ShapeLib.ShapeType
    Public MyProj As String

    Public Sub New(ByVal _MyId As Integer, _shpType As ShapeLib.ShapeType, Optional _MyProj As String = Nothing,
         Optional _PointsList As List(Of PointD) = Nothing)
        MyBase.New(_MyId, _PointsList)
        shpType = _shpType
        MyProj = _MyProj
    End Sub

    ''' <summary>
    ''' Читает в объект линию из Shape-файла заданного типа
    ''' </summary>
    ''' <param name="ShapePath">полное имя Shape-файла</param>
    ''' <param name="IdName">Поле, где содержится идентификатор линии. Если Nothing, то номер полигона</param>
    ''' <returns> Сообщение об ошибке или пустая строка, если всё прошло нормально</returns>
    Public Function ReadShape(ByVal ShapePath As String, Optional ByVal IdName As String = Nothing) As String
        Dim idNameAttr As Integer = -1
        Dim shpReader As New SimpleShapeFile(ShapePath, False, False, "")

        If Not shpReader.Open(False) Then shpReader.Close() : Return "Ошибка при открытии Shape-файла: " & Trim(shpReader.ErrTxt)
        ' The file must match shpType as given to the constructor. Nothing is read otherwise.
        If shpReader.TypeShp <> shpType Then shpReader.Close() : Return "Shape-файл не целевого типа"
        If IdName IsNot Nothing Then
            idNameAttr = shpReader.FindAttr(IdName)
            If idNameAttr >= 0 Then
                ' Only integer fields are accepted, because id is an Integer.
                If shpReader(idNameAttr) <> ShapeLib.DBFFieldType.FTInteger Then
                    shpReader.Close() : Return "недопустимый тип поля " & IdName
                End If
            Else
                shpReader.Close() : Return "нет поля " & IdName
            End If
        End If
        MyProj = shpReader.PrjString
        Dim plist As List(Of PointD) = Nothing
        Select Case shpType
            Case ShapeLib.ShapeType.PolyLine, ShapeLib.ShapeType.PolyGon
                ' Only record 0 is read; later records are ignored. Points are appended to any
                ' points already held.
                plist = shpReader.ReadSimpleShp(0) ' только в форме ломаной читаем. Это значит, как минимум, что 0-й объект должен быть нужного типа
                Dim j As Integer
                For j = 0 To plist.Count - 1
                    Me.AddNewPoint(plist(j))
                Next
                If idNameAttr >= 0 Then id = CInt(shpReader.ReadAttr(idNameAttr, 0, False))
            Case ShapeLib.ShapeType.Point
                Dim j As Integer
                For j = 0 To shpReader.kObjects - 1
                    ' Each record contributes its first point, and all points go into one line.
                    Me.AddNewPoint(shpReader.ReadSimpleShp(j)(0))
                    If idNameAttr >= 0 Then id = CInt(shpReader.ReadAttr(idNameAttr, 0, False))
                Next
        End Select
        shpReader.Close()
        Return ""
    End Function

    Public Sub WriteShape(ByVal ShapePath As String)

        Dim shpName As String
        ' The extension of ShapePath is dropped, and only the directory and base name are passed
        ' on.
        shpName = System.IO.Directory.GetParent(ShapePath).FullName & "/" & System.IO.Path.GetFileNameWithoutExtension(ShapePath)

        Dim attrList As New List(Of dbfFieldDef)
        ' A single integer field, 9 characters wide, holds the id; shapelib reads a wider one back
        ' as a double, which ReadShape refuses.
        attrList.Add(New dbfFieldDef("idClass", ShapeLib.DBFFieldType.FTInteger, 9, 0))
        Dim attrValues As New List(Of Object)
        attrValues.Add(id)

        Dim shpWrite As New WriteSimpleShape

        shpWrite.CreateShape(shpName, shpType, attrList, MyProj)

        Select Case shpType
            Case ShapeLib.ShapeType.PolyLine, ShapeLib.ShapeType.PolyGon
                ' The whole line is written as one record.
                shpWrite.WriteRec(Me.Points, attrValues)
            Case ShapeLib.ShapeType.Point
                Dim j As Integer
                Dim plist As List(Of PointD)
                ' Each point becomes its own record, and every record carries the same id.
                For j = 0 To Points.Count - 1
                    plist = New List(Of PointD)
                    plist.Add(Points(j))
                    shpWrite.WriteRec(plist, attrValues)
                Next
        End Select
        shpWrite.Close()
    End Sub

End Class
