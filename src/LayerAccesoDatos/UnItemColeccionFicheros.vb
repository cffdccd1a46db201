Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.IO

Namespace LayerAccesoDatos


    ''' <summary>
    ''' One old/new file pair plus its last validation result. SemaforoPuedoCambiarElNombre is the
    ''' only property that raises PropertyChanged.
    ''' </summary>
    <Serializable()>
    Public Class UnItemColeccionFicheros : Implements INotifyPropertyChanged : Implements IDisposable

#Region "MIEMBROS DE INOTIFYPROPERTYCHANGED"

        ''' <summary>
        ''' Only the event is excluded from serialization, so subscribers such as bound views are
        ''' not pulled into the serialized graph.
        ''' </summary>
        <NonSerialized()>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


        Protected Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            If e Is Nothing Then Throw New ArgumentException("No se admiten valores Nothing")
            OnPropertyChanged(e.PropertyName)
        End Sub

        Protected Sub OnPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName> Optional nombreDeLaPropiedadChanged As String = Nothing)
            ' Blank or whitespace names raise nothing. With CallerMemberName, a call from inside a
            ' property fills in that property's name.
            If Not String.IsNullOrWhiteSpace(nombreDeLaPropiedadChanged) Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(nombreDeLaPropiedadChanged))
            End If
        End Sub

#End Region

#Region "Propiedades"

        'AutoImplemented Para que NO ESTALLE cuando buscamos si ya existe el fichero
        Public Property FicheroViejoFI As FileInfo
        ''' <summary>
        ''' These are plain auto-properties, so assigning FicheroViejoFI or FicheroNuevoFI sends no
        ''' change notification to bindings.
        ''' </summary>
        Public Property FicheroNuevoFI As FileInfo

        Private campoSemaforoPuedoCambiarElNombre As Boolean
        Public Property SemaforoPuedoCambiarElNombre As Boolean
            Get
                Return Me.campoSemaforoPuedoCambiarElNombre
            End Get
            Set(value As Boolean)
                ' Notifies only on a real change, so repeated Validate calls with the same outcome
                ' do not refresh the view.
                If Not (Me.campoSemaforoPuedoCambiarElNombre = value) Then
                    Me.campoSemaforoPuedoCambiarElNombre = value
                    OnPropertyChanged("SemaforoPuedoCambiarElNombre")
                End If
            End Set
        End Property


        ''' <summary>
        '''  Constructor en el que se realiza una copia de la colección
        ''' que me pasan como parámetro
        ''' </summary>
        ''' <remarks>Procedimiento heredado del COSTRUCTOR PRINCIPAL de esta clase</remarks>
        Public Sub New()
            MyBase.New()
            ' Starts as not valid, so a pair that was never validated does not get the rename
            ' flag.
            Me.resultadoValidacion = New ValidationResult(False, "Proceso [Validate] no ejecutado")
            Me.FicheroViejoFI = Nothing
            Me.FicheroNuevoFI = Nothing
            ' Sets the field directly, so construction raises no PropertyChanged.
            Me.campoSemaforoPuedoCambiarElNombre = False
        End Sub

        ''' <summary>
        ''' Crea una instancia de un objeto totalmente inicializada a su valor por defecto 
        ''' </summary>
        ''' <returns>Devuelve una nueva instancia</returns>
        ''' <remarks></remarks>
        Public Shared Function CreateNew() As UnItemColeccionFicheros
            Return (New UnItemColeccionFicheros)
        End Function

        ''' <summary>
        ''' Crear una nueva INSTANCIA de un objeto DESDE otra instancia
        ''' </summary>
        ''' <param name="paramFicheroOriginalViejoFI">Ába es un fichero original </param>
        ''' <param name="paramFicheroGeneradoNuevoFI">Ába es un fichero generado CON EL NUEVO CAMINO </param>
        ''' <returns>Devuelve una NUEVA instancia con la misma información que el parametro de entrada</returns>
        ''' <remarks></remarks>
        Public Shared Function Create(ByVal paramFicheroOriginalViejoFI As FileInfo, ByVal paramFicheroGeneradoNuevoFI As FileInfo) As UnItemColeccionFicheros
            ' There are no null checks here, so either file may be Nothing. The pair starts with
            ' the not-run placeholder and the flag False.
            Return ( _
                New UnItemColeccionFicheros With {.FicheroViejoFI = paramFicheroOriginalViejoFI, _
                                                  .FicheroNuevoFI = paramFicheroGeneradoNuevoFI} _
                )
        End Function

        ''' <summary>
        '''  Constructor en el que se realiza una copia de los valores 
        ''' que me pasan como parámetro
        ''' </summary>
        ''' <remarks>Procedimiento heredado del COSTRUCTOR PRINCIPAL de esta clase</remarks>
        Public Sub New(ByVal paramFicheroOriginalViejoFI As FileInfo, ByVal paramFicheroGeneradoNuevoFI As FileInfo)
            MyClass.New()
            ArgumentNullException.ThrowIfNull(paramFicheroOriginalViejoFI)
            ArgumentNullException.ThrowIfNull(paramFicheroGeneradoNuevoFI)
            Me.FicheroViejoFI = paramFicheroOriginalViejoFI
            Me.FicheroNuevoFI = paramFicheroGeneradoNuevoFI
        End Sub

        ''' <summary>
        ''' Setting the flag through the property notifies listeners only if it was True. Afterwards
        ''' Validate must run again before IsValid is read.
        ''' </summary>
        Public Sub Reset()
            If Not Me.resultadoValidacion Is Nothing Then
                Me.resultadoValidacion = Nothing
            End If
            If Not Me.FicheroViejoFI Is Nothing Then
                Me.FicheroViejoFI = Nothing
            End If
            If Not Me.FicheroNuevoFI Is Nothing Then
                Me.FicheroNuevoFI = Nothing
            End If
            Me.SemaforoPuedoCambiarElNombre = False
        End Sub

        Public Shared Function Empty() As UnItemColeccionFicheros
            Return CreateNew()
        End Function

