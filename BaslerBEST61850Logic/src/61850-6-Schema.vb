Imports System
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Xml.Serialization

''' <summary>
''' Not exactly a reference to a LN. The class refers to a LN 'template' found in the SCL Data (file) Type Templates Section. the list of server instances 
''' which implement the concept are to be found in tExtRef
''' </summary>
<Serializable()> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tClientLN

    Private _iedName As String

    Private _ldInst As String

    Private _prefix As String

    Private _lnClass As String

    Private _lnInst As String

    ''' <summary>
    ''' prefix starts at the same value as DefaultValue(""), so a prefix left untouched is not
    ''' written. A missing prefix attribute reads back as that same value rather than Nothing.
    ''' The other fields have no DefaultValue: they stay Nothing until set and are written only
    ''' once set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.prefix = ""
    End Sub

    ''' <summary>
    ''' Not exactly a reference to a LN. The class refers to a LN 'template' found in the SCL Data (file) Type Templates Section. the list of server instances 
    ''' which implement the concept are to be found in tExtRef
    ''' </summary>
    <XmlAttribute(DataType:="normalizedString")> _
    Public Property iedName() As String
        Get
            Return Me._iedName
        End Get
        Set(value As String)
            Me._iedName = value
        End Set
    End Property

    ''' <summary>
    ''' Not exactly a reference to a LN. The class refers to a LN 'template' found in the SCL Data (file) Type Templates Section. the list of server instances 
    ''' which implement the concept are to be found in tExtRef
    ''' </summary>
    <XmlAttribute(DataType:="normalizedString")> _
    Public Property ldInst() As String
        Get
            Return Me._ldInst
        End Get
        Set(value As String)
            Me._ldInst = value
        End Set
    End Property

    ''' <summary>
    ''' Not exactly a reference to a LN. The class refers to a LN 'template' found in the SCL Data (file) Type Templates Section. the list of server instances 
    ''' which implement the concept are to be found in tExtRef
    ''' </summary>
    <XmlAttribute(DataType:="normalizedString")> _
    <DefaultValue("")> _
    Public Property prefix() As String
        Get
            Return Me._prefix
        End Get
        Set(value As String)
            Me._prefix = value
        End Set
    End Property

    ''' <summary>
    ''' Not exactly a reference to a LN. The class refers to a LN 'template' found in the SCL Data (file) Type Templates Section. the list of server instances 
    ''' which implement the concept are to be found in tExtRef
    ''' </summary>
    <XmlAttribute()> _
    Public Property lnClass() As String
        Get
            Return Me._lnClass
        End Get
        Set(value As String)
            Me._lnClass = value
        End Set
    End Property

    ''' <summary>
    ''' Not exactly a reference to a LN. The class refers to a LN 'template' found in the SCL Data (file) Type Templates Section. the list of server instances 
    ''' which implement the concept are to be found in tExtRef
    ''' </summary>
    <XmlAttribute(DataType:="normalizedString")> _
    Public Property lnInst() As String
        Get
            Return Me._lnInst
        End Get
        Set(value As String)
            Me._lnInst = value
        End Set
    End Property
End Class

''' <summary>
''' Specifies the set of TrgOps supported by an Control model element. If a TrgOps is modeled in the CDC, the TrgOps values of different options stated with 
''' M (mandatory) shall be true. For all other options, even if they are stated with O (optional) in the CDC definition, the TrgOps shall be modeled if and 
''' only if the option is available.
''' </summary>
<Serializable()> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tTrgOps

    Private _dchg As Boolean

    Private _qchg As Boolean

    Private _dupd As Boolean

    Private _period As Boolean

    ''' <summary>
    ''' All four flags start False to match DefaultValue(False), so only flags set to True are
    ''' written. A TrgOps element with no attributes reads back with every flag False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.dchg = False
        Me.qchg = False
        Me.dupd = False
        Me.period = False
    End Sub

    ''' <summary>
    ''' If dchg setting is true, an IED acting as a server is able to detect and trigger the services (e.g. buffered reports) on change of one or several 
    ''' the selected attributes value.
    ''' </summary>
    <XmlAttribute()> _
    <DefaultValue(False)> _
    Public Property dchg() As Boolean
        Get
            Return Me._dchg
        End Get
        Set(value As Boolean)
            Me._dchg = value
        End Set
    End Property

    ''' <summary>
    ''' If qchg setting is true, an IED acting as a server is able to detect and trigger the services (e.g. buffered reports) on change of one or several 
    ''' the selected attributes quality.
    ''' </summary>
    <XmlAttribute()> _
    <DefaultValue(False)> _
    Public Property qchg() As Boolean
        Get
            Return Me._qchg
        End Get
        Set(value As Boolean)
            Me._qchg = value
        End Set
    End Property

    ''' <summary>
    ''' If dupd setting is true, an IED acting as a server is configured to offer the dupd TriggerCondition. 
    ''' Thereby an IED acting as a server is able to detect and trigger on any update of one or several of the selected attributes. However, this update could provide the same value as the previous one.
    ''' </summary>
    <XmlAttribute()> _
    <DefaultValue(False)> _
    Public Property dupd() As Boolean
        Get
            Return Me._dupd
        End Get
        Set(value As Boolean)
            Me._dupd = value
        End Set
    End Property

    ''' <summary>
    ''' If period setting is true, the use of the integrity report or integrity log according IntgPd is enabled. An IED acting as a server is configured to send integrity updates (regardless of any changes of values or invalidities).
    ''' </summary>
    <XmlAttribute()> _
    <DefaultValue(False)> _
    Public Property period() As Boolean
        Get
            Return Me._period
        End Get
        Set(value As Boolean)
            Me._period = value
        End Set
    End Property
