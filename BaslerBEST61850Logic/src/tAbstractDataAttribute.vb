' Defines the shared shape of a data attribute element as the XML serializer reads and writes it,
' with name, sAddr, bType, valKind, type and count carried as XML attributes and any number of Val
' values as repeated child elements. The class is abstract, and its XmlInclude entries let the
' serializer read and write the tBDA and tDA subclasses in its place. The constructor sets valKind
' and count to the same values as their DefaultValue attributes. So a new object serializes
' without those two attributes, and a document that leaves them out reads back to the same values.
Imports System.Xml.Serialization
Imports System.Xml

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL"), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tBDA)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDA))> _
Public MustInherit Class tAbstractDataAttribute
    Inherits tUnNaming
    
    ''' <summary>
    ''' Each item is one "Val" child element, kept in document order. The field stays Nothing until
    ''' it is assigned.
    ''' </summary>
    Private _Val() As tVal
    
    Private _name As String
    
    Private _sAddr As String
    
    Private _bType As String
    
    Private _valKind As tValKindEnum
    
    Private _type As String
    
    Private _count As UInteger
    
    ''' <summary>
    ''' the constructor assigns default values
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Set matches the DefaultValue on valKind, so the serializer leaves valKind out when
        ' writing this value, and an input with no valKind attribute keeps it.
        Me.valKind = tValKindEnum.[Set]
        ' Zero matches the DefaultValue of "0" on count, so a count of 0 is not written and an
        ' absent count reads as 0.
        Me.count = CType(0, UInteger)
    End Sub
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Val")> _
    Public Property Val() As tVal()
        Get
            Return Me._Val
        End Get
        Set(ByVal value As tVal())
            Me._Val = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me._name
        End Get
        Set(ByVal value As String)
            Me._name = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")> _
    Public Property sAddr() As String
        Get
            ' sAddr is declared as normalizedString in the schema but is held and returned as a
            ' plain string.
            Return Me._sAddr
        End Get
        Set(ByVal value As String)
            Me._sAddr = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property bType() As String
        Get
            Return Me._bType
        End Get
        Set(ByVal value As String)
            Me._bType = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(tValKindEnum.[Set])> _
    Public Property valKind() As tValKindEnum
        Get
            ' Because of the DefaultValue, valKind appears in the output only when it differs from
            ' Set.
            Return Me._valKind
        End Get
        Set(ByVal value As tValKindEnum)
            Me._valKind = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")> _
    Public Property type() As String
        Get
            Return Me._type
        End Get
        Set(ByVal value As String)
            Me._type = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(UInteger), "0")> _
    Public Property count() As UInteger
        Get
            ' DefaultValue is built from GetType(UInteger) and "0", so the default is compared as
            ' an unsigned zero. A count of 0 is left out of the output, and any other value is
            ' written.
            Return Me._count
        End Get
        Set(ByVal value As UInteger)
            Me._count = value
        End Set
    End Property
End Class
