''' <summary>
''' Reads one type 11 record from a byte buffer at a given offset, with one reader that fills an
''' ArchivoBinario and one that fills a FileDataView. Each reader takes the version from the byte
''' after start and reads the record's date. It then adds one to that day's counter in the target's
''' RegistrosPorFecha list, creating the day's entry first when none exists. Finally it builds a
''' RegistroVisualizador11 holding the version and date. Only the ArchivoBinario reader also reads
''' DTSN and stores it on that display row, whose type code and description are fixed.
''' </summary>
Class Registro11
    Inherits RegistroSube

    Public Sub New()
        ' Declared length of a type 11 record in bytes. The FileDataView reader only reads offsets
        ' start+1 to start+9 of it.
        _Size = 124
    End Sub


    ''' <summary>
    ''' Stores the byte at start+1 as the version and accepts any value, so the guard at the top of
    ''' both Leer methods never ends a read early.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False
        'desplazar por reservado
        start += 2
        ' From here both DTSN and the date are read with start shifted two bytes past the record's
        ' first byte.
        Dim DTSN = Read4(byteData, start)
        Dim fecha = ReadDate(byteData, start)
        ' Matching is on the calendar day only. Records at 08:00 and 17:30 on the same day find
        ' the same entry, so its Registros goes to 1 and then 2. The scan is linear over every
        ' entry in the list.
        Dim RFecha2 = fileData.RegistrosPorFecha.Where(
                Function(x) x.Fecha = fecha.Date
                ).FirstOrDefault
        ' An entry is added only when the scan found none, so this method never adds a second
        ' entry for a day it can already find.
        If IsNothing(RFecha2) Then
            RFecha2 = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha2)
        End If
        RFecha2.Registros += 1
        _RegistroVisualizador = New RegistroVisualizador11
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha
        ' DTSN is set only on this path; the FileDataView reader leaves it at the Integer default
        ' of 0.
        _RegistroVisualizador.DTSN = DTSN
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False
        ' The date comes from the fixed bytes start+6 to start+9, passed as a four-byte array, so
        ' start is never changed in this reader.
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
            ' This reader counts into RegistrosFecha entries, a different type from the
            ' RegistrosFecha2 entries used by the ArchivoBinario reader.
            RFecha = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha)
        End If
        RFecha.Registros += 1
        _RegistroVisualizador = New RegistroVisualizador11
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha
        Return True
    End Function

End Class




Public Class RegistroVisualizador11
    Implements IVisualizador

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 11
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Uso en Transporte Sin Confirmar"
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION

    Public Property DTSN As Integer Implements IVisualizador.DTSN
End Class