End Class

''' <summary>
''' All FCDA elements point, in this element, directly to the element for which binding is established from the external source. FCDA model elements with the 
''' partial path reference shall be avoided. This way applications that find only the classes provided by a tExtRef instance, e.g. xLN or xDO will also be 
''' able to find the additional semantic of the bound object from the linked existing element.
''' </summary>
<Serializable()> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tFCDA

    Private _ldInst As String

    Private _prefix As String

    Private _lnClass As String

    Private _lnInst As String

    Private _doName As String

    Private _daName As String

    Private _fc As tFCEnum

    ''' <summary>
    ''' prefix follows the same pairing with DefaultValue("") as in tClientLN. ldInst, lnClass,
    ''' lnInst, doName and daName stay Nothing until set and are written only when not Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.prefix = ""
    End Sub

    ''' <summary>
    ''' normalizedString sets the XSD type that XmlSerializer reports for these attributes.
    ''' lnClass below uses the plain string type instead.
    ''' </summary>
    <XmlAttribute(DataType:="normalizedString")> _
    Public Property ldInst() As String
        Get
            Return Me._ldInst
        End Get
        Set(value As String)
            Me._ldInst = value
        End Set
    End Property

    <XmlAttribute(DataType:="normalizedString")> _
    <DefaultValue("")> _
    Public Property prefix() As String
        Get
            Return Me._prefix
        End Get
        Set(value As String)
            Me._prefix = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property lnClass() As String
        Get
            Return Me._lnClass
        End Get
        Set(value As String)
            Me._lnClass = value
        End Set
    End Property

    <XmlAttribute(DataType:="normalizedString")> _
    Public Property lnInst() As String
        Get
            Return Me._lnInst
        End Get
        Set(value As String)
            Me._lnInst = value
        End Set
    End Property

    <XmlAttribute(DataType:="normalizedString")> _
    Public Property doName() As String
        Get
            Return Me._doName
        End Get
        Set(value As String)
            Me._doName = value
        End Set
    End Property

    <XmlAttribute(DataType:="normalizedString")> _
    Public Property daName() As String
        Get
            Return Me._daName
        End Get
        Set(value As String)
            Me._daName = value
        End Set
    End Property

    ''' <summary>
    ''' fc is an enum with no DefaultValue, so it is always written. A new tFCDA holds the zero
    ''' value of tFCEnum until fc is assigned.
    ''' </summary>
    <XmlAttribute()> _
    Public Property fc() As tFCEnum
        Get
            Return Me._fc
        End Get
        Set(value As tFCEnum)
            Me._fc = value
        End Set
    End Property
