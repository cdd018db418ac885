Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Web.Services.WebServiceBindingAttribute(Name:="NordazaService1Soap", [Namespace]:="http://tempuri.org/")>  _
Partial Public Class NordazaService1
    Inherits Global.System.Web.Services.Protocols.SoapHttpClientProtocol
    
    Private obaviSQLkomanduOperationCompleted As Global.System.Threading.SendOrPostCallback
    
    Private BazaPostojiOperationCompleted As Global.System.Threading.SendOrPostCallback
    
    Public Sub New()
        MyBase.New
        Me.Url = "http://localhost/NordazaService1.asmx"
    End Sub
    
    Public Event obaviSQLkomanduCompleted As obaviSQLkomanduCompletedEventHandler
    
    Public Event BazaPostojiCompleted As BazaPostojiCompletedEventHandler
    
    <Global.System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/obaviSQLkomandu", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=Global.System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=Global.System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function obaviSQLkomandu(ByVal TekSqlString As String, ByVal T_CONNECTION_STRING As String) As Integer
        Dim results() As Object = Me.Invoke("obaviSQLkomandu", New Object() {TekSqlString, T_CONNECTION_STRING})
        Return CType(results(0),Integer)
    End Function
    
    Public Overloads Sub obaviSQLkomanduAsync(ByVal TekSqlString As String, ByVal T_CONNECTION_STRING As String)
        Me.obaviSQLkomanduAsync(TekSqlString, T_CONNECTION_STRING, Nothing)
    End Sub
    
    Public Overloads Sub obaviSQLkomanduAsync(ByVal TekSqlString As String, ByVal T_CONNECTION_STRING As String, ByVal userState As Object)
        If (Me.obaviSQLkomanduOperationCompleted Is Nothing) Then
            Me.obaviSQLkomanduOperationCompleted = AddressOf Me.OnobaviSQLkomanduOperationCompleted
        End If
        Me.InvokeAsync("obaviSQLkomandu", New Object() {TekSqlString, T_CONNECTION_STRING}, Me.obaviSQLkomanduOperationCompleted, userState)
    End Sub
    
    Private Sub OnobaviSQLkomanduOperationCompleted(ByVal arg As Object)
        If (Not (Me.obaviSQLkomanduCompletedEvent) Is Nothing) Then
            Dim invokeArgs As Global.System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,Global.System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent obaviSQLkomanduCompleted(Me, New obaviSQLkomanduCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <Global.System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/BazaPostoji", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=Global.System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=Global.System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function BazaPostoji(ByVal ImeBaze As String, ByVal T_CONNECTION_STRING As String) As Integer
        Dim results() As Object = Me.Invoke("BazaPostoji", New Object() {ImeBaze, T_CONNECTION_STRING})
        Return CType(results(0),Integer)
    End Function
    
    Public Overloads Sub BazaPostojiAsync(ByVal ImeBaze As String, ByVal T_CONNECTION_STRING As String)
        Me.BazaPostojiAsync(ImeBaze, T_CONNECTION_STRING, Nothing)
    End Sub
    
    Public Overloads Sub BazaPostojiAsync(ByVal ImeBaze As String, ByVal T_CONNECTION_STRING As String, ByVal userState As Object)
        If (Me.BazaPostojiOperationCompleted Is Nothing) Then
            Me.BazaPostojiOperationCompleted = AddressOf Me.OnBazaPostojiOperationCompleted
        End If
        Me.InvokeAsync("BazaPostoji", New Object() {ImeBaze, T_CONNECTION_STRING}, Me.BazaPostojiOperationCompleted, userState)
    End Sub
    
    Private Sub OnBazaPostojiOperationCompleted(ByVal arg As Object)
        If (Not (Me.BazaPostojiCompletedEvent) Is Nothing) Then
            Dim invokeArgs As Global.System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,Global.System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent BazaPostojiCompleted(Me, New BazaPostojiCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
End Class

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
Public Delegate Sub obaviSQLkomanduCompletedEventHandler(ByVal sender As Object, ByVal e As obaviSQLkomanduCompletedEventArgs)

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
Public Delegate Sub BazaPostojiCompletedEventHandler(ByVal sender As Object, ByVal e As BazaPostojiCompletedEventArgs)

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class HelloWorldCompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Holds the values the call returned, in order. Every Result property in these classes
    ''' reads only the first element, so any later elements are kept but never exposed.
    ''' </summary>
    Private results() As Object
    
    ''' <summary>
    ''' Being Friend, this constructor can only be called from code in this assembly. Outside
    ''' callers only receive finished instances through completion events.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        ' The base class keeps the error, the cancel flag and the caller's state token, and
        ' exposes them as Error, Cancelled and UserState. RaiseExceptionIfNecessary checks
        ' these later.
        MyBase.New(exception, cancelled, userState)
        ' The array reference is stored as given, not copied, so Result reads whatever the
        ' array holds at the moment the property is read.
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' Reading Result is the only way to get the text, and it throws instead of returning when
    ''' the call failed or was cancelled. To branch without an exception, test Error and
    ''' Cancelled first.
    ''' </summary>
    Public ReadOnly Property Result() As String
        Get
            ' Throws a TargetInvocationException wrapping Error when the call failed, or an
            ' InvalidOperationException when it was cancelled. Only when neither holds does
            ' the read go on to the cast.
            Me.RaiseExceptionIfNecessary
            ' A Nothing first element comes back as Nothing. With Option Strict Off, a
            ' non-string value is converted late-bound at run time rather than rejected when
            ' compiling.
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class XMLDataSetCompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Same single-answer layout as above: element 0 carries the DataSet the call returned.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' Uses the same guard-then-cast steps, but yields a DataSet. An element of another type
    ''' raises InvalidCastException here, inside the handler that reads Result.
    ''' </summary>
    Public ReadOnly Property Result() As Global.System.Data.DataSet
        Get
            Me.RaiseExceptionIfNecessary
            ' A reference cast does not clone, so every read returns the same DataSet
            ' instance. Edits made by one handler are seen by any later reader of this same
            ' event object.
            Return CType(Me.results(0),Global.System.Data.DataSet)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class XMLDataSet2CompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    ''' <summary>
    ''' Arguments arrive in the same order as every sibling class: results, then error, cancel
    ''' flag and user state.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' Shaped exactly like XMLDataSetCompletedEventArgs but a distinct type, so a handler
    ''' declared for one of them cannot be given the other.
    ''' </summary>
    Public ReadOnly Property Result() As Global.System.Data.DataSet
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Global.System.Data.DataSet)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class XMLDataSet41CompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' If the caller checked neither Error nor Cancelled, this is where a failed call surfaces.
    ''' Wrap the read in Try when the outcome is unknown.
    ''' </summary>
    Public ReadOnly Property Result() As Global.System.Data.DataSet
        Get
            Me.RaiseExceptionIfNecessary
            ' Nothing is returned unchanged, so callers must test for it before touching
            ' Tables.
            Return CType(Me.results(0),Global.System.Data.DataSet)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetEmplCompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' An empty answer and a missing one differ. A DataSet with no tables or rows comes back as
    ''' that object, while Nothing stays Nothing and fails on the first member access.
    ''' </summary>
    Public ReadOnly Property Result() As Global.System.Data.DataSet
        Get
            Me.RaiseExceptionIfNecessary
            ' The guard on the line above must stay first; reading results after a failure
            ' could find the array empty or unset and throw an unrelated exception.
            Return CType(Me.results(0),Global.System.Data.DataSet)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetEmpl2CompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' Same contract as GetEmplCompletedEventArgs.Result: it throws on error or cancel,
    ''' otherwise returns element 0 as a DataSet.
    ''' </summary>
    Public ReadOnly Property Result() As Global.System.Data.DataSet
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Global.System.Data.DataSet)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class UpdateEmplCompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' The answer here is read as a DataSet rather than a count, so callers look in its tables
    ''' for the outcome instead of expecting a number.
    ''' </summary>
    Public ReadOnly Property Result() As Global.System.Data.DataSet
        Get
            Me.RaiseExceptionIfNecessary
            ' Wrong element types raise InvalidCastException here, not at construction,
            ' because the constructor stores the array unchecked.
            Return CType(Me.results(0),Global.System.Data.DataSet)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class UpdateDACompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' Like the other DataSet results, this may be read many times; each read repeats the error
    ''' check and the cast and returns the same instance.
    ''' </summary>
    Public ReadOnly Property Result() As Global.System.Data.DataSet
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Global.System.Data.DataSet)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class BazaPostojiCompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' Unlike the DataSet classes, this Result yields a value type, so it can never return
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' Converting to Integer turns a Nothing element into 0, so a zero here cannot tell
            ' an empty answer from a real 0. Under late binding, a boxed string such as "3" is
            ' parsed to 3, and a non-numeric string throws InvalidCastException.
            Return CType(Me.results(0),Integer)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class obaviSQLkomanduCompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' Integer answer, read through the same guard as the other results.
    ''' </summary>
    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' Same conversion as BazaPostojiCompletedEventArgs.Result: Nothing becomes 0, and
            ' numeric strings are parsed at run time. Callers needing to tell a missing answer
            ' from zero must check Error first.
            Return CType(Me.results(0),Integer)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetEmpl3CompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' Another DataSet answer with the standard guard; the cancelled and failed cases both
    ''' throw rather than return.
    ''' </summary>
    Public ReadOnly Property Result() As Global.System.Data.DataSet
        Get
            Me.RaiseExceptionIfNecessary
            ' The returned DataSet is the one the call produced, not a copy, so handlers that
            ' bind it to controls share it.
            Return CType(Me.results(0),Global.System.Data.DataSet)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetFirmeCompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' Returns the DataSet from element 0 once the error and cancel checks pass.
    ''' </summary>
    Public ReadOnly Property Result() As Global.System.Data.DataSet
        Get
            Me.RaiseExceptionIfNecessary
            ' As in the other DataSet results, a Nothing element is passed through and a
            ' non-DataSet element throws InvalidCastException.
            Return CType(Me.results(0),Global.System.Data.DataSet)
        End Get
    End Property
End Class

<  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetEmpl4CompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As Global.System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' Last of the DataSet results, with the same rule: Result is usable only when Error is
    ''' Nothing and Cancelled is False.
    ''' </summary>
    Public ReadOnly Property Result() As Global.System.Data.DataSet
        Get
            Me.RaiseExceptionIfNecessary
            ' Each read re-runs the check above, so reading Result twice after a failure
            ' throws twice; it never caches the outcome.
            Return CType(Me.results(0),Global.System.Data.DataSet)
        End Get
    End Property
End Class
