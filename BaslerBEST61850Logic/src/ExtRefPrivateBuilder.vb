' Reads, edits, writes and prunes the private block of type BE_ExtRefInfo kept in an SCL tInputs,
' which holds one attribute record per external reference. GetBaslerExtRefPrivateData finds that
' tPrivate and parses its XML nodes into a BaslerExtRefDataPrivate. The lookup and removal helpers
' work on that parsed object. SaveBaslerExtRefPrivateData serializes it with XmlSerializer and
' puts it back into the Private array. VerifyExtRefPrivateData ties these steps together: it reads
' the block, keeps only records that still match a tExtRef in the same inputs, and saves the
' result. Records are matched by ldInst, iedName, intAddr and the DataTags string.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml

Friend Class ExtRefPrivateBuilder

    ''' <summary>
    ''' Returns Nothing when Private is Nothing, when it has no BE_ExtRefInfo entry, or when it has
    ''' more than one. A single entry is parsed by the private overload that takes a tPrivate, so a
    ''' parse failure also comes back as Nothing.
    ''' </summary>
    Public Shared Function GetBaslerExtRefPrivateData(ByVal inputs As tInputs) As BaslerExtRefDataPrivate
        Dim extRefPrivateData As BaslerExtRefDataPrivate = Nothing

        ' Find the index of the tPrivate node that we're interested in.  Verify that
        ' exactly 1 BE_ExtRefInfo exists (there can only be 1).
        Dim indexOfPrivateBE_ExtRefInfo As Integer = -1
        Dim ExtRefInfoCount As Integer = 0
        ' For Each gives no index, so i counts positions by hand. The recorded index is that of
        ' the last matching entry, which is only used when the count is exactly one.
        Dim i As Integer = 0
        If inputs.Private IsNot Nothing Then
            For Each p As tPrivate In inputs.Private
                If p.type = BaslerExtRefDataPrivateType.BE_ExtRefInfo.ToString Then
                    indexOfPrivateBE_ExtRefInfo = i
                    ExtRefInfoCount += 1
                End If
                i += 1
            Next
        End If
        If indexOfPrivateBE_ExtRefInfo <> -1 AndAlso ExtRefInfoCount = 1 Then
            extRefPrivateData = GetBaslerExtRefPrivateData(inputs.Private(indexOfPrivateBE_ExtRefInfo))
        End If

        Return extRefPrivateData
    End Function

    ''' <summary>
    ''' Searches every record and compares ldInst, iedName, intAddr and the DataTags string, but not
    ''' cbName. Returns Nothing when extRefPrivate is Nothing or when no record matches.
    ''' </summary>
    Public Shared Function GetBaslerExtRefDataItem(ByVal extRefPrivate As BaslerExtRefDataPrivate, ByVal extRef As tExtRef) As BaslerExtRefData
        If extRefPrivate Is Nothing Then Return Nothing

        Dim privateExtRefItem As BaslerExtRefData = Nothing
        For Each extRefData As BaslerExtRefData In extRefPrivate.ExtRefData
            ' Both DataTags are built with an empty first argument, so that argument is the same
            ' on both sides. The text comparison then depends only on the class, prefix, instance,
            ' DO and DA fields.
            Dim datt1 As New DataTags(New LogicalNodeData(String.Empty, extRef.lnClass, extRef.prefix, extRef.lnInst), extRef.doName, extRef.daName)
            Dim datt2 As New DataTags(New LogicalNodeData(String.Empty, extRefData.lnClass, extRefData.prefix, extRefData.lnInst), extRefData.doName, extRefData.daName)

            If extRefData.ldInst = extRef.ldInst AndAlso
                datt1.ToString = datt2.ToString AndAlso
                extRefData.iedName = extRef.iedName AndAlso
                extRefData.intAddr = extRef.intAddr Then

                ' The loop does not exit, so when several records match, the last one is the one
                ' returned.
                privateExtRefItem = extRefData

            End If
        Next

        Return privateExtRefItem
    End Function

    ''' <summary>
    ''' Builds a new object and leaves extRefPrivate untouched. Every record that matches all five
    ''' keys is dropped, not just the first.
    ''' </summary>
    Public Shared Function RemoveBaslerExtRefDataItem(ByVal extRefPrivate As BaslerExtRefDataPrivate, ByVal cbName As String, ByVal ldInst As String,
                                               ByVal dataTags As String, ByVal iEDName As String, ByVal internalAddress As String) As BaslerExtRefDataPrivate

        If extRefPrivate Is Nothing Then Return Nothing

        Dim extRefData As New List(Of BaslerExtRefData)

        For Each extRefItem As BaslerExtRefData In extRefPrivate.ExtRefData

            Dim datt2 As New DataTags(New LogicalNodeData(String.Empty, extRefItem.lnClass, extRefItem.prefix, extRefItem.lnInst), extRefItem.doName, extRefItem.daName)

            If Not (extRefItem.cbName = cbName _
                AndAlso extRefItem.ldInst = ldInst _
                AndAlso datt2.ToString = dataTags _
                AndAlso extRefItem.iedName = iEDName _
                AndAlso extRefItem.intAddr = internalAddress) Then
                extRefData.Add(extRefItem)
            End If
        Next

        Return New BaslerExtRefDataPrivate With {
            .ExtRefData = extRefData.ToArray
        }

    End Function

    ''' <summary>
    ''' Returns False only when extRefPrivateData is Nothing. If there is exactly one BE_ExtRefInfo
    ''' entry, it is replaced in place. If there are none, a slot is appended. If there are several,
    ''' all of them are removed and one slot is appended.
    ''' </summary>
    Public Shared Function SaveBaslerExtRefPrivateData(ByVal inputs As tInputs, ByVal extRefPrivateData As BaslerExtRefDataPrivate) As Boolean
        If extRefPrivateData Is Nothing Then Return False

        ' Find the index of the tPrivate node that we're interested in.  Verify that
        ' exactly 1 BE_ExtRefInfo exists (there can only be 1).
        Dim indexOfPrivateBE_ExtRefInfo As Integer = -1
        Dim ExtRefInfoCount As Integer = 0
        Dim i As Integer = 0

        If inputs.Private Is Nothing Then
            ' ReDim with upper bound 0 creates a one-element array, whose single slot receives the
            ' data.
            ReDim inputs.Private(0)
            indexOfPrivateBE_ExtRefInfo = 0
        Else
            For Each p As tPrivate In inputs.Private
                If p.type = BaslerExtRefDataPrivateType.BE_ExtRefInfo.ToString Then
                    indexOfPrivateBE_ExtRefInfo = i
                    ExtRefInfoCount += 1
                End If
                i += 1
            Next

            If indexOfPrivateBE_ExtRefInfo = -1 Then
                ' Using the old Count as the new upper bound grows the array by one. For example,
                ' 3 entries become 4, and the new slot is index 3.
                ReDim Preserve inputs.Private(inputs.Private.Count)
                indexOfPrivateBE_ExtRefInfo = inputs.Private.Count - 1
            ElseIf indexOfPrivateBE_ExtRefInfo <> -1 AndAlso ExtRefInfoCount > 1 Then
                ' Removing every duplicate first ensures no stale copy survives. If all entries
                ' were BE_ExtRefInfo, Private comes back as Nothing, which is why the next step
                ' checks for Nothing before growing the array.
                RemoveBaslerExtRefPrivateData(inputs)
                If inputs.Private Is Nothing Then
                    ReDim inputs.Private(0)
                    indexOfPrivateBE_ExtRefInfo = 0
                Else
                    ReDim Preserve inputs.Private(inputs.Private.Count)
                    indexOfPrivateBE_ExtRefInfo = inputs.Private.Count - 1
                End If
            End If
        End If

        inputs.Private(indexOfPrivateBE_ExtRefInfo) = ConvertBaslerExtRefPrivateToTPrivate(extRefPrivateData)

        Return True
    End Function

    ''' <summary>
    ''' Only visits access points named S1 and logical devices whose inst is PRO, both compared
    ''' without regard to case. Items that are not a tServer are skipped by the TryCast.
    ''' </summary>
    Public Shared Sub VerifyExtRefPrivateData(ByVal cid As tIED)
        For Each ap As tAccessPoint In cid.AccessPoint
            If ap.Items IsNot Nothing AndAlso ap.name.ToLower = "S1".ToLower Then
                For Each s As tUnNaming In ap.Items
                    Dim server As tServer = TryCast(s, tServer)
                    If server IsNot Nothing Then
                        For Each ld As tLDevice In server.LDevice
                            If ld.inst.ToLower = "PRO".ToLower Then
                                For Each ln As tLN In ld.LN
                                    If ln.Inputs IsNot Nothing Then
                                        VerifyExtRefPrivateData(ln.Inputs)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Nothing is written when the read returns Nothing. A missing, duplicated or unreadable block
    ''' is therefore left exactly as it is.
    ''' </summary>
    Public Shared Sub VerifyExtRefPrivateData(ByVal inputs As tInputs)
        Dim extRefPrivateData As BaslerExtRefDataPrivate = GetBaslerExtRefPrivateData(inputs)
        Dim verifiedExtRefPrivateData As New List(Of BaslerExtRefData)

        If extRefPrivateData IsNot Nothing Then
            For Each extRefData As BaslerExtRefData In extRefPrivateData.ExtRefData
                ' A record survives only if some tExtRef in the same inputs matches it.
                If VerifyExtRefPrivateData(inputs, extRefData) = True Then
                    verifiedExtRefPrivateData.Add(extRefData)
                End If
            Next
            Dim newBaslerExt As BaslerExtRefDataPrivate = New BaslerExtRefDataPrivate With {
                .ExtRefData = verifiedExtRefPrivateData.ToArray
            }
            ' The save happens even when every record was dropped.
            SaveBaslerExtRefPrivateData(inputs, newBaslerExt)
        End If

    End Sub

    ''' <summary>
    ''' Serializes the object to XML in memory, then copies the root's child elements into
    ''' tPrivate.Any.
    ''' </summary>
    Private Shared Function ConvertBaslerExtRefPrivateToTPrivate(ByVal p As BaslerExtRefDataPrivate) As tPrivate
        Dim privateNode As New tPrivate()
        Using writer As New MemoryStream()
            Dim ns As New XmlSerializerNamespaces()
            ' The explicit namespace list has an empty entry plus the ebe prefix. This keeps the
            ' serializer from adding its default namespace declarations, so elements come out with
            ' the ebe prefix.
            ns.Add("", "")
            ns.Add("ebe", "http://www.basler.com/61850/2012/best61850")
            Dim privateSerializer As New XmlSerializer(GetType(BaslerExtRefDataPrivate))
            privateSerializer.Serialize(writer, p, ns)

            Dim doc As New XmlDocument()
            ' The stream must be rewound after writing, or Load would start reading at its end.
            writer.Position = 0
            doc.Load(writer)

            privateNode.type = p.type.ToString

            Dim i As Integer = 0
            ' LastChild is the root element, which follows the XML declaration the serializer
            ' writes. Each child of the root is one ExtRefData element and becomes one Any entry,
            ' with the array growing by one per node. The root's type attribute is not copied
            ' over, so privateNode.type is set separately.
            For Each xNode As XmlNode In doc.LastChild
                ReDim Preserve privateNode.Any(i)
                privateNode.Any(i) = xNode
                i += 1
            Next
        End Using

        Return privateNode
    End Function

    ''' <summary>
    ''' Turns each Any node's attributes into one BaslerExtRefData. intAddr, lnInst, prefix and
    ''' daName default to an empty string when absent. iedName, ldInst, lnClass, doName and cbName
    ''' are read without a check, so a missing one throws. Any exception, including a Nothing Any
    ''' array, makes the whole result Nothing rather than a partial list.
    ''' </summary>
    Private Shared Function GetBaslerExtRefPrivateData(ByVal sclPrivateNode As tPrivate, Optional displayMessages As Boolean = True) As BaslerExtRefDataPrivate
        Try
            ' Convert the node from the SCL Node to the Logic Node
            Dim privateNode As New BaslerExtRefDataPrivate
            'Verify private node is the correct private type
            If sclPrivateNode IsNot Nothing AndAlso sclPrivateNode.type = BaslerExtRefDataPrivateType.BE_ExtRefInfo.ToString Then
                ' One record slot is allocated per Any node, in the same order as the nodes.
                ReDim privateNode.ExtRefData(sclPrivateNode.Any.Count - 1)
                For i As Integer = 0 To sclPrivateNode.Any.Count - 1
                    Dim Attributes As XmlAttributeCollection = sclPrivateNode.Any(i).Attributes
                    privateNode.ExtRefData(i) = New BaslerExtRefData()
                    If Attributes.GetNamedItem("intAddr") Is Nothing Then
                        privateNode.ExtRefData(i).intAddr = ""
                    Else
                        privateNode.ExtRefData(i).intAddr = Attributes("intAddr").Value
                    End If
                    privateNode.ExtRefData(i).iedName = Attributes("iedName").Value
                    privateNode.ExtRefData(i).ldInst = Attributes("ldInst").Value
                    privateNode.ExtRefData(i).lnClass = Attributes("lnClass").Value
                    ' The XmlAttributeCollection name indexer returns Nothing for an absent
                    ' attribute, the same as GetNamedItem.
                    privateNode.ExtRefData(i).lnInst = If(Attributes("lnInst") Is Nothing, "", Attributes("lnInst").Value)
                    If Attributes.GetNamedItem("prefix") Is Nothing Then
                        privateNode.ExtRefData(i).prefix = ""
                    Else
                        privateNode.ExtRefData(i).prefix = Attributes("prefix").Value
                    End If
                    privateNode.ExtRefData(i).doName = Attributes("doName").Value
                    If Attributes.GetNamedItem("daName") Is Nothing Then
                        privateNode.ExtRefData(i).daName = ""
                    Else
                        privateNode.ExtRefData(i).daName = Attributes("daName").Value
                    End If
                    privateNode.ExtRefData(i).cbName = Attributes("cbName").Value

                    Attributes = Nothing
                Next
            End If

            ' When the node is Nothing or has another type, this returns an object whose
            ' ExtRefData is Nothing, not Nothing itself.
            Return privateNode
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds Private from every entry that is not BE_ExtRefInfo, keeping their order and growing
    ''' the array one slot per kept entry. If none are kept, Private stays Nothing.
    ''' </summary>
    Private Shared Sub RemoveBaslerExtRefPrivateData(ByVal inputs As tInputs)
        Dim p() As tPrivate = inputs.Private
        inputs.Private = Nothing
        For Each x As tPrivate In p
            If Not x.type = BaslerExtRefDataPrivateType.BE_ExtRefInfo.ToString Then
                Dim indexOfPrivateBE_ExtRefInfo As Integer

                If inputs.Private Is Nothing Then
                    ReDim inputs.Private(0)
                    indexOfPrivateBE_ExtRefInfo = 0
                Else
                    ReDim Preserve inputs.Private(inputs.Private.Count)
                    indexOfPrivateBE_ExtRefInfo = inputs.Private.Count - 1
                End If
                inputs.Private(indexOfPrivateBE_ExtRefInfo) = x
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True at the first tExtRef that matches intAddr, ldInst, the DataTags string and
    ''' iedName. cbName is not compared, unlike in RemoveBaslerExtRefDataItem. Returns False when
    ''' ExtRef is Nothing.
    ''' </summary>
    Private Shared Function VerifyExtRefPrivateData(ByVal inputs As tInputs, ByVal privateExtRefItem As BaslerExtRefData) As Boolean

        If inputs.ExtRef IsNot Nothing Then

            For Each extref As tExtRef In inputs.ExtRef

                Dim datt1 As New DataTags(New LogicalNodeData(String.Empty, extref.lnClass, extref.prefix, extref.lnInst), extref.doName, extref.daName)
                Dim datt2 As New DataTags(New LogicalNodeData(String.Empty, privateExtRefItem.lnClass, privateExtRefItem.prefix, privateExtRefItem.lnInst), privateExtRefItem.doName, privateExtRefItem.daName)
                If extref.intAddr = privateExtRefItem.intAddr AndAlso
                    extref.ldInst = privateExtRefItem.ldInst AndAlso
                    datt1.ToString = datt2.ToString AndAlso
                    extref.iedName = privateExtRefItem.iedName Then
                    Return True
                End If
            Next

        End If
        Return False

    End Function
End Class

'''<remarks/>
<SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code"), XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.basler.com/61850/2012/best61850"), XmlRootAttribute([Namespace]:="http://www.basler.com/61850/2012/best61850", IsNullable:=False)>
Public Class BaslerExtRefDataPrivate
    Inherits Object

    ''' <summary>
    ''' Serialized as repeated ExtRefData child elements of the root. These are the nodes that end
    ''' up in tPrivate.Any.
    ''' </summary>
    Private _ExtRefData() As BaslerExtRefData
    ''' <summary>
    ''' Serialized as the root's type attribute, and copied into tPrivate.type when saving.
    ''' </summary>
    Private _type As BaslerExtRefDataPrivateType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("ExtRefData", [Namespace]:="http://www.basler.com/61850/2012/best61850")>
    Public Property ExtRefData() As BaslerExtRefData()
        Get
            Return Me._ExtRefData
        End Get
        Set(value As BaslerExtRefData())
            Me._ExtRefData = value
        End Set
    End Property


    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property type() As BaslerExtRefDataPrivateType
        Get
            Return Me._type
        End Get
        Set(value As BaslerExtRefDataPrivateType)
            Me._type = value
        End Set
    End Property
End Class

'''<remarks/>
<SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code"), XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.basler.com/61850/2012/best61850"), XmlRootAttribute([Namespace]:="http://www.basler.com/61850/2012/best61850", IsNullable:=False)>
Public Class BaslerExtRefData
    Inherits Object

    ''' <summary>
    ''' Each field backs a property serialized as an XML attribute of the same name. These are the
    ''' names the parser in ExtRefPrivateBuilder looks up.
    ''' </summary>
    Private _iedName As String

    Private _ldInst As String

    Private _prefix As String

    Private _lnClass As String

    Private _lnInst As String

    Private _doName As String

    Private _daName As String

    Private _intAddr As String

    Private _cbName As String

    '''<remarks/>
    Public Sub New()
        MyBase.New()
        ' prefix starts as an empty string. Together with DefaultValue(""), this makes the
        ' serializer leave out an empty prefix attribute, and the parser turns an absent prefix
        ' back into an empty string.
        Me.prefix = ""
    End Sub

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")>
    Public Property iedName() As String
        Get
            Return Me._iedName
        End Get
        Set(value As String)
            Me._iedName = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")>
    Public Property ldInst() As String
        Get
            Return Me._ldInst
        End Get
        Set(value As String)
            Me._ldInst = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString"), System.ComponentModel.DefaultValueAttribute("")>
    Public Property prefix() As String
        Get
            Return Me._prefix
        End Get
        Set(value As String)
            Me._prefix = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property lnClass() As String
        Get
            Return Me._lnClass
        End Get
        Set(value As String)
            Me._lnClass = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")>
    Public Property lnInst() As String
        Get
            Return Me._lnInst
        End Get
        Set(value As String)
            Me._lnInst = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")>
    Public Property doName() As String
        Get
            Return Me._doName
        End Get
        Set(value As String)
            Me._doName = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")>
    Public Property daName() As String
        Get
            Return Me._daName
        End Get
        Set(value As String)
            Me._daName = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="normalizedString")>
    Public Property intAddr() As String
        Get
            Return Me._intAddr
        End Get
        Set(value As String)
            Me._intAddr = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property cbName() As String
        Get
            Return Me._cbName
        End Get
        Set(value As String)
            Me._cbName = value
        End Set
    End Property
End Class
