' Describes a reusable structured data-attribute type. It takes id and desc from tIDNaming and
' adds an ordered list of BDA child elements and an optional iedType attribute. The constructor
' sets iedType to the value in its DefaultValue, so an untouched iedType is not written and reads
' back the same when absent.
Imports System.Xml.Serialization
Imports System.Xml

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tDAType
    Inherits tIDNaming
    
    ''' <summary>
    ''' Each BDA is a tBDA, which derives from tAbstractDataAttribute and so has name, type, count
    ''' and Val members.
    ''' </summary>
    Private _BDA() As tBDA
    
    Private _iedType As String
    
    ''' <summary>
    ''' the constructor assigns default values
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' This starting value equals DefaultValue(""), so the serializer omits iedType unless it
        ' is changed.
        Me.iedType = ""
    End Sub
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("BDA")> _
    Public Property BDA() As tBDA()
        Get
            Return Me._BDA
        End Get
        Set(ByVal value As tBDA())
            Me._BDA = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString"), _
     System.ComponentModel.DefaultValueAttribute("")> _
    Public Property iedType() As String
        Get
            ' The XML attribute is written only when this value differs from the default.
            Return Me._iedType
        End Get
        Set(ByVal value As String)
            Me._iedType = value
        End Set
    End Property
    
End Class
