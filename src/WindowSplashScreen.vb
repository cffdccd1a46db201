' Declares an empty class with no members or handlers in this code.
Imports System.Windows

Class WindowSplashScreen

End Class
