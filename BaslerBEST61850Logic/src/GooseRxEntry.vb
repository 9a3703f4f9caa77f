' Holds one GooseRxEntry element for XmlSerializer, mapping four string XML attributes onto plain
' properties with no validation or conversion.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Xml.Serialization


''' <summary>
''' XmlRoot with IsNullable false lets this type be a document root in the given namespace, and a
''' Nothing root is not written as an xsi:nil element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.basler.com/61850/2012/best61850"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.basler.com/61850/2012/best61850", IsNullable:=false)>  _
Public Class GooseRxEntry
    
    ''' <summary>
    ''' Each backing field stays Nothing until set or filled from a matching attribute during
    ''' deserialization.
    ''' </summary>
    Private _tdlString As String
    
    Private _lnClass As String
    
    Private _lnInst As String
    
    Private _prefix As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property tdlString() As String
        Get
            Return Me._tdlString
        End Get
        Set
            Me._tdlString = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property lnClass() As String
        Get
            Return Me._lnClass
        End Get
        Set
            Me._lnClass = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property lnInst() As String
        Get
            Return Me._lnInst
        End Get
        Set
            Me._lnInst = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property prefix() As String
        Get
            Return Me._prefix
        End Get
        Set
            Me._prefix = value
        End Set
    End Property
End Class
