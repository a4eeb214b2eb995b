Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace NearestWebService
    
    ''' <summary>
    ''' Handlers take the sender and an AddOrUpdateEntryCompletedEventArgs; any method with this
    ''' shape can be attached.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub AddOrUpdateEntryCompletedEventHandler(ByVal sender As Object, ByVal e As AddOrUpdateEntryCompletedEventArgs)
    
End Namespace
