Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml
Imports System.Xml.Serialization

' -------------------------------------------------------------------------------------------------
' The rest of the IEC 61850-6 SCL schema classes (namespace http://www.iec.ch/61850/2003/SCL), in
' the form the XmlSerializer reads and writes: collections are arrays, every class is Serializable
' so that CloneUtils can deep copy it. Element order follows the schema's sequences, base class
' first. Elements the model does not map are kept in tBaseElement.Any and written back.
' -------------------------------------------------------------------------------------------------

' ======================================= Base types ============================================

''' <summary>
''' Mixed content from other namespaces (Private, Text, History items). XmlNode is not
''' serializable, so a binary copy carries the content as XML text and rebuilds the nodes.
''' </summary>
<Serializable(),
 XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL"),
 XmlInclude(GetType(tPrivate)), XmlInclude(GetType(tText)), XmlInclude(GetType(tHitem)),
 XmlInclude(GetType(tAccessControl))>
Public MustInherit Class tAnyContentFromOtherNamespace

    ''' <summary>
    ''' NonSerialized keeps the binary formatter away from the XmlNode arrays; the two string fields
    ''' below carry their content instead.
    ''' </summary>
    <NonSerialized()> Private _Any() As XmlNode
    <NonSerialized()> Private _AnyAttr() As XmlAttribute
    ''' <summary>
    ''' Holds the OuterXml of a wrapper element whose children are the Any nodes. Nothing stands for
    ''' Any being Nothing, while an empty array gives "&lt;any /&gt;", so the two cases stay apart
    ''' after a binary copy.
    ''' </summary>
    Private _anyXml As String
    Private _anyAttrXml As String

    ''' <summary>
    ''' XmlText together with XmlAnyElement puts both text runs and unknown elements into one array
    ''' in document order. For example, "abc&lt;x/&gt;def" reads as a text node, an element and a
    ''' text node.
    ''' </summary>
    <XmlText(), XmlAnyElement()>
    Public Property Any() As XmlNode()
        Get
            Return Me._Any
        End Get
        Set(value As XmlNode())
            Me._Any = value
        End Set
    End Property

    <XmlAnyAttribute()>
    Public Property AnyAttr() As XmlAttribute()
        Get
            Return Me._AnyAttr
        End Get
        Set(value As XmlAttribute())
            Me._AnyAttr = value
        End Set
    End Property

    ''' <summary>
    ''' Runs just before the binary formatter writes the fields. The strings are reset first, so
    ''' text left over from an earlier serialization never stands in for a null array.
    ''' </summary>
    <OnSerializing()>
    Private Sub KeepNodesAsText(context As StreamingContext)
        _anyXml = Nothing
        _anyAttrXml = Nothing
        Dim doc As New XmlDocument()
        If _Any IsNot Nothing Then
            Dim holder As XmlElement = doc.CreateElement("any")
            For Each node As XmlNode In _Any
                ' The nodes belong to another document, so they are deep copied with ImportNode;
                ' AppendChild would reject them directly.
                holder.AppendChild(doc.ImportNode(node, True))
            Next
            ' The wrapper is named "any" only so the nodes have a parent; RebuildNodes discards it
            ' and keeps the children.
            _anyXml = holder.OuterXml
        End If
        If _AnyAttr IsNot Nothing Then
            Dim holder As XmlElement = doc.CreateElement("any")
            For Each attr As XmlAttribute In _AnyAttr
                holder.Attributes.Append(DirectCast(doc.ImportNode(attr, True), XmlAttribute))
            Next
            ' Attributes travel on their own wrapper element, separate from the child nodes, so
            ' each half can be rebuilt without the other.
            _anyAttrXml = holder.OuterXml
        End If
    End Sub

    ''' <summary>
    ''' Runs after the binary formatter has restored the string fields, and turns them back into
    ''' live nodes.
    ''' </summary>
    <OnDeserialized()>
    Private Sub RebuildNodes(context As StreamingContext)
        ' PreserveWhitespace keeps whitespace-only text nodes of mixed content; without it LoadXml
        ' would drop them and the round trip would lose spacing.
        Dim doc As New XmlDocument() With {.PreserveWhitespace = True}
        If _anyXml IsNot Nothing Then
            doc.LoadXml(_anyXml)
            ' ToArray copies the children out before the second LoadXml replaces the document's
            ' content, so the nodes stay in _Any.
            _Any = doc.DocumentElement.ChildNodes.Cast(Of XmlNode)().ToArray()
        End If
        If _anyAttrXml IsNot Nothing Then
            doc.LoadXml(_anyAttrXml)
            _AnyAttr = doc.DocumentElement.Attributes.Cast(Of XmlAttribute)().ToArray()
        End If
    End Sub
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tText
    Inherits tAnyContentFromOtherNamespace

    ''' <summary>
    ''' Only the source reference is mapped; the text itself travels in Any.
    ''' </summary>
    <XmlAttribute(DataType:="anyURI")>
    Public Property source As String
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tHitem
    Inherits tAnyContentFromOtherNamespace

    <XmlAttribute()> Public Property version As String
    <XmlAttribute()> Public Property revision As String
    ''' <summary>
    ''' Bracketed because When is a Visual Basic keyword; the attribute is still written as "when".
    ''' </summary>
    <XmlAttribute()> Public Property [when] As String
    <XmlAttribute()> Public Property who As String
    <XmlAttribute()> Public Property what As String
    <XmlAttribute()> Public Property why As String
