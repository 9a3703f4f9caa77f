Imports System.CodeDom.Compiler
Imports System.Xml.Serialization

''' <summary>
''' Members map to the SCL namespace. pre-established needs XmlEnum because a hyphen cannot
''' appear in an identifier, while predefined is written as its own name.
''' </summary>
<SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Enum tAssociationKindEnum

    '''<summary>
    '''the peers have determined upon that association in Stage 1 communications configuration
    '''</summary>
    <System.Xml.Serialization.XmlEnumAttribute("pre-established")>
    preestablished

    '''<summary>
    '''the relationship is predefined in this part of the SCL but it shall be
    '''established under the agreements of Stage 2 communications configuration
    '''</summary>
    predefined
End Enum



'''<summary>
'''Functional constraint according to Table 5 in Part 7-2:2003.
'''</summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Enum tFCEnum

    ''' <summary>
    ''' Without XmlEnum, each member name is written verbatim as the fc value. Renaming a member
    ''' changes the XML, and files holding the old text no longer deserialize.
    ''' </summary>
    ST

    MX

    CO

    SP

    SG

    SE

    SV

    CF

    DC

    EX
End Enum

'''<summary>
'''The enumeration lists two types of GSE Control Blocks:
'''</summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Enum tGSEControlTypeEnum

    '''<summary>
    '''used for the Generic Substation State Event (GSSE) control
    '''</summary>
    GSSE

    '''<summary>
    '''used for the Generic Object Oriented Substation Events (GOOSE) control
    '''</summary>
    GOOSE
End Enum

''' <summary>
''' AnonymousType ties this enum to an unnamed attribute type inside the header. IEDName is its
''' only value.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Enum tHeaderNameStructure

    ''' <summary>
    ''' Indicates that the header is an IED Name. 
    ''' (The only structure supported in IEC61850 Part 6)
    ''' </summary>
    IEDName
End Enum


''' <summary>
''' Names are serialized exactly as written, so all and none must keep their lower case.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Enum tPhaseEnum
    ''' <summary>
    ''' A Phase
    ''' </summary>
    A

    ''' <summary>
    ''' B Phase
    ''' </summary>
    B

    ''' <summary>
    ''' C Phase
    ''' </summary>
    C

    ''' <summary>
    ''' N Phase
    ''' </summary>
    N

    ''' <summary>
    ''' All Phases
    ''' </summary>
    all

    ''' <summary>
    ''' No Phase
    ''' </summary>
    none

End Enum

