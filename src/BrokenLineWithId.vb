''' <summary>
''' Extends the broken line with an integer id, set after the base constructor clones the given
''' points.
''' </summary>
Friend Class BrokenLineWithId
    Inherits BrokenLine
    Public id As Integer
    Public Sub New(ByVal MyId As Integer, Optional ByVal newList As List(Of PointD) = Nothing)
        MyBase.New(newList)
        id = MyId
    End Sub
End Class
