' Declares the WPF application class, adding nothing to System.Windows.Application.
Imports System.Windows

Class Application
    Inherits System.Windows.Application
End Class
