' Stand-in for addpath.exe, which XMLGen's addpath job (q.addCert) starts from its exe folder as
'   addpath.exe /Path <folder> /LangEN /s
' to add that folder to the PATH. Here the PATH a user gets lives in the profile file: the folder is
' added there as an "export PATH" line (once). /Lang.. picks the language of the messages, /s silences them.
' The profile file is $HOME/.profile.
Imports System.IO

Module Program

    Function Main(ByVal args As String()) As Integer
        Dim carpeta As String = Nothing
        Dim silencio As Boolean = False
        Dim i As Integer = 0
        While i < args.Length
            If args(i).Equals("/Path", StringComparison.OrdinalIgnoreCase) Then
                ' The folder may hold spaces (Shell splits it) and starts with "/" here: it runs to the next option.
                Dim partes As New List(Of String)
                i += 1
                While i < args.Length AndAlso Not EsOpcion(args(i))
                    partes.Add(args(i))
                    i += 1
                End While
                carpeta = String.Join(" ", partes)
                Continue While
            ElseIf args(i).Equals("/s", StringComparison.OrdinalIgnoreCase) Then
                silencio = True
            End If
            i += 1
        End While
        If String.IsNullOrEmpty(carpeta) Then
            Console.Error.WriteLine("addpath /Path <folder> [/LangEN] [/s]")
            Return 1
        End If
        carpeta = carpeta.Replace("\", "/")
        If carpeta.Length > 1 Then carpeta = carpeta.TrimEnd("/"c)

        Dim perfil = Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".profile")
        Dim linea = "export PATH=""$PATH:" & carpeta & """"
        If File.Exists(perfil) AndAlso File.ReadAllLines(perfil).Contains(linea) Then
            If Not silencio Then Console.WriteLine(carpeta & " is already in the PATH (" & perfil & ")")
        Else
            File.AppendAllText(perfil, linea & vbLf)
            If Not silencio Then Console.WriteLine(carpeta & " added to the PATH (" & perfil & ")")
        End If
        Return 0
    End Function

    Private Function EsOpcion(ByVal a As String) As Boolean
        Return a.Equals("/s", StringComparison.OrdinalIgnoreCase) OrElse a.StartsWith("/Lang", StringComparison.OrdinalIgnoreCase)
    End Function

End Module
