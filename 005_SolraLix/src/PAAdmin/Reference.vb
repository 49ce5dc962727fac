' Carries the outcomes of asynchronous web service calls back to their event handlers. Each
' CompletedEventArgs class holds the returned-values array passed to its Friend constructor and
' exposes slot 0 as a typed Result. The base AsyncCompletedEventArgs keeps the error, the
' cancellation flag and the caller state. The delegates pair each event-args type with a handler
' signature, and the two update handlers take the plain base class, so they expose no Result. A
' handler should check Error or Cancelled before reading Result, because Result throws in those
' cases instead of returning.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PAAdmin

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetReleaseInfoCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Slot 0 holds the service call's return value.
    ''' </summary>
    Private results() As Object

    ''' <summary>
    ''' Friend, so only code in this assembly creates these arguments when an asynchronous call
    ''' completes.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        ' The base class keeps these three values and exposes them as Error, Cancelled and
        ' UserState. UserState lets a handler tell apart several outstanding calls that were
        ' started with different state objects.
        MyBase.New(exception, cancelled, userState)
        ' Only the array reference is stored. Result therefore reads whatever slot 0 holds at the
        ' moment it is read, not a snapshot taken here.
        Me.results = results
    End Sub

    '''<remarks/>
    Public ReadOnly Property Result() As System.Data.DataSet
        Get
            ' Throws if the call failed or was cancelled. Result must not be read in that case,
            ' because slot 0 is then not meaningful.
            Me.RaiseExceptionIfNecessary
            ' The release information arrives as a DataSet.
            Return CType(Me.results(0),System.Data.DataSet)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetDORLEMEXReleaseInfoCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Same layout as the first class: only slot 0 is ever read, through Result.
    ''' </summary>
    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        ' Error and Cancelled set here decide whether Result later throws or returns.
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    '''<remarks/>
    Public ReadOnly Property Result() As System.Data.DataSet
        Get
            ' Same rule as above: a failed or cancelled call throws here instead of returning a
            ' value.
            Me.RaiseExceptionIfNecessary
            ' If slot 0 holds Nothing, this returns Nothing. If it holds an object of another
            ' type, it throws InvalidCastException.
            Return CType(Me.results(0),System.Data.DataSet)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetReleaseInfoX64CompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Holds a DataSet in slot 0, like the two classes above.
    ''' </summary>
    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        ' A cancelled call reaches Result with Cancelled set, and Result then throws instead of
        ' returning slot 0.
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    '''<remarks/>
    Public ReadOnly Property Result() As System.Data.DataSet
        Get
            ' Same rule: the exception or cancellation is raised before slot 0 is read.
            Me.RaiseExceptionIfNecessary
            ' As in the other DataSet classes, Nothing in slot 0 comes back as Nothing and is not
            ' reported as an error.
            Return CType(Me.results(0),System.Data.DataSet)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetReleaseFileCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Slot 0 is expected to hold a Byte array, and Result hands it over unchanged: an empty array
    ''' comes back empty and Nothing comes back as Nothing.
    ''' </summary>
    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    '''<remarks/>
    Public ReadOnly Property Result() As Byte()
        Get
            ' RaiseExceptionIfNecessary throws TargetInvocationException, with the failure as
            ' inner exception, when Error is set. It throws InvalidOperationException when the
            ' call was cancelled.
            Me.RaiseExceptionIfNecessary
            ' The release file arrives as a raw byte array.
            Return CType(Me.results(0),Byte())
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetReleaseFileX64CompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Same single-slot layout as the previous class; the array in slot 0 is returned without
    ''' copying.
    ''' </summary>
    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        ' The caller's array is kept, so a handler that changes bytes in Result changes them for
        ' every later reader of Result.
        Me.results = results
    End Sub

    '''<remarks/>
    Public ReadOnly Property Result() As Byte()
        Get
            ' The check runs first, so when Error is set nothing from slot 0 is returned, even if
            ' the slot holds an array.
            Me.RaiseExceptionIfNecessary
            ' Also a raw byte array. Reading it throws first if the call failed.
            Return CType(Me.results(0),Byte())
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetEncryptedSizeCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Slot 0 holds a boxed Long here, unlike the reference-typed results of the classes above.
    ''' </summary>
    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        ' The array is stored as given; Result unboxes slot 0 each time it is read.
        Me.results = results
    End Sub

    '''<remarks/>
    Public ReadOnly Property Result() As Long
        Get
            ' If slot 0 holds Nothing, the conversion below yields 0 rather than throwing. A
            ' Result of 0 therefore does not by itself show that the service returned zero.
            Me.RaiseExceptionIfNecessary
            ' Unboxes a Long, so slot 0 must hold a Long value.
            Return CType(Me.results(0),Long)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
Public Delegate Sub GetReleaseInfoCompletedEventHandler(ByVal sender As Object, ByVal e As GetReleaseInfoCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
Public Delegate Sub GetDORLEMEXReleaseInfoCompletedEventHandler(ByVal sender As Object, ByVal e As GetDORLEMEXReleaseInfoCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
Public Delegate Sub GetReleaseInfoX64CompletedEventHandler(ByVal sender As Object, ByVal e As GetReleaseInfoX64CompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
Public Delegate Sub GetReleaseFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetReleaseFileCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
Public Delegate Sub GetReleaseFileX64CompletedEventHandler(ByVal sender As Object, ByVal e As GetReleaseFileX64CompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
Public Delegate Sub GetEncryptedSizeCompletedEventHandler(ByVal sender As Object, ByVal e As GetEncryptedSizeCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
Public Delegate Sub UpdateDownloadedCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
Public Delegate Sub UpdateInstaledCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

End Namespace
