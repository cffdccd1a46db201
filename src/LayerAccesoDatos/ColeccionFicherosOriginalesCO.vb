Imports System.IO
Imports System.Collections.ObjectModel

Namespace LayerAccesoDatos


    ''' <summary>
    ''' A list of FileInfo references kept in arrival order. Duplicates are kept, unlike in the
    ''' rename-pair collection built from it.
    ''' </summary>
    Public Class ColeccionFicherosOriginalesCO : Inherits ObservableCollection(Of FileInfo) : Implements IDisposable


#Region "Constructores y clonadores"

        ''' <summary>
        ''' Protected, so outside code obtains instances through CreateNew, Empty or the copying
        ''' constructor.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Crea una instancia de un objeto totalmente inicializada a su valor por defecto 
        ''' </summary>
        ''' <returns>Devuelve una nueva instancia</returns>
        ''' <remarks></remarks>
        Public Shared Function CreateNew() As ColeccionFicherosOriginalesCO
            Return (New ColeccionFicherosOriginalesCO)
        End Function

        ''' <summary>
        ''' Crear una nueva INSTANCIA de un objeto DESDE otra instancia
        ''' </summary>
        ''' <param name="paramColeccion">Instancia de la que se copian los datos</param>
        ''' <returns>Devuelve una NUEVA instancia con la misma información que el parametro de entrada</returns>
        ''' <remarks></remarks>
        Public Shared Function Create(ByVal paramColeccion As ObservableCollection(Of FileInfo)) As ColeccionFicherosOriginalesCO
            Return (New ColeccionFicherosOriginalesCO(paramColeccion))
        End Function

        ''' <summary>
        '''  Constructor en el que se realiza una copia de la colección
        ''' que me pasan como parámetro
        ''' </summary>
        ''' <param name="paramColeccion">Colección que se va a copiar en la clase</param>
        ''' <remarks>Procedimiento heredado del COSTRUCTOR PRINCIPAL de esta clase</remarks>
        Public Sub New(ByVal paramColeccion As ObservableCollection(Of FileInfo))
            MyClass.New()
            Me.Clear()
            ' A Nothing or empty source yields an empty collection rather than an exception.
            If paramColeccion Is Nothing Then
                Exit Sub
            ElseIf paramColeccion.Count = 0 Then
                Exit Sub
            End If

            ' Copies references, not files, so both collections then hold the same FileInfo
            ' objects.
            For Each ficheroenColeccion As FileInfo In paramColeccion
                Me.Add(ficheroenColeccion)
            Next

        End Sub

#End Region

#Region "Propiedades"

        ''' <summary>
        ''' Returns a fresh instance on every call, so changing the result never affects another
        ''' caller.
        ''' </summary>
        Public Shared Function Empty() As ColeccionFicherosOriginalesCO
            Return (CreateNew)
        End Function

        Public Function IsEmpty() As Boolean
            If Me.Count = 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Devuelve la información de esta clase, pensando en montar un informe
        ''' </summary>
        ''' <returns>Cadena con el informe</returns>
        ''' <remarks></remarks>
        Friend Function ToInforme() As String
            Dim informe As String
            Using sw As New System.IO.StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                sw.WriteLine("----")
                ' DeclaringType is this class even when the method is called on a subclass
                ' instance.
                sw.WriteLine("Clase [{0}]", System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name)
                sw.WriteLine("Datos de esta clase")
                For Each itemFichero As FileInfo In Me
                    sw.WriteLine(itemFichero.FullName)
                Next
                ' The count is formatted with the current culture given to the writer.
                sw.WriteLine(" - Ficheros Listados : [{0}]", Me.Count)
                sw.Flush()
                informe = sw.ToString()
            End Using
            Return informe
        End Function

        Private campoDisposedValue As Boolean
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return campoDisposedValue
            End Get
        End Property

#End Region

#Region "DISPOSE"


        ''' <summary>
        ''' Borra los elementos de la colección
        ''' </summary>
        ''' <param name="paramQuienMeLLama"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub Dispose(ByVal paramQuienMeLLama As Boolean)
            ' Clearing happens only on the first call with True, and later calls do nothing. Clear
            ' raises a Reset notification, so bound views empty as well.
            If Not Me.campoDisposedValue Then
                If paramQuienMeLLama Then
                    campoDisposedValue = True
                    Me.Clear()
                End If
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' No cambie este código. Coloque el código de limpieza en el método "Dispose(disposing As Boolean)".
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
