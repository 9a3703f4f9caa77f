Imports System.Xml.Serialization

''' <summary>
''' Private data types available. This does NOT have any correlation to the class name.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),
 XmlTypeAttribute(AnonymousType:=True)>
Public Enum BEST61850PrivateDataType
    ''' <summary>
    ''' Ied information that does not fall under the Ied object in this class
    ''' </summary>
    BE_IedInfo2
End Enum
