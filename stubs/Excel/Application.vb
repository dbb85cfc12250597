' Stand-in for Excel, which can't be had here: CreateObject("Excel.Application") makes this
' class. It holds the cells it is given, and when the columns are auto-fitted it writes the
' sheet to standard output, one row a line, its cells separated by commas.
Imports System.Runtime.InteropServices

<ProgId("Excel.Application")>
Public Class Application
    Public Property Visible As Boolean
    Public ReadOnly Property Workbooks As New Workbooks
End Class

Public Class Workbooks
    Public Function Add() As Workbook
        Return New Workbook
    End Function
End Class

Public Class Workbook
    Public ReadOnly Property Worksheets As New Sheets
End Class

' A new workbook's sheets, counted from 1; it has one.
Public Class Sheets
    Private ReadOnly _sheet As New Worksheet

    Default Public ReadOnly Property Item(ByVal index As Integer) As Worksheet
        Get
            Return _sheet
        End Get
    End Property
End Class

Public Class Worksheet
    Private ReadOnly _cells As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, Range))

    Public Function Cells(ByVal row As Integer, ByVal column As Integer) As Range
        If Not _cells.ContainsKey(row) Then _cells(row) = New SortedDictionary(Of Integer, Range)
        If Not _cells(row).ContainsKey(column) Then _cells(row)(column) = New Range
        Return _cells(row)(column)
    End Function

    Public ReadOnly Property Columns As New Columns(Me)

    Friend Sub Write()
        Dim last As Integer = 0
        For Each row In _cells.Values
            last = Math.Max(last, row.Keys.Max())
        Next
        For Each row In _cells.Values
            Dim texts As New List(Of String)
            For column As Integer = 1 To last
                texts.Add(If(row.ContainsKey(column), CStr(row(column).Value), ""))
            Next
            Console.WriteLine(String.Join(",", texts))
        Next
    End Sub
End Class

Public Class Columns
    Private ReadOnly _sheet As Worksheet

    Friend Sub New(ByVal sheet As Worksheet)
        _sheet = sheet
    End Sub

    Public Sub AutoFit()
        _sheet.Write()
    End Sub
End Class

Public Class Range
    Public Property Value As Object
    Public ReadOnly Property Font As New Font
End Class

Public Class Font
    Public Property Bold As Boolean
End Class
