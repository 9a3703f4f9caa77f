' Maps the control-block, access-point, server and logical-device parts of an SCL document onto
' classes that XmlSerializer reads and writes in the IEC 61850 SCL namespace. Abstract bases carry
' the attributes their subclasses share. The XmlInclude lists let the serializer recognise each
' concrete subclass when it meets one through a base-typed member. Properties marked XmlAttribute
' become XML attributes, arrays marked XmlElement become repeated child elements with no wrapper,
' and unmarked object properties become single child elements named after the property. Wherever a
' property carries DefaultValue, its constructor stores that same value. The serializer omits an
' attribute equal to its default and leaves the property untouched when the attribute is absent,
' so the constructor value is what an omitted attribute reads back as.
Imports System.Xml.Serialization


' -------------------------------------------------------------------------------------------------------------------------------------
' ----------------------------------------------------------- CONTROL BLOCKS --------------------------------------------------------------
' -------------------------------------------------------------------------------------------------------------------------------------

' 6.5.2 Base control model
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Xml.Serialization.XmlInclude(GetType(tSampledValueControl)), _
System.Xml.Serialization.XmlInclude(GetType(tGSEControl)), _
System.Xml.Serialization.XmlInclude(GetType(tControlWithIEDName)), _
System.Xml.Serialization.XmlInclude(GetType(tLogControl)), _
System.Xml.Serialization.XmlInclude(GetType(tReportControl)), _
System.Xml.Serialization.XmlInclude(GetType(tControlWithTriggerOpt)), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public MustInherit Class tControl
   Inherits tNaming

   ''' <summary>
   ''' Shared by every control-block subclass. It has no DefaultValue, so it is written as an
   ''' attribute whenever it is not Nothing and omitted while it is Nothing.
   ''' </summary>
   Private _datSet As String

   ''' <summary>
   ''' Protected because the class is MustInherit, so only subclass constructors reach it. The
   ''' tNaming constructor runs before any subclass body.
   ''' </summary>
   Protected Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' The normalizedString data type tells the serializer the schema type. The accessor stores the
   ''' value exactly as given and does no trimming of its own.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")> _
   Public Property datSet() As String
      Get
         Return Me._datSet
      End Get
      Set(value As String)
         Me._datSet = value
      End Set
   End Property
End Class

' 6.5.2 Base control model
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Xml.Serialization.XmlInclude(GetType(tSampledValueControl)), _
System.Xml.Serialization.XmlInclude(GetType(tGSEControl)), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tControlWithIEDName
   Inherits tControl

   ''' <summary>
   ''' One entry per IEDName child element. It stays Nothing when the document has none, and a
   ''' Nothing array writes no IEDName elements at all.
   ''' </summary>
   Private _IEDName() As String

   Private _confRev As UInt32

   ''' <summary>
   ''' Paired with confRev by the serializer's Specified naming rule. confRev is written only while
   ''' this flag is True, and reading sets the flag True only when the confRev attribute is present.
   ''' So confRev = 0 with this False means "absent", while 0 with it True is an explicit revision
   ''' 0.
   ''' </summary>
   Private _confRevSpecified As Boolean

   ''' <summary>
   ''' Sets no fields, so confRev starts at 0 and confRevSpecified at False until a caller or the
   ''' serializer changes them.
   ''' </summary>
   Public Sub New()
MyBase.New()
   End Sub

   ''' <summary>
   ''' Element form rather than attribute form: each string becomes the text of its own IEDName
   ''' element, and the array keeps document order.
   ''' </summary>
   <System.Xml.Serialization.XmlElementAttribute("IEDName", DataType:="normalizedString")> _
   Public Property IEDName() As String()
      Get
         Return Me._IEDName
      End Get
      Set(value As String())
         Me._IEDName = value
      End Set
   End Property

   ''' <summary>
   ''' Assigning a value here does not by itself make the attribute appear in output;
   ''' confRevSpecified must also be set True.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute()> _
   Public Property confRev() As UInt32
      Get
         Return Me._confRev
      End Get
      Set(value As UInt32)
         Me._confRev = value
      End Set
   End Property

   ''' <summary>
   ''' XmlIgnore keeps the flag itself out of the XML; its only role is steering whether confRev is
   ''' written and recording whether it was read.
   ''' </summary>
   <System.Xml.Serialization.XmlIgnoreAttribute()> _
   Public Property confRevSpecified() As Boolean
      Get
         Return Me._confRevSpecified
      End Get
      Set(value As Boolean)
         Me._confRevSpecified = value
      End Set
   End Property
