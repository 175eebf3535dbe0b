''' <summary>
''' Segment between two points; the clipping and crossing tests below work on these two ends only.
''' </summary>
Friend Class segmentD

    Public pBeg As PointD
    Public pEnd As PointD

    Sub New()
        pBeg = New PointD(0, 0)
        pEnd = New PointD(0, 0)
    End Sub

    Sub New(_pBeg As PointD, _pEnd As PointD)

        ' Stores copies so later changes to the caller's points do not move this segment.
        pBeg = _pBeg.Clone()
        pEnd = _pEnd.Clone()

    End Sub

    Sub reset(x1 As Double, y1 As Double, x2 As Double, y2 As Double)
        pBeg = New PointD(x1, y1)
        pEnd = New PointD(x2, y2)
    End Sub
    ''' <summary>
    ''' Отсечение сегмента методом Cohen-Sutherland
    ''' </summary>
    ''' <param name="rect">прямоугольное окно, по которому выполняется клиппинг </param>
    ''' <param name="pntCode">код конеца сегмента. На входе предустановленное значение. Если 255, то не задано.
    ''' Ha выходе код концевой точки в случае, если сегмент не вырожденный и полностью не отсечен</param>
    ''' <returns>true, если сегмент рисуется целиком</returns>
    Public Function CSclip(ByVal rect As rRectangleD, ByRef pntCode As Byte) As Boolean
        ' Bits of a region code: 1 left of xLeft, 2 right of xRight, 4 below yBottom, 8 above
        ' yTop; 0 means inside the window.
        Dim code1, code2, code As Byte
        Dim m As Double = 0 ' тангенс угла наклона сегмента к оси Y. Используется, если сегмент вертикален
        Dim k As Double = 0 ' аналогично к оси X
        Dim xn, yn As Double
        Dim pt As PointD

        xn = pEnd.x - pBeg.x
        yn = pEnd.y - pBeg.y

        ' A zero-length segment has no slope, so it is rejected before k and m are computed.
        If xn = 0 And yn = 0 Then
            ' не рисуется тотально, так как вырожден в точку. Пересечение определяется в отдельной функции
            Return False
        End If

        ' k is used only for left/right clipping. A point outside on one side, with the other end
        ' on that same side, is rejected earlier, so xn is nonzero whenever k is read.
        If xn <> 0 Then k = yn / xn
        If yn <> 0 Then m = xn / yn

        ' 255 means no preset code, so the start code is computed. Otherwise the caller passes the
        ' previous segment's end code, which is this segment's start point, and the computation is
        ' skipped.
        If pntCode = 255 Then
            code1 = pBeg.CScode(rect)
        Else
            code1 = pntCode
        End If
        code2 = pEnd.CScode(rect)
        ' The end code is returned so it can be reused as the start code of the next segment. A
        ' degenerate segment returns before this line, but its end equals its start, so the code
        ' passed in is still valid.
        pntCode = code2

        Dim pbeg1, pend1, ptmp As PointD

        pbeg1 = pBeg
        pend1 = pEnd
        While True ' цикл добавляет точки до первого пересечения. 
            'Таких пересечений может быть не более двух (дошедшему до конца неизвестно, какая точка ближе к началу сегмента)
            If code1 And code2 Then Return False

            ' Both ends are inside, so some part of the segment is visible.
            If code1 = 0 And code2 = 0 Then Return True

            ' Swaps the ends so the end being moved onto an edge is always an outside one.
            If code1 = 0 Then
                ptmp = pbeg1
                pbeg1 = pend1
                pend1 = ptmp
                code = code1
                code1 = code2
                code2 = code
            End If
            If (code1 And 1) Then
                pt = pbeg1
                pt.y = pt.y + k * (rect.xLeft - pbeg1.x)
                pbeg1.x = rect.xLeft
            ElseIf code1 And 2 Then
                pt = pbeg1
                pt.y = pt.y + k * (rect.xRight - pbeg1.x)
                pbeg1.x = rect.xRight
            ElseIf code1 And 4 Then
                pt = pbeg1
                pt.x = pt.x + m * (rect.yBottom - pbeg1.y)
                pbeg1.y = rect.yBottom
            ElseIf code1 And 8 Then
                pt = pbeg1
                pt.x = pt.x + m * (rect.yTop - pbeg1.y)
                pbeg1.y = rect.yTop
            End If
            ' Each pass moves the end onto one edge and recomputes its code, until one of the two
            ' exits above is taken.
            code1 = pbeg1.CScode(rect)
        End While
        Return False
    End Function

    ''' <summary>
    ''' проверка того, что сегмент пересекает сегмент s
    ''' </summary>
    ''' <param name="s">сегмент, с которым идёт проверка на пересечение</param>
    ''' <param name="eps">точность вычислений</param>
    ''' <returns>true, есои сегменты пересекаются</returns>
    Public Function isSegmentCross(ByVal s As segmentD, ByVal eps As Double) As Boolean
        Dim v1 As Double = vectorMulti(s.pEnd.x - s.pBeg.x, s.pEnd.y - s.pBeg.y,
                             pBeg.x - s.pBeg.x, pBeg.y - s.pBeg.y)
        Dim v2 As Double = vectorMulti(s.pEnd.x - s.pBeg.x, s.pEnd.y - s.pBeg.y,
                             pEnd.x - s.pBeg.x, pEnd.y - s.pBeg.y)
        Dim v3 As Double = vectorMulti(pEnd.x - pBeg.x, pEnd.y - pBeg.y,
                             s.pBeg.x - pBeg.x, s.pBeg.y - pBeg.y)
        Dim v4 As Double = vectorMulti(pEnd.x - pBeg.x, pEnd.y - pBeg.y,
                             s.pEnd.x - pBeg.x, s.pEnd.y - pBeg.y)
        ' Each product is negative only when the two ends lie strictly on opposite sides of the
        ' other segment. Touching or collinear cases give false. Example: s (0,0)-(2,0) and this
        ' (1,-1)-(1,1) give v1*v2 = -2*2 = -4 and v3*v4 = 2*-2 = -4, so the result is true.
        Return realLess(v1 * v2, 0, eps) And realLess(v3 * v4, 0, eps)
    End Function
    Private Function realLess(ByVal a As Double, ByVal b As Double, ByVal eps As Double) As Boolean
        ' если a>b, то ноль
        ' Если eps = 0, то "жёсткое" сравнение, при 0<eps<1 этот параметр определяет точность сравнения
        Return b - a > eps
    End Function
    Private Function vectorMulti(ByVal ax As Double, ByVal ay As Double,
                                 ByVal bx As Double, ByVal by As Double) As Double
        ' The z part of the 2D cross product. Positive when b turns counter-clockwise from a.
        Return ax * by - bx * ay
    End Function

End Class
