' Carries the outcome of asynchronous web service calls to whoever handles each completed event.
' Each of the fourteen event-argument classes keeps the raw results array passed to its Friend
' constructor and exposes two typed views of it: a Boolean read from index 0 and a second value
' read from index 1. That second value is a String in twelve classes and a Byte array in the two
' Lote classes. Every getter first calls RaiseExceptionIfNecessary, so a failed or cancelled call
' surfaces as an exception on read rather than as a default value. The delegates at the end give
' the matching handler signatures.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace XMLGenerador.wsFac
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GenerarCFDICompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw reply values in reply order. The constructor stores the caller's array
        ''' itself, so later changes to that array show through the properties.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly can build these arguments. The exception,
        ''' cancelled and userState arguments go to AsyncCompletedEventArgs, which exposes them as
        ''' Error, Cancelled and UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Passing exception and cancelled to the base is what lets RaiseExceptionIfNecessary
            ' in the getters decide whether results may be read.
            MyBase.New(exception, cancelled, userState)
            ' No length or Nothing check happens here; any problem with results appears only when
            ' a property is read.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws a TargetInvocationException wrapping Error when the call failed, or an
                ' InvalidOperationException when it was cancelled, so results is read only after a
                ' successful call.
                Me.RaiseExceptionIfNecessary
                ' Converts index 0 by VB rules under Option Strict Off: a boxed True gives True,
                ' Nothing gives False and the string "true" gives True, while a value such as
                ' "abc" throws InvalidCastException.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                ' Performs the same failure check as Result, so a caller that reads only this
                ' property still sees the error.
                Me.RaiseExceptionIfNecessary
                ' Returns index 1 as a String. For results {True, "ok"} this returns "ok", Nothing
                ' in that slot gives Nothing, and an array shorter than two elements throws
                ' IndexOutOfRangeException.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GenerarCFDIPruebaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Uses the same layout as GenerarCFDICompletedEventArgs, with index 0 behind Result and
        ''' index 1 behind resultado; the two classes differ only in their type name and the
        ''' delegate that carries them.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' A results array that is Nothing, rather than merely short, fails here with
                ' NullReferenceException once the error check has passed.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Reads index 1 only after the same check, so on a cancelled call it throws
                ' InvalidOperationException instead of returning whatever the array holds.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GenerarTimbreCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Keeps the array by reference, not as a copy, so both properties always read from the
        ''' very array given here.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' For example, results {False, "detalle"} gives Result False and resultado
                ' "detalle". A False here does not raise an exception; only Error or Cancelled do.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' As with Result, this throws before touching results when the call failed, so a
                ' Nothing array does no harm in that case.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GenerarTimbreLoteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Unlike the String classes, this class and its Prueba twin expose index 1 as a Byte array
        ''' through resultadoZip.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Result is still index 0 read as a Boolean, converted the same way as in the
                ' String classes.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultadoZip() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' CType to Byte() is a reference conversion: a Byte array passes through as the
                ' same instance, Nothing gives Nothing, and any other type, such as a String,
                ' throws InvalidCastException.
                Return CType(Me.results(1),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GenerarTimbreLotePruebaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' An element of an unexpected type throws InvalidCastException here on read, not
                ' in the constructor.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultadoZip() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns the stored array itself, so a handler that changes its bytes also
                ' changes what later reads of resultadoZip return.
                Return CType(Me.results(1),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GenerarTimbrePruebaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' VB requires MyBase.New as the first statement, and that call records Error, Cancelled
        ''' and UserState before results is kept.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' For example, if Error holds an exception E, this line throws a
                ' TargetInvocationException whose InnerException is E.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetAcuseCancelacionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' userState comes back as UserState, which lets a handler shared by several pending calls
        ''' tell them apart; the getters never check it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' For results {True, Nothing}, Result is True while resultado returns Nothing, so
                ' a handler cannot assume the text is present.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetAcuseCancelacionPruebaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' The error check repeats on every read and changes no state, so reading the two
                ' properties in either order gives the same outcome.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetAcuseRecepcionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' If cancelled is True and exception is Nothing, both properties are still blocked,
        ''' because the base check throws InvalidOperationException for a cancelled call.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetAcuseRecepcionPruebaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' An element that is not a String is converted by VB rules, so a boxed number such
                ' as 5 comes back as "5" rather than throwing.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetIdSucursalCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' A boxed Boolean unboxes directly; a boxed Integer 0 converts to False and any
                ' other number converts to True.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetIdSucursalPruebaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Identical to GetIdSucursalCompletedEventArgs in how it stores and reads values; any
        ''' change to the order of values in results must be made in both.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class ReportarCancelacionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Index 0 holds the Boolean and index 1 the text; swapping these reads would try to
        ''' convert text such as "ok" to Boolean and throw.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class ReportarCancelacionPruebaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The last of the twelve String-result classes; like the rest, it takes no copy of results
        ''' and does not validate its length or contents.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property resultado() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Each delegate gives the handler signature for the completed event paired with the argument
    ''' class whose name shares its prefix.
    ''' </summary>
    Public Delegate Sub GenerarCFDICompletedEventHandler(ByVal sender As Object, ByVal e As GenerarCFDICompletedEventArgs)
    Public Delegate Sub GenerarCFDIPruebaCompletedEventHandler(ByVal sender As Object, ByVal e As GenerarCFDIPruebaCompletedEventArgs)
    Public Delegate Sub GenerarTimbreCompletedEventHandler(ByVal sender As Object, ByVal e As GenerarTimbreCompletedEventArgs)
    ''' <summary>
    ''' The two Lote handlers receive argument classes whose second value is a Byte array, not a
    ''' String.
    ''' </summary>
    Public Delegate Sub GenerarTimbreLoteCompletedEventHandler(ByVal sender As Object, ByVal e As GenerarTimbreLoteCompletedEventArgs)
    Public Delegate Sub GenerarTimbreLotePruebaCompletedEventHandler(ByVal sender As Object, ByVal e As GenerarTimbreLotePruebaCompletedEventArgs)
    Public Delegate Sub GenerarTimbrePruebaCompletedEventHandler(ByVal sender As Object, ByVal e As GenerarTimbrePruebaCompletedEventArgs)
    Public Delegate Sub GetAcuseCancelacionCompletedEventHandler(ByVal sender As Object, ByVal e As GetAcuseCancelacionCompletedEventArgs)
    Public Delegate Sub GetAcuseCancelacionPruebaCompletedEventHandler(ByVal sender As Object, ByVal e As GetAcuseCancelacionPruebaCompletedEventArgs)
    Public Delegate Sub GetAcuseRecepcionCompletedEventHandler(ByVal sender As Object, ByVal e As GetAcuseRecepcionCompletedEventArgs)
    Public Delegate Sub GetAcuseRecepcionPruebaCompletedEventHandler(ByVal sender As Object, ByVal e As GetAcuseRecepcionPruebaCompletedEventArgs)
    Public Delegate Sub GetIdSucursalCompletedEventHandler(ByVal sender As Object, ByVal e As GetIdSucursalCompletedEventArgs)
    Public Delegate Sub GetIdSucursalPruebaCompletedEventHandler(ByVal sender As Object, ByVal e As GetIdSucursalPruebaCompletedEventArgs)
    Public Delegate Sub ReportarCancelacionCompletedEventHandler(ByVal sender As Object, ByVal e As ReportarCancelacionCompletedEventArgs)
    ''' <summary>
    ''' Handlers of these types receive the completed arguments, and reading Result or the second
    ''' property inside them is where a call's failure surfaces as an exception.
    ''' </summary>
    Public Delegate Sub ReportarCancelacionPruebaCompletedEventHandler(ByVal sender As Object, ByVal e As ReportarCancelacionPruebaCompletedEventArgs)

End Namespace
