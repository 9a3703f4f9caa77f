' Adds id and desc attributes to tBaseElement for the abstract parent of the enumeration,
' data-attribute, data-object and logical-node type definitions. Its XmlInclude entries let the
' serializer resolve these four subclasses wherever a tIDNaming is declared.
Imports System.Xml
Imports System.ComponentModel
Imports System.Xml.Serialization

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL"), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEnumType)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDAType)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDOType)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLNodeType))> _
Public MustInherit Class tIDNaming
    Inherits tBaseElement
    
    ''' <summary>
    ''' id is the attribute that the type definitions below this class are identified by. It is held
    ''' as a plain string with no check for uniqueness.
    ''' </summary>
    Private _id As String
    
    Private _desc As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")> _
    Public Property id() As String
        Get
            Return Me._id
        End Get
        Set(ByVal value As String)
            Me._id = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")> _
    Public Property desc() As String
        Get
            ' desc has no DefaultValue, so it is written whenever it is not Nothing.
            Return Me._desc
        End Get
        Set(ByVal value As String)
            Me._desc = value
        End Set
    End Property
    
End Class
