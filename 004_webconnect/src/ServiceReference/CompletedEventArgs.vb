Option Strict On
Option Explicit On

Namespace ServiceReference
    'The outcomes that contentwebconnectSoapClient's Completed events carry: Result is the operation's reply.

    Public Class CompletedEventArgs(Of T)
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the raw reply values passed in by the asynchronous call; only the first element is
        ''' ever read, by Result.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Hands the error, the cancel flag and the user state to AsyncCompletedEventArgs, so that
        ''' its checks run before Result gives out a reply.
        ''' </summary>
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As T
            Get
                ' AsyncCompletedEventArgs throws here when the call was cancelled
                ' (InvalidOperationException) or failed (TargetInvocationException wrapping
                ' Error), so a caller never reads a reply that did not arrive.
                MyBase.RaiseExceptionIfNecessary()
                ' Casts the first reply value to T; a null or empty results array, or a value of
                ' another type, throws here instead of returning Nothing.
                Return CType(Me.results(0), T)
            End Get
        End Property
    End Class

    Partial Public Class getSearchResultsCompletedEventArgs
        Inherits CompletedEventArgs(Of System.Data.DataTable)

        ''' <summary>
        ''' Fixes T to DataTable, so Result returns the reply as a table; the constructor forwards
        ''' its arguments unchanged, as the other subclasses below do.
        ''' </summary>
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Partial Public Class getlatestResultsCompletedEventArgs
        Inherits CompletedEventArgs(Of System.Data.DataTable)

        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Partial Public Class getDemoModelsCompletedEventArgs
        Inherits CompletedEventArgs(Of System.Data.DataTable)

        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Partial Public Class getSearchKeywordsCompletedEventArgs
        Inherits CompletedEventArgs(Of System.Data.DataTable)

        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Partial Public Class getSearchManufacturersCompletedEventArgs
        Inherits CompletedEventArgs(Of System.Data.DataTable)

        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Partial Public Class getModelNotesCompletedEventArgs
        Inherits CompletedEventArgs(Of System.Data.DataTable)

        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Partial Public Class getModelDocumentsCompletedEventArgs
        Inherits CompletedEventArgs(Of System.Data.DataTable)

        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Partial Public Class validateUserCompletedEventArgs
        Inherits CompletedEventArgs(Of Object())

        ''' <summary>
        ''' Unlike the other subclasses, T is an Object array here, so Result returns the reply
        ''' array itself rather than a table.
        ''' </summary>
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Partial Public Class createContentReportCompletedEventArgs
        Inherits CompletedEventArgs(Of System.Data.DataTable)

        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

End Namespace
