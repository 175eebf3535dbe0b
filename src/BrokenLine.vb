Friend Class BrokenLine

    Public Points As New List(Of PointD) ' точки линии

    ''' <summary>
    ''' Stays Nothing until the first point is added.
    ''' </summary>
    Public BoundRect As rRectangleD = Nothing
    ' габаритный прямоугольник (множество всех прямоугольников-габаритов сегментов)

    Sub New(Optional ByVal newList As List(Of PointD) = Nothing)
        If Not newList Is Nothing Then ' скопировать имеющийся список (если он был задан в конструкторе)
            Dim j As Integer
            Dim r As rRectangleD
            For j = 0 To newList.Count - 1
                Points.Add(newList(j).Clone)
                ' A zero-size rectangle at the point. The union of these rectangles is the
                ' bounding box of all points.
                r = New rRectangleD(newList(j).x, newList(j).y, 0, 0)
                If BoundRect Is Nothing Then
                    BoundRect = r
                Else
                    BoundRect = BoundRect.Union(r)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' линия замкнута (если в списке более одной точки и первая и последняя точки совпадают, то линия замкнута)
    ''' </summary>
    Public ReadOnly Property IsClosed As Boolean
        Get
            ' A line with zero or one point counts as closed. The ends are compared exactly, with
            ' no tolerance.
            Return Not (Points.Count > 1 AndAlso (Points(0).x <> Points(Points.Count - 1).x OrElse
                       Points(0).y <> Points(Points.Count - 1).y))
        End Get
    End Property

    ''' <summary>
    ''' длина линии
    ''' </summary>
    Public ReadOnly Property PathLength As Double
        Get
            Dim s As Double = 0
            Dim j As Integer
            For j = 1 To Points.Count - 1
                ' Sum of Euclidean segment lengths. For example, (0,0),(3,4),(3,0) gives 5+4 = 9.
                ' A line with fewer than two points gives 0.
                s = s + Math.Sqrt((Points(j).x - Points(j - 1).x) * (Points(j).x - Points(j - 1).x) + (Points(j).y - Points(j - 1).y) * (Points(j).y - Points(j - 1).y))
            Next
            Return s
        End Get
    End Property

    ''' <summary>
    ''' задаёт прямоугольник (окно вывода) и проверяет, пересекает ли ломаная его
    ''' </summary>
    ''' <param name="TagRect">прямоугольник</param>
    ''' <returns>true, если ломаная пересекает прямоугольник </returns>
    Default Public ReadOnly Property CrossRectangle(ByVal TagRect As rRectangleD) As Boolean
        Get
            Dim pCode As Byte
            ' The bounding box test skips the per-segment clipping when the line is far from the
            ' window.
            If TagRect.Intersect(BoundRect, 0) Then
                pCode = 255
                Dim i As Integer
                For i = 1 To Points.Count - 1 ' проверка на пресечение по всем сегментам
                    Dim s As New segmentD(Points(i - 1), Points(i))
                    ' pCode carries each segment's end code into the next segment. True as soon as
                    ' any segment has a visible part.
                    If s.CSclip(TagRect, pCode) Then Return True
                Next
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' задание последней точки линии, равной первой. В Shape-файле 
    ''' любой полигон, для которого выполняется это условие, считается замкнутым
    ''' </summary>
    ''' <returns>true, если есть хотя бы 2 точки для начала отсчёта</returns>
    Public Function Close() As Boolean
        If Points.Count < 2 Then Return False
        ' Appends a copy, so the first and last points are separate objects. The bounding box
        ' needs no update because the new point equals the first point.
        If Not IsClosed Then Points.Add(Points(0).Clone)
        Return True
    End Function

    ''' <summary>
    ''' добавление новой точки в ломаную
    ''' </summary>
    ''' <param name="newPoint">добавляемая точка</param>
    Public Sub AddNewPoint(ByVal newPoint As PointD)
        Points.Add(newPoint)
        Dim r As New rRectangleD(newPoint.x, newPoint.y, 0, 0)
        If Me.BoundRect Is Nothing Then
            BoundRect = r
        Else
            Me.BoundRect = BoundRect.Union(r)
        End If
    End Sub

End Class