End Class

''' <summary>
''' Reserved for future internal use
''' </summary>
<Serializable()> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tConfLNs

    Private _fixPrefix As Boolean

    Private _fixLnInst As Boolean

    ''' <summary>
    ''' Both flags start False to match DefaultValue(False). They appear in the XML only when
    ''' True, and an absent attribute reads back as False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.fixPrefix = False
        Me.fixLnInst = False
    End Sub

    ''' <summary>
    ''' Reserved for future internal use
    ''' </summary>
    <XmlAttribute()> _
    <DefaultValue(False)> _
    Public Property fixPrefix() As Boolean
        Get
            Return Me._fixPrefix
        End Get
        Set(value As Boolean)
            Me._fixPrefix = value
        End Set
    End Property

    ''' <summary>
    ''' Reserved for future internal use
    ''' </summary>
    <XmlAttribute()> _
    <DefaultValue(False)> _
    Public Property fixLnInst() As Boolean
        Get
            Return Me._fixLnInst
        End Get
        Set(value As Boolean)
            Me._fixLnInst = value
        End Set
    End Property
End Class

''' <summary>
''' This class is MustInherit, so a value of this type is always one of the four settings
''' classes listed below. XmlSerializer only accepts derived types it has been told about. Each
''' XmlInclude lets a member declared as tServiceSettings hold that subclass, which is then
''' written with an xsi:type attribute. A new subclass needs its own XmlInclude line here, or
''' serializing it through such a member throws.
''' </summary>
<Serializable()> _
<XmlInclude(GetType(tSMVSettings))> _
<XmlInclude(GetType(tGSESettings))> _
<XmlInclude(GetType(tLogSettings))> _
<XmlInclude(GetType(tReportSettings))> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public MustInherit Class tServiceSettings

    Private _cbName As tServiceSettingsEnum

    Private _datSet As tServiceSettingsEnum

    ''' <summary>
    ''' Both values start at Fix, matching DefaultValue(tServiceSettingsEnum.Fix), so Fix is
    ''' never written and a missing attribute reads back as Fix. Each subclass constructor keeps
    ''' the same rule for its own attributes.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.cbName = tServiceSettingsEnum.Fix
        Me.datSet = tServiceSettingsEnum.Fix
    End Sub

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property cbName() As tServiceSettingsEnum
        Get
            Return Me._cbName
        End Get
        Set(value As tServiceSettingsEnum)
            Me._cbName = value
        End Set
    End Property

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property datSet() As tServiceSettingsEnum
        Get
            Return Me._datSet
        End Get
        Set(value As tServiceSettingsEnum)
            Me._datSet = value
        End Set
    End Property
End Class

''' <summary>
''' The setting for attributes "smpRate" (sampledRate) and "dataSet" shall always be explicit and linked with a specific control block.
''' </summary>
<Serializable()> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tSMVSettings
    Inherits tServiceSettings

    Private _SmpRate_Uppercase As Decimal()

    Private _svID As tServiceSettingsEnum

    Private _optFields As tServiceSettingsEnum

    Private _smpRate As tServiceSettingsEnum

    ''' <summary>
    ''' These starting values must stay equal to each property's DefaultValue. Otherwise an
    ''' attribute omitted on writing would read back as a different value.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.svID = tServiceSettingsEnum.Fix
        Me.optFields = tServiceSettingsEnum.Fix
        Me.smpRate = tServiceSettingsEnum.Fix
    End Sub

    ''' <summary>
    ''' The property carries a suffix because Visual Basic names ignore case, so a member called
    ''' SmpRate would clash with the smpRate property below. In the XML, the SmpRate element and
    ''' the smpRate attribute are different names, because XML names are case-sensitive. Each
    ''' SmpRate child element becomes one array entry, in document order. When the array is
    ''' Nothing, no SmpRate element is written.
    ''' </summary>
    <XmlElement("SmpRate")> _
    Public Property SmpRate_Uppercase() As Decimal()
        Get
            Return Me._SmpRate_Uppercase
        End Get
        Set(value As Decimal())
            Me._SmpRate_Uppercase = value
        End Set
    End Property

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property svID() As tServiceSettingsEnum
        Get
            Return Me._svID
        End Get
        Set(value As tServiceSettingsEnum)
            Me._svID = value
        End Set
    End Property

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property optFields() As tServiceSettingsEnum
        Get
            Return Me._optFields
        End Get
        Set(value As tServiceSettingsEnum)
            Me._optFields = value
        End Set
    End Property

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property smpRate() As tServiceSettingsEnum
        Get
            Return Me._smpRate
        End Get
        Set(value As tServiceSettingsEnum)
            Me._smpRate = value
        End Set
    End Property
