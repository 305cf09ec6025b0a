''' <summary>
''' Reads one type 13 record from a byte buffer at a given offset, through a reader for
''' ArchivoBinario and a reader for FileDataView. Both readers take the version from the byte at
''' start+1 and read the record's date. Each adds one to that calendar day's entry in the target's
''' RegistrosPorFecha, creating the entry when missing. Each then builds a RegistroVisualizador13
''' with version and date. DTSN is read and kept only by the ArchivoBinario reader. The display
''' class returns type code 13 and a fixed description for every instance.
''' </summary>
Class Registro13
    Inherits RegistroSube

    Public Sub New()
        ' Declared length of a type 13 record in bytes; neither reader here reads past start+9 by
        ' explicit offset.
        _Size = 54
    End Sub

    ''' <summary>
    ''' Accepts every version byte, so callers that check the result can never see False from this
    ''' class.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False
        ' Skips the type and version bytes, so DTSN is bytes 2 to 5 and the date bytes 6 to 9.
        start += 2
        ' DTSN reaches only this reader's display row; the FileDataView reader below never reads
        ' it, so its row keeps DTSN at 0.
        Dim DTSN = Read4(byteData, start)
        Dim fecha = ReadDate(byteData, start)
        ' Uses only the date part of fecha for the match, so two records on one day add to a
        ' single entry rather than making two.
        Dim RFecha2 = fileData.RegistrosPorFecha.Where(
                Function(x) x.Fecha = fecha.Date
                ).FirstOrDefault
        If IsNothing(RFecha2) Then
            RFecha2 = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha2)
        End If
        RFecha2.Registros += 1
        _RegistroVisualizador = New RegistroVisualizador13
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha
        _RegistroVisualizador.DTSN = DTSN
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False
        ' The date is built from the four bytes at start+6 to start+9, which leaves start
        ' unchanged.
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
            ' Only when no entry for this day exists is one created. It is created with the date
            ' part alone, the same value the lookup compares against.
            RFecha = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha)
        End If
        RFecha.Registros += 1
        _RegistroVisualizador = New RegistroVisualizador13
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha
        Return True
    End Function

End Class




Public Class RegistroVisualizador13
    Implements IVisualizador

    ''' <summary>
    ''' Constant code 13 for every instance, with no dependence on record contents.
    ''' </summary>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 13
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Validación con tarjetas periódicas"
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION

    Public Property DTSN As Integer Implements IVisualizador.DTSN
End Class
