' The completion delegates and event arguments of this proxy's asynchronous calls, missing from the
' repository (the proxy's Async methods are empty, so nothing raises them yet). Result gives the
' call's return value as Invoke returned it.
Namespace XMLGenerador.WSCancelacionService2

    ''' <summary>
    ''' Each delegate names its own argument type, so a handler receives the typed argument without
    ''' a cast.
    ''' </summary>
    Public Delegate Sub Cancelacion_2CompletedEventHandler(ByVal sender As Object, ByVal e As Cancelacion_2CompletedEventArgs)

    Public Delegate Sub Cancelacion_1CompletedEventHandler(ByVal sender As Object, ByVal e As Cancelacion_1CompletedEventArgs)

    Public Delegate Sub ConsultarEstatusCFDI_1CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarEstatusCFDI_1CompletedEventArgs)

    Public Delegate Sub ConsultarEstatusCFDI_2CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarEstatusCFDI_2CompletedEventArgs)

    Public Delegate Sub ConsultarCFDIRelacionado_1CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarCFDIRelacionado_1CompletedEventArgs)

    Public Delegate Sub ConsultarCFDIRelacionado_2CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarCFDIRelacionado_2CompletedEventArgs)

    Public Delegate Sub BuzonPeticionesCancelacionCompletedEventHandler(ByVal sender As Object, ByVal e As BuzonPeticionesCancelacionCompletedEventArgs)

    Public Delegate Sub AceptarRechazarSolicitudCancelacion_1CompletedEventHandler(ByVal sender As Object, ByVal e As AceptarRechazarSolicitudCancelacion_1CompletedEventArgs)

    Public Delegate Sub AceptarRechazarSolicitudCancelacion_2CompletedEventHandler(ByVal sender As Object, ByVal e As AceptarRechazarSolicitudCancelacion_2CompletedEventArgs)

    ''' <summary>
    ''' Despite its Cancelacion_2 name, this is the base of every argument class here. Result
    ''' exposes only the first slot of the result array, untyped.
    ''' </summary>
    Public Class Cancelacion_2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        ''' <summary>
        ''' Set once in the constructor and never replaced.
        ''' </summary>
        Private ReadOnly results() As Object
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(e, cancelled, userState)
            Me.results = results
        End Sub
        Public ReadOnly Property Result As Object
            Get
                ' Throws a TargetInvocationException when Error is set, or an
                ' InvalidOperationException when the call was cancelled, so a failed operation
                ' never exposes results.
                RaiseExceptionIfNecessary()
                ' Callers cast this Object to the operation's own return type.
                Return results(0)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Adds no members; only the type name differs, which keeps each delegate signature distinct.
    ''' </summary>
    Public Class Cancelacion_1CompletedEventArgs
        Inherits Cancelacion_2CompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' The _1 and _2 variants of an operation get separate argument types, though both share
    ''' Result's shape.
    ''' </summary>
    Public Class ConsultarEstatusCFDI_1CompletedEventArgs
        Inherits Cancelacion_2CompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class ConsultarEstatusCFDI_2CompletedEventArgs
        Inherits Cancelacion_2CompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Same pattern for the related-CFDI queries.
    ''' </summary>
    Public Class ConsultarCFDIRelacionado_1CompletedEventArgs
        Inherits Cancelacion_2CompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class ConsultarCFDIRelacionado_2CompletedEventArgs
        Inherits Cancelacion_2CompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Same pattern for the pending cancellation requests.
    ''' </summary>
    Public Class BuzonPeticionesCancelacionCompletedEventArgs
        Inherits Cancelacion_2CompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' The accept/reject variants follow the same pattern, again split into _1 and _2.
    ''' </summary>
    Public Class AceptarRechazarSolicitudCancelacion_1CompletedEventArgs
        Inherits Cancelacion_2CompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

    Public Class AceptarRechazarSolicitudCancelacion_2CompletedEventArgs
        Inherits Cancelacion_2CompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

End Namespace
