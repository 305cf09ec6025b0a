''' <summary>
''' The part of RegistroSube that every record type overrides: the version check that sets the
''' record's size, and the two readers, one for each file model.
''' </summary>
Partial Friend MustInherit Class RegistroSube

    Protected MustOverride Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean

    Protected Friend MustOverride Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean Implements IRegistroSube.Leer

    Protected Friend MustOverride Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean Implements IRegistroSube.Leer

End Class
