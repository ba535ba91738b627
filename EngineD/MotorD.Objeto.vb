' ObjetoC wraps a Motor2D.Objeto 3D model with a name, render list membership and actions. The
' constructor loads the model and texture, places the object in its render list and files it under
' its name in MotorD.Objetos. Visible and OrdenRenderizado move it in and out of the engine's draw
' lists, while the Accion methods hand the object to ComportamientosD as owner. Destruir queues it
' in ObjetosADestruir, drops its behaviours and hides it.
Imports Motor2D

Partial Public Class MotorD
    Public Class ObjetoC
        Inherits Motor2D.Objeto
        ''' <summary>
        ''' Key under which the constructor files the object in MotorD.Objetos; several objects may
        ''' share it, and Destruir looks the object up by it.
        ''' </summary>
        Public Nombre As String
        ''' <summary>
        ''' Links set by CrearObjeto; an actualizable or encapsulado destroys this object when it is
        ''' destroyed itself.
        ''' </summary>
        Public Actualizable As MotorD.ActualizablesD.ActualizableC
        Public Encapsulado As MotorD.EncapsuladosD.EncapsuladoC
        Private mOrdenRenderizado As Motor2D.OrdenRenderizado = Motor2D.OrdenRenderizado.Segundo
        Private mImagen As String
        Private mArchivoModelo As String
        Private mIndice As Integer
        ''' <summary>
        ''' Starts True because the constructor puts the object in its render list straight away.
        ''' </summary>
        Private mVisible As Boolean = True
        ''' <summary>
        ''' A new render order moves a visible object from the old draw list to the new one; a
        ''' hidden one joins the new list when shown. The same value does nothing.
        ''' </summary>
        Public Property OrdenRenderizado As Motor2D.OrdenRenderizado
            Get
                Return mOrdenRenderizado
            End Get
            Set(value As Motor2D.OrdenRenderizado)
                If Not mOrdenRenderizado = value Then
                    If mVisible Then
                        ' Removed from the old list before being added to the new one, while
                        ' mOrdenRenderizado still names the old list.
                        MotorD.MotorBase.QuitarObjeto(Me, mOrdenRenderizado)
                        MotorD.MotorBase.PonerObjeto(Me, value)
                    End If
                    mOrdenRenderizado = value
                End If
            End Set
        End Property
        Public Property Imagen As String
            Get
                Return mImagen
            End Get
            Set(value As String)
                ' Loaded on every assignment, even of the same name, and without the prefix and
                ' language mapping that sprites apply.
                Me.Textura = Motor2D.GestorTexturas.ObtenerTextura("/Application/Texturas/" & value)
                mImagen = value
            End Set
        End Property
        Public Sub New(_Nombre As String, ArchivoModeloV As String, ArchivoTextura As String, Optional OrdenRenderizadoV As Motor2D.OrdenRenderizado = Motor2D.OrdenRenderizado.Primero, Optional IndiceV As Integer = 0)
            ' The model is loaded before the texture is assigned and before the object joins a
            ' render list.
            MyBase.CargarDatos("/Application/Modelos/" & ArchivoModeloV, IndiceV)
            mIndice = IndiceV
            mArchivoModelo = ArchivoModeloV
            mOrdenRenderizado = OrdenRenderizadoV
            Imagen = ArchivoTextura
            MotorD.MotorBase.PonerObjeto(Me, mOrdenRenderizado)
            Nombre = _Nombre
            ' Objects with the same name share one list.
            If MotorD.Objetos.ContainsKey(_Nombre) Then
                MotorD.Objetos(_Nombre).Add(Me)
            Else
                MotorD.Objetos.Add(_Nombre, New List(Of ObjetoC))
                MotorD.Objetos(_Nombre).Add(Me)
            End If
        End Sub
        Public Property ArchivoModelo() As String
            Get
                Return mArchivoModelo
            End Get
            Set(ByVal value As String)
                ' Reloads the model only when the file name changes; Indice below follows the same
                ' rule.
                If Not mArchivoModelo.Equals(value) Then
                    mArchivoModelo = value
                    MyBase.CargarDatos("/Application/Modelos/" & mArchivoModelo, mIndice)
                End If
            End Set
        End Property
        Public Property Indice() As Integer
            Get
                Return mIndice
            End Get
            Set(ByVal value As Integer)
                If Not mIndice = value Then
                    mIndice = value
                    MyBase.CargarDatos("/Application/Modelos/" & mArchivoModelo, mIndice)
                End If
            End Set
        End Property
        Public Property Visible() As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal value As Boolean)
                ' Showing adds the object to its current render list and hiding removes it, so a
                ' hidden object is in no draw list.
                If Not mVisible = value Then
                    If value Then
                        'A punto de mostrarse
                        MotorD.MotorBase.PonerObjeto(Me, mOrdenRenderizado)
                    Else
                        'A punto de ocultarse
                        MotorD.MotorBase.QuitarObjeto(Me, mOrdenRenderizado)
                    End If
                    mVisible = value
                End If
            End Set
        End Property
        Public Sub AccionAgregar(ByVal ComportamientosArray() As MotorD.ComportamientosD.ComportamientoC, Optional AccionID As Integer = 0, Optional Iniciar As Boolean = True, Optional Persistente As Boolean = False, Optional Veces As Integer = 1, Optional Tocable As Boolean = False)
            MotorD.ComportamientosD.AgregarAccion(ComportamientosArray, Nothing, Me, AccionID, Iniciar, Persistente, Veces, Tocable)
        End Sub

        ''' <summary>
        ''' Same effect as AccionResumir: the action's current behaviour becomes active, and runs
        ''' Iniciado if it never started.
        ''' </summary>
        Public Sub Accion(AccionID As Integer)
            MotorD.ComportamientosD.Resumir(AccionID, Nothing, Me)
        End Sub

        Public Sub AccionPausar(AccionID As Integer)
            MotorD.ComportamientosD.Pausar(AccionID, Nothing, Me)
        End Sub

        Public Sub AccionTerminar(AccionID As Integer)
            MotorD.ComportamientosD.Terminar(AccionID, Nothing, Me)
        End Sub
        Public Sub AccionResumir(AccionID As Integer)
            MotorD.ComportamientosD.Resumir(AccionID, Nothing, Me)
        End Sub
        Public Event Toque(Objeto As MotorD.ObjetoC, X As Single, Y As Single, ID As Integer)
        Public Event ToqueMovimiento(Objeto As MotorD.ObjetoC, X As Single, Y As Single, ID As Integer)
        ''' <summary>
        ''' The object is queued only while it is still filed under its name, and a second call
        ''' while it is queued returns here, so its behaviours are not removed twice.
        ''' </summary>
        Public Sub Destruir()
            If MotorD.Objetos.ContainsKey(Me.Nombre) Then
                If MotorD.Objetos(Me.Nombre).Contains(Me) Then
                    If MotorD.ObjetosADestruir.Contains(Me) Then Return
                    MotorD.ObjetosADestruir.Add(Me)
                End If
            End If
            MotorD.ComportamientosD.EliminarComportamientosDeObjeto(Me)

            If mVisible Then
                ' Hiding removes it from the draw list.
                Visible = False
            End If
            Me.Textura = Nothing
        End Sub
    End Class
End Class
