' Stand-in for the Windows Scripting runtime's Scripting.FileSystemObject and TextStream:
' only the members ConverTag calls, done with System.IO.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Scripting

    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject
        Public Sub CopyFile(source As String, destination As String, Optional overwrite As Boolean = True)
            File.Copy(source, destination, overwrite)
        End Sub

        ''' <summary>
        ''' The force argument is ignored and a wildcard name is taken literally, unlike
        ''' FileSystemObject, whose DeleteFile deletes every file the wildcard matches.
        ''' </summary>
        Public Sub DeleteFile(path As String, Optional force As Boolean = False)
            File.Delete(path)
        End Sub

        ' iomode: 1 = read, 2 = write, 8 = append.
        Public Function OpenTextFile(path As String, Optional iomode As Integer = 1, Optional create As Boolean = False) As TextStream
            If iomode <> 1 AndAlso Not create AndAlso Not File.Exists(path) Then
                Throw New FileNotFoundException("File not found", path)
            End If
            Select Case iomode
                Case 8 : Return New TextStream(New StreamWriter(path, True))
                Case 2 : Return New TextStream(New StreamWriter(path, False))
                Case Else : Return New TextStream(New StreamReader(path))
            End Select
        End Function
    End Class

    Public Class TextStream
        Private ReadOnly stream As IDisposable

        Friend Sub New(stream As IDisposable)
            Me.stream = stream
        End Sub

        Public Sub WriteLine(Optional text As String = "")
            DirectCast(stream, StreamWriter).WriteLine(text)
        End Sub

        Public Sub Close()
            stream.Dispose()
        End Sub
    End Class

End Namespace
