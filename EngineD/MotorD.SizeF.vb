' A mutable width and height pair of Singles with arithmetic, exact equality and conversion to
' PointF. Empty is (0, 0), and IsEmpty is True only for exactly that size.
Partial Public Class MotorD
    '''<summary>Tamaño con dimensiones de tipo Single.</summary>
    Public Structure SizeF
        Public Shared ReadOnly Empty As SizeF

        Private m_height As Single
        Private m_width As Single

        Public Property Height() As Single
            Get
                Return m_height
            End Get
            Set(ByVal value As Single)
                m_height = value
            End Set
        End Property

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                ' Both dimensions must be exactly 0; (0, 5) is not empty here, though a rectangle
                ' of that size is.
                Return ((Me.Width = 0) AndAlso
                        Me.Height = 0)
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

        Public Sub New(ByVal width As Single,
                       ByVal height As Single)
            Me.Width = width
            Me.Height = height
        End Sub

        Public Sub New(ByVal [size] As SizeF)
            Me.Width = [size].Width
            Me.Height = [size].Height
        End Sub

        ''' <summary>
        ''' Takes X as Width and Y as Height.
        ''' </summary>
        Public Sub New(ByVal [pt] As PointF)
            Me.Width = pt.X
            Me.Height = pt.Y
        End Sub

        Public Overloads Shared Function Add(ByVal sz1 As SizeF,
                                             ByVal sz2 As SizeF) As SizeF
            ' Adds component by component: (3,4) plus (1,2) gives (4,6); Subtract may give
            ' negative sizes.
            Return New SizeF(sz1.Width + sz2.Width,
                             sz1.Height + sz2.Height)
        End Function

        Public Overloads Shared Function Subtract(ByVal sz1 As SizeF,
                                                  ByVal sz2 As SizeF) As SizeF
            Return New SizeF(sz1.Width - sz2.Width,
                             sz1.Height - sz2.Height)
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is SizeF Then
                ' Only another SizeF can be equal, compared exactly.
                Return (Me = CType(obj,
                                   SizeF))
            Else
                Return False
            End If
        End Function

        Public Function ToPointF() As PointF
            Return New PointF(Me.Width,
                              Me.Height)
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("{{Width={0}, Height={1}}}",
                                 Me.Width.ToString(),
                                 Me.Height.ToString())
        End Function

        Public Overloads Shared Operator +(ByVal sz1 As SizeF, ByVal sz2 As SizeF) As SizeF
            Return MotorD.SizeF.Add(sz1,
                                    sz2)
        End Operator

        Public Shared Operator =(ByVal sz1 As SizeF,
                                 ByVal sz2 As SizeF) As Boolean
            Return ((sz1.Width = sz2.Width) AndAlso
                    (sz1.Height = sz2.Height))
        End Operator

        ''' <summary>
        ''' Declared Narrowing, so under Option Strict On the conversion to PointF must be written
        ''' as an explicit CType.
        ''' </summary>
        Public Shared Narrowing Operator CType(ByVal [size] As SizeF) As PointF
            Return New PointF([size].Width,
                              [size].Height)
        End Operator

        Public Shared Operator <>(ByVal sz1 As SizeF,
                                  ByVal sz2 As SizeF) As Boolean
            Return Not (sz1 = sz2)
        End Operator

        Public Overloads Shared Operator -(ByVal sz1 As SizeF, ByVal sz2 As SizeF) As SizeF
            Return MotorD.SizeF.Subtract(sz1,
                                    sz2)
        End Operator

    End Structure
End Class
