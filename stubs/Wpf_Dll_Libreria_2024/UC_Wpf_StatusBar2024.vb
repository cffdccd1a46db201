' Stand-in for the author's control library Wpf_Dll_Libreria_2024: a plain status bar.
Imports System.Windows.Controls.Primitives

''' <summary>
''' Barra de estado sencilla.
''' </summary>
Public Class UC_Wpf_StatusBar2024
    Inherits StatusBar
End Class
