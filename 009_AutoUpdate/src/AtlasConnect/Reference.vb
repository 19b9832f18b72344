' Carries the data types a SOAP client proxy exchanges with the AtlasConnect service: two enums
' written into XML by member name, and, for each asynchronous operation that returns values, an
' args class handed to that operation's Completed handler. Each args class keeps the untyped
' results array it is given and exposes typed read-only properties that read fixed positions in
' it. Each property calls RaiseExceptionIfNecessary first, so a failed or cancelled call surfaces
' as an exception instead of data. The delegates pair every operation with its args type;
' WriteToEventLog and WriteFile use the base AsyncCompletedEventArgs because they report only
' completion. All constructors are Friend, so only code in this assembly creates these objects.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AtlasConnect
    
    ''' <summary>
    ''' A separate type from System.IO.FileMode with the same member names, numbered by declaration
    ''' order from CreateNew = 0 to Append = 5, while System.IO.FileMode starts at CreateNew = 1. An
    ''' integer cast between them shifts every value by one (Open, 2 here, becomes Create), so
    ''' conversion has to go by name. EventLogEntryType below likewise runs from Error = 0 to
    ''' FailureAudit = 4, unlike the 1, 2, 4, 8, 16 of System.Diagnostics, and inside this namespace
    ''' its name wins over the imported one.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.Serializable(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/AtlasConnect/Service1")>  _
    Public Enum FileMode
        
        '''<remarks/>
        CreateNew
        
        '''<remarks/>
        Create
        
        '''<remarks/>
        Open
        
        '''<remarks/>
        OpenOrCreate
        
        '''<remarks/>
        Truncate
        
        '''<remarks/>
        Append
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.Serializable(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/AtlasConnect/Service1")>  _
    Public Enum EventLogEntryType
        
        '''<remarks/>
        [Error]
        
        '''<remarks/>
        Warning
        
        '''<remarks/>
        Information
        
        '''<remarks/>
        SuccessAudit
        
        '''<remarks/>
        FailureAudit
    End Enum
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class WriteFileHashCheckCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Positional return values in the order the web method produced them; only slot 0, the
        ''' Boolean outcome, is read here.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Hands the error, cancel flag and caller token to the base class, which backs Error,
        ''' Cancelled and UserState; results may be Nothing after a failure because the getter
        ''' throws before it indexes.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the caller's array reference itself, so any later change to that array shows
            ' through Result.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As Boolean
            Get
                ' Throws TargetInvocationException wrapping Error when the call failed, or
                ' InvalidOperationException when it was cancelled; only a successful call reaches
                ' the indexing below.
                Me.RaiseExceptionIfNecessary
                ' CType from Object to Boolean unboxes True to True, and a Nothing element becomes
                ' False rather than throwing, so False alone does not tell a negative answer from
                ' an empty slot.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class GetFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Three slots: 0 holds the Boolean outcome, 1 the byte array, 2 the Long read as
        ''' RemoteFileSize; each property below is tied to one index, so the layout must not change.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The same shape as every args class here; all three typed values come from this one
        ''' array.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Reading Result on a failed call throws, so a handler should check Error or
                ' Cancelled before touching any property here.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property array As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns the slot 1 reference unchanged; a Nothing element comes back as Nothing,
                ' not as an empty array.
                Return CType(Me.results(1),Byte())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property RemoteFileSize As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' With results {True, bytes, 4096L} this returns 4096; CType also widens a boxed
                ' Integer in this slot to Long instead of failing.
                Return CType(Me.results(2),Long)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class ArchiveFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Single slot holding the Boolean returned by ArchiveFile.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Kept as given; Result is its only reader.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Same conversion as the other Boolean results: a Nothing element reads as False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class GetFileHashCheckCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Single slot holding the Boolean outcome of the hash check.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stored without validation; the slot count is only checked when Result indexes it.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Index 0 matches the single return value; reading it on a cancelled call raises
                ' InvalidOperationException instead.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class OutboxDirectoryListingCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Single slot holding a System.Data.DataSet that is passed through as an object reference.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The DataSet is not cloned; handlers that change its tables change the instance
            ' others may hold.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' A plain reference cast: a DataSet or Nothing passes through, and any other
                ' object type throws InvalidCastException.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class GetroleCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Single slot holding the Boolean returned by Getrole.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The base constructor runs first, so Error and Cancelled are set before results is
            ' assigned.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Same guarded Boolean read as the other args classes.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class ParseUserFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Single slot holding the DataSet returned by ParseUserFile.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array is shared with the caller.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' Nothing in this slot returns Nothing, so a handler must test for it before
                ' reading tables.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class ConfirmPushCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Single slot holding the Boolean outcome of ConfirmPush.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Kept for the guarded read in Result.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing element reads as False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class ConfirmPullCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Single slot holding the Boolean outcome of ConfirmPull.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Shares the caller's array.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Guarded by RaiseExceptionIfNecessary like every other result property.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class getDriveCapacityCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Single slot holding an unsigned 64-bit value.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stored as given.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As ULong
            Get
                Me.RaiseExceptionIfNecessary
                ' CType converts numerically: a boxed 1024UL returns 1024, a boxed Integer 1024 is
                ' widened to the same value, and a negative number throws OverflowException
                ' because ULong has no negatives.
                Return CType(Me.results(0),ULong)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class GetVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Single slot holding the String returned by GetVersion.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array is shared with the caller.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As String
            Get
                Me.RaiseExceptionIfNecessary
                ' CType leaves Nothing as Nothing and turns a non-string value such as a number
                ' into its string form, so handlers comparing versions must allow for Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Partial Public Class AutoUpdateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Two slots, like GetFile without a size: 0 holds the Boolean outcome and 1 the byte
        ''' array.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Both properties below read from this one array.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing element reads as False, the same as an explicit False from the
                ' service.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property array As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns the slot 1 reference unchanged; a handler should check Result and that
                ' this is not Nothing before using the bytes.
                Return CType(Me.results(1),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub WriteFileHashCheckCompletedEventHandler(ByVal sender As Object, ByVal e As WriteFileHashCheckCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub WriteToEventLogCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub WriteFileCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub ArchiveFileCompletedEventHandler(ByVal sender As Object, ByVal e As ArchiveFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetFileHashCheckCompletedEventHandler(ByVal sender As Object, ByVal e As GetFileHashCheckCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub OutboxDirectoryListingCompletedEventHandler(ByVal sender As Object, ByVal e As OutboxDirectoryListingCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetroleCompletedEventHandler(ByVal sender As Object, ByVal e As GetroleCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub ParseUserFileCompletedEventHandler(ByVal sender As Object, ByVal e As ParseUserFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub ConfirmPushCompletedEventHandler(ByVal sender As Object, ByVal e As ConfirmPushCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub ConfirmPullCompletedEventHandler(ByVal sender As Object, ByVal e As ConfirmPullCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub getDriveCapacityCompletedEventHandler(ByVal sender As Object, ByVal e As getDriveCapacityCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetVersionCompletedEventHandler(ByVal sender As Object, ByVal e As GetVersionCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub AutoUpdateCompletedEventHandler(ByVal sender As Object, ByVal e As AutoUpdateCompletedEventArgs)
    
End Namespace
