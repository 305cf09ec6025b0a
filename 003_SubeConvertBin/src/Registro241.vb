''' <summary>
''' Decodes a type 241 record found at offset start in a byte buffer. VerificarVersion runs first
''' and sets _Version from offset start + 1, which Leer later copies into the viewer record. Either
''' Leer overload then reads the timestamp at start + 6 to start + 9, counts the record under its
''' calendar day in the target's RegistrosPorFecha, and builds a RegistroVisualizador241. The
''' overloads differ only in target: ArchivoBinario groups with RegistrosFecha2 and FileDataView
''' with RegistrosFecha.
''' </summary>
Friend Class Registro241
    Inherits RegistroSube

    Public Sub New()
        MyBase.New()
        _Size = 36
    End Sub
    ''' <summary>
    ''' Every version value is accepted, so this always returns True and the early exit in each Leer
    ''' is never taken.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        '*************************************************************************************************
        'V1 - Utilizada 
        '*************************************************************************************************
        _Version = CType(MyBase.Read1(byteData, start + 1), Short)
        Return True
    End Function


    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False

        '*************************************************************************************************
        'V1 - Utilizada 
        '*************************************************************************************************

        Dim fechaHora As Date
        ' The four timestamp bytes are copied in order into a new array for ReadDate, so byteData
        ' must reach at least index start + 9.
        fechaHora = MyBase.ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})

        'Agrupación por fecha
        Dim grupoRegDia As RegistrosFecha2 = (From x As RegistrosFecha2 In fileData.RegistrosPorFecha Where x.Fecha = fechaHora.Date).FirstOrDefault
        ' The lookup compares only the date part, so records at 08:15 and 23:40 on one day share
        ' one entry; the first record of a new day appends an entry with count 0, which the next
        ' step raises to 1.
        If IsNothing(grupoRegDia) Then
            grupoRegDia = New RegistrosFecha2(fechaHora.Date)
            fileData.RegistrosPorFecha.Add(grupoRegDia)
        End If

        grupoRegDia.Registros += 1

        'Registro para Visualizador
        _RegistroVisualizador = New RegistroVisualizador241
        ' RECORD_VERSION is a String, so the Short version is converted implicitly; for example, 1
        ' becomes "1".
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fechaHora

        Return True
    End Function


    Protected Friend Overloads Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False

        '*************************************************************************************************
        'V1 - Utilizada 
        '*************************************************************************************************

        Dim fechaHora As Date
        fechaHora = MyBase.ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})

        'Agrupación por fecha
        Dim grupoRegDia As RegistrosFecha = (From x As RegistrosFecha In fileData.RegistrosPorFecha Where x.Fecha = fechaHora.Date).FirstOrDefault
        If IsNothing(grupoRegDia) Then
            grupoRegDia = New RegistrosFecha(fechaHora.Date)
            fileData.RegistrosPorFecha.Add(grupoRegDia)
        End If

        grupoRegDia.Registros += 1

        'Registro para Visualizador
        _RegistroVisualizador = New RegistroVisualizador241
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fechaHora

        Return True
    End Function

End Class
