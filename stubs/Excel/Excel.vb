' Stand-in for Microsoft.Office.Interop.Excel: not the real library (no COM, no Excel); only the
' members RENROVANCheckearConcentrador calls. Cells are kept in memory; setting Visible to True
' writes each sheet, row by row and tab-separated, to <temp folder>/Excel_Libro<w>_Hoja<s>.txt
' (w and s count from 1) so that an export can be read.

Public Class ApplicationClass
    Public ReadOnly Property Workbooks As New Workbooks

    Public ReadOnly Property Application As ApplicationClass
        Get
            Return Me
        End Get
    End Property

    Private _visible As Boolean
    Public Property Visible As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal value As Boolean)
            _visible = value
            If Not value Then Exit Property
            For w As Integer = 1 To Workbooks.List.Count
                For s As Integer = 1 To Workbooks.List(w - 1).Sheets.Count
                    File.WriteAllText(Path.Combine(Path.GetTempPath, String.Format("Excel_Libro{0}_Hoja{1}.txt", w, s)), Workbooks.List(w - 1).Sheets(s - 1).Texto)
                Next
            Next
        End Set
    End Property
End Class

Public Class Workbooks
    Friend ReadOnly List As New List(Of Workbook)

    Public Function Add() As Workbook
        Dim wb As New Workbook
        List.Add(wb)
        Return wb
    End Function
End Class

Public Class Workbook
    Friend ReadOnly Sheets As New List(Of Worksheet) From {New Worksheet}

    ' Object, like the real member, so callers cast it.
    Public ReadOnly Property Worksheets(ByVal index As Integer) As Object
        Get
            Return Sheets(index - 1)
        End Get
    End Property
End Class

Public Class Worksheet
    Private ReadOnly Valores As New Dictionary(Of Point, Object)
    Public ReadOnly Property Columns As New Range

    Public Property Cells(ByVal row As Integer, ByVal col As Integer) As Object
        Get
            Dim v As Object = Nothing
            Valores.TryGetValue(New Point(row, col), v)
            Return v
        End Get
        Set(ByVal value As Object)
            Valores(New Point(row, col)) = value
        End Set
    End Property

    Public Function Range(ByVal address As String) As Range
        Return New Range
    End Function

    Friend Function Texto() As String
        Dim filas As Integer = 0, columnas As Integer = 0
        For Each p As Point In Valores.Keys
            filas = Math.Max(filas, p.Row) : columnas = Math.Max(columnas, p.Col)
        Next
        Dim sb As New Text.StringBuilder
        For r As Integer = 1 To filas
            Dim celdas As New List(Of String)
            For c As Integer = 1 To columnas
                celdas.Add(Convert.ToString(Cells(r, c)))
            Next
            sb.AppendLine(String.Join(vbTab, celdas))
        Next
        Return sb.ToString
    End Function

    Private Structure Point
        Dim Row As Integer, Col As Integer
        Sub New(ByVal row As Integer, ByVal col As Integer)
            Me.Row = row : Me.Col = col
        End Sub
    End Structure
End Class

' Formatting only: the stand-in keeps no formats and fits no widths.
Public Class Range
    Public Property NumberFormat As Object

    Public Sub AutoFit()
    End Sub
End Class