End Class

' 6.5.2.5.13 MSVControl
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tSampledValueControl
   Inherits tControlWithIEDName

   ''' <summary>
   ''' Written as an SmvOpts child element only when not Nothing. The constructor leaves it Nothing,
   ''' so a new instance has no SmvOpts element.
   ''' </summary>
   Private _SmvOpts As tSampledValueControlSmvOpts

   Private _smvID As String

   Private _multicast As Boolean

   Private _smpRate As UInt32

   Private _nofASDU As UInt32

   ''' <summary>
   ''' The parameterless base constructors run implicitly before this body, even without an explicit
   ''' MyBase.New call.
   ''' </summary>
   Public Sub New()
      ' Must agree with DefaultValue(True) on multicast. An absent multicast attribute is left
      ' untouched on read, so this assignment is what makes it come back True. A True value is
      ' left out on write; only multicast = False produces the attribute.
      _multicast = True
   End Sub

   Public Property SmvOpts() As tSampledValueControlSmvOpts
      Get
         Return Me._SmvOpts
      End Get
      Set(value As tSampledValueControlSmvOpts)
         Me._SmvOpts = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")> _
   Public Property smvID() As String
      Get
         Return Me._smvID
      End Get
      Set(value As String)
         Me._smvID = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(True)> _
   Public Property multicast() As Boolean
      Get
         Return Me._multicast
      End Get
      Set(value As Boolean)
         Me._multicast = value
      End Set
   End Property

   ''' <summary>
   ''' Has neither a DefaultValue nor a Specified flag, so the attribute is always written, 0
   ''' included. UInt32 limits it to 0 through 4294967295, and text outside that range fails to
   ''' read.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute()> _
   Public Property smpRate() As UInt32
      Get
         Return Me._smpRate
      End Get
      Set(value As UInt32)
         Me._smpRate = value
      End Set
   End Property

   ''' <summary>
   ''' Follows the same rule as smpRate: always written. An absent attribute on read and an explicit
   ''' 0 therefore both end up as 0 here.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute()> _
   Public Property nofASDU() As UInt32
      Get
         Return Me._nofASDU
      End Get
      Set(value As UInt32)
         Me._nofASDU = value
      End Set
   End Property
End Class

' 6.5.2.5.13 MSVControl
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tSampledValueControlSmvOpts

   ''' <summary>
   ''' Five independent option flags, written as attributes of the SmvOpts element. Nothing in this
   ''' class ties one flag to another.
   ''' </summary>
   Private _refreshTime As Boolean

   Private _sampleSynchronized As Boolean

   Private _sampleRate As Boolean

   Private _security As Boolean

   Private _dataRef As Boolean
   ''' <summary>
   ''' Each False matches its DefaultValue(False). A fresh instance therefore serializes as an
   ''' SmvOpts element with no attributes, and every omitted attribute reads back False.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      _refreshTime = False
      _sampleSynchronized = False
      _sampleRate = False
      _security = False
      _dataRef = False
   End Sub

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property refreshTime() As Boolean
      Get
         Return Me._refreshTime
      End Get
      Set(value As Boolean)
         Me._refreshTime = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property sampleSynchronized() As Boolean
      Get
         Return Me._sampleSynchronized
      End Get
      Set(value As Boolean)
         Me._sampleSynchronized = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property sampleRate() As Boolean
      Get
         Return Me._sampleRate
      End Get
      Set(value As Boolean)
         Me._sampleRate = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property security() As Boolean
      Get
         Return Me._security
      End Get
      Set(value As Boolean)
         Me._security = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property dataRef() As Boolean
      Get
         Return Me._dataRef
      End Get
      Set(value As Boolean)
         Me._dataRef = value
      End Set
   End Property
End Class

