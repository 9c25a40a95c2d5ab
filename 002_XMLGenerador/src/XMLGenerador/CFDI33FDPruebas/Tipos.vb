' The event arguments of the Formas Digitales test proxies' TimbrarCFDI, TimbrarCFDIV2 and TimbrarZip
' calls (delegates in Reference.2.vb here and in CFDI33FDST), missing from the repository. Result
' gives the call's return value as Invoke returned it.
Namespace XMLGenerador.CFDI33FDPruebas

    Public Class TimbrarCFDICompletedEventArgs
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

    Public Class TimbrarCFDIV2CompletedEventArgs
        Inherits TimbrarCFDICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class TimbrarZipCompletedEventArgs
        Inherits TimbrarCFDICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

End Namespace
