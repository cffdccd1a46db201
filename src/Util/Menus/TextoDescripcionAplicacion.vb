' Supplies the application's help text. GetDescripcion builds a long multi-line description once
' with a StringWriter and caches it in a shared field, and GetDescripcionSencilla returns a
' one-line summary. The description covers renaming files by regular-expression search and
' replace, the naming rules for folders and files, the name-collision check and the optional
' backup copy. The private constructor leaves the shared functions as the only way to use the
' class.
Option Explicit On
Option Strict On
Option Infer On

Imports System.IO
Imports System.Globalization

Namespace Util.Menus
Public Class TextoDescripcionAplicacion
    ''' <summary>
    ''' Shared cache of the full description: Nothing until the first GetDescripcion call, then
    ''' reused by every later call.
    ''' </summary>
    Private Shared campoTextoDescripcion As String

    ''' <summary>
    ''' Private so no instance can be created; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function GetDescripcion() As String

        ' The text is built only while the cache is Nothing, empty or blank. There is no lock, so
        ' two threads calling at once may both build it, and each produces the same text.
        If String.IsNullOrWhiteSpace(campoTextoDescripcion) Then

            ' WriteLine appends Environment.NewLine, so the line endings follow the platform,
            ' which means CRLF on Windows.
            Using _StrWriter As StringWriter = New StringWriter(CultureInfo.CurrentCulture)

                _StrWriter.WriteLine("")
                _StrWriter.WriteLine("============================================")
                _StrWriter.WriteLine("Herramienta renombrar ficheros (Ineitor) 2024 ")
                _StrWriter.WriteLine("============================================")
                _StrWriter.WriteLine("")

                _StrWriter.WriteLine("Esta herramienta imita la forma de trabajar de la función Rename(textoViejo, textoNuevo) sobre los nombres de FICHERO ")
                _StrWriter.WriteLine("")
                _StrWriter.WriteLine("Es decir, en los nombres de ficheros de un directorio, realiza búsquedas de textos. Busca en todo el nombre el que exista una cadena determinada (el texto a buscar), y posteriormente, reemplaza esa cadena por el texto [Reemplazar Por].")

                _StrWriter.WriteLine("")
                _StrWriter.WriteLine("Las busquedas y sustituciones las hace usando expresiones regulares")
                _StrWriter.WriteLine("")

                _StrWriter.WriteLine("En el menú [Opciones] se dispone de la posibilidad de lanzar un formulario que analiza los nombres de los ficheros y de los directorios para ver si cumplen con las reglas de negocio de los nombres")
                _StrWriter.WriteLine("")

                _StrWriter.WriteLine("Reglas establecidas para los nombres")
                ' These are the naming rules shown to the user. Folders start with a
                ' year-month-day date and a hyphen, and files add an underscore, a three-digit
                ' sequence number and another underscore.
                _StrWriter.WriteLine("Los Directorios:   [aaaa-mm-dd-Texto diverso]")
                _StrWriter.WriteLine("Los Ficheros...:   [aaaa-mm-dd_001_Texto diverso]")
                _StrWriter.WriteLine("")

                _StrWriter.WriteLine("Si se hace doble clic sobre uno de los ficheros de las ventanas, se lanza el programa que lo abre para ver su contenido. Y funciona con cualquier tipo de fichero")
                _StrWriter.WriteLine("")

                _StrWriter.WriteLine("Antes de cambiar los nombres se comprueba que no existan colisiones de nombres")
                _StrWriter.WriteLine("")

                _StrWriter.WriteLine("La copia del directorio original (aunque es opcional) esta activada de forma predeterminada para que se realice la copia antes de modificar los nombres de ficheros. (solo por si acaso)")
                _StrWriter.WriteLine("")

                _StrWriter.WriteLine("Aunque este programa empece escribiéndolo para cambiar un montón de nombres de fotos, (y funciona como estaba previsto), al final lo escribí de forma que fuera un programa genérico, que funcionase con cualquier tipo de fichero (fuera de imágenes o no)")
                _StrWriter.WriteLine("")
                _StrWriter.WriteLine("")

                _StrWriter.WriteLine("Una observación importante; Para tu tranquilidad te diré que es una herramienta no tiene (ni hace) ninguna maldad ")
                _StrWriter.WriteLine("")

                _StrWriter.WriteLine("Una última Observación Esta Herramienta ha sido diseñada para resolver un problema concreto mio, si a ti te sirve de ayuda me alegrare por ello.")
                _StrWriter.WriteLine("")

                _StrWriter.WriteLine("-----------------------------------")
                _StrWriter.WriteLine("Zaragoza 30 de Marzo de 2024")
                _StrWriter.WriteLine("/Eof")

                ' Flush runs before ToString so every written line is in the buffer. The Using
                ' then disposes the writer, and the captured string is unaffected.
                _StrWriter.Flush()

                campoTextoDescripcion = _StrWriter.ToString

            End Using

        End If

        ' Returns the cached text, so no writer is created after the first call.
        Return campoTextoDescripcion

    End Function

    Public Shared Function GetDescripcionSencilla() As String
        ' A fixed single sentence that neither reads nor fills the cache used by GetDescripcion.
        Return "Esta herramienta imita la forma de trabajar de la función Rename(textoViejo, textoNuevo) sobre los nombres de FICHERO ."
    End Function

End Class
End Namespace
