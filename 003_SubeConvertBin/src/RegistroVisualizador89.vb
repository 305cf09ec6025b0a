''' <summary>
''' Holds the decoded fields of a type-89 event for display, with a fixed code and description. Each
''' numeric event field except the error code has a matching read-only *_DES property that turns the
''' stored code into a Spanish label. Any code a property does not list gives N/S, and the labels
''' always reflect the last value set.
''' </summary>
Public Class RegistroVisualizador89
    Implements IVisualizador

    ''' <summary>
    ''' These backing fields let the *_DES properties read the raw codes directly.
    ''' </summary>
    Private _EventType As Integer
    Private _EventSource As Integer
    Private _EventDestination As Integer
    Private _EventCode As Integer

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 89
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Eventos de dispositivo"
        End Get
    End Property

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION

    ''' <summary>
    ''' Registro89 fills this with the four-byte value it reads first.
    ''' </summary>
    Public Property DTSN As Integer Implements IVisualizador.DTSN

    ''' <summary>
    ''' FECHA is not part of IVisualizador, so it can be reached only through this class type.
    ''' </summary>
    Public Property FECHA As Date

    Public Property EVENT_TYPE As Integer
        Get
            Return _EventType
        End Get
        Set(value As Integer)
            _EventType = value
        End Set
    End Property

    ''' <summary>
    ''' Type codes start at 1, so 0 gives N/S here. Source, destination and code instead map 0 to No
    ''' Definido.
    ''' </summary>
    Public ReadOnly Property EVENT_TYPE_DES As String
        Get
            Select Case _EventType
                Case 1
                    Return "Operacional"
                Case 2
                    Return "Técnico"
                Case 3
                    Return "Administrativo"
                Case 4
                    Return "Alarma"
                Case 5
                    Return "Monitoreo"
                Case 6
                    Return "Mensaje"
                Case 7
                    Return "Seguridad"
                Case 8
                    Return "Versionado de Tablas"
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property


    Public Property EVENT_SOURCE As Integer
        Get
            Return _EventSource
        End Get
        Set(value As Integer)
            _EventSource = value
        End Set
    End Property

    ''' <summary>
    ''' For example, a source of 4 gives GPS and 14 gives N/S.
    ''' </summary>
    Public ReadOnly Property EVENT_SOURCE_DES As String
        Get
            Select Case _EventSource
                Case 0
                    Return "No Definido"
                Case 1
                    Return "Validador"
                Case 2
                    Return "LectoGrabador"
                Case 3
                    Return "POS"
                Case 4
                    Return "GPS"
                Case 5
                    Return "Vending"
                Case 6
                    Return "TAS Venta Boleto con Validador"
                Case 7
                    Return "Pánico Ambulancia"
                Case 8
                    Return "Pánico Bombero"
                Case 9
                    Return "Pánico Policia"
                Case 10
                    Return "Dispositivos de Micropago"
                Case 11
                    Return "Molinete"
                Case 12
                    Return "Librería ISAF"
                Case 13
                    Return "TAS Liviano"
                Case Else
                    Return "N/S"
            End Select

        End Get
    End Property

    Public Property EVENT_DESTINATION As Integer
        Get
            Return _EventDestination
        End Get
        Set(value As Integer)
            _EventDestination = value
        End Set
    End Property

    ''' <summary>
    ''' Only codes 0 to 3 are named, and anything else, including negatives, yields N/S.
    ''' </summary>
    Public ReadOnly Property EVENT_DESTINATION_DES As String
        Get
            Select Case _EventDestination
                Case 0
                    Return "No Definido"
                Case 1
                    Return "Backoffice"
                Case 2
                    Return "Monitoreo"
                Case 3
                    Return "AVL"
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    Public Property EVENT_CODE As Integer
        Get
            Return _EventCode
        End Get
        Set(value As Integer)
            _EventCode = value
        End Set
    End Property

    ''' <summary>
    ''' Codes 0 to 4 have labels, and any value above 4 shows N/S.
    ''' </summary>
    Public ReadOnly Property EVENT_CODE_DES As String
        Get
            Select Case _EventCode
                Case 0
                    Return "No Definido"
                Case 1
                    Return "Error"
                Case 2
                    Return "Alarma"
                Case 3
                    Return "Mensaje"
                Case 4
                    Return "Error Proceso Upload File (Librería SAF)"
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' No label property exists for this code. Registro89 treats 200 as a power-up reset when
    ''' counting.
    ''' </summary>
    Public Property EVENT_ERROR_CODE As Integer

End Class
