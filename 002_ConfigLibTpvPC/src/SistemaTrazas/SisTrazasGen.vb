' Base trace type: a level enum from OFF to ALL, and an overridable AgregarTraza that does nothing
' until a subclass overrides it.
Imports System.Windows.Forms

Namespace SistemaTrazas
Friend Class SisTrazasGen
    Public Enum NIVEL_TRAZAS As Integer
        OFF = 0 'producción
        FATAL = 1
        [ERROR] = 2
        WARN = 3
        INFO = 4
        DEBUG = 5 'debug
        ALL = 6 'debug 
    End Enum
    Public Overridable Sub AgregarTraza(ByVal wfNivel As NIVEL_TRAZAS, ByVal strfTexto As String)
        Return
    End Sub
End Class
End Namespace
