' Renders nested lists as INI-style text. FileStructure joins its sections, and each FileItem
' writes a bracketed header line followed by one Name=Value line per Item. Nothing is parsed or
' escaped here.
Imports System.IO
Imports System.Text

Namespace File

Public Class FileStructure
    Public Items As New List(Of FileItem)

    Public Function toString() As String
        Dim strBuilder As New StringBuilder
        ' Each section's text already ends in a newline, so AppendLine adds a blank line after
        ' every section.
        Items.ForEach(Sub(x) strBuilder.AppendLine(x.toString()))
        Return strBuilder.ToString()
    End Function


End Class


Public Class FileItem
    Public Header As String
    Public Items As New List(Of Item)

    Public Sub New()

    End Sub

    Public Sub New(ByVal HeaderName As String)
        Header = HeaderName
    End Sub

    Public Function toString() As String
        Dim strBuilder As New StringBuilder
        strBuilder.AppendLine("[" & Header & "]")
        Items.ForEach(Sub(x) strBuilder.AppendLine(x.toString()))
        Return strBuilder.ToString()
    End Function


End Class


Public Class Item
    Public Name As String
    Public Value As String

    Public Sub New()

    End Sub

    Public Sub New(ByVal ItemName As String, ByVal ItemValue As String)
        Name = ItemName
        Value = ItemValue
    End Sub

    Public Function toString() As String
        ' Item("Port", "80") gives "Port=80"; a Nothing Name or Value joins as empty text.
        Return Name & "=" & Value
    End Function

End Class


End Namespace