End Class

''' <summary>
''' The setting for attributes "appID" and "dataSet" shall always be explicit and linked with a specific control block.
''' </summary>
<Serializable()> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tGSESettings
    Inherits tServiceSettings

    Private _appID As tServiceSettingsEnum

    Private _dataLabel As tServiceSettingsEnum

    ''' <summary>
    ''' Same rule as the base constructor: appID and dataLabel start at their DefaultValue, so
    ''' Fix is omitted on writing and restored on reading.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.appID = tServiceSettingsEnum.Fix
        Me.dataLabel = tServiceSettingsEnum.Fix
    End Sub

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property appID() As tServiceSettingsEnum
        Get
            Return Me._appID
        End Get
        Set(value As tServiceSettingsEnum)
            Me._appID = value
        End Set
    End Property

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property dataLabel() As tServiceSettingsEnum
        Get
            Return Me._dataLabel
        End Get
        Set(value As tServiceSettingsEnum)
            Me._dataLabel = value
        End Set
    End Property
End Class

''' <summary>
''' The setting for attributes "logRef" and "dataSet" shall always be explicit and linked with a specific control block.
''' </summary>
<Serializable()> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tLogSettings
    Inherits tServiceSettings

    Private _logEna As tServiceSettingsEnum

    Private _trgOps As tServiceSettingsEnum

    Private _intgPd As tServiceSettingsEnum

    ''' <summary>
    ''' logEna, trgOps and intgPd start at Fix to match their DefaultValue. Only other values
    ''' reach the XML.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.logEna = tServiceSettingsEnum.Fix
        Me.trgOps = tServiceSettingsEnum.Fix
        Me.intgPd = tServiceSettingsEnum.Fix
    End Sub

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property logEna() As tServiceSettingsEnum
        Get
            Return Me._logEna
        End Get
        Set(value As tServiceSettingsEnum)
            Me._logEna = value
        End Set
    End Property

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property trgOps() As tServiceSettingsEnum
        Get
            Return Me._trgOps
        End Get
        Set(value As tServiceSettingsEnum)
            Me._trgOps = value
        End Set
    End Property

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property intgPd() As tServiceSettingsEnum
        Get
            Return Me._intgPd
        End Get
        Set(value As tServiceSettingsEnum)
            Me._intgPd = value
        End Set
    End Property
End Class

