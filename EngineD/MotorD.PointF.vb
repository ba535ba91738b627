' A mutable point of two Single values with field-by-field equality and offsetting by a SizeF.
' Empty is the default (0, 0), and IsEmpty tests for exactly that point.
Partial Public Class MotorD
    '''<summary>Punto con coordenadas de tipo Single.</summary>
    Public Structure PointF

        Public Shared ReadOnly Empty As PointF

        Private m_x As Single
        Private m_y As Single

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                ' Exact comparison: a coordinate of 0.0001 is not empty.
                Return ((Me.X = 0) AndAlso
                        Me.Y = 0)
            End Get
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
                       ByVal y As Single)
            Me.X = x
            Me.Y = y
        End Sub

        ''' <summary>
        ''' Offsets the point by the size: (1, 2) plus (3, 4) gives (4, 6).
        ''' </summary>
        Public Overloads Shared Function Add(ByVal pt As PointF,
                                             ByVal sz As SizeF) As PointF
            Return New PointF(pt.X + sz.Width,
                              pt.Y + sz.Height)
        End Function

        Public Overloads Shared Function Subtract(ByVal pt As PointF,
                                                  ByVal sz As SizeF) As PointF
            Return New PointF(pt.X - sz.Width,
                              pt.Y - sz.Height)
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is PointF Then
                ' Only another PointF can be equal; the comparison is exact on both coordinates.
                Return (Me = CType(obj,
                                   PointF))
            End If

            Return False
        End Function

        Public Overrides Function ToString() As String
            ' Numbers are formatted with the current culture, so the decimal separator varies, as
            ' in {X=1.5, Y=2} against {X=1,5, Y=2}.
            Return String.Format("{{X={0}, Y={1}}}",
                                 Me.X.ToString(),
                                 Me.Y.ToString())
        End Function

        Public Overloads Shared Operator +(ByVal pt As PointF, ByVal sz As SizeF) As PointF
            Return MotorD.PointF.Add(pt,
                                  sz)
        End Operator

        Public Shared Operator =(ByVal left As PointF,
                                 ByVal right As PointF) As Boolean
            ' Exact float comparison, so values computed along different paths may differ in the
            ' last bit and compare unequal.
            Return ((left.X = right.X) AndAlso
                    (left.Y = right.Y))
        End Operator

        Public Shared Operator <>(ByVal left As PointF,
                                  ByVal right As PointF) As Boolean
            Return Not (left = right)
        End Operator

        Public Overloads Shared Operator -(ByVal pt As PointF, ByVal sz As SizeF) As PointF
            Return MotorD.PointF.Subtract(pt,
                                       sz)
        End Operator

    End Structure

End Class