' 6.5.2.7.3 GSEControl
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tGSEControl
   Inherits tControlWithIEDName

   ''' <summary>
   ''' An enum value; the serializer writes the member name as the attribute text and parses it back
   ''' by name.
   ''' </summary>
   Private _type As tGSEControlTypeEnum

   Private _appID As String

   ''' <summary>
   ''' GOOSE must equal the DefaultValue on type. With the two in step, a GOOSE control block omits
   ''' the type attribute, and a block read without one comes back as GOOSE.
   ''' </summary>
   Public Sub New()
      _type = tGSEControlTypeEnum.GOOSE
   End Sub

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(tGSEControlTypeEnum.GOOSE)> _
   Public Property type() As tGSEControlTypeEnum
      Get
         Return Me._type
      End Get
      Set(value As tGSEControlTypeEnum)
         Me._type = value
      End Set
   End Property

   ''' <summary>
   ''' Has no default, so it stays Nothing, and is omitted from output, until it is assigned.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")> _
   Public Property appID() As String
      Get
         Return Me._appID
      End Get
      Set(value As String)
         Me._appID = value
      End Set
   End Property
End Class

' 6.5.3 Control blocks with trigger option
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Xml.Serialization.XmlInclude(GetType(tLogControl)), _
System.Xml.Serialization.XmlInclude(GetType(tReportControl)), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public MustInherit Class tControlWithTriggerOpt
   Inherits tControl

   ''' <summary>
   ''' Written as a TrgOps child element when set. It is Nothing after construction, so by default
   ''' no TrgOps element appears.
   ''' </summary>
   Private _TrgOps As tTrgOps

   Private _intgPd As UInt32

   ''' <summary>
   ''' Public, yet callable only through a subclass constructor because the class is MustInherit.
   ''' The zero matches the DefaultValue on intgPd.
   ''' </summary>
   Public Sub New()
      _intgPd = 0
   End Sub

   Public Property TrgOps() As tTrgOps
      Get
         Return Me._TrgOps
      End Get
      Set(value As tTrgOps)
         Me._TrgOps = value
      End Set
   End Property

   ''' <summary>
   ''' The Type-plus-string form of DefaultValue produces a default of type UInt32, matching the
   ''' property. A zero integrity period is then recognised as the default and left out of the
   ''' output.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(GetType(UInt32), "0")> _
   Public Property intgPd() As UInt32
      Get
         Return Me._intgPd
      End Get
      Set(value As UInt32)
         Me._intgPd = value
      End Set
   End Property
End Class