''' <summary>
''' The setting for attributes "rptID", optFields, bufTime, trgOps, intgPd and "dataSet" shall always be explicit and linked with a specific control block.
''' </summary>
<Serializable()> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tReportSettings
    Inherits tServiceSettings

    Private _rptID As tServiceSettingsEnum

    Private _optFields As tServiceSettingsEnum

    Private _bufTime As tServiceSettingsEnum

    Private _trgOps As tServiceSettingsEnum

    Private _intgPd As tServiceSettingsEnum

    ''' <summary>
    ''' All five report flags start at Fix to match their DefaultValue. Changing one here
    ''' without changing its DefaultValue would alter how a missing attribute reads back.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.rptID = tServiceSettingsEnum.Fix
        Me.optFields = tServiceSettingsEnum.Fix
        Me.bufTime = tServiceSettingsEnum.Fix
        Me.trgOps = tServiceSettingsEnum.Fix
        Me.intgPd = tServiceSettingsEnum.Fix
    End Sub

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property rptID() As tServiceSettingsEnum
        Get
            Return Me._rptID
        End Get
        Set(value As tServiceSettingsEnum)
            Me._rptID = value
        End Set
    End Property

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property optFields() As tServiceSettingsEnum
        Get
            Return Me._optFields
        End Get
        Set(value As tServiceSettingsEnum)
            Me._optFields = value
        End Set
    End Property

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property bufTime() As tServiceSettingsEnum
        Get
            Return Me._bufTime
        End Get
        Set(value As tServiceSettingsEnum)
            Me._bufTime = value
        End Set
    End Property

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property trgOps() As tServiceSettingsEnum
        Get
            Return Me._trgOps
        End Get
        Set(value As tServiceSettingsEnum)
            Me._trgOps = value
        End Set
    End Property

    <XmlAttribute()> _
    <DefaultValue(tServiceSettingsEnum.Fix)> _
    Public Property intgPd() As tServiceSettingsEnum
        Get
            Return Me._intgPd
        End Get
        Set(value As tServiceSettingsEnum)
            Me._intgPd = value
        End Set
    End Property
End Class

''' <summary>
''' The max attribute value of this element is the number of control blocks of this type that the IED can hold. If no value is indicated or access point name is 
''' specified, then the default value is 1. If no access point is specified, the services supported are valid for the whole IED, else for a specific access point
''' </summary>
<Serializable()> _
<XmlInclude(GetType(tServiceWithMaxAndClient))> _
<XmlInclude(GetType(tServiceWithMaxAndModify))> _
<XmlInclude(GetType(tServiceWithMaxAndMaxAttributes))> _
<XmlInclude(GetType(tServiceWithMaxAndMaxAttributesAndModify))> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tServiceWithMax

    ''' <summary>
    ''' max has no DefaultValue and no Specified companion, so it is always written, even when
    ''' it is 0. An element read without a max attribute leaves it at 1, the field's starting value.
    ''' The XmlInclude lines on this class let a member declared as tServiceWithMax hold any of
    ''' the four listed subclasses.
    ''' </summary>
    Private _max As UInteger = 1

    ''' <summary>
    ''' The max attribute value of this element is the number of control blocks of this type that the IED can hold. If no value is indicated or access point name is 
    ''' specified, then the default value is 1. If no access point is specified, the services supported are valid for the whole IED, else for a specific access point
    ''' </summary>
    <XmlAttribute()> _
    Public Property max() As UInteger
        Get
            Return Me._max
        End Get
        Set(value As UInteger)
            Me._max = value
        End Set
    End Property
End Class

''' <summary>
''' The max attribute supports the same definition as tServiceWithMax. Client attribute if true qualifies the server as being capable to act as a report client. 
''' If absent then default value is true.
''' </summary>
<Serializable()> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tServiceWithMaxAndClient
    Inherits tServiceWithMax

    Private _client As Boolean

    ''' <summary>
    ''' Boolean fields start as False, so the constructor must set client to True to match
    ''' DefaultValue(True). XmlSerializer leaves a True value out of the XML. If the field were
    ''' still False when that XML is read back, a round trip would turn True into False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.client = True
    End Sub

    ''' <summary>
    ''' The max attribute supports the same definition as tServiceWithMax. Client attribute if true qualifies the server as being capable to act as a report client. 
    ''' If absent then default value is true.
    ''' </summary>
    <XmlAttribute()> _
    <DefaultValue(True)> _
    Public Property client() As Boolean
        Get
            Return Me._client
        End Get
        Set(value As Boolean)
            Me._client = value
        End Set
    End Property
End Class

