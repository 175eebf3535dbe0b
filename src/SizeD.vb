Class SizeD
    Public Width As Double
    Public Height As Double
    Public Sub New(ByVal _Width As Double, ByVal _Height As Double)
        Width = _Width
        Height = _Height
    End Sub

    ''' <summary>
    ''' Adds dlt once to each dimension without any origin shift. Example: 10x5 expanded by 2
    ''' becomes 12x7.
    ''' </summary>
    Public Sub Expand(ByVal dlt As Double)
        Width = Width + dlt
        Height = Height + dlt
    End Sub

End Class

Class PointD
    Public x As Double
    Public y As Double
    Public Sub New(ByVal _x As Double, ByVal _y As Double)
        x = _x
        y = _y
    End Sub
    ''' <summary>
    ''' Converts the Single coordinates of a System.Drawing PointF to Double.
    ''' </summary>
    Public Sub New(ByVal PntF As PointF)
        x = PntF.X
        y = PntF.Y
    End Sub

    ''' <summary>
    ''' Move changes the point in place, so Clone gives callers an independent copy to shift.
    ''' </summary>
    Public Function Clone() As PointD
        Return New PointD(x, y)
    End Function

    Public Sub Move(Optional ByVal dltX As Double = 0, Optional ByVal dltY As Double = 0)
        x = x + dltX
        y = y + dltY
    End Sub

    ''' <summary>
    ''' Builds a bit code of where the point lies relative to rect: 1 left of xLeft, 2 right of
    ''' xRight, 4 below yBottom, 8 above yTop. 0 means inside or on an edge. ElseIf keeps 1 and 2
    ''' (and 4 and 8) from both being set. Example: (-1, 20) against x 0..10, y 0..10 gives 1 + 8 =
    ''' 9.
    ''' </summary>
    Public Function CScode(ByVal rect As rRectangleD) As Byte
        Dim res As Byte = 0
        If x < rect.xLeft Then
            res = res + 1
        ElseIf x > rect.xRight Then
            res = res + 2
        End If
        If y < rect.yBottom Then
            res = res + 4
        ElseIf y > rect.yTop Then
            res = res + 8
        End If
        Return res
    End Function

End Class