#End Region

#Region "Metodos"

        ''' <summary>
        ''' Devuelve la información de esta clase, pensando en montar un informe
        ''' </summary>
        ''' <returns>Cadena con el informe</returns>
        ''' <remarks></remarks>
        Friend Function ToInforme() As String
            Dim informe As String

            ' Labels are left-aligned to 25 characters. For example, " - IsValid " is 11
            ' characters and gets 14 spaces of padding before the colon.
            Using sw As New System.IO.StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                sw.WriteLine("----")
                ' Each Nothing is written as text instead of throwing, so the report can be
                ' printed in any state.
                If Me.FicheroViejoFI Is Nothing Then
                    sw.WriteLine("{0,-25}: [{1}]", " - Fichero [Viejo]   ", "PROBLEMA: tiene un valor NULL")
                Else
                    sw.WriteLine("{0,-25}: [{1}]", " - Fichero [Viejo]   ", Me.FicheroViejoFI.FullName)
                End If
                If Me.FicheroNuevoFI Is Nothing Then
                    sw.WriteLine("{0,-25}: [{1}]", " - Fichero [Nuevo]   ", "PROBLEMA: tiene un valor NULL")
                Else
                    sw.WriteLine("{0,-25}: [{1}]", " - Fichero [Nuevo]   ", Me.FicheroNuevoFI.FullName)
                End If
                If Me.ResultadoValidacion Is Nothing Then
                    sw.WriteLine("{0,-25}: [{1}]", " - ResultadoValidacion", "PROBLEMA: tiene un valor NULL")
                Else
                    sw.WriteLine("{0,-25}: [{1}]", " - IsValid ", Me.IsValid)
                    If Me.ResultadoValidacion.ErrorContent Is Nothing Then
                        sw.WriteLine("{0,-25}: [{1}]", " - ErrorContent", "PROBLEMA: tiene un valor NULL")
                    Else
                        sw.WriteLine("{0,-25}: [{1}]", " - ErrorContent   ", Me.ResultadoValidacion.ErrorContent.ToString())
                    End If
                End If
                sw.WriteLine("{0,-25}: [{1}]", " - PuedoCambiarElNombre ", Me.SemaforoPuedoCambiarElNombre)
                sw.Flush()
                informe = sw.ToString()
            End Using
            Return informe
        End Function

#Region "Validador"

        Public Property ResultadoValidacion As ValidationResult
        Public Overloads Function Validate() As ValidationResult
            'no es un try catch exitosa, sólo es para controlar 
            'posibles cambios en el fichero validation rule que arrojase excepciones
            Try
                ' The rule receives this single pair, not the collection.
                Using validador As New UnItemColeccionFicherosValidationRule
                    Me.resultadoValidacion = validador.Validate(Me, Globalization.CultureInfo.CurrentCulture)
                End Using
            Catch ex As Exception
                ' The flag is copied after the Try block, so a rule that throws also leaves the
                ' flag False. ex.Message becomes the ErrorContent shown in the report.
                Me.resultadoValidacion = New ValidationResult(False, ex.Message)
            End Try
            'tengo que mirarlo antes para actualizar la columna y pintarla en rojo FRONT-END
            Me.SemaforoPuedoCambiarElNombre = Me.resultadoValidacion.IsValid

            Return resultadoValidacion
        End Function

        ReadOnly Property IsValid As Boolean
            Get
                ' Needs a stored result. The constructors set one, while Reset and Dispose set it
                ' to Nothing.
                Return Me.resultadoValidacion.IsValid
            End Get
        End Property

#End Region

#End Region

#Region "DISPOSE"

        Private campoDisposedValue As Boolean
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return campoDisposedValue
            End Get
        End Property

        Protected Overridable Sub Dispose(ByVal paramQuienMeLLama As Boolean)
            ' Only the first call with True clears anything. The flag goes through its property,
            ' so listeners see it turn False.
            If Not Me.campoDisposedValue Then
                If paramQuienMeLLama Then
                    campoDisposedValue = True

                    If Not Me.ResultadoValidacion Is Nothing Then
                        Me.ResultadoValidacion = Nothing
                    End If

                    If Not Me.FicheroViejoFI Is Nothing Then
                        Me.FicheroViejoFI = Nothing
                    End If

                    If Not Me.FicheroNuevoFI Is Nothing Then
                        Me.FicheroNuevoFI = Nothing
                    End If

                    Me.SemaforoPuedoCambiarElNombre = False
                End If
            End If
        End Sub


        ''' <summary>
        ''' No cambie este código. 
        ''' Coloque el código de limpieza en el método "Dispose(disposing As Boolean)".
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class


End Namespace
