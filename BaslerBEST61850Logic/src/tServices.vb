Imports System.Xml.Serialization
Imports System.Xml

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
Public Class tServices

    ''' <summary>
    ''' This class does not derive from tBaseElement, so it has no catch-all members. Unknown child
    ''' elements are dropped on read and lost on save. Child elements are written in the order these
    ''' properties are declared. Any property left as Nothing is simply not written, so an absent
    ''' service and an unset property look the same.
    ''' </summary>
    Private _DynAssociation As tServiceYesNo

    ''' <summary>
    ''' SettingGroups has its own type, unlike the tServiceYesNo fields around it, so the compiler
    ''' rejects an attempt to assign it from or to one of those neighbours.
    ''' </summary>
    Private _SettingGroups As tServicesSettingGroups

    ''' <summary>
    ''' From here on, many fields share tServiceYesNo. Assigning the wrong one still compiles, and
    ''' the value is then written under the other service's element name.
    ''' </summary>
    Private _GetDirectory As tServiceYesNo

    Private _GetDataObjectDefinition As tServiceYesNo

    Private _DataObjectDirectory As tServiceYesNo

    ''' <summary>
    ''' GetDataSetValue and SetDataSetValue differ only in their first word. Mixing them up compiles
    ''' without complaint and swaps which of the two elements carries the value.
    ''' </summary>
    Private _GetDataSetValue As tServiceYesNo

    Private _SetDataSetValue As tServiceYesNo

    Private _DataSetDirectory As tServiceYesNo

    ''' <summary>
    ''' ConfDataSet and DynDataSet use different types. Moving a value between them needs a
    ''' conversion, not an assignment.
    ''' </summary>
    Private _ConfDataSet As tServiceWithMaxAndMaxAttributesAndModify

    Private _DynDataSet As tServiceWithMaxAndMaxAttributes

    Private _ReadWrite As tServiceYesNo

    Private _TimerActivatedControl As tServiceYesNo

    ''' <summary>
    ''' ConfReportControl and ConfLogControl also share one type, tServiceWithMax. As with GOOSE and
    ''' GSSE, only the property name tells their elements apart.
    ''' </summary>
    Private _ConfReportControl As tServiceWithMax

    Private _GetCBValues As tServiceYesNo

    Private _ConfLogControl As tServiceWithMax

    ''' <summary>
    ''' Each of the four settings fields has a distinct type. Unlike the yes/no fields, they cannot
    ''' be confused with each other by assignment.
    ''' </summary>
    Private _ReportSettings As tReportSettings

    Private _LogSettings As tLogSettings

    Private _GSESettings As tGSESettings

    Private _SMVSettings As tSMVSettings

    Private _GSEDir As tServiceYesNo

    ''' <summary>
    ''' GOOSE and GSSE share one type. Only the property name decides which element is written, so
    ''' the two properties must not be renamed or swapped.
    ''' </summary>
    Private _GOOSE As tServiceWithMaxAndClient

    Private _GSSE As tServiceWithMaxAndClient

    Private _FileHandling As tServiceYesNo

    ''' <summary>
    ''' ConfLNs is the last field declared, so its element comes after FileHandling in the written
    ''' output.
    ''' </summary>
    Private _ConfLNs As tConfLNs

    '''<remarks/>
    Public Property DynAssociation() As tServiceYesNo
        Get
            ' Every getter returns the stored object itself. Changing its members changes this
            ' configuration directly.
            Return Me._DynAssociation
        End Get
        Set(ByVal value As tServiceYesNo)
            ' Every setter stores the value it is given as is, with no check. Assigning Nothing is
            ' how a service is dropped from the next save.
            Me._DynAssociation = value
        End Set
    End Property

    '''<remarks/>
    Public Property SettingGroups() As tServicesSettingGroups
        Get
            ' No property carries an XmlElement attribute, so XmlSerializer uses each property
            ' name as the element name. Renaming a public property changes the element it reads
            ' and writes, and files saved before the rename no longer load into it.
            Return Me._SettingGroups
        End Get
        Set(ByVal value As tServicesSettingGroups)
            ' On read, XmlSerializer calls a setter only for an element present in the input. A
            ' service missing from the file leaves its field at its default of Nothing, since no
            ' field has an initializer.
            Me._SettingGroups = value
        End Set
    End Property

    '''<remarks/>
    Public Property GetDirectory() As tServiceYesNo
        Get
            Return Me._GetDirectory
        End Get
        Set(ByVal value As tServiceYesNo)
            Me._GetDirectory = value
        End Set
    End Property

    '''<remarks/>
    Public Property GetDataObjectDefinition() As tServiceYesNo
        Get
            Return Me._GetDataObjectDefinition
        End Get
        Set(ByVal value As tServiceYesNo)
            Me._GetDataObjectDefinition = value
        End Set
    End Property

    '''<remarks/>
    Public Property DataObjectDirectory() As tServiceYesNo
        Get
            Return Me._DataObjectDirectory
        End Get
        Set(ByVal value As tServiceYesNo)
            Me._DataObjectDirectory = value
        End Set
    End Property

    '''<remarks/>
    Public Property GetDataSetValue() As tServiceYesNo
        Get
            Return Me._GetDataSetValue
        End Get
        Set(ByVal value As tServiceYesNo)
            Me._GetDataSetValue = value
        End Set
    End Property

    '''<remarks/>
    Public Property SetDataSetValue() As tServiceYesNo
        Get
            Return Me._SetDataSetValue
        End Get
        Set(ByVal value As tServiceYesNo)
            Me._SetDataSetValue = value
        End Set
    End Property

    '''<remarks/>
    Public Property DataSetDirectory() As tServiceYesNo
        Get
            Return Me._DataSetDirectory
        End Get
        Set(ByVal value As tServiceYesNo)
            Me._DataSetDirectory = value
        End Set
    End Property

    '''<remarks/>
    Public Property ConfDataSet() As tServiceWithMaxAndMaxAttributesAndModify
        Get
            ' An absent ConfDataSet element leaves this getter returning Nothing. Callers must
            ' test for Nothing before reading members of the result.
            Return Me._ConfDataSet
        End Get
        Set(ByVal value As tServiceWithMaxAndMaxAttributesAndModify)
            Me._ConfDataSet = value
        End Set
    End Property

    '''<remarks/>
    Public Property DynDataSet() As tServiceWithMaxAndMaxAttributes
        Get
            Return Me._DynDataSet
        End Get
        Set(ByVal value As tServiceWithMaxAndMaxAttributes)
            ' DynDataSet is set and read separately from ConfDataSet. Filling one never fills the
            ' other, even when both describe data sets.
            Me._DynDataSet = value
        End Set
    End Property

    '''<remarks/>
    Public Property ReadWrite() As tServiceYesNo
        Get
            Return Me._ReadWrite
        End Get
        Set(ByVal value As tServiceYesNo)
            Me._ReadWrite = value
        End Set
    End Property

    '''<remarks/>
    Public Property TimerActivatedControl() As tServiceYesNo
        Get
            Return Me._TimerActivatedControl
        End Get
        Set(ByVal value As tServiceYesNo)
            Me._TimerActivatedControl = value
        End Set
    End Property

    '''<remarks/>
    Public Property ConfReportControl() As tServiceWithMax
        Get
            Return Me._ConfReportControl
        End Get
        Set(ByVal value As tServiceWithMax)
            ' Callers reading ConfReportControl need the same Nothing check as for the other
            ' getters, because no field is created on construction.
            Me._ConfReportControl = value
        End Set
    End Property

    '''<remarks/>
    Public Property GetCBValues() As tServiceYesNo
        Get
            Return Me._GetCBValues
        End Get
        Set(ByVal value As tServiceYesNo)
            Me._GetCBValues = value
        End Set
    End Property

    '''<remarks/>
    Public Property ConfLogControl() As tServiceWithMax
        Get
            Return Me._ConfLogControl
        End Get
        Set(ByVal value As tServiceWithMax)
            Me._ConfLogControl = value
        End Set
    End Property

    '''<remarks/>
    Public Property ReportSettings() As tReportSettings
        Get
            Return Me._ReportSettings
        End Get
        Set(ByVal value As tReportSettings)
            Me._ReportSettings = value
        End Set
    End Property

    '''<remarks/>
    Public Property LogSettings() As tLogSettings
        Get
            Return Me._LogSettings
        End Get
        Set(ByVal value As tLogSettings)
            Me._LogSettings = value
        End Set
    End Property

    '''<remarks/>
    Public Property GSESettings() As tGSESettings
        Get
            Return Me._GSESettings
        End Get
        Set(ByVal value As tGSESettings)
            Me._GSESettings = value
        End Set
    End Property

    '''<remarks/>
    Public Property SMVSettings() As tSMVSettings
        Get
            Return Me._SMVSettings
        End Get
        Set(ByVal value As tSMVSettings)
            ' The settings properties hold composite objects, so replacing one through its setter
            ' discards every value in the old object at once. Changing a single member through the
            ' getter keeps the rest.
            Me._SMVSettings = value
        End Set
    End Property

    '''<remarks/>
    Public Property GSEDir() As tServiceYesNo
        Get
            Return Me._GSEDir
        End Get
        Set(ByVal value As tServiceYesNo)
            Me._GSEDir = value
        End Set
    End Property

    '''<remarks/>
    Public Property GOOSE() As tServiceWithMaxAndClient
        Get
            Return Me._GOOSE
        End Get
        Set(ByVal value As tServiceWithMaxAndClient)
            ' GOOSE and GSSE each have their own backing field. Setting one through its own
            ' property leaves the other unchanged.
            Me._GOOSE = value
        End Set
    End Property

    '''<remarks/>
    Public Property GSSE() As tServiceWithMaxAndClient
        Get
            Return Me._GSSE
        End Get
        Set(ByVal value As tServiceWithMaxAndClient)
            Me._GSSE = value
        End Set
    End Property

    '''<remarks/>
    Public Property FileHandling() As tServiceYesNo
        Get
            ' FileHandling is stored like the other yes/no services. Only its position among the
            ' properties sets where its element falls in the output.
            Return Me._FileHandling
        End Get
        Set(ByVal value As tServiceYesNo)
            Me._FileHandling = value
        End Set
    End Property

    '''<remarks/>
    Public Property ConfLNs() As tConfLNs
        Get
            Return Me._ConfLNs
        End Get
        Set(ByVal value As tConfLNs)
            ' Assigning ConfLNs replaces the whole object. When the value is Nothing, the service
            ' is simply not written as the last child element.
            Me._ConfLNs = value
        End Set
    End Property
End Class
