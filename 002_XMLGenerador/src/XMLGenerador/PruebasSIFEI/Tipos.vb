' The event arguments of the SIFEI proxy's asynchronous calls (SIFEIService.vb), missing from the
' repository. Result gives the call's return value as Invoke returned it.
Namespace XMLGenerador.PruebasSIFEI

    ''' <summary>
    ''' Shared base for every completion argument of this client: it keeps the call's result array
    ''' and exposes only its first slot. The subclasses below add nothing but a distinct type name,
    ''' so each handler can name its own argument type.
    ''' </summary>
    Public Class SIFEICompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        Private ReadOnly results() As Object
        ''' <summary>
        ''' Friend, so only code in this assembly creates these arguments.
        ''' </summary>
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(e, cancelled, userState)
            Me.results = results
        End Sub
        Public ReadOnly Property Result As Object
            Get
                ' When Error is set, this throws a TargetInvocationException wrapping it; when the
                ' call was cancelled, it throws an InvalidOperationException. Either way the
                ' exception comes before results is indexed.
                RaiseExceptionIfNecessary()
                ' Returned as Object: callers must cast it to the web method's own return type,
                ' and a wrong cast fails at the caller, not here.
                Return results(0)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Like every subclass in this namespace, CambiaPassword's arguments only forward to the base
    ''' constructor.
    ''' </summary>
    Public Class CambiaPasswordCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' The three cancelaCFDI variants each get their own type, even though all carry the same
    ''' untyped Result.
    ''' </summary>
    Public Class cancelaCFDICompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class cancelaCFDISectorPrimarioCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class cancelaCFDISignatureCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' The getCFDI family (plain, AndURL, Procesa, SendPDF, Sign) likewise differs only in type
    ''' name; Result holds whatever each method returns.
    ''' </summary>
    Public Class getCFDIAndURLCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class getCFDICompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class getCFDIProcesaCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class getCFDISendPDFCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class getCFDISignCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' getTimbreCFDI follows the same pattern, with nothing extra to read.
    ''' </summary>
    Public Class getTimbreCFDICompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' getXML and getXMLProceso close the set in the same way.
    ''' </summary>
    Public Class getXMLCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class getXMLProcesoCompletedEventArgs
        Inherits SIFEICompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

End Namespace
