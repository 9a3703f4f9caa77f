' Describes a named enumeration type that reuses the id and desc attributes of tIDNaming and holds
' its members as repeated EnumVal child elements.
Imports System.Xml.Serialization
Imports System.Xml

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tEnumType
    Inherits tIDNaming
    
    ''' <summary>
    ''' The EnumVal items keep their document order, and the field is Nothing until assigned.
    ''' </summary>
    Private _EnumVal() As tEnumVal
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("EnumVal")> _
    Public Property EnumVal() As tEnumVal()
        Get
            Return Me._EnumVal
        End Get
        Set(ByVal value As tEnumVal())
            Me._EnumVal = value
        End Set
    End Property
    
End Class
