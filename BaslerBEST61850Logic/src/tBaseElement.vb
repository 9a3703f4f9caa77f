' Defines the root of the element hierarchy, with four members that every derived element
' inherits. Any collects child elements that no other property maps, and AnyAttr collects
' attributes that no other property maps, so content the classes do not model survives a read
' followed by a write. Text and Private carry the optional Text element and the repeated Private
' elements. The XmlInclude list names the derived types so the serializer can accept and emit them
' wherever a tBaseElement is expected. tPrivate, in the same file, adds type and source attributes
' on top of tAnyContentFromOtherNamespace.
Imports System.Xml.Serialization
Imports System.Xml
Imports System.ComponentModel

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL"), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tIDNaming)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEnumType)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDAType)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDOType)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLNodeType)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tNaming)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tSubNetwork)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tSDO)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tControl)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tControlWithIEDName)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tSampledValueControl)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tGSEControl)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tControlWithTriggerOpt)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLogControl)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tReportControl)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDataSet)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tAccessPoint)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tIED)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLNodeContainer)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tConnectivityNode)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tPowerSystemResource)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tSubFunction)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tFunction)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tTapChanger)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tSubEquipment)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEquipment)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tGeneralEquipment)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tPowerTransformer)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tAbstractConductingEquipment)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tTransformerWinding)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tConductingEquipment)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEquipmentContainer)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tBay)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tVoltageLevel)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tSubstation)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tUnNaming)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tCommunication)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDO)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tAbstractDataAttribute)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tBDA)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDA)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tSCLControl)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tSettingControl)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tInputs)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDAI)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tSDI)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDOI)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tControlBlock)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tSMV)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tGSE)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tConnectedAP)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tRptEnabled)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tAnyLN)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLN0)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLN)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLDevice)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tServer)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tTerminal)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLNode))> _
Public MustInherit Class tBaseElement
    
    ''' <summary>
    ''' With no name given, XmlAnyElement catches every unmapped child element, whatever its
    ''' namespace. Without this member, such elements would be dropped on read and missing on write.
    ''' </summary>
    Private _Any() As XmlElement
    
    ''' <summary>
    ''' Text has no XML attribute, so the serializer maps it by default as a child element named
    ''' "Text".
    ''' </summary>
    Private _Text As tText
    
    ''' <summary>
    ''' Because XmlElement("Private") is on an array, each item is written as a separate sibling
    ''' Private element, with no wrapping container element.
    ''' </summary>
    Private _Private() As tPrivate
    
    ''' <summary>
    ''' XmlAnyAttribute gathers the attributes that no other property of the derived class binds, so
    ''' they can be written back unchanged.
    ''' </summary>
    Private _AnyAttr() As XmlAttribute
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAnyElementAttribute()>  _
    Public Property Any() As XmlElement()
        Get
            Return Me._Any
        End Get
        Set
            ' The setter has no parameter list, so it uses Visual Basic's implicit value
            ' parameter. The same form appears in the later properties.
            Me._Any = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Text() As tText
        Get
            Return Me._Text
        End Get
        Set
            Me._Text = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Private")>  _
    Public Property [Private]() As tPrivate()
        Get
            Return Me._Private
        End Get
        Set
            ' The name is bracketed because Private is a Visual Basic keyword. The XML element
            ' name comes from the XmlElement attribute, not from the property name.
            Me._Private = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
    Public Property AnyAttr() As XmlAttribute()
        Get
            Return Me._AnyAttr
        End Get
        Set
            Me._AnyAttr = value
        End Set
    End Property
    
End Class


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
Public Class tPrivate
    Inherits tAnyContentFromOtherNamespace
    
    ''' <summary>
    ''' type is an attribute of each Private element, declared as a normalizedString.
    ''' </summary>
    Private _type As String
    
    Private _source As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")>  _
    Public Property type() As String
        Get
            Return Me._type
        End Get
        Set
            Me._type = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")>  _
    Public Property source() As String
        Get
            ' source is declared as anyURI but is kept as a plain string, so the value is not
            ' parsed or checked as a URI here.
            Return Me._source
        End Get
        Set
            Me._source = value
        End Set
    End Property
    
End Class
