' Holds a decimal quantity as the text content of its element, with unit and multiplier as
' attributes. The subclasses named in XmlInclude (durations, bit rate, voltage) reuse this shape.
' The constructor presets multiplier to the value in its DefaultValue, so that attribute is
' written only when it changes.
Imports System.Xml.Serialization
Imports System.Xml

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL"), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDurationInMilliSec)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDurationInSec)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tBitRateInMbPerSec)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tVoltage))>  _
Public Class tValueWithUnit
    
    ''' <summary>
    ''' unit has neither a DefaultValue nor a preset value, so the serializer writes it every time,
    ''' using the enum's zero-valued member when it was never assigned.
    ''' </summary>
    Private _unit As tSIUnitEnum
    
    Private _multiplier As tUnitMultiplierEnum
    
    Private _Value As Decimal
    
    ''' <summary>
    ''' the constructor assigns default values
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New
        ' Item is also the DefaultValue of multiplier, which keeps the in-memory default and the
        ' omitted-attribute default the same.
        Me.multiplier = tUnitMultiplierEnum.Item
    End Sub
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property unit() As tSIUnitEnum
        Get
            Return Me._unit
        End Get
        Set
            Me._unit = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute(tUnitMultiplierEnum.Item)>  _
    Public Property multiplier() As tUnitMultiplierEnum
        Get
            Return Me._multiplier
        End Get
        Set
            Me._multiplier = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Decimal
        Get
            ' Because of XmlText, Value becomes the element's text rather than an attribute. The
            ' serializer converts it with XML decimal rules, so it uses a culture-independent
            ' format.
            Return Me._Value
        End Get
        Set
            Me._Value = value
        End Set
    End Property
    
End Class