' 6.5.5 LogControl
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tLogControl
   Inherits tControlWithTriggerOpt

   ''' <summary>
   ''' Has no default; the attribute is omitted while this is Nothing.
   ''' </summary>
   Private _logName As String

   Private _logEna As Boolean

   Private _reasonCode As Boolean
   ''' <summary>
   ''' Both flags start True to agree with their DefaultValue(True). The base constructor has
   ''' already set intgPd to 0 before this body runs.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      _logEna = True
      _reasonCode = True
   End Sub

   <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")> _
   Public Property logName() As String
      Get
         Return Me._logName
      End Get
      Set(value As String)
         Me._logName = value
      End Set
   End Property

   ''' <summary>
   ''' Omitted from output while True; only a False value produces a logEna attribute, and a log
   ''' control read without one is enabled.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(True)> _
   Public Property logEna() As Boolean
      Get
         Return Me._logEna
      End Get
      Set(value As Boolean)
         Me._logEna = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(True)> _
   Public Property reasonCode() As Boolean
      Get
         Return Me._reasonCode
      End Get
      Set(value As Boolean)
         Me._reasonCode = value
      End Set
   End Property
End Class

' 6.5.4 ReportControl
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tReportControl
   Inherits tControlWithTriggerOpt

   ''' <summary>
   ''' Optional-field flags, written as an OptFields child element when not Nothing. The constructor
   ''' leaves this Nothing.
   ''' </summary>
   Private _OptFields As tReportControlOptFields

   ''' <summary>
   ''' Written as an RptEnabled child element when not Nothing; no instance is created here.
   ''' </summary>
   Private _RptEnabled As tRptEnabled

   Private _rptID As String

   ''' <summary>
   ''' Unlike tControlWithIEDName, this class has no confRevSpecified partner. The attribute is
   ''' therefore always written, and an absent one reads back as 0.
   ''' </summary>
   Private _confRev As UInt32

   Private _buffered As Boolean

   Private _bufTime As UInt32

   ''' <summary>
   ''' The base constructor sets intgPd to 0 before these lines run. Both values match the
   ''' DefaultValue on buffered and bufTime, so an unbuffered report with zero buffer time writes
   ''' neither attribute.
   ''' </summary>
   Public Sub New()
      _buffered = False
      _bufTime = 0
   End Sub

   Public Property OptFields() As tReportControlOptFields
      Get
         Return Me._OptFields
      End Get
      Set(value As tReportControlOptFields)
         Me._OptFields = value
      End Set
   End Property

   Public Property RptEnabled() As tRptEnabled
      Get
         Return Me._RptEnabled
      End Get
      Set(value As tRptEnabled)
         Me._RptEnabled = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")> _
   Public Property rptID() As String
      Get
         Return Me._rptID
      End Get
      Set(value As String)
         Me._rptID = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute()> _
   Public Property confRev() As UInt32
      Get
         Return Me._confRev
      End Get
      Set(value As UInt32)
         Me._confRev = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property buffered() As Boolean
      Get
         Return Me._buffered
      End Get
      Set(value As Boolean)
         Me._buffered = value
      End Set
   End Property

   ''' <summary>
   ''' Uses the same typed zero default as intgPd, so a buffer time of 0 is left out of the output
   ''' and reads back as 0 when absent.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(GetType(UInt32), "0")> _
   Public Property bufTime() As UInt32
      Get
         Return Me._bufTime
      End Get
      Set(value As UInt32)
         Me._bufTime = value
      End Set
   End Property
End Class

' 6.5.4 ReportControl
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tReportControlOptFields

   ''' <summary>
   ''' Seven independent flags, written as attributes of the OptFields element.
   ''' </summary>
   Private _seqNum As Boolean

   Private _timeStamp As Boolean

   Private _dataSet As Boolean

   Private _reasonCode As Boolean

   Private _dataRef As Boolean

   Private _entryID As Boolean

   Private _configRef As Boolean
   ''' <summary>
   ''' All seven start False to agree with DefaultValue(False). Only flags a caller or the document
   ''' sets True are written; for example, setting seqNum alone writes one attribute.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      _seqNum = False
      _timeStamp = False
      _dataSet = False
      _reasonCode = False
      _dataRef = False
      _entryID = False
      _configRef = False
   End Sub

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property seqNum() As Boolean
      Get
         Return Me._seqNum
      End Get
      Set(value As Boolean)
         Me._seqNum = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property timeStamp() As Boolean
      Get
         Return Me._timeStamp
      End Get
      Set(value As Boolean)
         Me._timeStamp = value
      End Set
   End Property

   ''' <summary>
   ''' A Boolean option flag, separate from the datSet string that tControl holds.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property dataSet() As Boolean
      Get
         Return Me._dataSet
      End Get
      Set(value As Boolean)
         Me._dataSet = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property reasonCode() As Boolean
      Get
         Return Me._reasonCode
      End Get
      Set(value As Boolean)
         Me._reasonCode = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property dataRef() As Boolean
      Get
         Return Me._dataRef
      End Get
      Set(value As Boolean)
         Me._dataRef = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property entryID() As Boolean
      Get
         Return Me._entryID
      End Get
      Set(value As Boolean)
         Me._entryID = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property configRef() As Boolean
      Get
         Return Me._configRef
      End Get
      Set(value As Boolean)
         Me._configRef = value
      End Set
   End Property
End Class

