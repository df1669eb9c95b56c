' Stand-in, compiled in off Windows only, for Microsoft.VisualBasic's Shell in the form that Form1.vb
' calls. A downloaded program has no run bit here and Mono's Process.Start refuses it, so where the
' command is a file that exists it is started through mono; any other command goes to Interaction.Shell.
Module ShellStandIn
    Public Function Shell(ByVal PathName As String) As Integer
        If IO.File.Exists(PathName) Then
            Return Process.Start("mono", """" & PathName & """").Id
        End If
        Return Interaction.Shell(PathName)
    End Function
End Module
