' Stand-in for Windows' Process.Start(document) (see README): Mono 6.8 can't open a document, so
' the file goes to xdg-open (xdg-utils), which opens it with the desktop's program for its type.
Public Class Process
    Public Shared Function Start(ByVal fileName As String) As System.Diagnostics.Process
        Return System.Diagnostics.Process.Start("xdg-open", """" & fileName.Replace("\", "/") & """")
    End Function
End Class
