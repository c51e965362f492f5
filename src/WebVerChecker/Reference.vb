' Calls remote SOAP operations over HTTP and turns each reply back into a typed .NET value. Each
' shown method of WebServicesVerChecker packs its arguments into an Object array in declared order
' and passes it with the operation name to the inherited Invoke. Invoke serializes the request,
' waits for the reply, and returns the reply values as an array whose first element the method
' casts to its return type. The delegates and event-argument classes describe asynchronous
' completion for a wider set of operation names. Each event-argument class keeps the raw reply
' array, and its Result first rethrows any failure or cancellation, then casts element 0.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebVerChecker
    
    ''' <summary>
    ''' Handler signature for a RunOneOne completion: sender is whatever raised the event, and e
    ''' exposes the reply as a String through RunOneOneCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub RunOneOneCompletedEventHandler(ByVal sender As Object, ByVal e As RunOneOneCompletedEventArgs)
    
    ''' <summary>
    ''' Carries the outcome of one asynchronous RunOneOne call. The base class keeps the exception,
    ''' the cancelled flag and the caller's user state, and this class adds only the raw reply
    ''' array. DebuggerStepThrough makes the debugger step over its members.
    ''' DesignerCategory("code") makes Visual Studio open the file in the code editor rather than a
    ''' designer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RunOneOneCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply values in order, where index 0 is the operation's return value and the only
        ''' element Result reads. The assignment keeps the same array object the constructor
        ''' received.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend limits construction to this assembly. The base constructor takes the error,
        ''' cancelled flag and user state, so those are in place before the results field is set.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:RunOneOne"/>.
        '</summary>
        Public ReadOnly Property Result() As String
            Get
                ' RaiseExceptionIfNecessary throws InvalidOperationException when Cancelled is
                ' True. Otherwise, when Error is not Nothing, it throws TargetInvocationException
                ' with Error as the inner exception. Because this check runs first, results(0) is
                ' indexed only for a call that neither failed nor was cancelled.
                Me.RaiseExceptionIfNecessary
                ' CType to String goes through Visual Basic conversion. A Nothing element yields
                ' Nothing, and a boxed non-string value is converted rather than rejected, for
                ' example an Integer 5 becomes "5".
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a RunOneOneS completion, whose event args expose the reply as an
    ''' Object array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub RunOneOneSCompletedEventHandler(ByVal sender As Object, ByVal e As RunOneOneSCompletedEventArgs)
    
    ''' <summary>
    ''' Same completion pattern as RunOneOneCompletedEventArgs, but Result returns Object().
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RunOneOneSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and only index 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The error, cancelled flag and user state go to the base class, and the reply array is
        ''' kept here as given.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:RunOneOneS"/>.
        '</summary>
        Public ReadOnly Property Result() As Object()
            Get
                ' Rethrows a cancellation or server/transport failure before the reply array is
                ' touched.
                Me.RaiseExceptionIfNecessary
                ' An array cast to Object() is a reference conversion. Nothing stays Nothing, and
                ' a String() also passes because arrays of reference types are covariant. A Byte()
                ' or a scalar in element 0 throws InvalidCastException.
                Return CType(Me.results(0),Object())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a CheckAndRun completion, whose event args expose a Boolean reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub CheckAndRunCompletedEventHandler(ByVal sender As Object, ByVal e As CheckAndRunCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for CheckAndRun, and Result converts element 0 to Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckAndRunCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and element 0 is the Boolean return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Built only inside this assembly, with the failure state going to the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:CheckAndRun"/>.
        '</summary>
        Public ReadOnly Property Result() As Boolean
            Get
                ' A cancelled or failed call throws here instead of yielding a default value.
                Me.RaiseExceptionIfNecessary
                ' CType(Nothing, Boolean) gives False, so an absent value reads the same as a real
                ' False. A string "True" would convert to True.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Delete completes with plain AsyncCompletedEventArgs, so the handler sees only Error,
    ''' Cancelled and UserState and gets no reply value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub DeleteCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' RunSql completion carries no reply value, only the base error, cancelled and user-state
    ''' fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub RunSqlCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' RunSqlFile completion likewise carries only the base fields and no reply value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub RunSqlFileCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for an IsExists completion, whose event args expose a Boolean reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub IsExistsCompletedEventHandler(ByVal sender As Object, ByVal e As IsExistsCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for IsExists, built on the same pattern as the other Boolean-result classes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class IsExistsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, where index 0 holds the Boolean return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The constructor hands error, cancelled and state to AsyncCompletedEventArgs before
        ''' storing the array.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:IsExists"/>.
        '</summary>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Failure or cancellation surfaces as an exception from the getter.
                Me.RaiseExceptionIfNecessary
                ' Nothing converts to False, matching CheckAndRunCompletedEventArgs.Result.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for an IsExistsMore completion, whose event args expose an Object array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub IsExistsMoreCompletedEventHandler(ByVal sender As Object, ByVal e As IsExistsMoreCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for IsExistsMore, where Result casts element 0 to Object().
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class IsExistsMoreCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and only index 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The base class receives the failure state, and this class keeps the reply array.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:IsExistsMore"/>.
        '</summary>
        Public ReadOnly Property Result() As Object()
            Get
                ' The getter rethrows before reading the array.
                Me.RaiseExceptionIfNecessary
                ' Reference cast: Nothing passes through, while a non-array element throws
                ' InvalidCastException.
                Return CType(Me.results(0),Object())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a GetDataRows completion, whose event args expose an Object array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetDataRowsCompletedEventHandler(ByVal sender As Object, ByVal e As GetDataRowsCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for GetDataRows, with Result typed as Object().
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDataRowsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, where index 0 is the return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Same constructor contract as every event-args class here: error, cancelled and state go
        ''' to the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:GetDataRows"/>.
        '</summary>
        Public ReadOnly Property Result() As Object()
            Get
                ' A cancelled call throws InvalidOperationException, and a failed one throws
                ' TargetInvocationException.
                Me.RaiseExceptionIfNecessary
                ' A String() reply still casts through array covariance, while a value-type array
                ' does not.
                Return CType(Me.results(0),Object())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' UpdateSql completion carries no reply value, only the base completion fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub UpdateSqlCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for a GetDataSet completion, whose event args expose a DataSet.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetDataSetCompletedEventHandler(ByVal sender As Object, ByVal e As GetDataSetCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for GetDataSet, where Result casts element 0 to System.Data.DataSet.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDataSetCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and index 0 holds the DataSet.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The failure state goes to the base class, and the array is stored as given.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:GetDataSet"/>.
        '</summary>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' Rethrow comes first, so a failed call never yields a partial DataSet.
                Me.RaiseExceptionIfNecessary
                ' Reference cast: Nothing stays Nothing, and a DataTable or any other type in
                ' element 0 throws InvalidCastException.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a GetAccessDset completion, the asynchronous counterpart of the
    ''' synchronous GetAccessDset below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetAccessDsetCompletedEventHandler(ByVal sender As Object, ByVal e As GetAccessDsetCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for GetAccessDset, where Result returns a DataSet as the synchronous method
    ''' does.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAccessDsetCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and index 0 is the DataSet.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The constructor follows the shared pattern of base failure state plus the kept reply
        ''' array.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:GetAccessDset"/>.
        '</summary>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' The getter throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' The same DataSet cast as the synchronous GetAccessDset, so both paths reject the
                ' same mismatched types.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a GetComDset completion, whose event args expose a DataSet.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetComDsetCompletedEventHandler(ByVal sender As Object, ByVal e As GetComDsetCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for GetComDset, with Result typed as DataSet.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetComDsetCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and only index 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Error, cancelled and state are handed to the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:GetComDset"/>.
        '</summary>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' Rethrows before touching the reply.
                Me.RaiseExceptionIfNecessary
                ' Reference cast to DataSet, where a mismatched type throws InvalidCastException.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a GetDataSetOne completion, whose event args expose a DataSet.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetDataSetOneCompletedEventHandler(ByVal sender As Object, ByVal e As GetDataSetOneCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for GetDataSetOne, where Result casts element 0 to DataSet.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDataSetOneCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, where index 0 is the return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Same constructor contract as the other DataSet-result classes.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:GetDataSetOne"/>.
        '</summary>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' Cancellation or error surfaces as an exception here.
                Me.RaiseExceptionIfNecessary
                ' Nothing in element 0 comes back as Nothing rather than an empty DataSet.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' UpdateDataTable completion carries no reply value, only the base completion fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub UpdateDataTableCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for a GetMore completion, whose event args expose a DataTable.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetMoreCompletedEventHandler(ByVal sender As Object, ByVal e As GetMoreCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for GetMore, where Result casts element 0 to System.Data.DataTable.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetMoreCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and index 0 holds the DataTable.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The failure state goes to the base class, and the reply array is stored here.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:GetMore"/>.
        '</summary>
        Public ReadOnly Property Result() As System.Data.DataTable
            Get
                ' Rethrows before reading the array.
                Me.RaiseExceptionIfNecessary
                ' A DataSet in element 0 would throw InvalidCastException, because DataTable and
                ' DataSet are unrelated types.
                Return CType(Me.results(0),System.Data.DataTable)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a GetDataTable completion, whose event args expose a DataTable.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetDataTableCompletedEventHandler(ByVal sender As Object, ByVal e As GetDataTableCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for GetDataTable, typed the same as GetMoreCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDataTableCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and only index 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Built inside this assembly with error, cancelled and state passed to the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:GetDataTable"/>.
        '</summary>
        Public ReadOnly Property Result() As System.Data.DataTable
            Get
                ' A failed or cancelled call throws instead of returning.
                Me.RaiseExceptionIfNecessary
                ' Reference cast, where Nothing stays Nothing.
                Return CType(Me.results(0),System.Data.DataTable)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a DownloadFileBybyte completion, whose event args expose a Byte array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub DownloadFileBybyteCompletedEventHandler(ByVal sender As Object, ByVal e As DownloadFileBybyteCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for DownloadFileBybyte, the asynchronous counterpart of the synchronous
    ''' method below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DownloadFileBybyteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and index 0 holds the decoded bytes.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The base class gets the failure state, and this class keeps the reply array.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:DownloadFileBybyte"/>.
        '</summary>
        Public ReadOnly Property Result() As Byte()
            Get
                ' Rethrows before the byte array is read.
                Me.RaiseExceptionIfNecessary
                ' Reference cast to Byte(). An Object() or String() in element 0 throws
                ' InvalidCastException, because covariance does not apply to value-type arrays.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a VerCheck completion, whose event args expose a Byte array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub VerCheckCompletedEventHandler(ByVal sender As Object, ByVal e As VerCheckCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for VerCheck, where Result matches the synchronous VerCheck return type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class VerCheckCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and index 0 is the returned bytes.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Same constructor contract as DownloadFileBybyteCompletedEventArgs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:VerCheck"/>.
        '</summary>
        Public ReadOnly Property Result() As Byte()
            Get
                ' A cancelled or failed VerCheck throws here.
                Me.RaiseExceptionIfNecessary
                ' The same Byte() cast as the synchronous VerCheck.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Insert completion carries no reply value, only the base completion fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub InsertCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' RunSqlScript completion carries no reply value, only the base completion fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub RunSqlScriptCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for test, with a String Result. In Visual Basic the declaration order does
    ''' not matter, so the class can precede its delegate below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class testCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and index 0 holds the string.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Error, cancelled and state go to the base class, and the reply array is stored.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:test"/>.
        '</summary>
        Public ReadOnly Property Result() As String
            Get
                ' Rethrows before reading the reply.
                Me.RaiseExceptionIfNecessary
                ' The same String conversion as the synchronous test method, where Nothing stays
                ' Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a test completion, using testCompletedEventArgs defined above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub testCompletedEventHandler(ByVal sender As Object, ByVal e As testCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for a FileLength completion, whose event args expose a Long.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub FileLengthCompletedEventHandler(ByVal sender As Object, ByVal e As FileLengthCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for FileLength, where Result converts element 0 to Long.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class FileLengthCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and index 0 holds the Long.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The constructor follows the shared pattern of base failure state plus the kept reply
        ''' array.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:FileLength"/>.
        '</summary>
        Public ReadOnly Property Result() As Long
            Get
                ' A failed call throws here rather than returning 0.
                Me.RaiseExceptionIfNecessary
                ' CType(Nothing, Long) gives 0, so an absent value reads as length 0. A string
                ' "42" would convert to 42.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a SendIp completion, whose event args expose a String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub SendIpCompletedEventHandler(ByVal sender As Object, ByVal e As SendIpCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for SendIp, with a String Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SendIpCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and only index 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Error, cancelled and state are passed to the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:SendIp"/>.
        '</summary>
        Public ReadOnly Property Result() As String
            Get
                ' Rethrows a cancellation or failure first.
                Me.RaiseExceptionIfNecessary
                ' Nothing stays Nothing, and other values go through Visual Basic string
                ' conversion.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a GetDbString completion, whose event args expose a String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetDbStringCompletedEventHandler(ByVal sender As Object, ByVal e As GetDbStringCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for GetDbString, with a String Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDbStringCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, where index 0 is the return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Same constructor contract as the other String-result classes.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:GetDbString"/>.
        '</summary>
        Public ReadOnly Property Result() As String
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' String conversion, where Nothing passes through unchanged.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a ServerDate completion, whose event args expose a String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub ServerDateCompletedEventHandler(ByVal sender As Object, ByVal e As ServerDateCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for ServerDate. Result is a String, so no date parsing happens on this side.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ServerDateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and index 0 holds the text.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The base class receives error, cancelled and state.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:ServerDate"/>.
        '</summary>
        Public ReadOnly Property Result() As String
            Get
                ' Rethrows before reading the reply.
                Me.RaiseExceptionIfNecessary
                ' The reply text is returned as is, and any interpretation is left to the caller.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for a ServerTime completion, whose event args expose a String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub ServerTimeCompletedEventHandler(ByVal sender As Object, ByVal e As ServerTimeCompletedEventArgs)
    
    ''' <summary>
    ''' Completion args for ServerTime. The String Result is not parsed into a time value here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ServerTimeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array, and only index 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Same constructor contract as ServerDateCompletedEventArgs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '<summary>
        'Получает ответ на любой вызов веб-службы XML, сделанный против метода <see cref="M:ServerTime"/>.
        '</summary>
        Public ReadOnly Property Result() As String
            Get
                ' A cancelled or failed call throws InvalidOperationException or
                ' TargetInvocationException here.
                Me.RaiseExceptionIfNecessary
                ' String conversion, where Nothing stays Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The proxy of the update web service WebServicesVerChecker.asmx; callers set Url.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WebServicesVerCheckerSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WebServicesVerChecker
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Fixes the SOAPAction header and the message shape. Literal use with the Wrapped style
        ''' puts one element named after the operation in the body, with one child element per
        ''' argument in declared order. The reply is unwrapped the same way.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/test", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function test() As String
            ' New Object(-1) {} is a zero-length array, so test sends an empty wrapper element.
            ' Invoke finds this method by the name "test", so the string must stay equal to the
            ' method name. The call blocks until a reply arrives or an exception is thrown, such
            ' as SoapException for a server fault.
            Dim results() As Object = Me.Invoke("test", New Object(-1) {})
            ' Element 0 of the reply array is the return value, and the String conversion leaves
            ' Nothing as Nothing.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The base64Binary mapping sends Bytes as base64 text inside its element and decodes the
        ''' returned element back into a Byte array. For example, 3 bytes travel as 4 characters.
        ''' sOther is serialized as a list of child elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/VerCheck", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function VerCheck(ByVal sKey As String, ByVal sNo1 As String, ByVal sMarketId As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Bytes() As Byte, ByVal sGateWay As String, ByVal sOther() As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Invoke maps array entries to parameters by position, so this order must match the
            ' parameter list exactly.
            Dim results() As Object = Me.Invoke("VerCheck", New Object() {sKey, sNo1, sMarketId, Bytes, sGateWay, sOther})
            ' The returned value is already a Byte array after decoding, so the cast is a
            ' reference conversion.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Takes two strings and returns a Long, with no client-side checks on either argument.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FileLength", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FileLength(ByVal sBz As String, ByVal sFile As String) As Long
            ' Arguments go in declared order, sBz first and then sFile.
            Dim results() As Object = Me.Invoke("FileLength", New Object() {sBz, sFile})
            ' The reply is deserialized as Long, so the cast unboxes it. A reply that came back as
            ' Nothing would read as 0.
            Return CType(results(0),Long)
        End Function
        
        ''' <summary>
        ''' buffer and n are sent as Long values exactly as passed. Nothing here checks their range
        ''' or relation to FileLength.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DownloadFileBybyte", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DownloadFileBybyte(ByVal sBz As String, ByVal sFile As String, ByVal buffer As Long, ByVal n As Long) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Four arguments in declared order, matched by position in the wrapped request.
            Dim results() As Object = Me.Invoke("DownloadFileBybyte", New Object() {sBz, sFile, buffer, n})
            ' The whole decoded reply is held in one Byte array in memory, so its size equals the
            ' bytes the server returned for this call.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Sends two independent string arrays. The client does not compare their lengths or pair
        ''' their entries.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAccessDset", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAccessDset(ByVal sSql() As String, ByVal sTableName() As String) As System.Data.DataSet
            ' Argument order matters: sSql must precede sTableName to match the wrapped request.
            Dim results() As Object = Me.Invoke("GetAccessDset", New Object() {sSql, sTableName})
            ' Reference cast to DataSet. Nothing stays Nothing, and any other deserialized type
            ' throws InvalidCastException.
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
End Namespace
