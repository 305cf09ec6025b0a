' Stand-in for Nini.Config (IniConfigSource, IConfig): not the real library; only the members
' RENROVANCheckearConcentrador calls, reading and writing plain INI text ([section], key = value).

Public Interface IConfig
    Function GetInt(ByVal key As String) As Integer
    Function GetString(ByVal key As String) As String
    Function GetString(ByVal key As String, ByVal defaultValue As String) As String
    Sub [Set](ByVal key As String, ByVal value As Object)
End Interface

Public Class IniConfig
    Implements IConfig

    Friend ReadOnly Name As String
    Friend ReadOnly Keys As New List(Of KeyValuePair(Of String, String))
    Private ReadOnly Source As IniConfigSource

    Friend Sub New(ByVal source As IniConfigSource, ByVal name As String)
        Me.Source = source
        Me.Name = name
    End Sub

    Private Function IndexOf(ByVal key As String) As Integer
        Return Keys.FindIndex(Function(k) Source.SameName(k.Key, key))
    End Function

    Public Function GetString(ByVal key As String, ByVal defaultValue As String) As String Implements IConfig.GetString
        Dim i As Integer = IndexOf(key)
        Return If(i < 0, defaultValue, Keys(i).Value)
    End Function

    Public Function GetString(ByVal key As String) As String Implements IConfig.GetString
        Return GetString(key, Nothing)
    End Function

    Public Function GetInt(ByVal key As String) As Integer Implements IConfig.GetInt
        Dim value As String = GetString(key)
        If value Is Nothing Then Throw New ArgumentException("Value not found: " & key)
        Return Integer.Parse(value.Trim)
    End Function

    Public Sub [Set](ByVal key As String, ByVal value As Object) Implements IConfig.Set
        Dim pair As New KeyValuePair(Of String, String)(key, Convert.ToString(value))
        Dim i As Integer = IndexOf(key)
        If i < 0 Then Keys.Add(pair) Else Keys(i) = pair
    End Sub
End Class

Public Class ConfigCollection
    Private ReadOnly Source As IniConfigSource
    Friend ReadOnly List As New List(Of IniConfig)

    Friend Sub New(ByVal source As IniConfigSource)
        Me.Source = source
    End Sub

    ' Nothing when the section is missing.
    Default Public ReadOnly Property Item(ByVal name As String) As IConfig
        Get
            Return List.Find(Function(c) Source.SameName(c.Name, name))
        End Get
    End Property
End Class

Public Class IniConfigSource
    Public Property CaseSensitive As Boolean = True
    ''' <summary>
    ''' This stub never reads AutoSave, so Set changes only the in-memory keys until Save is called,
    ''' whereas in Nini a true AutoSave makes each change save the source.
    ''' </summary>
    Public Property AutoSave As Boolean
    Public ReadOnly Property Configs As ConfigCollection

    Public Sub New()
        Configs = New ConfigCollection(Me)
    End Sub

    Public Sub New(ByVal stream As Stream)
        Me.New()
        Load(stream)
    End Sub

    Friend Function SameName(ByVal a As String, ByVal b As String) As Boolean
        Return String.Equals(a, b, If(CaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function AddConfig(ByVal name As String) As IConfig
        Dim config As New IniConfig(Me, name)
        Configs.List.Add(config)
        Return config
    End Function

    Public Sub Load(ByVal stream As Stream)
        Dim current As IConfig = Nothing
        Dim reader As New StreamReader(stream)
        Dim line As String = reader.ReadLine
        While line IsNot Nothing
            line = line.Trim
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                Dim name As String = line.Substring(1, line.Length - 2).Trim
                current = If(Configs(name), AddConfig(name))
            ElseIf line.Contains("=") AndAlso current IsNot Nothing AndAlso Not line.StartsWith(";") AndAlso Not line.StartsWith("#") Then
                Dim eq As Integer = line.IndexOf("=")
                current.Set(line.Substring(0, eq).Trim, line.Substring(eq + 1).Trim)
            End If
            line = reader.ReadLine
        End While
    End Sub

    Public Sub Save(ByVal path As String)
        Using writer As New StreamWriter(path)
            For Each config As IniConfig In Configs.List
                writer.WriteLine("[" & config.Name & "]")
                For Each pair As KeyValuePair(Of String, String) In config.Keys
                    writer.WriteLine(pair.Key & " = " & pair.Value)
                Next
                writer.WriteLine()
            Next
        End Using
    End Sub
End Class