''' <summary>
''' PTR is the only member, so it is also the default value.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Enum tPowerTransformerEnum

    '''<summary>
    '''Power transformer
    '''</summary>
    PTR
End Enum

''' <summary>
''' Allowed values to be used as a value of attribute units in case of an enumeration type tSIUnit:
''' </summary>
<Serializable(),
 GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Enum tSIUnitEnum

    '''<summary>
    '''number
    '''</summary>
    none

    '''<summary>
    '''meter
    '''</summary>
    <XmlEnum("m")>
    m_LowerCase

    '''<summary>
    '''kilogram
    '''</summary>
    kg

    '''<summary>
    '''second
    '''</summary>
    <XmlEnum("s")>
    s_LowerCase

    '''<summary>
    '''ampere
    '''</summary>
    A

    '''<summary>
    '''kelvin
    '''</summary>
    K

    '''<summary>
    '''mole
    '''</summary>
    mol

    '''<summary>
    '''candela
    '''</summary>
    cd

    '''<summary>
    '''degree
    '''</summary>
    deg

    '''<summary>
    '''radian
    '''</summary>
    rad

    '''<summary>
    '''steradian
    '''</summary>
    sr

    '''<summary>
    '''gray
    '''</summary>
    Gy

    '''<summary>
    '''coulomb
    '''</summary>
    q

    '''<summary>
    '''degree celsius
    '''</summary>
    <XmlEnum("°C")>
    C

    '''<summary>
    '''sievert
    '''</summary>
    Sv

    '''<summary>
    '''farad
    '''</summary>
    F

    '''<summary>
    '''coulomb
    '''</summary>
    <XmlEnum("C")>
    C1

    '''<summary>
    '''siemens
    '''</summary>
    <XmlEnum("S")>
    S_UpperCase

    '''<summary>
    '''henry
    '''</summary>
    H

    '''<summary>
    '''volt
    '''</summary>
    V

    '''<summary>
    '''ohm
    '''</summary>
    ohm

    '''<summary>
    '''joule
    '''</summary>
    J

    '''<summary>
    '''newton
    '''</summary>
    N

    '''<summary>
    '''hertz
    '''</summary>
    Hz

    '''<summary>
    '''lux
    '''</summary>
    lx

    '''<summary>
    '''lumen
    '''</summary>
    Lm

    '''<summary>
    '''weber
    '''</summary>
    Wb

    '''<summary>
    '''tesla
    '''</summary>
    T

    '''<summary>
    '''watt
    '''</summary>
    W

    '''<summary>
    '''pascal
    '''</summary>
    Pa

    '''<summary>
    '''square meter
    '''</summary>
    <XmlEnum("m^2")>
    m2

    '''<summary>
    '''cubic meter
    '''</summary>
    <XmlEnum("m^3")>
    m3

    '''<summary>
    '''velocity
    '''</summary>
    <XmlEnum("m/s")>
    ms

    '''<summary>
    '''acceleration
    '''</summary>
    <XmlEnum("m/s^2")>
    ms2

    '''<summary>
    '''volumetric flow rate
    '''</summary>
    <XmlEnum("m^3/s")>
    m3s

    '''<summary>
    '''volumetric
    '''</summary>
    <XmlEnum("m/m^3")>
    mm3

    '''<summary>
    '''molar
    '''</summary>
    <XmlEnum("M")>
    M_UpperCase

    '''<summary>
    '''density
    '''</summary>
    <XmlEnum("kg/m^3")>
    kgm3

    '''<summary>
    '''kinematic viscosity
    '''</summary>
    <XmlEnum("m^2/s")>
    m2s

    '''<summary>
    '''thermal conductivity
    '''</summary>
    <XmlEnum("W/m K")>
    WmK

    '''<summary>
    '''thermal capacity
    '''</summary>
    <XmlEnum("J/K")>
    JK

    '''<summary>
    '''parts per million
    '''</summary>
    ppm

    '''<summary>
    '''rotational frequency
    '''</summary>
    <XmlEnum("s^-1")>
    s1

    '''<summary>
    '''angular velocity
    '''</summary>
    <XmlEnum("rad/s")>
    rads

    '''<summary>
    '''apparent power
    '''</summary>
    VA

    '''<summary>
    '''active power
    '''</summary>
    Watts

    '''<summary>
    '''reactive power
    '''</summary>
    VAr

    '''<summary>
    '''phase angle
    '''</summary>
    phi

    '''<summary>
    '''power factor
    '''</summary>
    <XmlEnum("cos(phi)")>
    cos_phi

    '''<summary>
    '''magnetic flux
    '''</summary>
    Vs

    '''<summary>
    '''voltage squared
    '''</summary>
    <XmlEnum("V^2")>
    V2

    '''<summary>
    '''magnetic flux
    '''</summary>
    [As]

    '''<summary>
    '''current squared
    '''</summary>
    <XmlEnum("A^2")>
    A2

    '''<summary>
    '''current squared time
    '''</summary>
    <XmlEnum("A^2 s")>
    A2s

    '''<summary>
    '''apparent energy
    '''</summary>
    VAh

    '''<summary>
    '''active energy
    '''</summary>
    Wh

    '''<summary>
    '''reactive energy
    '''</summary>
    VArh

    '''<summary>
    '''magnetic flux density
    '''</summary>
    <XmlEnum("V/Hz")>
    VHz

    '''<summary>
    '''bits per second
    '''</summary>
    <XmlEnum("b/s")>
    bs
End Enum

'''<summary>
'''specifies valid settingMode values for ln, lncb, gsecontrolBlock and logControlBlock.
'''</summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Enum tServiceSettingsEnum

    '''<summary>
    ''' A change can happen during
    '''running time due to either a SetParameterValues request or due to an explicit
    '''write request to one of the standardized data attributes, e.g. DO SetPts
    '''</summary>
    Dyn

    '''<summary>
    '''A change of such a parameter is allowed during running time. A
    '''ConfirmParameterValues is to follow the SetParameterValues request.
    '''</summary>
    Conf

    '''<summary>
    '''A change of such a parameter is NOT allowed. The IED has fixed values. Note,
    '''in this case SetParameterValues request has to be rejected.
    '''</summary>
    Fix
End Enum

''' <summary>
''' As with PTR, PTW is the only value and also the default.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Enum tTransformerWindingEnum

    '''<summary>
    '''Power transformer, double winding
    '''</summary>
    PTW
