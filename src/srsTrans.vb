''' <summary>
''' Converts single points between the systems of two WKTsrsClass objects through an OSR
''' CoordinateTransformation built in the constructor, which reports failure only through ErrTxt.
''' Dispose also disposes both WKTsrsClass objects passed in, so the caller gives up ownership of
''' them.
''' </summary>
Friend Class srsTrans

    Private CoordSystemFrom As WKTsrsClass
    Private CoordSystemTo As WKTsrsClass

    Private Transformations As OSGeo.OSR.CoordinateTransformation

    Public ErrTxt As String

    Public Sub New(ByVal SystemFrom As WKTsrsClass, ByVal SystemTo As WKTsrsClass)
        CoordSystemFrom = SystemFrom
        CoordSystemTo = SystemTo

        Try
            Transformations = New OSGeo.OSR.CoordinateTransformation(CoordSystemFrom.CoordSystem, CoordSystemTo.CoordSystem)
        Catch ex As Exception
            ErrTxt = "неподдерживаемая трансформация проекций (" & ex.Message & ")"
            Return
        End Try

        If Transformations Is Nothing Then
            ErrTxt = "неподдерживаемая трансформация проекций"
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when OSR throws; if the constructor failed, the call also throws inside the
    ''' Try and yields Nothing.
    ''' </summary>
    Public Function Transform(ByVal FromPoint As PointD) As PointD

        Dim newPoint(1) As Double
        newPoint(0) = FromPoint.x : newPoint(1) = FromPoint.y
        Try
            Transformations.TransformPoint(newPoint)
        Catch ex As Exception
            Return Nothing
        End Try

        Return New PointD(newPoint(0), newPoint(1))
    End Function

    Public Sub Dispose()
        If Not CoordSystemFrom Is Nothing Then
            CoordSystemFrom.Dispose() : CoordSystemFrom = Nothing
        End If
        If Not CoordSystemTo Is Nothing Then
            CoordSystemTo.Dispose() : CoordSystemTo = Nothing
        End If
        If Not Transformations Is Nothing Then
            Transformations.Dispose() : Transformations = Nothing
        End If

    End Sub

End Class