''' <summary>
''' The max attribute supports the same definition as tServiceWithMax. Modify attribute if true qualifies the server as being capable to allow a dynamic definition 
''' of the association (control block addresses). If absent then default value is true.
''' </summary>
<Serializable()> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tServiceWithMaxAndModify
    Inherits tServiceWithMax

    Private _modify As Boolean

    ''' <summary>
    ''' modify is set True here for the same round-trip reason as client. DefaultValue(True)
    ''' drops a True value from the XML, and reading that XML back must give True again, not the
    ''' Boolean default of False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.modify = True
    End Sub

    ''' <summary>
    ''' The max attribute supports the same definition as tServiceWithMax. Modify attribute if true qualifies the server as being capable to allow a dynamic definition 
    ''' of the association (control block addresses). If absent then default value is true.
    ''' </summary>
    <XmlAttribute()> _
    <DefaultValue(True)> _
    Public Property modify() As Boolean
        Get
            Return Me._modify
        End Get
        Set(value As Boolean)
            Me._modify = value
        End Set
    End Property
End Class

''' <summary>
''' Adapted from 61850-6_2004 Schema, tServices.vb file. You will be able to cross-check the cardinality in there against what you see here if you open that file. 
''' Attribute maxAttributes see DatasetElement in figure 66 of the 61850-7-2 ed. 2 standard.
''' </summary>
<Serializable()> _
<XmlInclude(GetType(tServiceWithMaxAndMaxAttributesAndModify))> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tServiceWithMaxAndMaxAttributes
    Inherits tServiceWithMax

    ''' <summary>
    ''' maxAttributes has no DefaultValue, so whether it appears in the XML depends only on
    ''' maxAttributesSpecified. When the attribute is absent on reading, it stays 0. The
    ''' XmlInclude on this class lets a member of this type hold
    ''' tServiceWithMaxAndMaxAttributesAndModify.
    ''' </summary>
    Private _maxAttributes As UInteger

    Private _maxAttributesSpecified As Boolean


    <XmlAttribute()> _
    Public Property maxAttributes As UInteger
        Get
            Return Me._maxAttributes
        End Get
        Set(ByVal value As UInteger)
            ' Value and value name the same parameter, because Visual Basic names ignore case.
            Me._maxAttributes = Value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer pairs this property with maxAttributes by its name. maxAttributes is
    ''' written only while this flag is True, and reading a file sets the flag True when the
    ''' attribute is present. The flag starts False, so setting maxAttributes alone does not put
    ''' it in the output. For example, maxAttributes = 50 with this flag left False writes no
    ''' maxAttributes attribute at all.
    ''' </summary>
    <XmlIgnore()> _
    Public Property maxAttributesSpecified As Boolean
        Get
            Return Me._maxAttributesSpecified
        End Get
        Set(ByVal value As Boolean)
            ' Setting this flag does not change maxAttributes; it only decides whether
            ' maxAttributes is written.
            Me._maxAttributesSpecified = Value
        End Set
    End Property
End Class

''' <summary>
''' The max attribute supports the same definition as tServiceWithMax. Modify attribute if true qualifies the server as being capable to allow a dynamic definition 
''' of the association (control block addresses). If absent then default value is true.
''' </summary>
<Serializable()> _
<GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tServiceWithMaxAndMaxAttributesAndModify
    Inherits tServiceWithMaxAndMaxAttributes

    Private _modify As Boolean

    ''' <summary>
    ''' modify starts True for the same round-trip reason. The property is declared again here
    ''' because this class already inherits tServiceWithMaxAndMaxAttributes and cannot also
    ''' inherit tServiceWithMaxAndModify.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.modify = True
    End Sub

    ''' <summary>
    ''' The max attribute supports the same definition as tServiceWithMax. Modify attribute if true qualifies the server as being capable to allow a dynamic definition 
    ''' of the association (control block addresses). If absent then default value is true.
    ''' </summary>
    <XmlAttribute()> _
    <DefaultValue(True)> _
    Public Property modify() As Boolean
        Get
            Return Me._modify
        End Get
        Set(value As Boolean)
            Me._modify = value
        End Set
    End Property
End Class
