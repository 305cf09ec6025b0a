''' <summary>
''' Reads one type 9 record of 135 bytes from a byte buffer for either an ArchivoBinario or a
''' FileDataView. Both readers take the version from the byte at start+1, and each adds one to the
''' record's calendar day in RegistrosPorFecha, creating that entry when it is missing. The
''' ArchivoBinario reader reads DTSN and the date with start moved 53 bytes in. It stores both on a
''' RegistroVisualizador9. The FileDataView reader takes the date from bytes start+6 to start+9 and
''' leaves DTSN at 0.
''' </summary>
Class Registro9
    Inherits RegistroSube

    Public Sub New()
        ' Declared length of a type 9 record in bytes; the 53-byte shift in the ArchivoBinario
        ' reader stays within it.
        _Size = 135
    End Sub


    ''' <summary>
    ''' Accepts any version byte, so neither reader stops at its guard.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)

        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False

        'desplazar por reservado
        start += 2
        ' Together with the two bytes above this moves start 53 bytes in. For a record at offset
        ' 1000, DTSN and the date are read with start at 1053.
        start += 51

        ' DTSN and the date are both read from the shifted start. Any change to the shift moves
        ' both fields together.
        Dim DTSN = Read4(byteData, start)
        Dim fecha = ReadDate(byteData, start)

        ' Compares calendar days only, so records at different times on one day share one entry.
        Dim RFecha2 = fileData.RegistrosPorFecha.Where(
                Function(x) x.Fecha = fecha.Date
                ).FirstOrDefault

        If IsNothing(RFecha2) Then
            RFecha2 = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha2)
        End If

        RFecha2.Registros += 1


        _RegistroVisualizador = New RegistroVisualizador9
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha
        ' Only this reader sets DTSN; rows from the FileDataView reader keep 0.
        _RegistroVisualizador.DTSN = DTSN


        Return True


    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False

        ' This reader uses the fixed bytes start+6 to start+9 for the date and does not apply the
        ' 53-byte shift.
        Dim fecha = ReadDate(
            {
             byteData(start + 6),
             byteData(start + 7),
             byteData(start + 8),
             byteData(start + 9)
            })

        Dim RFecha = fileData.RegistrosPorFecha.Where(
                Function(x) x.Fecha = fecha.Date
                ).FirstOrDefault

        If IsNothing(RFecha) Then
            ' An entry is added only when none for this day was found, so repeated days add to one
            ' counter.
            RFecha = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha)
        End If

        RFecha.Registros += 1


        _RegistroVisualizador = New RegistroVisualizador9
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha

        Return True
    End Function


End Class




Public Class RegistroVisualizador9
    Implements IVisualizador

    ''' <summary>
    ''' Type code 9 for every instance.
    ''' </summary>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 9
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Uso en Transporte ABT (TREN)"
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION

    Public Property DTSN As Integer Implements IVisualizador.DTSN
End Class
