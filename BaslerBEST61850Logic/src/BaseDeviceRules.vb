Imports Basler.BEST61850
Imports Basler.Utilities
Imports System.Windows.Forms

''' <summary>
''' Derive from this base class to implement Device Rules to modify 
''' The common, complex and extended templates.
''' </summary>
''' <remarks>
''' Templates and Device Rules are coupled together.  When you create Rules for a 
''' specific version of a Template, then version of the template and version of the
''' rules must match.  There can be only one no matter what.
''' </remarks>
Public MustInherit Class BaseDeviceRules
    Implements IDeviceRules

    ''' <summary>
    ''' The version format of the BEST61850CC Version string.  Example: "BEST61850CCVersion=3" 
    ''' Replace the number with a place holder of {version}.
    ''' </summary>
    ''' <value>The version format of the BEST61850CC Version string.</value>
    ''' <remarks>
    ''' </remarks>
    Public MustOverride ReadOnly Property BEST61850CCVersionString As String Implements IDeviceRules.BEST61850CCVersionString

    ''' <summary>
    ''' The version format of the ICDTemplate Version string.  Example: "ICDTemplateVersion=9" 
    ''' Replace the number with a place holder of {version}.
    ''' </summary>
    ''' <value>The version format of the ICDTemplate Version string.</value>
    ''' <remarks>
    ''' </remarks>
    Public MustOverride ReadOnly Property ICDTemplateVersionString As String Implements IDeviceRules.ICDTemplateVersionString

    Public MustOverride Function EnforceAllCaps(deviceCC As Integer) As Boolean Implements IDeviceRules.EnforceAllCaps

    Public MustOverride Function GetIEDName(templateName As String) As String Implements IDeviceRules.GetIEDName

    Public MustOverride Function GetIEDType(templateName As String) As String Implements IDeviceRules.GetIEDType

    Public MustOverride Function GenerateTemplateName(styleNumber As String) As String Implements IDeviceRules.GenerateTemplateName

    Public MustOverride Function GetTemplateVersion(deviceCC As Integer) As Integer Implements IDeviceRules.GetTemplateVersion

    Public MustOverride Sub UpdateStyleOptions(sender As Object, view As TemplateSelectionView, styleChartData As StyleChartData) Implements IDeviceRules.UpdateStyleOptions

    ''' <summary>
    ''' Entries from this class are logged under the BaseTemplateRules logger name.
    ''' </summary>
    Private Shared ReadOnly log As TracerX.Logger = TracerX.Logger.GetLogger("Basler.BEST61850.Logic.BaseTemplateRules")

    ''' <summary>
    ''' Gets the BEST61850 CC version from the version string.
    ''' </summary>
    ''' <returns>An integer with the version of a specific TemplateRules class.  -1 if the versionString is wrong.</returns>
    ''' <param name="best61850CCVersionString">The BEST61850 Version String</param>
    ''' <remarks>
    ''' This method will parse a version string in the format of "version=12345".  
    ''' It will return the value of the version. (e.g. version=5 gets converted to 5).
    ''' </remarks>
    Public Shared Function GetBEST61850CCVersion(best61850CCVersionString As String) As Integer

        ' -1 comes back only for the wrong number of '=' parts. The name part is not compared
        ' with BEST61850CCVersionString.
        Return GetVersion(best61850CCVersionString)

    End Function
    ''' <summary>
    ''' Gets the Template version from the version string.
    ''' </summary>
    ''' <returns>An integer with the version of a specific TemplateRules class.  -1 if the versionString is wrong.</returns>
    ''' <param name="templateVersionString">The Template Version String</param>
    ''' <remarks>
    ''' This method will parse a version string in the format of "version=12345".  
    ''' It will return the value of the version. (e.g. version=5 gets converted to 5).
    ''' </remarks>
    Public Shared Function GetTemplateVersion(templateVersionString As String) As Integer

        Return GetVersion(templateVersionString)

    End Function

    Private Shared Function GetVersion(versionString As String) As Integer

        ' "ICDTemplateVersion=9" splits into two parts and gives 9. "9" or "a=b=9" gives -1. A
        ' Nothing versionString throws.
        Dim ver = versionString.Split("="c)
        'Make sure we have a string with "sometype=version"
        If ver.Length <> 2 Then
            Return -1
        End If

        ' Only the part after = is used, and the name before it is not checked. CInt throws
        ' InvalidCastException for a non-numeric or empty value, so "x=" throws rather than
        ' returning -1. A decimal is rounded, so "x=2.5" gives 2.
        Dim re As Integer = CInt(ver(1))

        Return re

    End Function

    ''' <summary>
    ''' Whenever the Template is changed the BEST61850CC version 
    ''' is also changed.  This method will be used to modify 
    ''' the CC version of the template to reflect the changes.
    ''' </summary>
    ''' <param name="template">
    ''' The template to modify the CC version on.
    ''' </param>
    ''' <param name="currentCCVersion">
    ''' The latest CC version
    ''' </param>
    ''' <returns>
    ''' Returns true or false if the template changed.  False basically
    ''' means that the BEST61850CCVersion string is not changed.
    ''' </returns>
    Public Overridable Function ModifyICDCCVersion(template As SCL, currentCCVersion As Integer) As Boolean Implements IDeviceRules.ModifyICDCCVersion
        ' The base returns False, meaning the CC version string was not changed. Callers get
        ' this whenever a derived class does not override.
        log.Warn("ModifyICDCCVersion routine was called but has not be overridden in the specific device rules.")
        Return False
    End Function

    ''' <summary>
    ''' Modifications of the BEST61850 templates is the same pattern.
    ''' the changes are stored in the Template Rules for a particular
    ''' released version of BEST61850.  What we do is we modify
    ''' the template setting only the areas of the template that 
    ''' are affected by this release. The result template will be the 
    ''' same as if it was directly modified by BEST61850.
    ''' </summary>
    ''' <param name="template">
    ''' The template to modifiy
    ''' </param>
    ''' <param name="sourceTemplate">
    ''' The template that contains changes for all the previously
    ''' released versions (as well as this version) of BEST61850.
    ''' The method here should copy the sections of the source template
    ''' into the destination template so that they convert from the desired
    ''' convertFromVersion to the desired convertToVersion.
    ''' </param>
    ''' <param name="convertFromVersion">
    ''' The version that the template is converted from.
    ''' </param>
    ''' <param name="convertToVersion">
    ''' The version that you wish the template to be converted to.
    ''' </param>
    ''' <param name="templateName">
    ''' The template name as it will appear in the template chart.
    ''' </param>
    ''' <returns>A bool that is true if the ICDTemplate Version was modified 
    ''' or false if the request was not able successfully modify the version.</returns>
    Public Overridable Function ModifyICDTemplateVersion(template As SCL, sourceTemplate As SCL, convertFromVersion As Integer, convertToVersion As Integer, templateName As String) As Boolean Implements IDeviceRules.ModifyICDTemplateVersion
        ' The base leaves the template untouched and returns False, so callers see the version
        ' as not modified.
        log.Warn("ModifyTemplate routine was called but has not be overridden in the specific device rules.")
        Return False
    End Function

    ''' <summary>
    ''' Updates the BEST61850 CC version in the private data of the IED.
    ''' </summary>
    ''' <param name="scl">SCL file from the Rules Library</param>
    Public Sub UpdateBEST61850CCVersion(scl As SCL) Implements IDeviceRules.UpdateBEST61850CCVersion
        ' Only IED(0) is touched. Its private data is read, one value is changed, and the
        ' result is written back over Private(0). Any further Private entries are left alone.
        Dim ver As New BEST61850PrivateDataBuilder
        Dim pd As BEST61850PrivateData
        pd = ver.GetBEST61850PrivateData(scl.IED(0), True)

        ' This stores the text of the derived class's BEST61850CCVersionString as it is.
        pd.BEST61850Data.BEST61850CCVersion = BEST61850CCVersionString
        scl.IED(0).Private(0) = ver.ConvertBEST61850PrivateDataToTPrivate(pd)
    End Sub

    Public Sub UpdateHeader(header As tHeader) Implements IDeviceRules.UpdateHeader
        ' Only toolID is set. The other header fields keep their values.
        header.toolID = "BEST61850"
    End Sub

    ''' <summary>
    ''' Simple function for updating the IED Private section with template data.
    ''' </summary>
    ''' <param name="scl">SCL file from the Rules Library</param>
    ''' <param name="templateVersion">New ICD Template Version</param>
    Public Sub UpdateIEDPrivateSection(scl As SCL, templateVersion As String) Implements IDeviceRules.UpdateIEDPrivateSection
        Dim ver As New BEST61850PrivateDataBuilder
        Dim pd As BEST61850PrivateData
        pd = ver.GetBEST61850PrivateData(scl.IED(0), True)

        ' Only icdFileVersion changes. The other private data values are written back as they
        ' were read.
        pd.BEST61850Data.icdFileVersion = templateVersion
        scl.IED(0).Private(0) = ver.ConvertBEST61850PrivateDataToTPrivate(pd)
    End Sub

    Public Sub UpdateIEDPrivateSection(scl As SCL, deviceName As String, styleNumber As String, templateName As String, templateVersion As String) Implements IDeviceRules.UpdateIEDPrivateSection
        Dim ver As New BEST61850PrivateDataBuilder
        Dim pd As BEST61850PrivateData
        pd = ver.GetBEST61850PrivateData(scl.IED(0), True)

        ' All four values are overwritten with what was passed, including Nothing or empty
        ' strings.
        pd.BEST61850Data.deviceName = deviceName
        pd.BEST61850Data.styleNumber = styleNumber
        pd.BEST61850Data.templateName = templateName
        pd.BEST61850Data.icdFileVersion = templateVersion
        scl.IED(0).Private(0) = ver.ConvertBEST61850PrivateDataToTPrivate(pd)
    End Sub

    ''' <summary>
    ''' Updates the Style Options based on the template selected.
    ''' </summary>
    ''' <param name="optionName">A string that corresponds to the Style Chart Option Item.  Contains Option Identifier and Type of Style Choice</param>
    ''' <param name="view">The View for the Template Selection Control</param>
    ''' <param name="styleChartData">The style chart that contains all the items from the template rules.</param>
    ''' <remarks></remarks>
    Public Overridable Sub UpdateStyleOptionsGroup(optionName As String, view As TemplateSelectionView, styleChartData As StyleChartData) Implements IDeviceRules.UpdateStyleOptionsGroup
        ' Clearing first stops options from a previously shown group from staying in the list
        ' when another group is selected.
        view.uiStyleOptionsList.Items.Clear()

        ' Gather the information for the particular item being processed
        Dim chartEntry = styleChartData.StyleChart(optionName)
        ' uiStyleOptionsGroup must be a BaslerGroupBoxBase, otherwise the cast throws.
        CType(view.uiStyleOptionsGroup, Basler.BESTCOMS.CustomControls.BaslerGroupBoxBase).Text = chartEntry.OptionText

        For Each chartItem In chartEntry.Options
            If chartItem.HiddenOption Then
                ' Skip the item if it's set to hidden. The property is useful for simulating Enumerated
                ' List Choices and Checkboxes when the number of choices are different.  For instance:
                ' you have no REF602 but have a REF601 with only three I/Os on the BO board.
                Continue For
            End If
            ' The identifier comes first and the text second, in the order of the list view's
            ' columns.
            Dim item As New ListViewItem(New String() {chartItem.OptionIdentifier, chartItem.OptionText})
            view.uiStyleOptionsList.Items.Add(item)
        Next

    End Sub

    ''' <summary>
    ''' Adds a Dead band value to the designated DOI
    ''' </summary>
    ''' <param name="template"></param>
    ''' <param name="lnClass">LN Class Name</param>
    ''' <param name="inst">Inst of LN</param>
    ''' <param name="doi">DOI of LN</param>
    ''' <param name="value">Value of DOI/SDI Deadband</param>
    ''' <param name="sdi">SDI of LN, for DAI above the SDI level</param>
    ''' <returns>True</returns>
    ''' <remarks></remarks>
    Protected Function AddDeadbandToLogicNode(ByVal template As SCL, ByVal lnClass As String, ByVal inst As UInteger, ByVal doi As String, Optional ByVal value As String = "1000", Optional ByVal sdi As String = "") As Boolean
        Try
            ' The value is stored as text without any check. It defaults to 1000.
            Dim deadbandVal = New tVal With {.Value = value}
            Dim deadbandDAI = New tDAI With {.name = "db"}
            Dim alteredDOI As tDOI = Nothing ' Used to save the DOI for changing at the end
            Dim alteredSDI As tSDI = Nothing ' Used if a dai exists within an sdi

            deadbandDAI.Val = New tVal() {deadbandVal}

            ' Only the first LDevice of the first access point is searched, and the first item
            ' of that access point must be a tServer.
            Dim server As tServer = template.IED(0).AccessPoint(0).Items(0)
            For x = 0 To server.LDevice(0).LN.Count() - 1
                Dim ln As tLN = server.LDevice(0).LN(x)
                If ln.lnClass = lnClass AndAlso ln.inst = inst Then
                    Dim found As Boolean = False
                    ' A matching LN without a DOI collection gets an empty one, so the new DOI
                    ' can be added to it below.
                    If ln.DOI Is Nothing Then
                        server.LDevice(0).LN(x).DOI = New tDOI() {}
                    End If
                    For y = 0 To ln.DOI.Count() - 1
                        found = False ' If we found the matching doi
                        Dim doi1 As tDOI = ln.DOI(y)
                        If doi1.name = doi Then
                            ' The DOI is kept even when the SDI is not found in it. The
                            ' missing SDI is then created inside this DOI below, not in a new
                            ' DOI.
                            alteredDOI = server.LDevice(0).LN(x).DOI(y)
                            If String.IsNullOrWhiteSpace(sdi) Then
                                found = True ' We found what we are looking for, should be the doi expected
                            Else
                                If doi1.Items Is Nothing = False Then
                                    ' Look for it in the sdi list
                                    For z = 0 To doi1.Items.Count() - 1 ' Should only happen once.
                                        ' When sdi is given, only the tSDI items of the DOI are
                                        ' compared; a tDAI beside them is skipped.
                                        If TypeOf doi1.Items(z) Is tSDI AndAlso CType(doi1.Items(z), tSDI).name = sdi Then ' we have an sdi match
                                            alteredSDI = CType(doi1.Items(z), tSDI)
                                            found = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        doi1 = Nothing
                        If found Then
                            Exit For
                        End If
                    Next
                    If alteredDOI Is Nothing Then
                        ' When no DOI of that name exists, a new one is added at the end of
                        ' the LN's DOI list. It then receives the deadband below.
                        alteredDOI = server.LDevice(0).LN(x).DOI.InsertAt(server.LDevice(0).LN(x).DOI.Count(), New tDOI With {.name = doi})
                    End If
                    If alteredDOI.Items Is Nothing Then
                        ' An empty Items array gives the InsertAt below something to append
                        ' to.
                        alteredDOI.Items = New tUnNaming() {}
                    End If
                    If String.IsNullOrWhiteSpace(sdi) = False Then
                        If alteredSDI Is Nothing Then
                            alteredSDI = alteredDOI.Items.InsertAt(alteredDOI.Items.Count(), New tSDI With {.name = sdi})
                        End If
                        If alteredSDI.Items Is Nothing Then
                            alteredSDI.Items = New tUnNaming() {}
                        End If
                        ' The db DAI is appended without looking for an existing one, so
                        ' calling twice leaves two db entries.
                        alteredSDI.Items.InsertAt(alteredSDI.Items.Count(), deadbandDAI)
                    Else
                        ' This append has the same rule: an existing db DAI in the DOI is not
                        ' replaced, so a repeat call adds a second one.
                        alteredDOI.Items.InsertAt(alteredDOI.Items.Count(), deadbandDAI)
                    End If
                    ' Only the first LN matching lnClass and inst gets the deadband. Prefix is
                    ' not compared, so later LNs with the same class and inst but another
                    ' prefix are left unchanged.
                    Return True
                End If
                ln = Nothing
            Next
        Catch ex As Exception
            Throw
        End Try
        ' This is reached when no LN has the class and inst. Nothing was added, but the result
        ' is still True, so the caller cannot tell the two cases apart.
        Return True
    End Function

    ''' <summary>
    ''' Adds a DO to a LogicNodeType.  Moves it from the source template to the external ICD
    ''' </summary>
    ''' <param name="template">SCL</param>
    ''' <param name="sourceTemplate">SCL</param>
    ''' <param name="lnClass">String</param>
    ''' <param name="id">String</param>
    ''' <param name="doName">String</param>
    ''' <returns>True if added.  False if unable to be added.</returns>
    ''' <remarks></remarks>
    Protected Function AddDOToLogicNodeType(ByVal template As SCL, ByVal sourceTemplate As SCL, ByVal lnClass As String, ByVal id As String, ByVal doName As String) As Boolean
        Dim retVal As Boolean = False   'default to false, we need to succeed
        Dim lNodeTypeId As Integer = -1
        Dim doId As Integer = -1

        For i = 0 To sourceTemplate.DataTypeTemplates.LNodeType.Count() - 1
            ' If there are lnClass and id matches
            If sourceTemplate.DataTypeTemplates.LNodeType(i).lnClass = lnClass AndAlso sourceTemplate.DataTypeTemplates.LNodeType(i).id = id Then
                ' Now we iterate through the DOs in the lNodeType.  If we find a name match then we 
                ' save the index of the lNodeType and of this DO.
                For y = 0 To sourceTemplate.DataTypeTemplates.LNodeType(i).DO.Count() - 1
                    If sourceTemplate.DataTypeTemplates.LNodeType(i).DO(y).name = doName Then
                        lNodeTypeId = i
                        doId = y
                        Exit For
                    End If
                Next
                ' We have found the exact location within the LnodeType no need to iterate
                ' through all the lNodeTypes.  We will save time by exiting the loop.
                Exit For
            End If
        Next

        ' The DO is taken from the first source LNodeType that matches class and id. If that
        ' type lacks doName, no other LNodeType is tried and False is returned.
        If lNodeTypeId <> -1 AndAlso doId <> -1 Then
            For i = 0 To template.DataTypeTemplates.LNodeType.Count() - 1
                ' If the incoming template has the same logicNodeType then
                ' We can add the node to that logicNodeType
                If template.DataTypeTemplates.LNodeType(i).lnClass = lnClass AndAlso template.DataTypeTemplates.LNodeType(i).id = id Then
                    ' We now have to update the logicNodeType with the DO we are adding.
                    With template.DataTypeTemplates.LNodeType(i)
                        ' The target LNodeType must already exist, or False is returned with
                        ' nothing changed. An existing DO with the same name is not checked
                        ' for, so a repeat call adds the DO twice.
                        .DO.Add(sourceTemplate.DataTypeTemplates.LNodeType(lNodeTypeId).DO(doId))
                    End With
                    retVal = True
                    Exit For
                End If
            Next
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Adds a DOType to the ICD from the External ICD file
    ''' </summary>
    ''' <param name="template">SCL</param>
    ''' <param name="sourceTemplate">SCL</param>
    ''' <param name="id">String</param>
    ''' <param name="cdc">String</param>
    ''' <returns>True if added.  False it unable to be added.</returns>
    ''' <remarks></remarks>
    Protected Function AddDOType(ByVal template As SCL, ByVal sourceTemplate As SCL, ByVal id As String, ByVal cdc As String) As Boolean
        Dim idx As Integer = -1
        Dim retVal As Boolean = True        ' Default to success

        ' Find the DO we want to reference
        For i = 0 To sourceTemplate.DataTypeTemplates.DOType.Count() - 1
            If sourceTemplate.DataTypeTemplates.DOType(i).id = id AndAlso sourceTemplate.DataTypeTemplates.DOType(i).cdc = cdc Then
                idx = i
                Exit For
            End If
        Next

        If idx <> -1 Then
            With template.DataTypeTemplates
                ' Only the DOType itself is added. Types it refers to need their own Add
                ' calls. A DOType with the same id and cdc already in the template is not
                ' checked for.
                .DOType.Add(sourceTemplate.DataTypeTemplates.DOType(idx))
            End With
        Else
            retVal = False
        End If

        Return retVal
    End Function

    Protected Function AddEnumType(ByVal template As SCL, ByVal sourceTemplate As SCL, ByVal id As String) As Boolean
        Dim idx As Integer = -1
        Dim retVal As Boolean = True        ' Default to success

        ' Find the Enum we want to reference
        For i = 0 To sourceTemplate.DataTypeTemplates.EnumType.Count() - 1
            If sourceTemplate.DataTypeTemplates.EnumType(i).id = id Then
                idx = i
                Exit For
            End If
        Next

        If idx <> -1 Then
            With template.DataTypeTemplates
                ' The EnumType is matched by id only, and it is added even if the template
                ' already has one with that id.
                .EnumType.Add(sourceTemplate.DataTypeTemplates.EnumType(idx))
            End With
        Else
            retVal = False
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Adds a Logic Node to the current template.
    ''' </summary>
    ''' <param name="template">SCL</param>
    ''' <param name="sourceTemplate">SCL</param>
    ''' <param name="lnClass">String</param>
    ''' <param name="lnType">String</param>
    ''' <param name="inst">UInteger</param>
    ''' <param name="prefix">String</param>
    ''' <param name="alphabetical">Boolean</param>
    ''' <returns>True if added. False if unable to be added.</returns>
    ''' <remarks></remarks>
    Protected Function AddLogicNode(ByVal template As SCL, ByVal sourceTemplate As SCL, ByVal lnClass As String, ByVal lnType As String, ByVal inst As UInteger, Optional ByVal prefix As String = "", Optional ByVal alphabetical As Boolean = True) As Boolean
        Dim retVal As Boolean = True
        Dim server As tServer = template.IED(0).AccessPoint(0).Items(0)
        Dim sourceServer As tServer = sourceTemplate.IED(0).AccessPoint(0).Items(0)
        Dim sourceLNId As Integer = -1
        ' Find the LN we want to reference
        For i = 0 To sourceServer.LDevice(0).LN.Count() - 1
            ' VB's string = treats Nothing as "", so the default empty prefix also matches an
            ' LN that has no prefix.
            If sourceServer.LDevice(0).LN(i).lnClass = lnClass AndAlso sourceServer.LDevice(0).LN(i).lnType = lnType AndAlso sourceServer.LDevice(0).LN(i).inst = inst AndAlso sourceServer.LDevice(0).LN(i).prefix = prefix Then
                sourceLNId = i
                Exit For
            End If
        Next
        If sourceLNId <> -1 Then
            Dim lnIndex As Integer
            'Newly added logical node needs to be added in alphabetical order
            'Changed to accomodate all templtes which have sort order defined
            If alphabetical Then
                ' The new LN goes before the first existing LN whose lnType compares greater,
                ' ignoring case, so it lands after any equal lnTypes. For example, with LLN0
                ' and PTOC1 present, MMXU1 is inserted at index 1. This keeps the order only
                ' if the existing list is already sorted by lnType.
                For lnIndex = 0 To server.LDevice(0).LN.Count() - 1
                    ' Find where the current LN ought to be
                    If server.LDevice(0).LN(lnIndex).lnType.ToUpper() > sourceServer.LDevice(0).LN(sourceLNId).lnType.ToUpper() Then
                        Exit For
                    End If
                Next
                ' Only the LN is added. The LNodeType named by its lnType is not copied, so
                ' AddLogicNodeType is needed when the template lacks it. An identical LN
                ' already present is not detected.
                server.LDevice(0).LN.InsertAt(lnIndex, sourceServer.LDevice(0).LN(sourceLNId))

            Else
                ' Appending leaves templates whose LN order is defined elsewhere unchanged,
                ' apart from the new LN at the end.
                server.LDevice(0).LN.Add(sourceServer.LDevice(0).LN(sourceLNId))
            End If
        Else
            retVal = False
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Adds a LogicNodeType if it doesn't already exist from the External ICD File
    ''' to the ICD for this template.
    ''' </summary>
    ''' <param name="template">SCL</param>
    ''' <param name="sourceTemplate">SCL</param>
    ''' <param name="lnClass">String</param>
    ''' <param name="id">String</param>
    ''' <returns>True if added. False if unable to be added.</returns>
    ''' <remarks></remarks>
    Protected Function AddLogicNodeType(ByVal template As SCL, ByVal sourceTemplate As SCL, ByVal lnClass As String, ByVal id As String) As Boolean
        Dim retVal As Boolean = True
        Dim lNodeTypeId As Integer = -1
        ' Find the LN we want to reference
        For i = 0 To sourceTemplate.DataTypeTemplates.LNodeType.Count() - 1
            If sourceTemplate.DataTypeTemplates.LNodeType(i).lnClass = lnClass AndAlso sourceTemplate.DataTypeTemplates.LNodeType(i).id = id Then
                lNodeTypeId = i
                Exit For
            End If
        Next

        If lNodeTypeId <> -1 Then
            With template.DataTypeTemplates
                ' No check is made for an LNodeType with the same class and id in the
                ' template, so a second call adds another.
                .LNodeType.Add(sourceTemplate.DataTypeTemplates.LNodeType(lNodeTypeId))
            End With
        Else
            retVal = False
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Removes the designated DOI, or the designated SDI within that DOI.
    ''' </summary>
    ''' <param name="template"></param>
    ''' <param name="lnCLass">LN Class Name</param>
    ''' <param name="inst">Inst of LN</param>
    ''' <param name="doi">DOI of LN</param>
    ''' <param name="sdi">SDI of LN, for DAI above the SDI level</param>
    ''' <returns>True</returns>
    ''' <remarks>If the last item of the DOI is removed, the DOI is removed as well.</remarks>
    Protected Function RemoveDeadbandToLogicNode(ByVal template As SCL, ByVal lnCLass As String, ByVal inst As UInteger, ByVal doi As String, Optional ByVal sdi As String = "") As Boolean
        Try
            Dim server As tServer = template.IED(0).AccessPoint(0).Items(0)
            For x = 0 To server.LDevice(0).LN.Count() - 1
                Dim ln As tLN = server.LDevice(0).LN(x)
                If ln.lnClass = lnCLass AndAlso ln.inst = inst Then
                    ' LNs without DOIs are skipped. When a matching LN has no matching DOI,
                    ' the search goes on to later LNs with the same class and inst.
                    If ln.DOI Is Nothing Then
                        Continue For
                    End If
                    For y = 0 To ln.DOI.Count() - 1
                        ' This flag is set only when a DOI or SDI was removed, and it ends the
                        ' search.
                        Dim removed As Boolean = False ' True if DAI/SDI is removed at the end of the for loop
                        If ln.DOI(y).name = doi Then
                            If String.IsNullOrWhiteSpace(sdi) Then
                                server.LDevice(0).LN(x).DOI.RemoveAt(y)
                                removed = True
                            Else
                                For z = 0 To ln.DOI(y).Items.Count() - 1
                                    ' When sdi is given, this DOI's Items must not be Nothing
                                    ' and must hold only tSDI entries, otherwise this line
                                    ' throws.
                                    If CType(ln.DOI(y).Items(z), tSDI).name = sdi Then
                                        server.LDevice(0).LN(x).DOI(y).Items.RemoveAt(z)
                                        removed = True
                                        Exit For
                                    End If
                                Next
                            End If
                            If removed Then
                                ' The sdi test is needed here. When sdi is empty, the DOI at
                                ' index y was already removed above, so DOI(y) now names the
                                ' next DOI, which must not be tested or removed.
                                If Not String.IsNullOrWhiteSpace(sdi) AndAlso server.LDevice(0).LN(x).DOI(y).Items.Count() = 0 Then ' You removed the last sdi or dai from the doi.
                                    server.LDevice(0).LN(x).DOI.RemoveAt(y)
                                End If
                                ' Returning straight after a removal keeps the loops from
                                ' reading past the end. Their For bounds were taken from the
                                ' counts before anything was removed.
                                Return True
                            End If
                        End If
                    Next
                End If
                ln = Nothing
            Next
        Catch ex As Exception
            Throw
        End Try
        ' This is reached when nothing matched and nothing was removed. The result is still
        ' True.
        Return True
    End Function

    ''' <summary>
    ''' Removes a DO from the ICD for this template
    ''' </summary>
    ''' <param name="template">SCL</param>
    ''' <param name="lnClass">String</param>
    ''' <param name="id">String</param>
    ''' <param name="doName">String</param>
    ''' <returns>True if removed, false if unable to be removed.</returns>
    ''' <remarks>This method should only be called after all other references are removed</remarks>
    Protected Function RemoveDOFromLogicNodeType(ByVal template As SCL, ByVal lnClass As String, ByVal id As String, ByVal doName As String) As Boolean
        Dim retVal As Boolean = False
        Dim doId As Integer = -1
        For i = 0 To template.DataTypeTemplates.LNodeType.Count() - 1
            ' If this is the correct LogicNodeType, then we have to find the DO
            ' to remove
            If template.DataTypeTemplates.LNodeType(i).lnClass = lnClass AndAlso template.DataTypeTemplates.LNodeType(i).id = id Then
                For y = 0 To template.DataTypeTemplates.LNodeType(i).DO.Count() - 1
                    If template.DataTypeTemplates.LNodeType(i).DO(y).name = doName Then
                        doId = y
                        Exit For
                    End If
                Next
                ' Only the first LNodeType matching class and id is searched. If the DO is not
                ' in it, False is returned without trying other types.
                If doId = -1 Then
                    Exit For
                End If

                ' We have found the correct LogicNodeType and the DO.
                ' Remove the DO from the LogicNodeType.
                ' This is tricky to do with XMLSerializable classes when deep in the structure.
                ' We have to do this because the assignment of one element array to list returns
                ' a new array not a reference.  We cannot remove from a new array.
                With template.DataTypeTemplates.LNodeType(i)
                    .DO.RemoveAt(doId)
                End With

                retVal = True
                Exit For
            End If
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' Removes a DOType from the ICD for this template
    ''' </summary>
    ''' <param name="template">SCL</param>
    ''' <param name="id">String</param>
    ''' <param name="cdc">String</param>
    ''' <returns>True if removed. False if unable to be removed.</returns>
    ''' <remarks>This method should be called only if no othe references remain.</remarks>
    Protected Function RemoveDOType(ByVal template As SCL, ByVal id As String, ByVal cdc As String) As Boolean
        Dim retVal As Boolean = True
        Dim idx As Integer = -1
        For i = 0 To template.DataTypeTemplates.DOType.Count() - 1
            If template.DataTypeTemplates.DOType(i).id = id AndAlso template.DataTypeTemplates.DOType(i).cdc = cdc Then
                idx = i
                Exit For
            End If
        Next

        If idx <> -1 Then
            With template.DataTypeTemplates
                ' Only the first DOType matching id and cdc is removed. A duplicate stays in
                ' the template.
                .DOType.RemoveAt(idx)
            End With
        Else
            retVal = False
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Removes an EnumType from the ICD for this template
    ''' </summary>
    ''' <param name="template">SCL</param>
    ''' <param name="id">String</param>
    ''' <returns>True if removed. False if unable to be removed.</returns>
    ''' <remarks>This method must be called only if no other references remain in the system.</remarks>
    Protected Function RemoveEnumType(ByVal template As SCL, ByVal id As String) As Boolean
        Dim retVal As Boolean = True
        Dim idx As Integer = -1
        For i = 0 To template.DataTypeTemplates.EnumType.Count() - 1
            If template.DataTypeTemplates.EnumType(i).id = id Then
                idx = i
                Exit For
            End If
        Next

        If idx <> -1 Then
            With template.DataTypeTemplates
                ' Only the first EnumType with this id is removed. A duplicate stays.
                .EnumType.RemoveAt(idx)
            End With
        Else
            retVal = False
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Removes a Logic Node from the ICD for this template
    ''' </summary>
    ''' <param name="template">SCL</param>
    ''' <param name="lnClass">String</param>
    ''' <param name="lnType">String</param>
    ''' <param name="inst">UInteger</param>
    ''' <returns>True if removed. False if unable to be removed.</returns>
    ''' <remarks>This method must be called only if no other references remain in the template.</remarks>
    Protected Function RemoveLogicNode(ByVal template As SCL, ByVal lnClass As String, ByVal lnType As String, ByVal inst As UInteger, Optional ByVal prefix As String = "") As Boolean
        Dim retVal As Boolean = True
        Dim server As tServer = CType(template.IED(0).AccessPoint(0).Items(0), tServer)
        Dim idx As Integer = -1
        For i = 0 To server.LDevice(0).LN.Count() - 1
            ' As in AddLogicNode, the empty default prefix also matches an LN whose prefix is
            ' Nothing. Only the first match is removed.
            If server.LDevice(0).LN(i).lnClass = lnClass AndAlso server.LDevice(0).LN(i).lnType = lnType AndAlso server.LDevice(0).LN(i).inst = inst AndAlso server.LDevice(0).LN(i).prefix = prefix Then
                idx = i
                Exit For
            End If
        Next

        If idx <> -1 Then
            With server.LDevice(0)
                ' Only the first LN matching all four keys is removed.
                .LN.RemoveAt(idx)
            End With
        Else
            retVal = False
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Removes a LogicNodeType from the ICD for this template
    ''' </summary>
    ''' <param name="template">SCL</param>
    ''' <param name="lnClass">String</param>
    ''' <param name="id">String</param>
    ''' <returns>True if removed.  False if unable to be removed.</returns>
    ''' <remarks>This method should be called after all other references are removed.
    ''' This method is not very useful for this class level.</remarks>
    Protected Function RemoveLogicNodeType(ByVal template As SCL, ByVal lnClass As String, ByVal id As String) As Boolean
        Dim retVal As Boolean = True        ' Default to success
        Dim idx As Integer = -1
        For i = 0 To template.DataTypeTemplates.LNodeType.Count() - 1
            If template.DataTypeTemplates.LNodeType(i).lnClass = lnClass AndAlso template.DataTypeTemplates.LNodeType(i).id = id Then
                idx = i
                Exit For
            End If
        Next
        If idx <> -1 Then
            With template.DataTypeTemplates
                ' Only the first LNodeType matching class and id is removed. A duplicate
                ' stays.
                .LNodeType.RemoveAt(idx)
            End With
        Else
            retVal = False
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' This looks for a particular DA in a DOType.  If the DA is not present,
    ''' it is created.  If it already exists, then it is checked for the proper
    ''' bType and fc.
    ''' </summary>
    ''' <param name="doType">The DOType to check/update</param>
    ''' <param name="name">The name of the DA to check for</param>
    ''' <param name="bType">The base type of the DA</param>
    ''' <param name="fc">The functional constraint</param>
    ''' <remarks></remarks>
    Protected Sub CheckForDA(doType As tDOType, name As String, bType As String, fc As tFCEnum)

        If doType.Items Is Nothing Then
            ' Easy peasy, just add the DA we want
            Dim dataAttribute As New tDA With {
                .name = name,
                .bType = bType,
                .fc = fc}
            ' With no Items at all, the DOType gets a one-element array holding only the new
            ' DA.
            doType.Items = New tDA() {dataAttribute}
            Return
        End If

        ' Go through the BaseElements.  See if we already have this DA.
        Dim found As tDA = Nothing
        For Each item In doType.Items
            ' The name match ignores case. An existing DA keeps its own spelling of the name,
            ' and only bType and fc are replaced. Every DA in Items must have a name, or
            ' ToUpper throws.
            If TypeOf item Is tDA AndAlso CType(item, tDA).name.ToUpper() = name.ToUpper() Then
                found = CType(item, tDA)
                Exit For
            End If
        Next

        If found Is Nothing Then
            ' Add the item to the list
            found = New tDA With {
                .name = name,
                .bType = bType,
                .fc = fc}
            doType.Items.Add(found)
        Else
            ' Update the item
            found.bType = bType
            found.fc = fc
        End If

    End Sub

    ''' <summary>
    ''' This looks for a particular DAI in a DOI.  If the DAI is not present,
    ''' it is created with the provided value and added. If it exists, the
    ''' value is replaced.
    ''' </summary>
    ''' <param name="tdoi">The DOI to be examined for the DAI</param>
    ''' <param name="name">The name of the DAI being sought</param>
    ''' <param name="value">The value of the DAI</param>
    ''' <remarks></remarks>
    Protected Sub CheckForDAI(tdoi As tDOI, name As String, value As String)
        Dim found As tDAI = Nothing
        If tdoi.Items Is Nothing = False Then
            For Each item In tdoi.Items
                If TypeOf item Is tDAI AndAlso CType(item, tDAI).name.ToUpper() = name.ToUpper() Then
                    ' There is no Exit For here. When several DAIs match ignoring case, the
                    ' last one is the one updated.
                    found = DirectCast(item, tDAI)
                End If
            Next
        End If

        ' Add tDAI if it is not found
        If found Is Nothing Then
            found = New tDAI()
            found.name = name
            found.Val = {
                New tVal() With {
                    .Value = value
                    }
                }
            If tdoi.Items Is Nothing Then
                ' When the DOI has no Items, it gets a new one-element array holding this DAI.
                tdoi.Items = New tDAI() {found}
            Else
                tdoi.Items.Add(found)
            End If
        Else
            ' Change value on tDAI if it does exist
            If found.Val Is Nothing Then
                found.Val = {
                New tVal() With {
                    .Value = value
                    }
                }
            Else
                ' Only the first value is replaced, and further Val entries stay. A Val array
                ' that is empty but not Nothing makes this line throw.
                found.Val(0).Value = value
            End If
        End If
    End Sub

End Class
