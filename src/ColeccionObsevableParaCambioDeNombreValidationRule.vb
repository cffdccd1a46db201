' Checks a collection of planned file renames before they run, either as a WPF ValidationRule, as
' a direct call, or in the background. Every entry point ends in DoProcessing. It validates each
' entry, then looks for repeated old names, then repeated new names, then an old name that
' reappears as another entry's new name. It moves to the next pass only while no earlier pass has
' found a problem. The result is stored in ResultadoValidacion, which IsValid reads, and progress
' goes out through one shared PorcentajeRealizadoEventArgs whose totals DoProcessing resets on
' each run.
Imports H_FotosFicherosRulesRenameRegEx2024.LayerAccesoDatos
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Controls
Imports Dll_Infraestructura2024.Util.NomFic
Imports Dll_Infraestructura2024.Util.Numeros
Imports System.Threading.Tasks

''' <summary>
''' Holds the counters, the progress event and the last result on the instance, so each run replaces
''' what the previous run left there.
''' </summary>
Public Class ColeccionObsevableParaCambioDeNombreValidationRule
    Inherits ValidationRule
    Implements IDisposable

    ''' <summary>
    ''' The counters live on the instance, and DoProcessing starts each run with new ones. It reads
    ''' the rejection total from here to decide the result.
    ''' </summary>
    Private Property Contadores As DiccionarioContadores = DiccionarioContadores.CreateNew

    ''' <summary>
    ''' Only ValidateAsync uses this property; both synchronous Validate overloads pass Nothing, so
    ''' they report no progress.
    ''' </summary>
    Public Property Progress As IProgress(Of PorcentajeRealizadoEventArgs)
    ''' <summary>
    ''' Owns the source behind the default TokenCancelacion; Dispose disposes it and sets it to
    ''' Nothing.
    ''' </summary>
    Private sourceCancellationToken As CancellationTokenSource = New CancellationTokenSource()
    ''' <summary>
    ''' Field initializers run in declaration order, so by default this is the token of
    ''' sourceCancellationToken. A caller may assign its own token before calling ValidateAsync,
    ''' which is the only reader.
    ''' </summary>
    Public Property TokenCancelacion As CancellationToken = sourceCancellationToken.Token

    ' Items para el trabajo en segundo plano
    Protected campoPorcentajeValor100x100Trabajo As Int64 = 100
    ''' <summary>
    ''' Count of units done. DoProcessing resets it to 0, then copies the Tratados counter into it
    ''' after each unit.
    ''' </summary>
    Protected campoPorcentajeTareaRealizada As Int64 = 0
    ''' <summary>
    ''' Used only as the starting text of ProcentajeEvent; DoProcessing never changes this text,
    ''' though it sets Identificador to empty.
    ''' </summary>
    Protected campoPorcentajeTextoInformacion As String = System.Reflection.MethodBase.GetCurrentMethod().Name
    ''' <summary>
    ''' One event object serves the whole life of the instance. Every Report call passes this same
    ''' object after ValorParcial was changed in place, so a receiver that keeps the reference also
    ''' sees later values.
    ''' </summary>
    Protected Friend ProcentajeEvent As PorcentajeRealizadoEventArgs = New PorcentajeRealizadoEventArgs(campoPorcentajeTareaRealizada, campoPorcentajeValor100x100Trabajo, campoPorcentajeTextoInformacion)

    ''' <summary>
    ''' The constructor is Protected, so instances come from CreateNew or a subclass. Starting with
    ''' a failed result keeps IsValid False until some validation has run.
    ''' </summary>
    Protected Sub New()
        ResultadoValidacion = New ValidationResult(False, "Proceso [Validate] no ejecutado")
    End Sub

    Public Shared Function CreateNew() As ColeccionObsevableParaCambioDeNombreValidationRule
        Return New ColeccionObsevableParaCambioDeNombreValidationRule
    End Function

    ''' <summary>
    ''' Written by every entry point and by DoProcessing, and set to Nothing only by Dispose.
    ''' </summary>
    Public Property ResultadoValidacion As ValidationResult
    ''' <summary>
    ''' Returns False when no result exists, which is the case after Dispose.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            If ResultadoValidacion Is Nothing Then
                Return False
            Else
                Return ResultadoValidacion.IsValid
            End If

        End Get
    End Property

    ''' <summary>
    ''' Entry point used by WPF binding validation. Bad input comes back as a failed result instead
    ''' of an exception, and every path stores its result in ResultadoValidacion before returning
    ''' it.
    ''' </summary>
    Public Overrides Function Validate(paramValue As Object, paramCultureInfo As CultureInfo) As ValidationResult
        '----
        '----
        ' Comprobaciones previas: valores de entrada, Cultureinfo
        '----
        '----

        If paramCultureInfo Is Nothing Then
            ' Only the two StringWriters below use this culture; the report built in DoProcessing
            ' always uses the current culture.
            paramCultureInfo = CultureInfo.CurrentCulture
        End If

        '----
        '----
        ' Comprobaciones previas : El parámetro de entrada [paramValue]
        '----
        '----

        If paramValue Is Nothing Then
            Using sw As New StringWriter(paramCultureInfo)
                sw.WriteLine("En teoría... el objeto [paramValue] debe contener un objeto [ColeccionFicherosParaReemplazarNombreCO]")
                sw.WriteLine("y en realidad contiene un valor [Nothing] ")
                sw.Flush()

                ' Returning inside the Using still disposes the writer on the way out.
                ResultadoValidacion = New ValidationResult(False, sw.ToString)
                Return ResultadoValidacion
            End Using
        End If

        Dim listaAComprobar As ColeccionFicherosParaReemplazarNombreCO

        Try
            ' CType throws for any other type. The catch turns that into a failed result whose
            ' last line is the exception message.
            listaAComprobar = CType(paramValue, ColeccionFicherosParaReemplazarNombreCO)
        Catch ex As Exception
            Using sw As New StringWriter(paramCultureInfo)
                sw.WriteLine("Problemas de conversión")
                sw.WriteLine("En teoría... el objeto [paramValue] debe contener (en realidad) un objeto [ColeccionFicherosParaReemplazarNombreCO]")
                sw.WriteLine("Problema: {0}", ex.Message)
                sw.Flush()

                ResultadoValidacion = New ValidationResult(False, sw.ToString)
                Return ResultadoValidacion
            End Using
        End Try

        ' Passes Nothing for progress and the default token, so validation through a binding
        ' reports no progress and cannot be cancelled.
        ResultadoValidacion = DoProcessing(listaAComprobar, Nothing, Nothing)
        Return ResultadoValidacion

    End Function

    ''' <summary>
    ''' Typed overload for code that already holds the collection. It returns nothing, so the caller
    ''' reads ResultadoValidacion or IsValid afterwards.
    ''' </summary>
    Public Overloads Sub Validate(paramValue As ColeccionFicherosParaReemplazarNombreCO)
        ResultadoValidacion = DoProcessing(paramValue, Nothing, Nothing)
    End Sub

    Private Function DoProcessing(paramValue As ColeccionFicherosParaReemplazarNombreCO,
                                 paramProgress As IProgress(Of PorcentajeRealizadoEventArgs),
                                 paramTokenCancelacion As CancellationToken) As ValidationResult

        '----
        ' Declaraciones de variables públicas con bloqueo sincronizado
        '----
        ' Item de entrada que se clona
        Dim ListaFicherosClonado As ColeccionFicherosParaReemplazarNombreCO = New ColeccionFicherosParaReemplazarNombreCO(paramValue) ' Lista que se va a analizar y se modificará el campo [FicheroNuevoFI]
        ' The parallel passes add from several threads at once, so the list takes concurrent adds
        ' and keeps their order.
        Dim listaMensajesError As New System.Collections.Concurrent.BlockingCollection(Of String)
        ' Any failing check sets this to False, and it gates each later pass.
        Dim todosLosTestPasadosConExito As Boolean = True

        ' An empty collection fails at once with the A0 message. This happens before the counters
        ' are replaced, so Contadores still holds whatever the previous run left.
        If ListaFicherosClonado.Count = 0 Then
            todosLosTestPasadosConExito = False

            ResultadoValidacion =
                 New ValidationResult(False,
                                     "[A0] PROBLEMA: La colección de objetos [ColeccionFicherosParaReemplazarNombreCO] que se cambiaran de nombre esta vacía. no hay ningún item")
            Return ResultadoValidacion
        End If

        Dim int_ValorTotalEstimado As Int32
        int_ValorTotalEstimado = ListaFicherosClonado.Count
        ' The estimate is one unit per entry for the item pass plus one per entry for each of the
        ' three pairwise passes, which advance once per outer entry. For example, 10 entries give
        ' 10 + 10 + 10 + 10 = 40. This becomes Valor100Por100, the 100% mark for progress.
        int_ValorTotalEstimado = int_ValorTotalEstimado + ListaFicherosClonado.Count
        int_ValorTotalEstimado = int_ValorTotalEstimado + ListaFicherosClonado.Count
        int_ValorTotalEstimado = int_ValorTotalEstimado + ListaFicherosClonado.Count

        Contadores = DiccionarioContadores.CreateNew
        ' Records the estimate under its own key in the fresh counters.
        Contadores.AddOrUpdate("Validaciones. Total Calculado", int_ValorTotalEstimado)

        ' Ahora me dedico a rellenarlos:
        ' -- Reinicio los valores del objeto [ProcentajeEvent]: su ValorTotalDeLaTarea100x100
        ' -- pasa a valer 100...
        campoPorcentajeTareaRealizada = 0
        ' When all four passes run, the Tratados counter ends exactly at this total. When a pass
        ' fails, the later ones are skipped and the counter stops short: 10 entries with one
        ' repeated old name end at 20 of 40.
        campoPorcentajeValor100x100Trabajo = int_ValorTotalEstimado ' A partir de ahora el numero de items a tratar es [NumItemsARellenar]
        ' The first report sends ValorParcial 0 against the new total.
        If paramProgress IsNot Nothing Then
            ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
            ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
            ProcentajeEvent.Identificador = String.Empty
            paramProgress.Report(ProcentajeEvent)
        End If

        Thread.Sleep(25)

        ' The token is checked only here, once, before any pass. The passes never read it, so a
        ' cancel after this point lets the run finish.
        If Not paramTokenCancelacion = Nothing Then
            If paramTokenCancelacion.IsCancellationRequested Then
                ResultadoValidacion =
                 New ValidationResult(False,
                                     "Proceso busqueda ficheros repetidos cancelado por el usuario")
                Return ResultadoValidacion

            End If
        End If

        ' The parallel item pass takes this lock, so only one entry's Validate runs at a time even
        ' while the loop around it is parallel.
        Dim objetoBloqueoSincronizado As Object = New Object

        Try
            If todosLosTestPasadosConExito Then
                ' Up to 20 entries run sequentially; from 21 on, the same work runs through
                ' Parallel.ForEach or Parallel.For. Each of the four passes makes this same
                ' choice.
                If ListaFicherosClonado.Count <= 20 Then
                    ' REALIZO UNA LINEAL
                    For Each elementoIndice In ListaFicherosClonado

                        '----
                        ' Progreso del proceso
                        '----
                        Contadores.SumarUnoTotalTratados()

                        If paramProgress IsNot Nothing Then
                            ' The reported value is the Tratados counter, so progress moves by one
                            ' per entry in this pass.
                            campoPorcentajeTareaRealizada = Contadores.GetValorTotalTratados
                            ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                            paramProgress.Report(ProcentajeEvent)
                        End If

                        ' Each entry checks itself and keeps its own ResultadoValidacion, whose
                        ' ErrorContent goes into the B message. The number in the message is the
                        ' rejection total at that moment, padded to two digits, as in B03.
                        elementoIndice.Validate()
                        If elementoIndice.IsValid = False Then
                            Contadores.SumarUnoTotalRechazados()
                            listaMensajesError.Add(
                                $"[B{Contadores.GetValorTotalRechazados():00}] PROBLEMA - [{elementoIndice.ResultadoValidacion.ErrorContent.ToString()}] ")
                            todosLosTestPasadosConExito = False
                        Else
                            Contadores.SumarUnoTotalAceptados()
                        End If

                    Next
                Else
                    ' Progress and counter updates happen outside the lock; only the call to
                    ' Validate is serialized.
                    Parallel.ForEach(ListaFicherosClonado,
                                     Sub(elementoIndice)
                                         ' ------- Progreso del proceso
                                         Contadores.SumarUnoTotalTratados()

                                         If paramProgress IsNot Nothing Then
                                             campoPorcentajeTareaRealizada = Contadores.GetValorTotalTratados
                                             ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                                             paramProgress.Report(ProcentajeEvent)
                                         End If

                                         SyncLock objetoBloqueoSincronizado
                                             ' Parte de validación manual de modelos
                                             elementoIndice.Validate()
                                         End SyncLock

                                         If elementoIndice.IsValid = False Then
                                             Contadores.SumarUnoTotalRechazados()
                                             listaMensajesError.Add(
                                                 $"[B{Contadores.GetValorTotalRechazados():00}] PROBLEMA - [{elementoIndice.ResultadoValidacion.ErrorContent.ToString()}] ")
                                             todosLosTestPasadosConExito = False
                                         Else
                                             Contadores.SumarUnoTotalAceptados()
                                         End If
                                     End Sub)
                End If
            End If

            '----
            '----
            ' 2ª comprobaciones a BUSCAR FICHEROS REPETIDOS en la lista de FICHEROS VIEJOS
            '----
            '----

            If todosLosTestPasadosConExito Then
                ' Compares every ordered pair of distinct entries, n*(n-1) comparisons, so 5
                ' entries give 20. Each non-matching pair adds one accepted and each matching pair
                ' adds one rejected.
                If ListaFicherosClonado.Count <= 20 Then
                    ' REALIZO UNA LINEAL
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    For i As Integer = 0 To ListaFicherosClonado.Count - 1
                        ' Progress advances once per outer entry, not once per comparison, which
                        ' matches the estimate of one unit per entry per pass.
                        Contadores.SumarUnoTotalTratados()

                        If paramProgress IsNot Nothing Then
                            campoPorcentajeTareaRealizada = Contadores.GetValorTotalTratados
                            ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                            paramProgress.Report(ProcentajeEvent)
                        End If

                        ' j starts at 0 rather than i + 1, so each pair is compared in both
                        ' orders.
                        For j As Integer = 0 To ListaFicherosClonado.Count - 1
                            If i = j Then
                                Continue For
                            End If

                            Dim elementoIndice = ListaFicherosClonado(i)
                            Dim elementoIndiceDos = ListaFicherosClonado(j)

                            ' Each duplicate pair is met twice, as (i, j) and as (j, i). Two
                            ' entries sharing an old name therefore add 2 rejections and 4
                            ' messages.
                            If UtilFichero.Equals(elementoIndice.FicheroViejoFI, elementoIndiceDos.FicheroViejoFI) Then
                                Contadores.SumarUnoTotalRechazados()
                                todosLosTestPasadosConExito = False

                                ' Both entries of the pair are flagged, so neither of them can be
                                ' renamed.
                                elementoIndice.SemaforoPuedoCambiarElNombre = False
                                elementoIndiceDos.SemaforoPuedoCambiarElNombre = False


                                listaMensajesError.Add(
                                    $"[C{Contadores.GetValorTotalRechazados():00}] PROBLEMA: En la lista de Ficheros (Viejos) hay nombres duplicados")
                                ' Both messages carry the same number, read after this match's
                                ' rejection was counted.
                                listaMensajesError.Add(
                                    $"[C{Contadores.GetValorTotalRechazados():00}] [{elementoIndice.FicheroViejoFI.FullName}]  DUPLICADO  [{elementoIndiceDos.FicheroViejoFI.FullName}]")

                                elementoIndice.SemaforoPuedoCambiarElNombre = False
                                elementoIndiceDos.SemaforoPuedoCambiarElNombre = False
                            Else
                                Contadores.SumarUnoTotalAceptados()
                            End If

                        Next

                    Next
                Else
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    Parallel.For(0, ListaFicherosClonado.Count,
                                 Sub(indiceUno)
                                     ' Parallel form of the loop above. Each outer index scans all
                                     ' other entries on its own, so the order of messages in the
                                     ' list depends on scheduling.
                                     Contadores.SumarUnoTotalTratados()
                                     If paramProgress IsNot Nothing Then
                                         campoPorcentajeTareaRealizada = Contadores.GetValorTotalTratados
                                         ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                                         paramProgress.Report(ProcentajeEvent)
                                     End If

                                     ' An iteration reads the whole list but writes only the flags
                                     ' of the entries it matches.
                                     For indiceDos As Integer = 0 To ListaFicherosClonado.Count - 1
                                         If indiceUno = indiceDos Then
                                             Continue For
                                         End If

                                         Dim elementoIndice As UnItemColeccionFicheros = ListaFicherosClonado(indiceUno)
                                         Dim elementoIndiceDos As UnItemColeccionFicheros = ListaFicherosClonado(indiceDos)

                                         ' Ahora busco nombres duplicados SOLAMENTE en la colección VIEJOS 
                                         ' NO miro los Nuevos porque de sobre saliendo desdoblamiento seguro que hay ficheros copiados (<n>).extension

                                         If UtilFichero.Equals(elementoIndice.FicheroViejoFI, elementoIndiceDos.FicheroViejoFI) Then
                                             ' -- Progreso del proceso
                                             Contadores.SumarUnoTotalRechazados()

                                             todosLosTestPasadosConExito = False
                                             elementoIndice.SemaforoPuedoCambiarElNombre = False
                                             elementoIndiceDos.SemaforoPuedoCambiarElNombre = False

                                             listaMensajesError.Add(
                                                 $"[C{Contadores.GetValorTotalRechazados():00}] PROBLEMA: En la lista de Ficheros (Viejos) hay nombres duplicados")
                                             listaMensajesError.Add(
                                                 $"[C{Contadores.GetValorTotalRechazados():00}] [{elementoIndice.FicheroViejoFI.FullName}]  DUPLICADO  [{elementoIndiceDos.FicheroViejoFI.FullName}]")

                                             elementoIndice.SemaforoPuedoCambiarElNombre = False
                                             elementoIndiceDos.SemaforoPuedoCambiarElNombre = False
                                         Else
                                             Contadores.SumarUnoTotalAceptados()

                                         End If
                                     Next

                                 End Sub)

                End If

            End If

            '   ------- Progreso del proceso                
            '
            ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
            ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
            ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
            ' -- INICIO NUEVA COMPROBACION --
            '----
            '----
            ' 3º comprobaciones a BUSCAR FICHEROS REPETIDOS en la lista de FICHEROS NUEVOS
            '----
            '----

            If todosLosTestPasadosConExito Then
                ' The same pairwise scan applied to the new names. Two entries planned to receive
                ' the same new name are both blocked and reported with D messages.
                If ListaFicherosClonado.Count <= 20 Then
                    ' REALIZO UNA LINEAL
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<

                    For i As Integer = 0 To ListaFicherosClonado.Count - 1
                        ' -- Progreso del proceso
                        Contadores.SumarUnoTotalTratados()
                        If paramProgress IsNot Nothing Then
                            campoPorcentajeTareaRealizada = Contadores.GetValorTotalTratados
                            ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                            paramProgress.Report(ProcentajeEvent)
                        End If

                        Dim elementoIndice = ListaFicherosClonado(i)

                        For j As Integer = 0 To ListaFicherosClonado.Count - 1
                            If i = j Then
                                Continue For
                            End If

                            Dim elementoIndiceDos = ListaFicherosClonado(j)

                            If UtilFichero.Equals(elementoIndice.FicheroNuevoFI, elementoIndiceDos.FicheroNuevoFI) Then
                                ' -- Progreso del proceso
                                Contadores.SumarUnoTotalRechazados()

                                listaMensajesError.Add(
                                    $"[D{Contadores.GetValorTotalRechazados():00}] PROBLEMA: En la lista de Ficheros (nuevos) hay nombres duplicados")

                                listaMensajesError.Add(
                                    $"[D{Contadores.GetValorTotalRechazados():00}] [{elementoIndice.FicheroNuevoFI.FullName}]  DUPLICADO  [{elementoIndiceDos.FicheroNuevoFI.FullName}]")

                                todosLosTestPasadosConExito = False
                                elementoIndice.SemaforoPuedoCambiarElNombre = False
                                elementoIndiceDos.SemaforoPuedoCambiarElNombre = False

                            Else
                                ' -- Progreso del proceso
                                Contadores.SumarUnoTotalAceptados()
                            End If

                        Next


                    Next

                Else
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    Parallel.For(0, ListaFicherosClonado.Count,
                                 Sub(indiceUno)

                                     ' Progreso del proceso
                                     Contadores.SumarUnoTotalTratados()
                                     ' Progress again counts outer indices, one per entry in this
                                     ' pass.
                                     If paramProgress IsNot Nothing Then
                                         campoPorcentajeTareaRealizada = Contadores.GetValorTotalTratados
                                         ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                                         paramProgress.Report(ProcentajeEvent)
                                     End If
                                     Dim elementoIndice As UnItemColeccionFicheros = ListaFicherosClonado(indiceUno)
                                     ' Messages from different outer indices can interleave in the
                                     ' list, because the indices run concurrently.
                                     For indiceDos As Integer = 0 To ListaFicherosClonado.Count - 1
                                         If indiceUno = indiceDos Then
                                             Continue For
                                         End If

                                         Dim elementoIndiceDos As UnItemColeccionFicheros = ListaFicherosClonado(indiceDos)

                                         If UtilFichero.Equals(elementoIndice.FicheroNuevoFI, elementoIndiceDos.FicheroNuevoFI) Then
                                             ' -- Progreso del proceso
                                             Contadores.SumarUnoTotalRechazados()

                                             listaMensajesError.Add(
                                                 $"[D{Contadores.GetValorTotalRechazados():00}] PROBLEMA: En la lista de Ficheros (nuevos) hay nombres duplicados")

                                             listaMensajesError.Add(
                                                 $"[D{Contadores.GetValorTotalRechazados():00}] [{elementoIndice.FicheroNuevoFI.FullName}]  DUPLICADO  [{elementoIndiceDos.FicheroNuevoFI.FullName}]")

                                             todosLosTestPasadosConExito = False
                                             elementoIndice.SemaforoPuedoCambiarElNombre = False
                                             elementoIndiceDos.SemaforoPuedoCambiarElNombre = False

                                         Else
                                             ' -- Progreso del proceso
                                             Contadores.SumarUnoTotalAceptados()
                                         End If
                                     Next

                                 End Sub)

                End If
            End If


            ' -- INICIO NUEVA COMPROBACION --
            '----
            '----
            ' 4ª comprobaciones a BUSCAR FICHEROS REPETIDOS en la lista de FICHEROS NUEVOS con FICHEROS VIEJOS
            '----
            '----
            If todosLosTestPasadosConExito Then
                ' Cross check comparing the old name of entry i with the new name of entry j. It
                ' finds a rename whose target is the current file of another entry in the same
                ' collection.
                If ListaFicherosClonado.Count <= 20 Then
                    ' REALIZO UNA LINEAL
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<

                    For i As Integer = 0 To ListaFicherosClonado.Count - 1
                        Contadores.SumarUnoTotalTratados()

                        If paramProgress IsNot Nothing Then
                            campoPorcentajeTareaRealizada = Contadores.GetValorTotalTratados
                            ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                            paramProgress.Report(ProcentajeEvent)
                        End If

                        Dim elementoIndice = ListaFicherosClonado(i)

                        For j As Integer = 0 To ListaFicherosClonado.Count - 1
                            If i = j Then
                                Continue For
                            End If
                            Dim elementoIndiceDos = ListaFicherosClonado(j)

                            ' Like the other passes, an entry is not compared with itself. The
                            ' pair is tried in both directions, so one old name used as another
                            ' entry's new name adds 1 rejection from that side only.
                            If UtilFichero.Equals(elementoIndice.FicheroViejoFI, elementoIndiceDos.FicheroNuevoFI) Then
                                ' Both entries are blocked, not only the one whose new name
                                ' matches.
                                Contadores.SumarUnoTotalRechazados()
                                todosLosTestPasadosConExito = False

                                elementoIndice.SemaforoPuedoCambiarElNombre = False
                                elementoIndiceDos.SemaforoPuedoCambiarElNombre = False


                                listaMensajesError.Add(
                                    $"[E{Contadores.GetValorTotalRechazados():00}] PROBLEMA: Hay Ficheros nuevos y viejos con el mismo nombre ")

                                listaMensajesError.Add(
                                    $"[E{Contadores.GetValorTotalRechazados():00}] [{elementoIndice.FicheroNuevoFI.FullName}]  DUPLICADO  [{elementoIndiceDos.FicheroNuevoFI.FullName}]")
                            Else
                                Contadores.SumarUnoTotalAceptados()
                            End If

                        Next

                    Next

                Else
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    Parallel.For(0, ListaFicherosClonado.Count,
                                 Sub(indiceUno)

                                     ' Progress advances once per outer index, as in the
                                     ' sequential cross check.
                                     Contadores.SumarUnoTotalTratados()

                                     If paramProgress IsNot Nothing Then
                                         campoPorcentajeTareaRealizada = Contadores.GetValorTotalTratados
                                         ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                                         paramProgress.Report(ProcentajeEvent)
                                     End If
                                     Dim elementoIndice As UnItemColeccionFicheros = ListaFicherosClonado(indiceUno)

                                     For indiceDos As Integer = 0 To ListaFicherosClonado.Count - 1
                                         If indiceUno = indiceDos Then
                                             Continue For
                                         End If
                                         Dim elementoIndiceDos As UnItemColeccionFicheros = ListaFicherosClonado(indiceDos)
                                         ' Uses the same one-way comparison as the sequential
                                         ' pass: old name of indiceUno against new name of
                                         ' indiceDos.
                                         If UtilFichero.Equals(elementoIndice.FicheroViejoFI, elementoIndiceDos.FicheroNuevoFI) Then
                                             Contadores.SumarUnoTotalRechazados()

                                             todosLosTestPasadosConExito = False
                                             elementoIndice.SemaforoPuedoCambiarElNombre = False
                                             elementoIndiceDos.SemaforoPuedoCambiarElNombre = False

                                             listaMensajesError.Add(
                                                 $"[E{Contadores.GetValorTotalRechazados():00}] PROBLEMA: Hay Ficheros nuevos y viejos con el mismo nombre ")

                                             listaMensajesError.Add(
                                                 $"[E{Contadores.GetValorTotalRechazados():00}] [{elementoIndice.FicheroNuevoFI.FullName}]  DUPLICADO  [{elementoIndiceDos.FicheroNuevoFI.FullName}]")

                                         Else
                                             Contadores.SumarUnoTotalAceptados()
                                         End If
                                     Next

                                 End Sub)

                End If

            End If

            '
            ' -- FIN NUEVA COMPROBACION --

            If Contadores.GetValorTotalRechazados = 0 Then
                ResultadoValidacion =
                 New ValidationResult(True,
                                     "Validacion OK")

            End If

            ' Builds a multi-line report in the current culture. It has a header with the
            ' declaring class, the running method and the local time in the full date-time
            ' pattern, then the problem count, every collected message in the order it was added,
            ' and the counters' own report.
            If Contadores.GetValorTotalRechazados > 0 Then
                Dim cadenaError As String
                Using sw As New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                    sw.WriteLine("----")
                    sw.WriteLine("----")
                    ' GetCurrentMethod is evaluated here inside DoProcessing, so the Función line
                    ' names this method rather than the Validate entry point that called it.
                    sw.WriteLine("{0,-11} [{1}]", "Clase", Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name)
                    sw.WriteLine("{0,-11} [{1}]", "Función", Reflection.MethodBase.GetCurrentMethod().Name)
                    sw.WriteLine("{0,-11} [{1}]", "Fecha local", DateTime.Now.ToString("F"))
                    sw.WriteLine("----")
                    sw.WriteLine("PROBLEMAS Hay nombres repetidos")
                    ' With exactly 1 rejection the count line is left out.
                    If Contadores.GetValorTotalRechazados > 1 Then
                        sw.WriteLine("Encontrados  {0} problemas", Contadores.GetValorTotalRechazados)
                    End If
                    ' Parallel loops return only after every iteration has finished, so all
                    ' messages are in the collection by the time it is read here.
                    For Each s As String In listaMensajesError
                        sw.WriteLine(s)
                    Next
                    sw.WriteLine(Contadores.ToInforme)

                    sw.Flush()
                    cadenaError = sw.ToString
                End Using
                ResultadoValidacion =
                 New ValidationResult(False, cadenaError)


            End If

        Catch ex As Exception
            ' Any exception, including one thrown by an entry's Validate, ends the run with only
            ' its message. An exception from a parallel pass arrives wrapped in an
            ' AggregateException, and that wrapper's message is what gets stored.
            ResultadoValidacion =
                 New ValidationResult(False, ex.Message)

        End Try

        '----
        '----
        ' FIN funcion 
        '----
        '----
        Return ResultadoValidacion
    End Function

