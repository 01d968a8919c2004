' Stand-in for Visual Basic's sequential-file functions and Kill (see README): on Windows the
' former read and write the ANSI code page (Encoding.Default), which every file of the program is
' built for, where Mono's Microsoft.VisualBasic uses UTF-8; and Mono's Kill throws on the UNC-style
' paths of the David site (\\a\b\c). In the program's root namespace, so that its unqualified calls
' reach these members; just the ones it calls, lines ending in CRLF as on Windows.
Imports System.IO

Friend Module FileSystem
    Private ReadOnly Files As New Dictionary(Of Integer, IDisposable)

    Public Sub FileOpen(ByVal FileNumber As Integer, ByVal FileName As String, ByVal Mode As OpenMode)
        If Files.ContainsKey(FileNumber) Then Throw New IOException("Datei bereits geöffnet: " & FileNumber)
        If Mode = OpenMode.Input Then
            Files.Add(FileNumber, New StreamReader(FileName, Text.Encoding.Default))
        Else
            Files.Add(FileNumber, New StreamWriter(FileName, Mode = OpenMode.Append, Text.Encoding.Default) With {.NewLine = vbCrLf})
        End If
    End Sub

    ''' <summary>Closes the given files, or every open one when none is given.</summary>
    Public Sub FileClose(ByVal ParamArray FileNumbers As Integer())
        If FileNumbers.Length = 0 Then FileNumbers = New List(Of Integer)(Files.Keys).ToArray()
        For Each number As Integer In FileNumbers
            If Files.ContainsKey(number) Then
                Files(number).Dispose()
                Files.Remove(number)
            End If
        Next
    End Sub

    ''' <summary>A string as it is; a date as Visual Basic prints it, short date and time and a space.</summary>
    Public Sub PrintLine(ByVal FileNumber As Integer, ByVal Output As Object)
        DirectCast(Files(FileNumber), StreamWriter).WriteLine(If(TypeOf Output Is Date, CStr(Output) & " ", CStr(Output)))
    End Sub

    ''' <summary>Visual Basic's Write format: strings in quotes, dates as #yyyy-MM-dd HH:mm:ss#, separated by commas.</summary>
    Public Sub WriteLine(ByVal FileNumber As Integer, ByVal ParamArray Output As Object())
        Dim fields As New List(Of String)
        For Each value As Object In Output
            If TypeOf value Is Date Then
                fields.Add("#" & CDate(value).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#")
            Else
                fields.Add("""" & CStr(value) & """")
            End If
        Next
        DirectCast(Files(FileNumber), StreamWriter).WriteLine(String.Join(",", fields))
    End Sub

    Public Function LineInput(ByVal FileNumber As Integer) As String
        LineInput = DirectCast(Files(FileNumber), StreamReader).ReadLine()
        If LineInput Is Nothing Then Throw New EndOfStreamException("Eingabe hinter Dateiende")
    End Function

    ''' <summary>Deletes the file; one that isn't there is an error.</summary>
    Public Sub Kill(ByVal PathName As String)
        If Not File.Exists(PathName) Then Throw New FileNotFoundException("Datei nicht gefunden", PathName)
        File.Delete(PathName)
    End Sub

    Public Function EOF(ByVal FileNumber As Integer) As Boolean
        Return DirectCast(Files(FileNumber), StreamReader).Peek() < 0
    End Function
End Module
