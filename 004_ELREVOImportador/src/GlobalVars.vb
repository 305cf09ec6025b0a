Public Class GlobalVars

    ' EMPIEZA LA DECLARACION DE VARIABLES GLOBALES =============================================================================

    Friend Shared Mostrar As Boolean = False
    Friend Shared NoExportar As Boolean = False
    Friend Shared NoLimpiarTemp As Boolean = False

    ' PARAMETROS DE LAS BASES DE DATOS
    Friend Shared serverDataBase As String = My.Settings.SERVER
    Friend Shared nameDataBase As String = "RENROVAN000"
    Friend Shared userDataBase As String = My.Settings.USER
    Friend Shared passwordDataBase As String = My.Settings.PASSWORD

    Friend Shared CorreFixDuplicadosLiquidados As Boolean = False
    ''' <summary>
    ''' Nothing means the option was absent or its value was not numeric.
    ''' </summary>
    Friend Shared LimiteArchivos As Int32? = Nothing
    Friend Shared TamañoBulk As Int32? = Nothing

    ' TERMINA LA DECLARACION DE VARIABLES GLOBALES =============================================================================

End Class
