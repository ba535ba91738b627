' A mutable Single rectangle stored as X, Y, Width and Height, with Left and Top at X and Y and
' Right and Bottom at X + Width and Y + Height. It supplies the hit tests used by sprites:
' Contains treats the left and top edges as inside and the right and bottom edges as outside,
' IntersectsWith needs a real overlap, and Intersect and Union build new rectangles through
' FromLTRB. Equality compares the four stored values exactly.
Partial Public Class MotorD
    '''<summary>Rectángulo con coordenadas de tipo Single.</summary>
    Public Structure RectanguloF

        ''' <summary>
        ''' All four values 0.
        ''' </summary>
        Public Shared ReadOnly Empty As RectanguloF

        Private m_height As Single
        Private m_width As Single
        Private m_x As Single
        Private m_y As Single

        Public ReadOnly Property Bottom() As Single
            Get
                Return Me.Y + Me.Height
            End Get
        End Property

        Public Property Height() As Single
            Get
                Return m_height
            End Get
            Set(ByVal value As Single)
                m_height = value
            End Set
        End Property

        ''' <summary>
        ''' Zero or negative width or height counts as empty, unlike SizeF.IsEmpty, which needs both
        ''' to be exactly 0.
        ''' </summary>
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return ((Me.Width <= 0) OrElse (Me.Height <= 0))
            End Get
        End Property

        Public ReadOnly Property Left() As Single
            Get
                Return Me.X
            End Get
        End Property

        ''' <summary>
        ''' Setting Location moves the rectangle and leaves its size unchanged.
        ''' </summary>
        Public Property Location() As PointF
            Get
                Return New PointF(Me.X, Me.Y)
            End Get
            Set(ByVal value As PointF)
                Me.X = value.X
                Me.Y = value.Y
            End Set
        End Property

        Public ReadOnly Property Right() As Single
            Get
                Return Me.X + Me.Width
            End Get
        End Property

        Public Property Size() As SizeF
            Get
                Return New SizeF(Me.Width,
                                 Me.Height)
            End Get
            Set(ByVal value As SizeF)
                Me.Width = value.Width
                Me.Height = value.Height
            End Set
        End Property

        Public ReadOnly Property Top() As Single
            Get
                Return Me.Y
            End Get
        End Property

        Public Property Width() As Single
            Get
                Return m_width
            End Get
            Set(ByVal value As Single)
                m_width = value
            End Set
        End Property

        Public Property X() As Single
            Get
                Return m_x
            End Get
            Set(ByVal value As Single)
                m_x = value
            End Set
        End Property

        Public Property Y() As Single
            Get
                Return m_y
            End Get
            Set(ByVal value As Single)
                m_y = value
            End Set
        End Property

        Public Sub New(ByVal x As Single,
                       ByVal y As Single,
                       ByVal width As Single,
                       ByVal height As Single)
            Me.X = x
            Me.Y = y
            Me.Width = width
            Me.Height = height
        End Sub

        Public Sub New(ByVal location As PointF,
                       ByVal size As SizeF)
            Me.X = location.X
            Me.Y = location.Y
            Me.Width = size.Width
            Me.Height = size.Height
        End Sub

        ''' <summary>
        ''' Converts edges to size: left 2, top 3, right 10, bottom 7 gives X 2, Y 3, Width 8,
        ''' Height 4. A right edge left of the left edge yields a negative width.
        ''' </summary>
        Public Shared Function FromLTRB(ByVal left As Single,
                                        ByVal top As Single,
                                        ByVal right As Single,
                                        ByVal bottom As Single) As RectanguloF
            Return New RectanguloF(left,
                                   top,
                                   right - left,
                                   bottom - top)
        End Function

        ''' <summary>
        ''' Works on a copy, so the argument is left unchanged.
        ''' </summary>
        Public Shared Function Inflate(ByVal rect As RectanguloF,
                                       ByVal x As Single,
                                       ByVal y As Single) As RectanguloF
            Dim r As RectanguloF = New RectanguloF(rect.X,
                                                rect.Y,
                                                rect.Width,
                                                rect.Height)
            r.Inflate(x,
                      y)
            Return r
        End Function

        Public Shared Function Intersect(ByVal a As RectanguloF,
                                         ByVal b As RectanguloF) As RectanguloF
            ' Uses the inclusive test, so rectangles that only touch return a zero-width or
            ' zero-height strip rather than Empty: (0,0,10,10) and (10,0,5,10) give (10,0,0,10).
            If Not a.IntersectsWithInclusive(b) Then
                Return Empty
            End If

            Return FromLTRB(Math.Max(a.Left,
                                     b.Left),
                            Math.Max(a.Top,
                                     b.Top),
                            Math.Min(a.Right,
                                     b.Right),
                            Math.Min(a.Bottom,
                                     b.Bottom))
        End Function

        ''' <summary>
        ''' Smallest rectangle covering both, even when they are far apart or one is empty.
        ''' </summary>
        Public Shared Function Union(ByVal a As RectanguloF,
                                     ByVal b As RectanguloF) As RectanguloF
            Return FromLTRB(Math.Min(a.Left,
                                     b.Left),
                            Math.Min(a.Top,
                                     b.Top),
                            Math.Max(a.Right,
                                     b.Right),
                            Math.Max(a.Bottom,
                                     b.Bottom))
        End Function

        Public Function Contains(ByVal x As Single,
                                 ByVal y As Single) As Boolean
            ' Half-open: for (0,0,10,10), the point (0,0) is inside and (10,5) is not.
            Return ((x >= Me.Left) AndAlso
                    (x < Me.Right) AndAlso
                    (y >= Me.Top) AndAlso
                    (y < Me.Bottom))
        End Function

        Public Function Contains(ByVal pt As PointF) As Boolean
            Return Me.Contains(pt.X,
                               pt.Y)
        End Function

        ''' <summary>
        ''' True when the intersection equals the argument exactly, meaning the argument lies
        ''' entirely inside this rectangle, edges included.
        ''' </summary>
        Public Function Contains(ByVal rect As RectanguloF) As Boolean
            Return (rect = Intersect(Me,
                                     rect))
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is RectanguloF Then
                Return (Me = CType(obj,
                                   RectanguloF))
            End If

            Return False
        End Function

        Public Sub Inflate(ByVal x As Single,
                           ByVal y As Single)
            Me.Inflate(New SizeF(x,
                                 y))
        End Sub

        ''' <summary>
        ''' Grows every side by the size: (0,0,10,10) inflated by (2,1) becomes (-2,-1,14,12).
        ''' Negative values shrink it.
        ''' </summary>
        Public Sub Inflate(ByVal size As SizeF)
            Me.X -= size.Width
            Me.Y -= size.Height
            Me.Width += size.Width * 2
            Me.Height += size.Height * 2
        End Sub

        ''' <summary>
        ''' Becomes Empty when the rectangles do not touch.
        ''' </summary>
        Public Sub Intersect(ByVal rect As RectanguloF)
            Dim result As RectanguloF = Intersect(Me,
                                               rect)

            Me.X = result.X
            Me.Y = result.Y
            Me.Width = result.Width
            Me.Height = result.Height
        End Sub

        Public Function IntersectsWith(ByVal rect As RectanguloF) As Boolean
            ' Strict test: rectangles sharing only an edge, such as (0,0,10,10) and (10,0,5,10),
            ' do not intersect.
            Return ((Me.Left < rect.Right) AndAlso
                    (Me.Right > rect.Left) AndAlso
                    (Me.Top < rect.Bottom) AndAlso
                    (Me.Bottom > rect.Top))
        End Function

        ''' <summary>
        ''' Edge contact counts here; only Intersect uses it.
        ''' </summary>
        Private Function IntersectsWithInclusive(ByVal r As RectanguloF) As Boolean
            Return ((Me.Left <= r.Right) AndAlso
                    (Me.Right >= r.Left) AndAlso
                    (Me.Top <= r.Bottom) AndAlso
                    (Me.Bottom >= r.Top))
        End Function

        Public Sub Offset(ByVal pos As PointF)
            Me.Offset(pos.X,
                      pos.Y)
        End Sub

        Public Sub Offset(ByVal x As Single,
                          ByVal y As Single)
            Me.X += x
            Me.Y += y
        End Sub

        Public Overrides Function ToString() As String
            ' Formatted with the current culture, as in PointF.
            Return String.Format("{{X={0},Y={1},Width={2},Height={3}}}",
                                Me.X,
                                Me.Y,
                                Me.Width,
                                Me.Height)
        End Function

        Public Shared Operator =(ByVal left As RectanguloF,
                                 ByVal right As RectanguloF) As Boolean
            Return ((left.X = right.X) AndAlso
                    (left.Y = right.Y) AndAlso
                    (left.Width = right.Width) AndAlso
                    (left.Height = right.Height))
        End Operator

        Public Shared Operator <>(ByVal left As RectanguloF,
                                  ByVal right As RectanguloF) As Boolean
            Return Not (left = right)
        End Operator

    End Structure
End Class