End Class

''' <summary>
''' Adds no members of its own; its content travels entirely in Any and AnyAttr.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tAccessControl
    Inherits tAnyContentFromOtherNamespace
End Class

''' <summary>
''' Base of the elements without a name of their own. desc starts as "" (its default), so it is
''' written only when set.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public MustInherit Class tUnNaming
    Inherits tBaseElement

    Public Sub New()
        ' DefaultValue only governs writing. This assignment is what gives an element read without
        ' a desc attribute the value "" instead of Nothing.
        Me.desc = ""
    End Sub

    <XmlAttribute(DataType:="normalizedString"), DefaultValue("")>
    Public Property desc As String
End Class

''' <summary>
''' Base of the named elements: name is required, desc starts as "" (its default).
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public MustInherit Class tNaming
    Inherits tBaseElement

    Public Sub New()
        Me.desc = ""
    End Sub

    ''' <summary>
    ''' Has no DefaultValue, so it is written whenever it is not Nothing, including as name="".
    ''' </summary>
    <XmlAttribute(DataType:="normalizedString")>
    Public Property name As String

    <XmlAttribute(DataType:="normalizedString"), DefaultValue("")>
    Public Property desc As String
End Class

' ========================================== SCL root ===========================================

<Serializable(),
 XmlType(AnonymousType:=True, [Namespace]:="http://www.iec.ch/61850/2003/SCL"),
 XmlRoot("SCL", [Namespace]:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False)>