' 6.3.3 Substation section
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tAccessPoint
   Inherits tNaming

   ''' <summary>
   ''' Holds LN and Server children together in one array, in document order. It stays Nothing when
   ''' the access point has neither kind of child.
   ''' </summary>
   Private _Items() As tUnNaming

   Private _router As Boolean

   Private _clock As Boolean
   ''' <summary>
   ''' Both flags start False to match their DefaultValue, so neither attribute is written unless
   ''' set True.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      _router = False
      _clock = False
   End Sub

   ''' <summary>
   ''' Two XmlElement mappings on one array. On read, an LN element creates a tLN and a Server
   ''' element creates a tServer. On write, each item's runtime class picks the element name, so an
   ''' item of any other class makes serialization fail.
   ''' </summary>
   <System.Xml.Serialization.XmlElementAttribute("LN", GetType(tLN)), _
   System.Xml.Serialization.XmlElementAttribute("Server", GetType(tServer))> _
   Public Property Items() As tUnNaming()
      Get
         Return Me._Items
      End Get
      Set(value As tUnNaming())
         Me._Items = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property router() As Boolean
      Get
         Return Me._router
      End Get
      Set(value As Boolean)
         Me._router = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property clock() As Boolean
      Get
         Return Me._clock
      End Get
      Set(value As Boolean)
         Me._clock = value
      End Set
   End Property
End Class