End Enum

''' <summary>
''' Identifiers ignore case, so letter pairs such as m and M, p and P, y and Y, and z and Z need
''' distinct member names. XmlEnum restores the exact letter in the XML. The multiplier scales a
''' value by its power of ten, so 2.5 with k and unit V is 2500 V.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Enum tUnitMultiplierEnum

    '''<summary>
    '''no multiplier
    '''</summary>
    <System.Xml.Serialization.XmlEnumAttribute("")>
    Item

    '''<summary>
    '''milli [10^-3]
    '''</summary>
    <System.Xml.Serialization.XmlEnumAttribute("m")>
    m_LowerCase

    '''<summary>
    '''kilo [10^3]
    '''</summary>
    k

    '''<summary>
    '''mega [10^6]
    '''</summary>
    <System.Xml.Serialization.XmlEnumAttribute("M")>
    M_UpperCase

    '''<summary>
    '''micro [10^-6]
    '''</summary>
    mu

    '''<summary>
    '''yocto [10^-24]
    '''</summary>
    <System.Xml.Serialization.XmlEnumAttribute("y")>
    y_LowerCase

    '''<summary>
    '''zeto [10^-21]
    '''</summary>
    <System.Xml.Serialization.XmlEnumAttribute("z")>
    z_LowerCase

    '''<summary>
    '''atto [10^-18]
    '''</summary>
    a

    '''<summary>
    '''femto [10^-15]
    '''</summary>
    f

    '''<summary>
    '''pico [10^-12]
    '''</summary>
    <System.Xml.Serialization.XmlEnumAttribute("p")>
    p_LowerCase

    '''<summary>
    '''nano [10^-9]
    '''</summary>
    n

    '''<summary>
    '''centi [10^-2]
    '''</summary>
    c

    '''<summary>
    '''deci [10^-1]
    '''</summary>
    d

    '''<summary>
    '''deca [10^1]
    '''</summary>
    da

    '''<summary>
    '''hecto [10^2]
    '''</summary>
    h

    '''<summary>
    '''giga [10^9]
    '''</summary>
    G

    '''<summary>
    '''tera [10^12]
    '''</summary>
    T

    '''<summary>
    '''peta [10^15]
    '''</summary>
    <System.Xml.Serialization.XmlEnumAttribute("P")>
    P_UpperCase

    '''<summary>
    '''exa [10^18]
    '''</summary>
    E

    '''<summary>
    '''zetta [10^21]
    '''</summary>
    <System.Xml.Serialization.XmlEnumAttribute("Z")>
    Z_UpperCase

    '''<summary>
    '''yotta [10^24]
    '''</summary>
    <System.Xml.Serialization.XmlEnumAttribute("Y")>
    Y_UpperCase
End Enum

'''<summary>
'''Allowed values for attribute valKind:
'''</summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
Public Enum tValKindEnum

    '''<summary>
    '''specification
    '''</summary>
    Spec

    '''<summary>
    '''any value which might be changed by the service SetSGValues
    '''</summary>
    Conf

    '''<summary>
    '''actual value which has to be read-only.
    '''</summary>
    RO

    '''<summary>
    '''a value which is available through normal communication services.
    '''</summary>
    [Set]
End Enum