Public Class SCL
    Inherits tBaseElement

    ''' <summary>
    ''' Header, Communication and DataTypeTemplates appear at most once and are left out when
    ''' Nothing.
    ''' </summary>
    Public Property Header As tHeader

    <XmlElement("Substation")>
    Public Property Substation As tSubstation()

    Public Property Communication As tCommunication

    <XmlElement("IED")>
    Public Property IED As tIED()

    Public Property DataTypeTemplates As tDataTypeTemplates
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tHeader

    ''' <summary>
    ''' Both assignments match the DefaultValue attributes below, so a new header leaves revision
    ''' and nameStructure out of the file until they are changed.
    ''' </summary>
    Public Sub New()
        Me.revision = ""
        Me.nameStructure = tHeaderNameStructure.IEDName
    End Sub

    Public Property Text As tText

    ''' <summary>
    ''' Without XmlElement the array gets a wrapper: History becomes one element holding a Hitem
    ''' child per entry.
    ''' </summary>
    <XmlArrayItem("Hitem", IsNullable:=False)>
    Public Property History As tHitem()

    <XmlAttribute(DataType:="normalizedString")>
    Public Property id As String

    <XmlAttribute(DataType:="normalizedString")>
    Public Property version As String

    <XmlAttribute(DataType:="normalizedString"), DefaultValue("")>
    Public Property revision As String

    <XmlAttribute(DataType:="normalizedString")>
    Public Property toolID As String

    ''' <summary>
    ''' An enum attribute with a DefaultValue is written only when it differs from IEDName.
    ''' </summary>
    <XmlAttribute(), DefaultValue(tHeaderNameStructure.IEDName)>
    Public Property nameStructure As tHeaderNameStructure
End Class

' ======================================= Communication =========================================

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tCommunication
    Inherits tUnNaming

    <XmlElement("SubNetwork")>
    Public Property SubNetwork As tSubNetwork()
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tSubNetwork
    Inherits tNaming

    Public Property BitRate As tBitRateInMbPerSec

    <XmlElement("ConnectedAP")>
    Public Property ConnectedAP As tConnectedAP()

    <XmlAttribute(DataType:="normalizedString")>
    Public Property type As String
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tConnectedAP
    Inherits tUnNaming

    ''' <summary>
    ''' Written as an Address wrapper containing P children, unlike PhysConn, whose P elements sit
    ''' directly inside it.
    ''' </summary>
    <XmlArrayItem("P", IsNullable:=False)>
    Public Property Address As tP()

    <XmlElement("GSE")>
    Public Property GSE As tGSE()

    <XmlElement("SMV")>
    Public Property SMV As tSMV()

    <XmlElement("PhysConn")>
    Public Property PhysConn As tPhysConn()

    ''' <summary>
    ''' iedName and apName tie this entry to an IED by its name and to one of that IED's access
    ''' points.
    ''' </summary>
    <XmlAttribute(DataType:="normalizedString")>
    Public Property iedName As String

    <XmlAttribute(DataType:="normalizedString")>
    Public Property apName As String
End Class

''' <summary>
''' Address of a GSE or SMV control block in a ConnectedAP.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL"),
 XmlInclude(GetType(tGSE)), XmlInclude(GetType(tSMV))>
Public MustInherit Class tControlBlock
    Inherits tUnNaming

    <XmlArrayItem("P", IsNullable:=False)>
    Public Property Address As tP()

    <XmlAttribute(DataType:="normalizedString")>
    Public Property ldInst As String

    ''' <summary>
    ''' Together with ldInst, cbName picks out the control block within the IED that this address
    ''' belongs to.
    ''' </summary>
    <XmlAttribute(DataType:="normalizedString")>
    Public Property cbName As String
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tGSE
    Inherits tControlBlock

    ''' <summary>
    ''' MinTime and MaxTime are single optional elements, omitted when Nothing.
    ''' </summary>
    Public Property MinTime As tDurationInMilliSec

    Public Property MaxTime As tDurationInMilliSec
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tSMV
    Inherits tControlBlock
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tPhysConn
    Inherits tUnNaming

    <XmlElement("P")>
    Public Property P As tP()

    <XmlAttribute(DataType:="normalizedString")>
    Public Property type As String
End Class

''' <summary>
''' One address parameter, for example type "IP" with value "192.168.0.1".
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP

    <XmlAttribute()>
    Public Property type As String

    ''' <summary>
    ''' XmlText makes the value the element's text, while type remains an attribute, as in &lt;P
    ''' type="IP"&gt;…&lt;/P&gt;.
    ''' </summary>
    <XmlText(DataType:="normalizedString")>
    Public Property Value As String
End Class

