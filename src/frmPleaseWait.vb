Public Class frmPleaseWait

    ''' <summary>
    ''' Ends every running process with this name. Names are compared without case, as Windows
    ''' does, so "handbrakecli" also ends "HandBrakeCLI"; Mono names its own children by their
    ''' program's path, so only the file name is compared.
    ''' </summary>
    Public Sub kill(ByVal name As String)
        For Each p As Process In Process.GetProcesses()
            Try
                If String.Compare(IO.Path.GetFileName(p.ProcessName), name, True) = 0 Then p.Kill()
            Catch ex As Exception
            End Try
        Next
    End Sub
End Class
