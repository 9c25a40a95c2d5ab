' Test launcher for XMLGenerador.Tests: runs XMLGen's start (Module1.Main) in this process with this
' process's arguments, as XMLGen.exe would (the program's End ends this process, not the test host),
' and answers the boxes it shows: writes "MsgBox: <text>" or "InputBox: <prompt>" on stdout (line breaks
' as \n, "\" as \\) and answers each box with the next value of XMLGEN_RESPUESTAS ("|"-separated, one
' per box in order; empty when none is left): for a message box the button to click ("OK", "Yes", "No",
' "Cancel"...; empty or no such button: the box is closed), for an input box the text to enter.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

Module Arranque
    Function Main() As Integer
        Dim respuestas As New Queue(Of String)(If(Environment.GetEnvironmentVariable("XMLGEN_RESPUESTAS"), "").Split("|"c))
        Dim inicio = GetType(XMLGenerador.Encriptacion).Assembly.EntryPoint
        Dim fallo As Exception = Nothing
        Dim hilo As New Thread(Sub()
                                   Try
                                       inicio.Invoke(Nothing, Nothing)
                                   Catch ex As TargetInvocationException
                                       fallo = ex.InnerException
                                   End Try
                               End Sub) With {.IsBackground = True}
        hilo.SetApartmentState(ApartmentState.STA)
        hilo.Start()
        Dim vistos As New HashSet(Of Form)
        While Not hilo.Join(100)
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                If Not f.Visible OrElse Not vistos.Add(f) Then Continue For
                Dim texto = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Dim respuesta = If(respuestas.Count > 0, respuestas.Dequeue(), "")
                If texto IsNot Nothing Then
                    Console.WriteLine("MsgBox: " & UnaLinea(texto.GetValue(f)))
                    Dim boton = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) respuesta <> "" AndAlso
                        (String.Equals(b.Text.Replace("&", ""), respuesta, StringComparison.OrdinalIgnoreCase) OrElse b.DialogResult.ToString() = respuesta))
                    f.BeginInvoke(New Action(Sub()
                                                 If boton Is Nothing Then f.Close() Else boton.PerformClick()
                                             End Sub))
                Else
                    Console.WriteLine("InputBox: " & UnaLinea(f.Controls.OfType(Of Label)().Select(Function(l) l.Text).FirstOrDefault()))
                    f.BeginInvoke(New Action(Sub()
                                                 f.Controls.OfType(Of TextBox)().First().Text = respuesta
                                                 f.AcceptButton.PerformClick()
                                             End Sub))
                End If
            Next
        End While
        If fallo IsNot Nothing Then Console.WriteLine("Error: " & fallo.ToString())
        Return If(fallo Is Nothing, 0, 1)
    End Function

    Private Function UnaLinea(texto As String) As String
        Return If(texto, "").Replace(vbCr, "").Replace("\", "\\").Replace(vbLf, "\n")
    End Function
End Module