''' <summary>
''' Adds no members; these unit classes differ from one another only in the XML type name they give
''' the same base.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tDurationInMilliSec
    Inherits tValueWithUnit
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tDurationInSec
    Inherits tValueWithUnit
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tBitRateInMbPerSec
    Inherits tValueWithUnit
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tVoltage
    Inherits tValueWithUnit
End Class

' ============================================ IED ==============================================

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tIED
    Inherits tNaming

    ''' <summary>
    ''' Services is a single optional element and is omitted when Nothing.
    ''' </summary>
    Public Property Services As tServices

    <XmlElement("AccessPoint")>
    Public Property AccessPoint As tAccessPoint()

    <XmlAttribute(DataType:="normalizedString")>
    Public Property type As String

    <XmlAttribute(DataType:="normalizedString")>
    Public Property manufacturer As String

    <XmlAttribute(DataType:="normalizedString")>
    Public Property configVersion As String
End Class

''' <summary>
''' An empty element whose presence says that the service is supported.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tServiceYesNo
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tServicesSettingGroups

    ''' <summary>
    ''' Nothing leaves the element out, which means unsupported. Assigning New tServiceYesNo writes
    ''' an empty SGEdit element.
    ''' </summary>
    Public Property SGEdit As tServiceYesNo

    Public Property ConfSG As tServiceYesNo
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tAssociation

    ''' <summary>
    ''' kind has no DefaultValue and no Specified flag, so it is written on every Association, even
    ''' when left at its first enum value.
    ''' </summary>
    <XmlAttribute()> Public Property kind As tAssociationKindEnum
    <XmlAttribute(DataType:="normalizedString")> Public Property associationID As String
    <XmlAttribute(DataType:="normalizedString")> Public Property iedName As String
    <XmlAttribute(DataType:="normalizedString")> Public Property ldInst As String
    <XmlAttribute(DataType:="normalizedString")> Public Property prefix As String
    <XmlAttribute()> Public Property lnClass As String
    <XmlAttribute(DataType:="normalizedString")> Public Property lnInst As String
End Class

''' <summary>
''' What every logical node holds: data sets, report and log controls, instantiated data and the
''' inputs. lnType names the LNodeType in DataTypeTemplates.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL"),
 XmlInclude(GetType(tLN)), XmlInclude(GetType(tLN0))>
Public MustInherit Class tAnyLN
    Inherits tUnNaming

    <XmlElement("DataSet")>
    Public Property DataSet As tDataSet()

    <XmlElement("ReportControl")>
    Public Property ReportControl As tReportControl()

    <XmlElement("LogControl")>
    Public Property LogControl As tLogControl()

    <XmlElement("DOI")>
    Public Property DOI As tDOI()

    Public Property Inputs As tInputs

    ''' <summary>
    ''' lnType has to match the id of an LNodeType in DataTypeTemplates for the node's data to
    ''' resolve.
    ''' </summary>
    <XmlAttribute(DataType:="normalizedString")>
    Public Property lnType As String
End Class

''' <summary>
''' The logical node zero (LLN0) of a logical device, with the GOOSE and sampled value controls.
''' lnClass is always "LLN0" and inst always "".
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tLN0
    Inherits tAnyLN

    ''' <summary>
    ''' Neither property has a DefaultValue, so both are always written, inst as inst="". A value
    ''' read from a file replaces these defaults.
    ''' </summary>
    Public Sub New()
        Me.lnClass = "LLN0"
        Me.inst = ""
    End Sub

    <XmlElement("GSEControl")>
    Public Property GSEControl As tGSEControl()

    <XmlElement("SampledValueControl")>
    Public Property SampledValueControl As tSampledValueControl()

    ''' <summary>
    ''' SettingControl and SCLControl are single optional elements.
    ''' </summary>
    Public Property SettingControl As tSettingControl

    Public Property SCLControl As tSCLControl

    <XmlAttribute()>
    Public Property lnClass As String

    <XmlAttribute()>
    Public Property inst As String
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tSettingControl
    Inherits tUnNaming

    Public Sub New()
        ' Matches the DefaultValue on actSG, so a new control leaves actSG out until it is
        ' changed.
        Me.actSG = 1UI
    End Sub

    ''' <summary>
    ''' With no DefaultValue and no Specified flag, 0 is written when numOfSGs has not been set.
    ''' </summary>
    <XmlAttribute()>
    Public Property numOfSGs As UInteger

    ''' <summary>
    ''' The type-and-string form makes the default a UInteger 1, the same type as the property, so
    ''' the serializer sees them as equal and omits the attribute.
    ''' </summary>
    <XmlAttribute(), DefaultValue(GetType(UInteger), "1")>
    Public Property actSG As UInteger
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tSCLControl
    Inherits tUnNaming
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tDataSet
    Inherits tNaming

    <XmlElement("FCDA")>
    Public Property FCDA As tFCDA()
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tRptEnabled
    Inherits tUnNaming

    Public Sub New()
        ' Matches the DefaultValue on max, so max="1" is never written.
        Me.max = 1UI
    End Sub

    <XmlElement("ClientLN")>
    Public Property ClientLN As tClientLN()

    <XmlAttribute(), DefaultValue(GetType(UInteger), "1")>
    Public Property max As UInteger
