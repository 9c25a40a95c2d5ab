' The event arguments of the Formas Digitales CFDI 4.0 cancellation test proxy's asynchronous calls
' (delegates in Reference.vb), missing from the repository. Result gives the call's return value
' as Invoke returned it.
Namespace XMLGenerador.CFDI40FDCancelacionPruebas

    Public Class Cancelacion40_1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        Private ReadOnly results() As Object
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(e, cancelled, userState)
            Me.results = results
        End Sub
        Public ReadOnly Property Result As Object
            Get
                RaiseExceptionIfNecessary()
                Return results(0)
            End Get
        End Property
    End Class

    Public Class Cancelacion40_2CompletedEventArgs
        Inherits Cancelacion40_1CompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class Cancelacion40_3CompletedEventArgs
        Inherits Cancelacion40_1CompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

End Namespace
