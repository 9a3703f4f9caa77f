Imports System.Xml.Serialization

''' <summary>
''' This enum lists the types of data that are available for this Private -> DataType="BE_ExtRefInfo"
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 XmlTypeAttribute(AnonymousType:=True)>
Public Enum BaslerExtRefDataPrivateType
    ''' <summary>
    ''' BaslerExtRef info
    ''' </summary>
    BE_ExtRefInfo
End Enum