End Class

''' <summary>
''' Instantiated data object: its SDI and DAI children in file order.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tDOI
    Inherits tUnNaming

    ''' <summary>
    ''' Two XmlElement attributes form a choice: SDI and DAI children read into one array in file
    ''' order. On writing, each item's runtime type picks the element name, and an item of any other
    ''' tUnNaming subtype cannot be serialized.
    ''' </summary>
    <XmlElement("SDI", GetType(tSDI)), XmlElement("DAI", GetType(tDAI))>
    Public Property Items As tUnNaming()

    <XmlAttribute(DataType:="normalizedString")>
    Public Property name As String

    ''' <summary>
    ''' Written only when ixSpecified is True, and the serializer sets ixSpecified on read when the
    ''' attribute is present. For example, ix = 0 with ixSpecified False writes no ix at all.
    ''' </summary>
    <XmlAttribute()>
    Public Property ix As UInteger

    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML; the serializer uses it only through the
    ''' Specified naming convention.
    ''' </summary>
    <XmlIgnore()>
    Public Property ixSpecified As Boolean

    <XmlAttribute(DataType:="normalizedString")>
    Public Property accessControl As String
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tSDI
    Inherits tUnNaming

    ''' <summary>
    ''' Holds the same choice as DOI, so SDI elements can nest to any depth before reaching DAI
    ''' leaves.
    ''' </summary>
    <XmlElement("SDI", GetType(tSDI)), XmlElement("DAI", GetType(tDAI))>
    Public Property Items As tUnNaming()

    <XmlAttribute(DataType:="normalizedString")>
    Public Property name As String

    <XmlAttribute()>
    Public Property ix As UInteger

    <XmlIgnore()>
    Public Property ixSpecified As Boolean
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tDAI
    Inherits tUnNaming

    Public Sub New()
        ' Matches the DefaultValue on valKind, so only kinds other than Set are written.
        Me.valKind = tValKindEnum.[Set]
    End Sub

    ''' <summary>
    ''' Repeated Val elements allow one value per setting group, each told apart by sGroup.
    ''' </summary>
    <XmlElement("Val")>
    Public Property Val As tVal()

    <XmlAttribute(DataType:="normalizedString")>
    Public Property name As String

    <XmlAttribute(DataType:="normalizedString")>
    Public Property sAddr As String

    <XmlAttribute(), DefaultValue(tValKindEnum.[Set])>
    Public Property valKind As tValKindEnum

    <XmlAttribute()>
    Public Property ix As UInteger

    <XmlIgnore()>
    Public Property ixSpecified As Boolean
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tVal

    ''' <summary>
    ''' Follows the same Specified pattern as ix, so values without a setting group write no sGroup.
    ''' </summary>
    <XmlAttribute()>
    Public Property sGroup As UInteger

    <XmlIgnore()>
    Public Property sGroupSpecified As Boolean

    <XmlText(DataType:="normalizedString")>
    Public Property Value As String
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tInputs
    Inherits tUnNaming

    <XmlElement("ExtRef")>
    Public Property ExtRef As tExtRef()
End Class

''' <summary>
''' A reference to data of another (or the same) IED that this logical node takes as input.
''' prefix starts as "" (its default), as in tClientLN.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tExtRef

    Public Sub New()
        ' Matches the DefaultValue on prefix, so an empty prefix is left out when written and
        ' reads back as "".
        Me.prefix = ""
    End Sub

    <XmlAttribute(DataType:="normalizedString")> Public Property iedName As String
    <XmlAttribute(DataType:="normalizedString")> Public Property ldInst As String
    <XmlAttribute(DataType:="normalizedString"), DefaultValue("")> Public Property prefix As String
    <XmlAttribute()> Public Property lnClass As String
    <XmlAttribute(DataType:="normalizedString")> Public Property lnInst As String
    <XmlAttribute(DataType:="normalizedString")> Public Property doName As String
    <XmlAttribute(DataType:="normalizedString")> Public Property daName As String
    <XmlAttribute(DataType:="normalizedString")> Public Property intAddr As String