' 6.4.5 Type LN version 2003
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Xml.Serialization.XmlRootAttribute("LN", [Namespace]:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tLN
   Inherits tAnyLN

   ''' <summary>
   ''' Has no DataType, default or Specified flag, so it is written whenever it is not Nothing.
   ''' </summary>
   Private _lnClass As String

   Private _inst As UInt32

   Private _prefix As String
   ''' <summary>
   ''' The empty value matches DefaultValue(""). An LN read without a prefix attribute therefore
   ''' holds an empty string rather than Nothing, and an empty prefix is not written.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      _prefix = ""
   End Sub

   <System.Xml.Serialization.XmlAttributeAttribute()> _
   Public Property lnClass() As String
      Get
         Return Me._lnClass
      End Get
      Set(value As String)
         Me._lnClass = value
      End Set
   End Property

   ''' <summary>
   ''' Always written, even when 0, because it has neither a default nor a Specified flag.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute()> _
   Public Property inst() As UInt32
      Get
         Return Me._inst
      End Get
      Set(value As UInt32)
         Me._inst = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString"), _
   System.ComponentModel.DefaultValue("")> _
   Public Property prefix() As String
      Get
         Return Me._prefix
      End Get
      Set(value As String)
         Me._prefix = value
      End Set
   End Property
End Class

' 6.3.5 Server section
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tServer
   Inherits tUnNaming

   ''' <summary>
   ''' Written as an Authentication child element when not Nothing. The constructor does not create
   ''' one.
   ''' </summary>
   Private _Authentication As tServerAuthentication

   Private _LDevice() As tLDevice

   Private _Association() As tAssociation

   Private _timeout As UInt32
   ''' <summary>
   ''' 30 matches the DefaultValue on timeout. A server read without a timeout attribute gets 30,
   ''' and a server whose timeout is 30 writes no timeout attribute, while 60 would be written.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      _timeout = 30
   End Sub

   Public Property Authentication() As tServerAuthentication
      Get
         Return Me._Authentication
      End Get
      Set(value As tServerAuthentication)
         Me._Authentication = value
      End Set
   End Property

   ''' <summary>
   ''' Repeated LDevice child elements with no wrapper element; none are written while this is
   ''' Nothing.
   ''' </summary>
   <System.Xml.Serialization.XmlElementAttribute("LDevice")> _
   Public Property LDevice() As tLDevice()
      Get
         Return Me._LDevice
      End Get
      Set(value As tLDevice())
         Me._LDevice = value
      End Set
   End Property

   ''' <summary>
   ''' Repeated Association child elements; a Nothing array writes none and reads back as Nothing
   ''' when the document has none.
   ''' </summary>
   <System.Xml.Serialization.XmlElementAttribute("Association")> _
   Public Property Association() As tAssociation()
      Get
         Return Me._Association
      End Get
      Set(value As tAssociation())
         Me._Association = value
      End Set
   End Property

   ''' <summary>
   ''' Uses the typed UInt32 form of DefaultValue, so the default compares equal to the property's
   ''' own type.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(GetType(UInt32), "30")> _
   Public Property timeout() As UInt32
      Get
         Return Me._timeout
      End Get
      Set(value As UInt32)
         Me._timeout = value
      End Set
   End Property
End Class

' 6.3.5 Server section
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tServerAuthentication

   ''' <summary>
   ''' Five authentication flags, written as attributes of the Authentication element. Nothing here
   ''' keeps them mutually exclusive, so several may be True at once.
   ''' </summary>
   Private _none As Boolean

   Private _password As Boolean

   Private _weak As Boolean

   Private _strong As Boolean

   Private _certificate As Boolean
   ''' <summary>
   ''' none starts True and the others False, each matching its DefaultValue. A fresh instance
   ''' writes an Authentication element with no attributes. Setting password True while none stays
   ''' True writes only password="true".
   ''' </summary>
   Public Sub New()
      MyBase.New()
      _none = True
      _password = False
      _weak = False
      _strong = False
      _certificate = False
   End Sub

   ''' <summary>
   ''' Omitted while True; only none = False is written, and an element without it reads back True.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(True)> _
   Public Property none() As Boolean
      Get
         Return Me._none
      End Get
      Set(value As Boolean)
         Me._none = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property password() As Boolean
      Get
         Return Me._password
      End Get
      Set(value As Boolean)
         Me._password = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property weak() As Boolean
      Get
         Return Me._weak
      End Get
      Set(value As Boolean)
         Me._weak = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property strong() As Boolean
      Get
         Return Me._strong
      End Get
      Set(value As Boolean)
         Me._strong = value
      End Set
   End Property

   <System.Xml.Serialization.XmlAttributeAttribute(), _
   System.ComponentModel.DefaultValue(False)> _
   Public Property certificate() As Boolean
      Get
         Return Me._certificate
      End Get
      Set(value As Boolean)
         Me._certificate = value
      End Set
   End Property
End Class

' 6.3.5 Server section
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class tLDevice
   Inherits tUnNaming

   ''' <summary>
   ''' Written as an LN0 child element when not Nothing. It is typed as the LN0 class declared at
   ''' the end, not as tLN0.
   ''' </summary>
   Private _LN0 As LN0

   Private _LN() As tLN

   ''' <summary>
   ''' Written as an AccessControl child element when not Nothing; the constructor leaves it
   ''' Nothing.
   ''' </summary>
   Private _AccessControl As tAccessControl

   Private _inst As String

   Private _ldName As String
   Public Sub New()
      MyBase.New()
   End Sub

   Public Property LN0() As LN0
      Get
         Return Me._LN0
      End Get
      Set(value As LN0)
         Me._LN0 = value
      End Set
   End Property

   ''' <summary>
   ''' Each tLN becomes its own LN element with no wrapper. A Nothing array writes none.
   ''' </summary>
   <System.Xml.Serialization.XmlElementAttribute("LN")> _
   Public Property LN() As tLN()
      Get
         Return Me._LN
      End Get
      Set(value As tLN())
         Me._LN = value
      End Set
   End Property

   Public Property AccessControl() As tAccessControl
      Get
         Return Me._AccessControl
      End Get
      Set(value As tAccessControl)
         Me._AccessControl = value
      End Set
   End Property

   ''' <summary>
   ''' Held as a string here, whereas tLN keeps its inst as a UInt32. The two are not
   ''' interchangeable.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")> _
   Public Property inst() As String
      Get
         Return Me._inst
      End Get
      Set(value As String)
         Me._inst = value
      End Set
   End Property

   ''' <summary>
   ''' Declares the XML Name schema type for this attribute; it is omitted while Nothing.
   ''' </summary>
   <System.Xml.Serialization.XmlAttributeAttribute(DataType:="Name")> _
   Public Property ldName() As String
      Get
         Return Me._ldName
      End Get
      Set(value As String)
         Me._ldName = value
      End Set
   End Property
End Class

' =======================================================================
' 6.4.8 Type LN0
' =======================================================================
<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL", AnonymousType:=True), _
System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False), _
System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Partial Public Class LN0
   Inherits tLN0

   ''' <summary>
   ''' Adds no members to tLN0. It exists so the LN0 element gets its own anonymous XML type and can
   ''' also be read or written as a document root.
   ''' </summary>
   Public Sub New()
      MyBase.New()
   End Sub
End Class
