Imports System.Windows.Controls

Namespace LayerAccesoDatos
''' <summary>
''' Esta clase es una ValidationRule es un elemento mas de la arquitectura WPF
''' Se usa para validar al hacer [binding desde la vista al view Model]
'''  
'''  El proceso de validación se ejecuta a través del proceso de [Binding]
'''  Es el proceso automático que existe entre la Vista y la clase [ViewlModel]
'''  [UnItemColeccionFicherosValidationRule.ResultadoValidacion]
''' Si el proceso de VALIDACIÓN ha ido bien:
''' 1) [*.IsValid] = [True] 
''' 2) [*.ErrorContent] = [un string] que describe los ficheros validados [Nombres viejo y nuevo del fichero
''' 
''' Si el proceso de VALIDACIÓN ha ido mal:
''' - [*.IsValid] = [False] y habrá que evaluar [*.ErrorContent] que será un texto que describe cual es la causa de que ha fallado
''' 
''' </summary>
<Serializable>
Friend Class UnItemColeccionFicherosValidationRule
    Inherits ValidationRule
    Implements IDisposable


#Region "Propiedades Públicas"

    ''' <summary>
    ''' Resultado del proceso de validación
    ''' </summary>
    Public Property ResultadoValidacion As ValidationResult

    ''' <summary>
    ''' El proceso de validación ha ido bien.?
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            ' Before Validate has run, the constructor's failing result makes this return False.
            ' After Dispose the result is cleared and this also returns False.
            If ResultadoValidacion Is Nothing Then
                Return False

            Else
                Return ResultadoValidacion.IsValid

            End If

        End Get


    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor de objetos
    ''' </summary>
    Public Sub New()

        'Proceso que no se usara nunca. normalmente da problemas..
        'Precisamente proceso de resolucion de problemas..
        Me.ResultadoValidacion = New ValidationResult(False, "Proceso [Validate] no ejecutado")

    End Sub

#End Region

#Region "Metodos de validacion"
    ''' <summary>
    ''' Checks run in a fixed order: a null value, then conversion to UnItemColeccionFicheros, then
    ''' the name and disk checks. Each stage runs only if the earlier ones added no error. Any
    ''' unexpected exception is caught below, so this method returns a ValidationResult instead of
    ''' throwing.
    ''' </summary>
    Public Overrides Function Validate(paramValue As Object, paramCultureInfo As Globalization.CultureInfo) As ValidationResult
        'Revision por si pudiera haber problemas inesperados. RARA Avivs
        Dim ResultadoDeValidacion As ValidationResult
        ' This starting failing result is replaced on every path through the Try and the Catch, so
        ' it is returned only if no path assigns a new one.
        ResultadoDeValidacion = New ValidationResult(False, "Proceso [Validate] no ejecutado")


        'Validacion de parametros..
        Dim ListaErrores As New List(Of String)
        Dim TextoGuardadoDeListaErrores As String

        ' ParFILI starts as a new instance rather than Nothing. If the conversion below fails, it
        ' keeps this default instance, and the reporting code still has an object to read.
        Dim ParFILI As New UnItemColeccionFicheros

        Try

#Region "Validacion de parametros de entrada"

            'Control .. si el valor del parametro de entrada es nulo.. entonces problemas..
            'Establece el valor del cultureinfo de ser necesario..
            If paramCultureInfo Is Nothing Then
                ' A null culture falls back to the current culture, so the StringWriter objects
                ' below always get a culture to format with.
                paramCultureInfo = Globalization.CultureInfo.CurrentCulture

            End If

            'si el ultimo objeto [paramValue] es nulo.. entonces.. asigna la mala nueva a la coleccion de problemas..
            If paramValue Is Nothing Then
                ' A null value is recorded as an error and not thrown. The ListaErrores.Count
                ' checks then skip the conversion and the main checks.
                Using sw As New IO.StringWriter(paramCultureInfo)
                    sw.WriteLine("ERROR - Regla de negocio, El objeto a validar No puede tener un valor [NULL]")
                    sw.WriteLine("En teoría... el objeto [paramValue] debe contener un objeto [UnItemColeccionFicheros]")
                    sw.WriteLine("y en realidad contiene un valor [Nothing] ")

                    sw.Flush()
                    TextoGuardadoDeListaErrores = sw.ToString
                End Using
                'Lo agrega a la colección de mensajes de error
                ListaErrores.Add(TextoGuardadoDeListaErrores)

            End If

            'Si en el proceso de comprobaciones no hay problemas, entonces da el siguiente paso en la validacion.
            If ListaErrores.Count = 0 Then

                'Asigna el valor final convertido a una cadena de fichero correcta
                'Intenta hacer la conversion de ficheros
                Try
                    ' This assignment converts the Object at run time. A value of another type
                    ' throws here, and the Catch below turns that into a readable error instead of
                    ' letting it escape.
                    ParFILI = paramValue

                Catch ex As Exception
                    'En caso de fallo.. almacena el error y sigue con otras cosas.
                    Using sw As New IO.StringWriter(paramCultureInfo)
                        sw.WriteLine("Problemas de conversión")
                        sw.WriteLine("ERROR - Regla de negocio, El objeto a validar Debe ser sel tipo [UnItemColeccionFicheros]")
                        sw.WriteLine("En teoría... el objeto [paramValue] debe contener (en realidad) un objeto [UnItemColeccionFicheros]")
                        sw.WriteLine("Pero contiene un objeto del tipo : {0}", paramValue.GetType)
                        sw.WriteLine("Problema: {0}", ex.Message)

                        sw.Flush()
                        TextoGuardadoDeListaErrores = sw.ToString
                    End Using
                    'Lo agrega a la colección de mensajes de error
                    ListaErrores.Add(TextoGuardadoDeListaErrores)


                End Try
            End If

#End Region

#Region "Proceso principal de validacion"

            ' This point is reached only when the value was non-null and converted, so ParFILI
            ' holds the object being validated.
            If ListaErrores.Count = 0 Then

                '-- PROCESO PRINCIPAL DE VALIDACION
                '   Por defecto.. como he hecho un cambio de nombre de una clase.. tengo que hacer una comprobacion.

                'Proceso de validacion!!!
                'Proceso de validación a través de otros objetos
                Dim tareavalidacion As New Task(Sub()
                                                    ' One validator instance checks the old name and
                                                    ' then the new one. A failure on the old name does
                                                    ' not stop the new name from being checked, so both
                                                    ' messages can appear together. The validator is
                                                    ' disposed before the disk checks run.
                                                    Using ValidadorTrabajo As New Dll_Infraestructura2024.Util.NomFic.NombreFicheroFileInfoValidationRule
                                                        ValidadorTrabajo.Validate(ParFILI.FicheroViejoFI)
                                                        If Not ValidadorTrabajo.IsValid Then
                                                            'No es valido
                                                            ListaErrores.Add(ValidadorTrabajo.ResultadoValidacion.ErrorContent.ToString)
                                                        End If

                                                        ValidadorTrabajo.Validate(ParFILI.FicheroNuevoFI)
                                                        If Not ValidadorTrabajo.IsValid Then
                                                            'No es valido
                                                            ListaErrores.Add(ValidadorTrabajo.ResultadoValidacion.ErrorContent.ToString)
                                                        End If

                                                    End Using

                                                    'Existencia y no existencia del fichero
                                                    If Not ParFILI.FicheroViejoFI.Exists Then
                                                        ' The old file must exist and the new name must be
                                                        ' free. Exists reads the FileInfo's cached state,
                                                        ' which may have been taken before this call. If
                                                        ' either FileInfo is Nothing, reading Exists throws,
                                                        ' and the outer Catch handles it.
                                                        ListaErrores.Add(String.Format("{0} -- {1}",
                                                                                       "Parámetro Nombre [Fichero Viejo] ",
                                                                                       "ERROR - Regla de negocio: El nombre DEBE EXISTIR en el disco"))
                                                    End If

                                                    If ParFILI.FicheroNuevoFI.Exists Then
                                                        ListaErrores.Add(String.Format("{0} -- {1}",
                                                                                       "Parámetro Nombre [Fichero Nuevo] ",
                                                                                       "ERROR - Regla de negocio: El nombre NO PUEDE existir en el disco"))
                                                    End If

                                                    'Objetos iguales o no
                                                    If ListaErrores.Count = 0 Then
                                                        'Comprueba que no son los mismos ficheros.. 
                                                        If Dll_Infraestructura2024.Util.NomFic.UtilFichero.Equals(ParFILI.FicheroViejoFI, ParFILI.FicheroNuevoFI) Then
                                                            ListaErrores.Add(String.Format("{0} -- {1}",
                                                                                       "Parámetros, [Nombres de Ficheros]",
                                                                                       "ERROR - Regla de negocio: Los Nombres de fichero [Viejo] y [Nuevo] SON IGUALES"))
                                                        End If
                                                    End If

                                                    'Objetos tipo target igual
                                                    If ListaErrores.Count = 0 Then
                                                        'Comprueba que no son los mismos ficheros.. 
                                                        If Dll_Infraestructura2024.Util.Directorios.UtilDirectorios.Equals(ParFILI.FicheroViejoFI, ParFILI.FicheroNuevoFI) Then
                                                            ListaErrores.Add(String.Format("{0} -- {1}",
                                                                                       "Parámetros, [Nombres de Ficheros]",
                                                                                       "ERROR - Regla de negocio: Los Nombres de fichero [Viejo] y [Nuevo] SON IGUALES"))
                                                        End If
                                                    End If
                                                End Sub)
                ' Start followed by Wait blocks the calling thread until the lambda finishes.
                ' ListaErrores is therefore complete, and no longer touched by the task, before it
                ' is read below. An exception in the lambda comes out of Wait as an
                ' AggregateException, which the outer Catch logs.
                tareavalidacion.Start()
                tareavalidacion.Wait()


            End If

#End Region

#Region "Proceso de evaluación de la validación"

            'Coloca el valor del resultado de la validacion
            If ListaErrores.Count > 0 Then
                ' Header parts are written with Write, not WriteLine, so they run together on one
                ' line. A path is left-aligned and padded to 35 characters. For example,
                ' "C:\a.jpg" (8 characters) is followed by 27 spaces.
                Using sw = New IO.StringWriter(Globalization.CultureInfo.CurrentCulture)
                    sw.Write("Validacion de Una Pareja de nombres de fichero")
                    sw.Write("Is Valid [False]")

                    If ParFILI Is Nothing OrElse ParFILI.FicheroViejoFI Is Nothing Then
                        sw.Write(" | Viejo [NULL]")
                    Else
                        sw.Write(" | Viejo [{0,-35}]", ParFILI.FicheroViejoFI.FullName)
                    End If


                    If ParFILI Is Nothing OrElse ParFILI.FicheroNuevoFI Is Nothing Then
                        ' With no new name, no line break is written, so the first error message
                        ' continues on the header line.
                        sw.Write(" | Nuevo [Null]|")
                    Else
                        sw.WriteLine(" | Nuevo [{0,-35}]|", ParFILI.FicheroNuevoFI.FullName)
                    End If

                    'Recorre los mensajes existentes de la Coleccion de errores
                    For Each TextoDeMensajeDeError As String In ListaErrores
                        sw.WriteLine(TextoDeMensajeDeError)

                    Next
                    ' "'/Eof" marks the end of the text and has no newline after it.
                    sw.Write("'/Eof")
                    sw.Flush()
                    TextoGuardadoDeListaErrores = sw.ToString
                End Using
                ResultadoDeValidacion = New ValidationResult(False, TextoGuardadoDeListaErrores)

            Else
                Using sw = New IO.StringWriter(Globalization.CultureInfo.CurrentCulture)
                    ' With no errors, both FileInfo objects are non-null: the existence checks
                    ' dereference both, and a Nothing would have thrown into the Catch. Both paths
                    ' are padded to 35 characters, as in the failure header.
                    sw.WriteLine("Is Valid [True.] | Viejo [{0,-35}] | Nuevo..: [{1,-35}] |",
                                 ParFILI.FicheroViejoFI.FullName,
                                 ParFILI.FicheroNuevoFI.FullName)
                    sw.Flush()
                    TextoGuardadoDeListaErrores = sw.ToString
                End Using
                ResultadoDeValidacion = New ValidationResult(True, TextoGuardadoDeListaErrores)

            End If

#End Region

        Catch ex As Exception
            '-------------------------------------
            'Proceso para el tratamiento de errores

            Dim miniLog As String

            ' This text is written to the application log and is also used as ErrorContent (see
            ' below), so the binding shows the same details.
            Using sw As New IO.StringWriter(Globalization.CultureInfo.CurrentCulture)
                sw.WriteLine()
                sw.WriteLine("----")
                ' The "F" pattern gives the full date and long time in the current culture's
                ' format.
                sw.WriteLine("{0,-16} [{1}]",
                             "Fecha local ",
                             Date.Now.ToString("F",
                             Globalization.CultureInfo.CurrentCulture))
                ' GetCurrentMethod runs inside Validate, so this names the module, this class and
                ' Validate.
                sw.WriteLine("ERROR {0} > {1} > {2}", Reflection.MethodBase.GetCurrentMethod().Module.Name,
                                                   Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                                                   Reflection.MethodBase.GetCurrentMethod().Name)
                sw.WriteLine("----")
                sw.WriteLine("Esta clase es una clase de validacion de la clase [UnItemColeccionFicheros]:")
                sw.WriteLine("La clase [UnItemColeccionFicheros] es un ítem de una colección Observable, y se usara en el proceso que realiza un [Rename.Fichero]")
                sw.WriteLine("También se usa para mostrar la lista de ficheros en los controles [ListView]")
                sw.WriteLine("")
                sw.WriteLine("Contiene  dos Objetos FileInfo, uno con el nombre viejo del fichero y el otro con el nombre nuevo")
                sw.WriteLine(" ¡Atención! Solo contiene y guarda los nombres de los ficheros, pero no cambia nada ni modifica nada de nada.")
                sw.WriteLine("")
                sw.WriteLine("Hay una propiedad [SemaforoPuedoCambiarElNombre] que Indica si se puede cambiar el nombre viejo por el nuevo o no.")
                sw.WriteLine("Se modifica en el proceso de validación, o en procesos exteriores cuando se buscan las colisiones de los nombres.")
                sw.WriteLine("")
                sw.WriteLine("La propiedad [ResultadoValidacion] contiene el resultado del proceso de validación")
                sw.WriteLine("Valid = [True.] ErrorContet = Un texto con los nombres que se han validado")
                sw.WriteLine("Valid = [False] ErrorContet = Un texto que describe cual es el problema por el que los FileInfo no son validos")
                sw.WriteLine("")
                sw.WriteLine("Si se produce una excepción en la propiedad [ResultadoValidacion] tien los siguientes valores")
                sw.WriteLine("Valid = [False] ErrorContet = Un texto que describe cual es el Error que ha ocurrido")
                sw.WriteLine("")

                'Información sobre los valores de los ficheros
                sw.WriteLine("----")
                sw.WriteLine("PROBLEMAS")
                sw.WriteLine("Valores de trabajo de la clase")
                If ParFILI Is Nothing OrElse ParFILI.FicheroViejoFI Is Nothing Then
                    sw.WriteLine("| Viejo [NULL] |")
                Else
                    sw.WriteLine("| Viejo [{0,-35}]|", ParFILI.FicheroViejoFI.FullName)
                End If


                If ParFILI Is Nothing OrElse ParFILI.FicheroNuevoFI Is Nothing Then
                    sw.WriteLine("| Nuevo [Null] |")
                Else
                    sw.WriteLine("| Nuevo [{0,-35}]|", ParFILI.FicheroNuevoFI.FullName)
                End If

                sw.WriteLine("| PuedoCambiarElNombre [{0,-6}]|", ParFILI.SemaforoPuedoCambiarElNombre)

                'En esta parte del proceso valida que el campo de trabajo [ResultadoValidacion] 
                'no tenga errores en su contenido..
                If ParFILI Is Nothing OrElse ParFILI.ResultadoValidacion Is Nothing Then
                    sw.WriteLine("| objAvalidar..........[Null|")
                Else
                    If ParFILI.ResultadoValidacion Is Nothing Then
                        sw.WriteLine("| ResultadoValidacion..[Null|")
                    Else
                        sw.WriteLine("| ResultadoValidacion..[Ok|")
                        sw.WriteLine("| IsValid..............[{0,-6}]|", ParFILI.ResultadoValidacion.IsValid)

                        If ParFILI.ResultadoValidacion.ErrorContent Is Nothing Then
                            sw.WriteLine("| ErrorContent.........[Null|")
                        Else
                            sw.WriteLine("| ErrorContent.........[{0}|", ParFILI.ResultadoValidacion.ErrorContent.ToString)

                        End If
                    End If

                End If

                'Informacion sobre el error producido..
                sw.WriteLine("----")
                sw.WriteLine("Datos del error")
                sw.WriteLine("Mensaje de error del sistema:")

                If ex Is Nothing Then
                    sw.WriteLine("Problema, el valor de la excepción recibida es Null")

                Else
                    If ex.GetType() Is Nothing Then
                        sw.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        sw.WriteLine("GetType: [{0}]", ex.GetType.ToString)
                    End If
                    sw.WriteLine("Message: [{0}]", ex.Message)

                End If

                sw.WriteLine()
                sw.WriteLine("/ Eof")
                sw.Flush()

                miniLog = sw.ToString
            End Using


            ' The log is named after this module. The Using block disposes the log object right
            ' after the single entry is written.
            Using logtrabajo As New Dll_Infraestructura2024.Util.Log.LogAplicacion2020(Reflection.MethodBase.GetCurrentMethod().Module.Name)
                logtrabajo.WriteEntryError(miniLog)
            End Using

            ' An unexpected error always produces an invalid result whose content is the full log
            ' text.
            ResultadoDeValidacion = New ValidationResult(False, miniLog)

            '-------------------------------------
        End Try

        ' The result is stored as well as returned, so IsValid and ResultadoValidacion reflect
        ' only the most recent call.
        ResultadoValidacion = ResultadoDeValidacion

        'Devuelve el resultado del proceso de validación
        Return ResultadoDeValidacion
    End Function

#End Region


#Region "IDisposable Support"
    'Para detectar llamadas redundantes
    Private campoDisposedValue As Boolean

    ''' <summary>
    ''' This becomes True only through Dispose(True).
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me.campoDisposedValue

        End Get
    End Property

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
        ' A second call does nothing, because the flag is set on the first managed dispose.
        If Not Me.campoDisposedValue Then
            If paramQuienMeLLama Then
                'Libera otros estados (objetos gestionados).
                'Libera otros estados (objetos gestionados).
                Me.campoDisposedValue = True
                ' Clearing the result makes IsValid return False from now on.
                If ResultadoValidacion IsNot Nothing Then
                    ResultadoValidacion = Nothing
                End If

            Else

            End If

            ' Libera sus propios estados no administrables.
            ' Establece campos grandes en nulos.
        End If
    End Sub

    ''' <summary>
    ''' Método público y final para liberar recursos
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Managed cleanup runs only on this path, because no finalizer here calls Dispose(False).
        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub
#End Region

End Class
End Namespace