End Class

' ===================================== DataTypeTemplates =======================================

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tDataTypeTemplates

    ''' <summary>
    ''' Declaration order fixes the output order LNodeType, DOType, DAType, EnumType, and each is
    ''' written as repeated siblings without a wrapper.
    ''' </summary>
    <XmlElement("LNodeType")>
    Public Property LNodeType As tLNodeType()

    <XmlElement("DOType")>
    Public Property DOType As tDOType()

    <XmlElement("DAType")>
    Public Property DAType As tDAType()

    <XmlElement("EnumType")>
    Public Property EnumType As tEnumType()
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tLNodeType
    Inherits tIDNaming

    Public Sub New()
        ' Matches the DefaultValue below, so iedType is written only when it is non-empty.
        Me.iedType = ""
    End Sub

    ''' <summary>
    ''' Bracketed because DO is a Visual Basic keyword; the element name is DO.
    ''' </summary>
    <XmlElement("DO")>
    Public Property [DO] As tDO()

    <XmlAttribute(DataType:="normalizedString"), DefaultValue("")>
    Public Property iedType As String

    ''' <summary>
    ''' Has no DefaultValue, so it is written whenever it is not Nothing.
    ''' </summary>
    <XmlAttribute()>
    Public Property lnClass As String
End Class

''' <summary>
''' A data object type: Items holds its SDO and DA children in file order.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tDOType
    Inherits tIDNaming

    Public Sub New()
        Me.iedType = ""
    End Sub

    ''' <summary>
    ''' The same choice pattern as DOI: SDO and DA children share one array in file order, and the
    ''' runtime type of each item picks its element name.
    ''' </summary>
    <XmlElement("SDO", GetType(tSDO)), XmlElement("DA", GetType(tDA))>
    Public Property Items As tUnNaming()

    <XmlAttribute(DataType:="normalizedString"), DefaultValue("")>
    Public Property iedType As String

    <XmlAttribute(DataType:="normalizedString")>
    Public Property cdc As String
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tDO
    Inherits tUnNaming

    Public Sub New()
        ' Boolean already starts False; the assignment simply mirrors DefaultValue(False), so
        ' transient is written only when True.
        Me.transient = False
    End Sub

    <XmlAttribute(DataType:="normalizedString")> Public Property name As String
    <XmlAttribute(DataType:="normalizedString")> Public Property type As String
    <XmlAttribute(DataType:="normalizedString")> Public Property accessControl As String
    <XmlAttribute(), DefaultValue(False)> Public Property transient As Boolean
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tSDO
    Inherits tUnNaming

    <XmlAttribute(DataType:="normalizedString")> Public Property name As String
    <XmlAttribute(DataType:="normalizedString")> Public Property type As String