''' <summary>
''' Stores the origin at the lower-left corner, with y growing upward. So yBottom is y and yTop is y
''' + height.
''' </summary>
Class rRectangleD

    Public x As Double
    Public y As Double
    Public width As Double
    Public height As Double
    Public Sub New(ByVal _x As Double, ByVal _y As Double, ByVal _width As Double, ByVal _height As Double)
        x = _x
        y = _y
        width = _width
        height = _height
    End Sub

    Public Property xLeft() As Double
        Get
            Return Me.x
        End Get
        Set(ByVal Value As Double)
            ' Moves the left edge while keeping the right edge fixed, with width clamped at 0.
            ' Example: x=2, width=6 (right edge 8), set to 5 gives width 3 and right edge still 8.
            ' Set to 10 instead, width becomes 0 and x becomes 10.
            Me.width = Math.Max(0, Me.width - (Value - Me.x))
            Me.x = Value
        End Set
    End Property

    Public Property xRight() As Double
        Get
            Return Me.x + Me.width
        End Get
        Set(ByVal Value As Double)
            ' Keeps the left edge fixed. The single-line If applies both statements after the
            ' colon. So a Value left of x collapses the rectangle to zero width at Value.
            Me.width = Value - Me.x
            If Me.width < 0 Then Me.x = Value : Me.width = 0
        End Set
    End Property
    Public Property yBottom() As Double
        Get
            Return Me.y
        End Get
        Set(ByVal Value As Double)
            ' Same rule as xLeft for the vertical axis: the top edge stays put and height is
            ' clamped at 0.
            Me.height = Math.Max(0, Me.height - (Value - Me.y))
            Me.y = Value
        End Set
    End Property
    Public Property yTop() As Double
        Get
            Return Me.y + Me.height
        End Get
        Set(ByVal Value As Double)
            ' Same rule as xRight: a Value below y collapses the height to 0 at Value.
            Me.height = Value - Me.y
            If Me.height < 0 Then Me.y = Value : Me.height = 0
        End Set
    End Property
    Public Property xCenter() As Double
        Get
            Return Me.x + Me.width / 2
        End Get
        Set(ByVal Value As Double)
            ' Translates the rectangle without resizing it. Example: x=0, width=4 (center 2), set
            ' to 5 gives Move(3) and x=3.
            Me.Move(Value - Me.xCenter, 0)
        End Set
    End Property
    Public Property yCenter() As Double
        Get
            Return Me.y + Me.height / 2
        End Get
        Set(ByVal Value As Double)
            Me.Move(0, Value - Me.yCenter)
        End Set
    End Property

    Public Function Clone() As rRectangleD
        Return New rRectangleD(Me.x, Me.y, Me.width, Me.height)
    End Function

    ''' <summary>
    ''' Two Nothing values count as alike. Coordinates are compared with exact Double equality and
    ''' no tolerance.
    ''' </summary>
    Public Shared Function Alike(ByVal R1 As rRectangleD, ByVal R2 As rRectangleD) As Boolean
        If R1 Is Nothing Then Return R2 Is Nothing
        If R2 Is Nothing Then Return False
        Return (R1.x = R2.x AndAlso R1.width = R2.width AndAlso R1.y = R2.y AndAlso R1.height = R2.height)
    End Function

    ''' <summary>
    ''' Pushes every side outward by dlt, so width and height each grow by 2*dlt. Unlike the edge
    ''' setters, nothing clamps the size at zero when dlt is negative.
    ''' </summary>
    Public Sub Expand(ByVal dlt As Double)
        x -= dlt
        width += (dlt * 2)
        y -= dlt
        height += (dlt * 2)
    End Sub
    ''' <summary>
    ''' The Left and Down variants shift the origin so the opposite edge stays fixed. The Right and
    ''' Up variants only change the size.
    ''' </summary>
    Public Sub Expand2Left(ByVal dlt As Double)
        x -= dlt
        width += dlt
    End Sub
    Public Sub Expand2Right(ByVal dlt As Double)
        width += dlt
    End Sub
    Public Sub Expand2Down(ByVal dlt As Double)
        y -= dlt
        height += dlt
    End Sub
    Public Sub Expand2Up(ByVal dlt As Double)
        height += dlt
    End Sub
    Public Sub Move(Optional ByVal ShiftX As Double = 0, Optional ByVal ShiftY As Double = 0)
        x = x + ShiftX
        y = y + ShiftY
    End Sub


    ''' <summary>
    ''' R2buffer widens R2 on every side. The first two branches are separation tests and do nothing
    ''' themselves, so only the Else returns True. Touching edges count as not intersecting.
    ''' Example: Me x 0..5, R2 x 5..8 gives False with buffer 0; with buffer 1, the x test passes on
    ''' to the y test.
    ''' </summary>
    Public Function Intersect(ByVal R2 As rRectangleD, _
                              Optional ByVal R2buffer As Double = 0) As Boolean
        If R2 Is Nothing Then Return False
        If xLeft >= R2.xRight + R2buffer OrElse xRight <= R2.xLeft - R2buffer Then
        ElseIf yBottom >= R2.yTop + R2buffer OrElse yTop <= R2.yBottom - R2buffer Then
        Else
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' WithBoundaries decides whether a point lying exactly on an edge counts as inside.
    ''' </summary>
    Public Function IsPointInsideMe(ByVal Pnt As PointD, _
                                    Optional ByVal WithBoundaries As Boolean = False) As Boolean
        If WithBoundaries Then
            Return (xLeft <= Pnt.x AndAlso xRight >= Pnt.x) AndAlso _
                    (yTop >= Pnt.y AndAlso yBottom <= Pnt.y)
        Else
            Return (xLeft < Pnt.x AndAlso xRight > Pnt.x) AndAlso _
                    (yTop > Pnt.y AndAlso yBottom < Pnt.y)
        End If
    End Function

    Public Enum yRel
        Above = -1
        Intersect = 0
        Below = 1
    End Enum
    Public Enum xRel
        Left = -1
        Intersect = 0
        Right = 1
    End Enum
    ''' <summary>
    ''' A Nothing R2 yields Below. Edges that only touch count as Above or Below, not Intersect.
    ''' Example: Me y 6..10 against R2 y 0..6 is Above. A rectangle inside R2's vertical span gives
    ''' Intersect.
    ''' </summary>
    Public Function RelationByY(ByVal R2 As rRectangleD) As yRel
        If R2 Is Nothing Then Return yRel.Below
        If Me.yTop >= R2.yTop Then 'upper or intersect
            If Me.yBottom < R2.yTop Then Return yRel.Intersect Else Return yRel.Above
        Else 'intersect or below
            If Me.yTop <= R2.yBottom Then Return yRel.Below Else Return yRel.Intersect
        End If
    End Function
    ''' <summary>
    ''' Mirrors RelationByY on the x axis. A Nothing R2 yields Right, and touching edges count as
    ''' Left or Right.
    ''' </summary>
    Public Function RelationByX(ByVal R2 As rRectangleD) As xRel
        If R2 Is Nothing Then Return xRel.Right
        If Me.xLeft <= R2.xLeft Then 'left or intersect
            If Me.xRight > R2.xLeft Then Return xRel.Intersect Else Return xRel.Left
        Else 'intersect or right
            If Me.xLeft >= R2.xRight Then Return xRel.Right Else Return xRel.Intersect
        End If
    End Function

    'обьединение рамок
    Public Function Union(ByVal rect As rRectangleD) As rRectangleD
        ' A Nothing argument returns a copy rather than Me, so the result can be changed without
        ' affecting this rectangle. Otherwise the result is the bounding box of both rectangles.
        ' Example: (0,0,2,2) with (3,1,1,4) gives (0,0,4,5).
        If rect Is Nothing Then Return Me.Clone
        Dim xLeft As Double = Math.Min(x, rect.x)
        Dim xRight As Double = Math.Max(x + width, rect.x + rect.width)
        Dim yBottom As Double = Math.Min(y, rect.y)
        Dim yTop As Double = Math.Max(y + height, rect.y + rect.height)
        Return New rRectangleD(xLeft, yBottom, xRight - xLeft, yTop - yBottom)
    End Function

    Public Enum AreaPosition As Integer
        UpperLeftCorner = 0
        UpperRightCorner = 1
        LowerLeftCorner = 2
        LowerRightCorner = 3
        UpperSideCenter = 4
        LowerSideCenter = 5
        LeftSideCenter = 6
        RightSideCenter = 7
        Center = 8
    End Enum
    ''' <summary>
    ''' "Upper" maps to yTop, the larger y. Case Else covers Center and any integer outside the
    ''' enum.
    ''' </summary>
    Public Function AreaPoint(ByVal PointPosition As AreaPosition) As PointD
        Select Case PointPosition
            Case AreaPosition.UpperLeftCorner
                Return New PointD(Me.xLeft, Me.yTop)
            Case AreaPosition.UpperRightCorner
                Return New PointD(Me.xRight, Me.yTop)
            Case AreaPosition.LowerLeftCorner
                Return New PointD(Me.xLeft, Me.yBottom)
            Case AreaPosition.LowerRightCorner
                Return New PointD(Me.xRight, Me.yBottom)
            Case AreaPosition.UpperSideCenter
                Return New PointD(Me.xCenter, Me.yTop)
            Case AreaPosition.LowerSideCenter
                Return New PointD(Me.xCenter, Me.yBottom)
            Case AreaPosition.LeftSideCenter
                Return New PointD(Me.xLeft, Me.yCenter)
            Case AreaPosition.RightSideCenter
                Return New PointD(Me.xRight, Me.yCenter)
            Case Else
                Return New PointD(Me.xCenter, Me.yCenter)
        End Select
    End Function

End Class
