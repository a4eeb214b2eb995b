' Defines the completion callbacks and event-argument types for an asynchronous web-service
' client. When a call finishes, its handler receives the sender and an args object. Each args
' class holds the call's results as an object array, and its base AsyncCompletedEventArgs holds
' any exception, the cancellation flag and the caller's user state. Every typed property first
' calls RaiseExceptionIfNecessary and then casts one fixed array slot. So the order in which the
' constructing code fills the array must match the slot indexes used here, or values come back
' under the wrong property or fail to convert.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace NearestWebService
    
    ''' <summary>
    ''' Each completion delegate is paired with the args class that shares its name stem. The one
    ''' for UpdateCustomerTotals takes the base AsyncCompletedEventArgs directly, so a handler for
    ''' it has no result properties and can only inspect Error, Cancelled and UserState.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub AddOrUpdateEntryCompletedEventHandler(ByVal sender As Object, ByVal e As AddOrUpdateEntryCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub RemoveAllFromListCompletedEventHandler(ByVal sender As Object, ByVal e As RemoveAllFromListCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub UpdateCustomerTotalsCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub RemoveEntryFromListCompletedEventHandler(ByVal sender As Object, ByVal e As RemoveEntryFromListCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub GetListCountCompletedEventHandler(ByVal sender As Object, ByVal e As GetListCountCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub GetAllInListCompletedEventHandler(ByVal sender As Object, ByVal e As GetAllInListCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub GetListRecordWithTemplateCompletedEventHandler(ByVal sender As Object, ByVal e As GetListRecordWithTemplateCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub GetTemplateCompletedEventHandler(ByVal sender As Object, ByVal e As GetTemplateCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub SetTempateCompletedEventHandler(ByVal sender As Object, ByVal e As SetTempateCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub GetEntryFromListCompletedEventHandler(ByVal sender As Object, ByVal e As GetEntryFromListCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub SetTempateWithGoogleDetailsCompletedEventHandler(ByVal sender As Object, ByVal e As SetTempateWithGoogleDetailsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub GetNearestToPostCodeTemplateCompletedEventHandler(ByVal sender As Object, ByVal e As GetNearestToPostCodeTemplateCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub GetNearestToPostCodeTemplateAndMapCompletedEventHandler(ByVal sender As Object, ByVal e As GetNearestToPostCodeTemplateAndMapCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub GetNearestToPostCodeXMLCompletedEventHandler(ByVal sender As Object, ByVal e As GetNearestToPostCodeXMLCompletedEventArgs)
    
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RemoveAllFromListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Positional results: slot 0 is read as the Boolean Result and slot 1 as the String
        ''' ErrorDesc, so the array needs at least two elements for both properties to work.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in the same assembly can create these args. The exception,
        ''' cancellation flag and user state go to the base class, which is what
        ''' RaiseExceptionIfNecessary later consults.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Only the array reference is stored, not a copy, so any later change to that array's
            ' elements by its creator would show through these properties.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' If Error is set, RaiseExceptionIfNecessary throws a TargetInvocationException
                ' wrapping it; if Cancelled is true, it throws an InvalidOperationException.
                ' Handlers should therefore check e.Error and e.Cancelled before touching any
                ' result property.
                Me.RaiseExceptionIfNecessary
                ' CType from an Object holding Nothing to Boolean yields False. An empty slot 0 is
                ' therefore indistinguishable from an explicit False result.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                ' Each property repeats the guard on its own, so reading ErrorDesc from a failed
                ' call throws even if the handler never reads Result.
                Me.RaiseExceptionIfNecessary
                ' A Nothing slot casts to a Nothing String. If the array has only one element,
                ' this line throws IndexOutOfRangeException, and if the array itself is Nothing it
                ' throws NullReferenceException.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RemoveEntryFromListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same two-slot layout as the other Boolean-plus-String args: slot 0 is Result and slot 1
        ''' is ErrorDesc.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The base constructor has already run, so the exception and cancellation state are
            ' set before the results are attached.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' The conversion uses Visual Basic rules rather than a strict unbox, so a boxed
                ' Boolean passes straight through and a numeric 0 in the slot would become False.
                ' A value with no Boolean conversion raises InvalidCastException.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Reading slot 1 requires the array to have length of at least 2; the guard above
                ' runs first, so a failed call reports its own exception rather than an index
                ' error.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetListCountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Three slots: 0 is the Long Result, 1 is the String ErrorDesc and 2 is the Long
        ''' YourCurrentLimit.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' CType to Long widens a boxed Integer or Short without loss. For example, a boxed
                ' Integer 42 in slot 0 returns 42L, and Nothing returns 0.
                Return CType(Me.results(0),Long)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Same guard-then-cast pattern; slot 1 is shared in meaning with the ErrorDesc of
                ' every other args class in this namespace.
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property YourCurrentLimit() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 2 is the last slot read, so the array must hold at least three elements. A
                ' two-element array makes this property throw IndexOutOfRangeException while
                ' Result and ErrorDesc still work.
                Return CType(Me.results(2),Long)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AddOrUpdateEntryCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same Boolean Result and String ErrorDesc layout as the other two-slot args, indexed 0
        ''' and 1.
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
                ' As elsewhere, Nothing in slot 0 reads as False after the exception guard passes.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 1 becomes a Nothing String when empty, so callers comparing it should allow
                ' for Nothing as well as an empty string.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAllInListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Three String slots: 0 is Result, 1 is ErrorDesc and 2 is ExtraParameters. None of them
        ''' is converted beyond the String cast.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' A non-String value in slot 0 is converted with Visual Basic string rules, so a
                ' boxed number would come back as its text form rather than throwing.
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ExtraParameters() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 2 requires an array of length 3 or more. With exactly two elements, only
                ' this property fails.
                Return CType(Me.results(2),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetListRecordWithTemplateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Layout: 0 is the String Result, 1 is the String ErrorDesc and 2 is the Long YourID. This
        ''' matches GetEntryFromListCompletedEventArgs slot for slot.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Guard first, then the String cast of slot 0; Nothing stays Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property YourID() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' CType(Nothing, Long) gives 0, so an empty slot 2 yields YourID = 0 rather than
                ' an exception.
                Return CType(Me.results(2),Long)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetTemplateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The widest layout in the file, with 20 slots indexed 0 to 19. Slot 0 is the Boolean
        ''' Result, 1 to 6 are Strings (ErrorDesc, the three templates, NextPageURL,
        ''' MapIconsLocation), 7 to 10 are Integers (the four pin settings), and 11 to 19 are
        ''' Strings. The array must therefore have length 20 for every property to be readable.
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
                ' Only Result is Boolean here; every later slot is String or Integer, so inserting
                ' a slot would shift all indexes after it.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property HeaderTemplate() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slots 2, 3 and 4 hold HeaderTemplate, DetailsTemplate and FooterTemplate, so
                ' these three must stay in that order within the array.
                Return CType(Me.results(2),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property DetailsTemplate() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(3),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property FooterTemplate() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(4),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property NextPageURL() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' NextPageURL reads slot 5 and MapIconsLocation reads slot 6, closing the first
                ' run of String slots that began at ErrorDesc.
                Return CType(Me.results(5),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property MapIconsLocation() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(6),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ShowTargetPin() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' The first Integer slot. CType turns Nothing into 0, and a boxed Long outside the
                ' Integer range would raise OverflowException instead of being truncated.
                Return CType(Me.results(7),Integer)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ShowShadowOnPins() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 8 is the second of four consecutive Integer slots (7 to 10), each read
                ' independently with its own guard.
                Return CType(Me.results(8),Integer)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property UseNumberedPins() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 9; like the other pin settings, an empty slot reads as 0.
                Return CType(Me.results(9),Integer)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property UseTypeFilterPins() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 10 is the last Integer slot; from slot 11 onward every value is read as a
                ' String.
                Return CType(Me.results(10),Integer)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property MapTargetPin_Details() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 11 starts the run of pin and map-tab Strings that continues through slot
                ' 19.
                Return CType(Me.results(11),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property Target_PinIcon_Details() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 12.
                Return CType(Me.results(12),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property Included_PinIcon_Details() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 13.
                Return CType(Me.results(13),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property FilteredOut_PinIcon_Details() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 14.
                Return CType(Me.results(14),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property MapTabTemplate1() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' The four map-tab templates occupy slots 15 to 18. MapTabTemplate1 is slot 15, so
                ' for example MapTabTemplate3 reads slot 17 and needs an array of at least 18
                ' elements.
                Return CType(Me.results(15),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property MapTabTemplate2() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 16, between the first and third map-tab templates.
                Return CType(Me.results(16),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property MapTabTemplate3() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 17.
                Return CType(Me.results(17),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property MapTabTemplate4() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 18, the last map-tab template.
                Return CType(Me.results(18),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ExtraFlags() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 19 is the highest index read in the file. A 19-element array lets every
                ' other property here succeed while this one throws IndexOutOfRangeException.
                Return CType(Me.results(19),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SetTempateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Two slots: 0 is the Boolean Result and 1 is the String ErrorDesc, the same as the other
        ''' Boolean-returning args.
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
                ' Returns False both for an explicit False and for a Nothing slot, once the
                ' exception guard has passed.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 1 cast to String; a Nothing value is returned as Nothing.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetEntryFromListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Layout: 0 is the String Result, 1 is the String ErrorDesc and 2 is the Long YourID. This
        ''' is identical to GetListRecordWithTemplateCompletedEventArgs, so shared handling code
        ''' could read both the same way.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Guard, then the String cast of slot 0.
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property YourID() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' An empty slot 2 reads as 0; a boxed Integer widens to Long unchanged.
                Return CType(Me.results(2),Long)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SetTempateWithGoogleDetailsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same two-slot Boolean-plus-String layout as SetTempateCompletedEventArgs, at indexes 0
        ''' and 1.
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
                ' Nothing in slot 0 becomes False, as in the other Boolean Result properties.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 1 needs an array length of at least 2.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetNearestToPostCodeTemplateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Layout: 0 is the String Result, 1 is the String ErrorDesc and 2 is the Integer
        ''' ReturnedNumberOfRecords.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Guard, then the String cast of slot 0; Nothing passes through as Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ReturnedNumberOfRecords() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' CType to Integer gives 0 for Nothing. A boxed Long above Integer.MaxValue, for
                ' example 3000000000, would throw OverflowException here.
                Return CType(Me.results(2),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetNearestToPostCodeTemplateAndMapCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Four slots: 0 is the String Result, 1 is the String ErrorDesc, 2 is the Long
        ''' ReturnedNumberOfRecords and 3 is the String GoogleMapCode. Unlike its two sibling args,
        ''' the record count here is read as Long.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Same guard-then-cast as the other String Result properties.
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ReturnedNumberOfRecords() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' Read as Long, so a boxed Integer 25 in slot 2 returns 25L without overflow risk,
                ' and Nothing returns 0.
                Return CType(Me.results(2),Long)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property GoogleMapCode() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 3 is read only here, so this class needs an array of length 4. A
                ' three-element array leaves the other properties working but makes this one throw
                ' IndexOutOfRangeException.
                Return CType(Me.results(3),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetNearestToPostCodeXMLCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Layout: 0 is the String Result, 1 is the String ErrorDesc and 2 is the Integer
        ''' ReturnedNumberOfRecords. This is the same shape as
        ''' GetNearestToPostCodeTemplateCompletedEventArgs.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Result is read as a String; any structure inside it is left for the caller to
                ' parse.
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ErrorDesc() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ReturnedNumberOfRecords() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 2 is read as Integer, the same as the template variant and unlike the Long
                ' in the map variant, so a shared handler must convert accordingly.
                Return CType(Me.results(2),Integer)
            End Get
        End Property
    End Class
    
End Namespace
