Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace RuleUsageLoggingWebService
    
    ''' <summary>
    ''' Signature for handlers of the InsertDatabaseAndStats completion; e carries either the
    ''' integer Result or the Error or cancellation that took its place.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub InsertDatabaseAndStatsCompletedEventHandler(ByVal sender As Object, ByVal e As InsertDatabaseAndStatsCompletedEventArgs)
    
    ''' <summary>
    ''' Carries the outcome of one asynchronous call: Error, Cancelled and UserState come from the
    ''' base class, and this class adds only the typed Result. DebuggerStepThrough makes the
    ''' debugger step over its members, and the code designer category keeps it opening as code
    ''' rather than in a visual designer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class InsertDatabaseAndStatsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Values returned by the call, in order; only element 0 is ever read, as the single return
        ''' value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly creates it; results may be Nothing or empty when
        ''' exception is set, because Result throws before indexing in that case.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws before any value is read: a TargetInvocationException wrapping Error if
                ' Error is set, otherwise an InvalidOperationException if Cancelled is True.
                Me.RaiseExceptionIfNecessary
                ' CType from Object to Integer converts rather than casts: a Nothing element gives
                ' 0, a numeric string is parsed, and anything that can't convert throws
                ' InvalidCastException.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' A separate delegate type from the other handlers even though the shape matches; .NET
    ''' delegate types with identical signatures still don't convert to one another.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub InsertDatabaseAndRuleUsageCompletedEventHandler(ByVal sender As Object, ByVal e As InsertDatabaseAndRuleUsageCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class InsertDatabaseAndRuleUsageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class keeps userState untouched, so a caller with several calls in flight
            ' can tell from it which one finished.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' Reading Result after a failure rethrows here, so a handler that must not throw
                ' should check Error and Cancelled first.
                Me.RaiseExceptionIfNecessary
                ' With results {42}, Result is 42; with {Nothing}, it is 0, which can't be told
                ' apart from a real 0.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub InsertSingleRuleUsageRecordFromSQLAuditorCompletedEventHandler(ByVal sender As Object, ByVal e As InsertSingleRuleUsageRecordFromSQLAuditorCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class InsertSingleRuleUsageRecordFromSQLAuditorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the caller's array by reference, not a copy, so later changes to that array show
        ''' through Result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Elements beyond index 0 are ignored; an empty array throws
                ' IndexOutOfRangeException, but only on a call that neither failed nor was
                ' cancelled.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub InsertSingleRuleUsageRecordFromSQLAuditorWithCYVETOContactCompletedEventHandler(ByVal sender As Object, ByVal e As InsertSingleRuleUsageRecordFromSQLAuditorWithCYVETOContactCompletedEventArgs)
    
    ''' <summary>
    ''' Same outcome shape as the other insert calls: success yields an Integer, and failure yields
    ''' an exception from Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class InsertSingleRuleUsageRecordFromSQLAuditorWithCYVETOContactCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' Result may be read many times; each read repeats this check and, for a failed
                ' call, throws again.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub InsertSingleRuleUsageRecordFromWebsiteCompletedEventHandler(ByVal sender As Object, ByVal e As InsertSingleRuleUsageRecordFromWebsiteCompletedEventArgs)
    
    ''' <summary>
    ''' Outcome of InsertSingleRuleUsageRecordFromWebsite; only the event args type differs from the
    ''' SQLAuditor variant, and the Result logic is the same.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class InsertSingleRuleUsageRecordFromWebsiteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Result is ReadOnly with no setter, so one handler can't replace the value that
                ' other handlers of the same event will read.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub GetRuleAnalysisDataSetCompletedEventHandler(ByVal sender As Object, ByVal e As GetRuleAnalysisDataSetCompletedEventArgs)
    
    ''' <summary>
    ''' Outcome of GetRuleAnalysisDataSet, whose Result is a RuleAnalysisDataSet instead of an
    ''' Integer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetRuleAnalysisDataSetCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As RuleAnalysisDataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' For a DataSet type, CType only casts: a Nothing element stays Nothing, the same
                ' instance comes back on every read so a handler's edits are seen by later
                ' readers, and an object of another type throws InvalidCastException.
                Return CType(Me.results(0),RuleAnalysisDataSet)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub GetRuleAnalysisDataSetWithContactIDCompletedEventHandler(ByVal sender As Object, ByVal e As GetRuleAnalysisDataSetWithContactIDCompletedEventArgs)
    
    ''' <summary>
    ''' Outcome of GetRuleAnalysisDataSetWithContactID; its Result type is RuleAnalysis_V2_DataSet,
    ''' not RuleAnalysisDataSet.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetRuleAnalysisDataSetWithContactIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As RuleAnalysis_V2_DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' The two rule analysis DataSet types aren't interchangeable: handing this class a
                ' RuleAnalysisDataSet would make this cast throw InvalidCastException.
                Return CType(Me.results(0),RuleAnalysis_V2_DataSet)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub GetRuleAgreementStatDataSetCompletedEventHandler(ByVal sender As Object, ByVal e As GetRuleAgreementStatDataSetCompletedEventArgs)
    
    ''' <summary>
    ''' Outcome of GetRuleAgreementStatDataSet; Result is a RuleAgreementDataSet.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetRuleAgreementStatDataSetCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As RuleAgreementDataSet
            Get
                ' Cancelled is checked only after Error, so a call that both failed and was
                ' cancelled reports the error.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),RuleAgreementDataSet)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub UpdateRuleUsageTableCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateRuleUsageTableCompletedEventArgs)
    
    ''' <summary>
    ''' Outcome of UpdateRuleUsageTable, returning a single Integer in Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateRuleUsageTableCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' As with the other Integer results, 0 here may mean either a returned 0 or a
                ' Nothing element.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub UpdateRuleUsageCountTableCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateRuleUsageCountTableCompletedEventArgs)
    
    ''' <summary>
    ''' Outcome of UpdateRuleUsageCountTable; its layout matches
    ''' UpdateRuleUsageTableCompletedEventArgs, but the types stay distinct so each completed event
    ''' has its own args.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateRuleUsageCountTableCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' Result doesn't cache: each read converts element 0 again, which for an Integer
                ' gives the same value every time.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for GetWhoVotedTableForSQLAuditor; its Result is a RuleUsageDataTable nested in
    ''' RuleUsageDataSet rather than a whole DataSet.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub GetWhoVotedTableForSQLAuditorCompletedEventHandler(ByVal sender As Object, ByVal e As GetWhoVotedTableForSQLAuditorCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetWhoVotedTableForSQLAuditorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As RuleUsageDataSet.RuleUsageDataTable
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing element returns Nothing, so a handler should test for it before
                ' reading rows.
                Return CType(Me.results(0),RuleUsageDataSet.RuleUsageDataTable)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same Result type as the SQLAuditor variant, so one routine taking a RuleUsageDataTable can
    ''' serve both handlers, though the delegates themselves can't be swapped.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub GetWhoVotedTableForWebsiteCompletedEventHandler(ByVal sender As Object, ByVal e As GetWhoVotedTableForWebsiteCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetWhoVotedTableForWebsiteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array is kept as given; Result reads it only after the base class has ruled out
            ' error and cancellation.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As RuleUsageDataSet.RuleUsageDataTable
            Get
                Me.RaiseExceptionIfNecessary
                ' Cast, not conversion: the returned table is the instance the call produced,
                ' shared by every reader of Result.
                Return CType(Me.results(0),RuleUsageDataSet.RuleUsageDataTable)
            End Get
        End Property
    End Class
    
End Namespace
