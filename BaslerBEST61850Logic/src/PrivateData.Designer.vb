'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.basler.com/61850/2012/best61850"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.basler.com/61850/2012/best61850", IsNullable:=false)>  _
Public Class BEST61850PrivateData
    
    Private _BEST61850Data As BEST61850Data
    
    Private _GooseSubscription() As GooseSubscription
    
    Private _type As BEST61850PrivateDataType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("BEST61850Data", [Namespace]:="http://www.basler.com/61850/2012/best61850")>  _
    Public Property BEST61850Data() As BEST61850Data
        Get
            Return Me._BEST61850Data
        End Get
        Set
            Me._BEST61850Data = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("GooseSubscription", [Namespace]:="http://www.basler.com/61850/2012/best61850")>  _
    Public Property GooseSubscription() As GooseSubscription()
        Get
            Return Me._GooseSubscription
        End Get
        Set
            Me._GooseSubscription = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property type() As BEST61850PrivateDataType
        Get
            Return Me._type
        End Get
        Set
            Me._type = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.basler.com/61850/2012/best61850"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.basler.com/61850/2012/best61850", IsNullable:=false)>  _
Public Class BEST61850Data
    
    Private _manufacturer As String
    
    Private _deviceName As String
    
    Private _templateName As String
    
    Private _styleNumber As String
    
    Private _icdFileVersion As String
    
    Private _BEST61850CCVersion As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property manufacturer() As String
        Get
            Return Me._manufacturer
        End Get
        Set
            Me._manufacturer = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property deviceName() As String
        Get
            Return Me._deviceName
        End Get
        Set
            Me._deviceName = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property templateName() As String
        Get
            Return Me._templateName
        End Get
        Set
            Me._templateName = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property styleNumber() As String
        Get
            Return Me._styleNumber
        End Get
        Set
            Me._styleNumber = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property icdFileVersion() As String
        Get
            Return Me._icdFileVersion
        End Get
        Set
            Me._icdFileVersion = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute("Ver=01")>  _
    Public Property BEST61850CCVersion() As String
        Get
            Return Me._BEST61850CCVersion
        End Get
        Set
            Me._BEST61850CCVersion = value
        End Set
    End Property
    
    Public Sub New()
        MyBase.New
        Me.BEST61850CCVersion = "Ver=01"
    End Sub
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.basler.com/61850/2012/best61850"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.basler.com/61850/2012/best61850", IsNullable:=false)>  _
Public Class GooseSubscription
    
    Private _GooseRxEntry() As GooseRxEntry
    
    Private _mAddr As String
    
    Private _iedName As String
    
    Private _ldInst As String
    
    Private _goCbRef As String
    
    Private _datSetRef As String
    
    Private _datSet As String
    
    Private _confRev As String
    
    Private _cbName As String
    
    Private _appId As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("GooseRxEntry")>  _
    Public Property GooseRxEntry() As GooseRxEntry()
        Get
            Return Me._GooseRxEntry
        End Get
        Set
            Me._GooseRxEntry = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property mAddr() As String
        Get
            Return Me._mAddr
        End Get
        Set
            Me._mAddr = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property iedName() As String
        Get
            Return Me._iedName
        End Get
        Set
            Me._iedName = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ldInst() As String
        Get
            Return Me._ldInst
        End Get
        Set
            Me._ldInst = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property goCbRef() As String
        Get
            Return Me._goCbRef
        End Get
        Set
            Me._goCbRef = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property datSetRef() As String
        Get
            Return Me._datSetRef
        End Get
        Set
            Me._datSetRef = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property datSet() As String
        Get
            Return Me._datSet
        End Get
        Set
            Me._datSet = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>  _
    Public Property confRev() As String
        Get
            Return Me._confRev
        End Get
        Set
            Me._confRev = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property cbName() As String
        Get
            Return Me._cbName
        End Get
        Set
            Me._cbName = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property appId() As String
        Get
            Return Me._appId
        End Get
        Set
            Me._appId = value
        End Set
    End Property
End Class