#Region "Asincrono"

    ''' <summary>
    ''' Runs DoProcessing on a thread-pool thread with the instance's Progress and TokenCancelacion.
    ''' As an Async Sub it returns at the first Await and gives the caller no task to wait on, so
    ''' the result must be read from ResultadoValidacion or IsValid once the run is over.
    ''' DebuggerStepThrough makes the debugger step over this method.
    ''' </summary>
    <DebuggerStepThrough>
    Public Async Sub ValidateAsync(paramValue As ColeccionFicherosParaReemplazarNombreCO)
        ResultadoValidacion = Await Task.Run(Function() DoProcessing(paramValue, Progress, TokenCancelacion))
    End Sub

#End Region

#Region "IDisposable"

    ''' <summary>
    ''' True from the first Dispose(True) onwards.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return campoDisposedValue
        End Get
    End Property

    Dim campoDisposedValue As Boolean

    ''' <summary>
    ''' Cleans up only when called with True. The flag is set first, so a second call does nothing;
    ''' a call with False leaves everything unchanged and does not set the flag.
    ''' </summary>
    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
        If Not campoDisposedValue Then
            If paramQuienMeLLama Then
                Me.campoDisposedValue = True

                '---------
                '---------
                ' Destrucción de los objetos administrados
                '---------
                '---------

                If ResultadoValidacion IsNot Nothing Then
                    ' Dropping these references means a disposed instance no longer holds the last
                    ' result, the counters or the progress receiver.
                    ResultadoValidacion = Nothing
                End If
                If Contadores IsNot Nothing Then
                    Contadores = Nothing
                End If

                If Progress IsNot Nothing Then
                    Progress = Nothing
                End If
                If sourceCancellationToken IsNot Nothing Then
                    ' The source is disposed before it is dropped. TokenCancelacion is reset
                    ' further down.
                    sourceCancellationToken.Dispose()
                    sourceCancellationToken = Nothing
                End If

                If ProcentajeEvent IsNot Nothing Then
                    ' The shared event object is disposed as well, so no progress object remains
                    ' for a later run to report through.
                    ProcentajeEvent.Dispose()
                    ProcentajeEvent = Nothing
                End If

                ' Nothing for a CancellationToken is its default value, a token that can never be
                ' cancelled.
                TokenCancelacion = Nothing

                ' Assigning Nothing gives 0 for the Int64 fields, and the text field becomes
                ' Nothing.
                campoPorcentajeValor100x100Trabajo = Nothing
                campoPorcentajeTareaRealizada = Nothing
                campoPorcentajeTextoInformacion = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs the managed cleanup, then tells the garbage collector not to finalize this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' No cambiar este código. Ponga el código de limpieza en el método "Dispose(disposing As Boolean)".
        Dispose(paramQuienMeLLama:=True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
