Imports System.Windows.Controls
Imports System.IO
Imports System.Collections.ObjectModel

Namespace LayerAccesoDatos

    ''' <summary>
    ''' Holds one old/new pair per original file path. Add and UpdateFichero keep that path unique,
    ''' compared without regard to letter case.
    ''' </summary>
    Public Class ColeccionFicherosParaReemplazarNombreCO : Inherits ObservableCollection(Of UnItemColeccionFicheros) : Implements IDisposable

#Region "Constructores y clonadores"

        Public Sub New()
            MyBase.New()
            ' Until Validate runs, IsValid is False and carries this placeholder message.
            resultadoValidacion = New ValidationResult(False, "Proceso [Validate] no ejecutado")
        End Sub


        ''' <summary>
        ''' Crea una instancia de un objeto totalmente inicializada a su valor por defecto 
        ''' </summary>
        ''' <returns>Devuelve una nueva instancia</returns>
        ''' <remarks></remarks>
        Public Shared Function CreateNew() As ColeccionFicherosParaReemplazarNombreCO
            Return (New ColeccionFicherosParaReemplazarNombreCO)
        End Function

        ''' <summary>
        ''' Crear una nueva INSTANCIA de un objeto DESDE otra instancia
        ''' </summary>
        ''' <param name="paramColeccion">Instancia de la que se copian los datos</param>
        ''' <returns>Devuelve una NUEVA instancia con la misma información que el parametro de entrada</returns>
        ''' <remarks></remarks>
        Public Shared Function Create(ByVal paramColeccion As ColeccionFicherosParaReemplazarNombreCO) As ColeccionFicherosParaReemplazarNombreCO
            Return (New ColeccionFicherosParaReemplazarNombreCO(paramColeccion))
        End Function

        ''' <summary>
        '''  Constructor en el que se realiza una copia de la colección
        ''' que me pasan como parámetro
        ''' </summary>
        ''' <param name="paramColeccion">Colección que se va a copiar en la clase</param>
        ''' <remarks>Procedimiento heredado del COSTRUCTOR PRINCIPAL de esta clase</remarks>
        Public Sub New(ByVal paramColeccion As ColeccionFicherosParaReemplazarNombreCO)
            MyClass.New()
            Me.Clear()
            If paramColeccion Is Nothing Then
                Exit Sub
            ElseIf paramColeccion.Count = 0 Then
                Exit Sub
            End If

            ' Goes through the overloaded Add, so copying also collapses pairs that share an
            ' original path. Items are shared with the source, not cloned.
            For Each item As UnItemColeccionFicheros In paramColeccion
                Me.Add(item)
            Next

        End Sub

        ''' <summary>
        ''' Crear una nueva INSTANCIA de un objeto DESDE otra instancia
        ''' </summary>
        ''' <param name="paramColeccion">Instancia de la que se copian los datos</param>
        ''' <returns>Devuelve una NUEVA instancia con la misma información que el parametro de entrada</returns>
        ''' <remarks></remarks>
        Public Shared Function Create(ByVal paramColeccion As ColeccionFicherosOriginalesCO) As ColeccionFicherosParaReemplazarNombreCO
            Return (New ColeccionFicherosParaReemplazarNombreCO(paramColeccion))
        End Function

        ''' <summary>
        '''  Constructor en el que se realiza una copia de la colección
        ''' que me pasan como parámetro
        ''' </summary>
        ''' <param name="paramColeccion">Colección que se va a copiar en la clase</param>
        ''' <remarks>Procedimiento heredado del COSTRUCTOR PRINCIPAL de esta clase</remarks>
        Public Sub New(ByVal paramColeccion As ColeccionFicherosOriginalesCO)
            MyClass.New()
            Me.Clear()
            If paramColeccion Is Nothing Then
                Exit Sub
            ElseIf paramColeccion.Count = 0 Then
                Exit Sub
            End If

            Dim nuevoItem As UnItemColeccionFicheros
            ' Each FileInfo becomes a pair with only the old file set. The new file stays Nothing
            ' and the pair starts as not valid.
            For Each ficheroInfo As FileInfo In paramColeccion
                nuevoItem = New UnItemColeccionFicheros
                nuevoItem.FicheroViejoFI = ficheroInfo
                Me.Add(nuevoItem)
            Next

        End Sub

        ''' <summary>
        ''' Crear una nueva INSTANCIA de un objeto DESDE otra instancia
        ''' </summary>
        ''' <param name="paramColeccion">Instancia de la que se copian los datos</param>
        ''' <returns>Devuelve una NUEVA instancia con la misma información que el parametro de entrada</returns>
        ''' <remarks></remarks>
        Public Shared Function Create(ByVal paramColeccion As ObservableCollection(Of FileInfo)) As ColeccionFicherosParaReemplazarNombreCO
            Return (New ColeccionFicherosParaReemplazarNombreCO(paramColeccion))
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
            If paramColeccion Is Nothing Then
                Exit Sub
            ElseIf paramColeccion.Count = 0 Then
                Exit Sub
            End If

            Dim nuevoItem As UnItemColeccionFicheros
            ' Same conversion as the overload above. Repeated paths in the source collapse to one
            ' pair.
            For Each fichero As FileInfo In paramColeccion
                nuevoItem = New UnItemColeccionFicheros
                nuevoItem.FicheroViejoFI = fichero
                Me.Add(nuevoItem)
            Next

        End Sub

#End Region

#Region "Propiedades"

        ''' <summary>
        ''' Hides the base Add only for calls made through this type. Calls through a Collection(Of
        ''' T) or IList reference go straight to the base insert and skip the path check below.
        ''' </summary>
        Public Overloads Sub Add(ByVal paramRenameItem As UnItemColeccionFicheros)
            UpdateFichero(paramRenameItem)
        End Sub

        ''' <summary>
        ''' Este método pretende solucionar los problemas de los renombrados en cadena,
        ''' y que pueden producir ERROR YA QUE en estos casos, al actualizar el renameItem
        ''' interior, sobreescribo la informacion del ANTERIOR, pudiéndose a la vez borrarse
        ''' de la colección ya que en la lista está para borrar el Renombrado CORRECTO, PERO NO
        ''' TODOS LOS ELEMENTOS de la lista...
        ''' 
        ''' Utilizo el control : comparar el RENAMEITEM.FicheroEliminar.FullName.ToUpper() para comprobar qué
        ''' elementos de la colección no han sido actualizados para esto, ya que se adiciona al añadir un FICHERO o al ACTUALIZARLO...
        ''' 
        ''' </summary>
        ''' <param name="paramItemFicheroNuevo">Elemento Renombrado</param>
        ''' <remarks>SE ESTUDIA CONCURRENCIA , A =PESAR DE QUE NO SE CONTEMPLA </remarks>
        Public Sub UpdateFichero(ByVal paramItemFicheroNuevo As UnItemColeccionFicheros)
            ' Pairs with no original file, or with an empty path, are dropped without notice, so
            ' the count can end up below the source count.
            If paramItemFicheroNuevo.FicheroViejoFI Is Nothing Then Exit Sub
            If paramItemFicheroNuevo.FicheroViejoFI.FullName.Length = 0 Then Exit Sub

            Dim ficheroOriginal As FileInfo
            Dim ficheroAEliminar As FileInfo
            Dim indice As Integer = -1
            Dim existeFichero As Boolean

            ficheroOriginal = paramItemFicheroNuevo.FicheroViejoFI

            ' The first item whose old path matches is the one replaced. indice is read only when
            ' a match was found.
            For Each item As UnItemColeccionFicheros In Me
                indice += 1
                ficheroAEliminar = item.FicheroViejoFI
                ' Both paths are upper-cased before comparing, so C:\Fotos\a.jpg and
                ' c:\fotos\A.JPG count as the same file.
                If String.Equals(ficheroOriginal.FullName.ToUpper, ficheroAEliminar.FullName.ToUpper()) Then
                    existeFichero = True
                    Exit For
                End If
            Next

            If existeFichero Then
                ' Replacing keeps the position in the list and raises a Replace notification, so a
                ' bound row updates in place.
                MyBase.SetItem(indice, paramItemFicheroNuevo)
            Else
                MyBase.Add(paramItemFicheroNuevo)
            End If

        End Sub

        ''' <summary>
        ''' Elimina un Elemento de la Colección
        ''' </summary>
        ''' <param name="paramItemParaBorrar">Elemento a Borrar</param>
        ''' <returns>TRUE = fichero eliminado</returns>
        ''' <remarks>Le modifico para volver a revisar el elemento si está o no en la coleccion ANTES de borrarlo. Si no está en la colección sale y
        ''' devuelve un FALSE</remarks>
        Overloads Function Remove(ByVal paramItemParaBorrar As UnItemColeccionFicheros) As Boolean
            ' Membership uses the item type's equality, which the pair type leaves as reference
            ' identity. A different pair with the same paths is not removed.
            Remove = False
            If Me.Contains(paramItemParaBorrar) Then
                Remove = MyBase.Remove(paramItemParaBorrar)
            End If
        End Function

        Public Property ResultadoValidacion As ValidationResult
        Public Overloads Function Validate() As ValidationResult
            ' The exception is not caught here. If the rule throws, this valid placeholder stays
            ' as the stored result.
            Me.resultadoValidacion = New ValidationResult(True, Nothing)
            ' The rule is given the collection itself in one call, not each item separately.
            Using validador = ColeccionObsevableParaCambioDeNombreValidationRule.CreateNew()
                Me.resultadoValidacion = validador.Validate(Me, Globalization.CultureInfo.CurrentCulture)
            End Using
            Return Me.resultadoValidacion
        End Function

        ReadOnly Property IsValid As Boolean
            Get
                ' Reads the last stored result. It does not revalidate after items change.
                Return Me.resultadoValidacion.IsValid
            End Get
        End Property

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
            ' After this runs, ResultadoValidacion is Nothing, so IsValid needs a new Validate
            ' before it can be read.
            If Not Me.campoDisposedValue Then
                If paramQuienMeLLama Then
                    campoDisposedValue = True
                    If Not Me.ResultadoValidacion Is Nothing Then
                        Me.ResultadoValidacion = Nothing
                    End If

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
