' The event arguments of the SIFEI cancellation proxy's asynchronous calls (delegates in
' Reference.vb), missing from the repository; cancelaCFDI's stands in PruebasSIFEI/Tipos.vb, whose
' SIFEICompletedEventArgs these extend.
Imports XMLGenerador.PruebasSIFEI

Namespace XMLGenerador.SIFEIPruebaCancelacion

    ''' <summary>
    ''' Only forwards to SIFEICompletedEventArgs, so Result is the untyped first slot of the call's
    ''' results, and it throws first if the call failed or was cancelled.
    ''' </summary>
    Public Class cfdiRelacionadoCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Same forwarding constructor, used for the SAT status query.
    ''' </summary>
    Public Class consultaSATCFDICompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Same pattern for the pending-requests call.
    ''' </summary>
    Public Class peticionesPendientesCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Same pattern for the answer-processing call.
    ''' </summary>
    Public Class procesarRespuestaCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

End Namespace