End Class

''' <summary>
''' A data attribute of a DOType, with its functional constraint and trigger options.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tDA
    Inherits tAbstractDataAttribute

    ''' <summary>
    ''' The three triggers are written only when True; a file that leaves them out reads back as
    ''' False.
    ''' </summary>
    <XmlAttribute(), DefaultValue(False)> Public Property dchg As Boolean
    <XmlAttribute(), DefaultValue(False)> Public Property qchg As Boolean
    <XmlAttribute(), DefaultValue(False)> Public Property dupd As Boolean
    ''' <summary>
    ''' fc has no DefaultValue, so it is written on every DA.
    ''' </summary>
    <XmlAttribute()> Public Property fc As tFCEnum
End Class

''' <summary>
''' Adds nothing to its base: unlike tDA, it carries no functional constraint and no trigger
''' options.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tBDA
    Inherits tAbstractDataAttribute
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tEnumVal

    ''' <summary>
    ''' ord is a plain Integer with no DefaultValue, so it is always written, and negative values
    ''' round-trip unchanged.
    ''' </summary>
    <XmlAttribute()>
    Public Property ord As Integer

    <XmlText(DataType:="normalizedString")>
    Public Property Value As String
End Class

' ========================================= Substation ==========================================
' The substation section is kept but not modelled: its child elements and attributes travel in
' tBaseElement.Any and AnyAttr, so they are read and written back as they are.

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tLNode
    Inherits tUnNaming
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tTerminal
    Inherits tUnNaming
End Class

''' <summary>
''' Through this class every substation container below inherits tNaming's required name and its
''' optional desc.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public MustInherit Class tLNodeContainer
    Inherits tNaming
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tConnectivityNode
    Inherits tLNodeContainer
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public MustInherit Class tPowerSystemResource
    Inherits tLNodeContainer
End Class

''' <summary>
''' Like the other power system resources here, it reaches tNaming through tLNodeContainer, so name
''' and desc are its only mapped attributes.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tSubFunction
    Inherits tPowerSystemResource
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tFunction
    Inherits tPowerSystemResource
End Class

''' <summary>
''' An empty subclass of tPowerSystemResource; only the type name sets it apart from its siblings.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tTapChanger
    Inherits tPowerSystemResource
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tSubEquipment
    Inherits tPowerSystemResource
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public MustInherit Class tEquipment
    Inherits tPowerSystemResource
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tGeneralEquipment
    Inherits tEquipment
End Class

''' <summary>
''' Derives through tEquipment, as does tGeneralEquipment, and adds no members of its own.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tPowerTransformer
    Inherits tEquipment
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public MustInherit Class tAbstractConductingEquipment
    Inherits tEquipment
End Class

''' <summary>
''' Sits under tAbstractConductingEquipment and tEquipment, but adds no members of its own.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tTransformerWinding
    Inherits tAbstractConductingEquipment
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tConductingEquipment
    Inherits tAbstractConductingEquipment
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public MustInherit Class tEquipmentContainer
    Inherits tPowerSystemResource
End Class

''' <summary>
''' tBay, tVoltageLevel and tSubstation all share tEquipmentContainer as their base.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tBay
    Inherits tEquipmentContainer
End Class

<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tVoltageLevel
    Inherits tEquipmentContainer
End Class

''' <summary>
''' The chain through tEquipmentContainer, tPowerSystemResource and tLNodeContainer ends at tNaming,
''' so name and desc are the only attributes mapped for a Substation.
''' </summary>
<Serializable(), XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Class tSubstation
    Inherits tEquipmentContainer
End Class
