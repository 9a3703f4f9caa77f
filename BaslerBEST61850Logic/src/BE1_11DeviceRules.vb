Imports Basler.BESTCOMS.CustomControls
Imports Basler.BEST61850.Interface
Imports System.Text
Imports System.Linq
''' <summary>
''' Contains functional items specific to the BE1-11 device
''' </summary>
''' <remarks>For the purposes of this class the DeviceCC is defined as:<br/>
''' The first sub-version of the Icd File Template</remarks>
Public Class BE1_11DeviceRules
    Inherits BaseDeviceRules

    Private Shared ReadOnly log As TracerX.Logger = TracerX.Logger.GetLogger("Basler.BEST61850.Logic.BE1_11TemplateRules")
    ''' <summary>
    ''' List of style number digit positions to ignore during generation of the generic template name
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _ignoreLocations As New List(Of Integer) From {9, 10, 11, 13, 14, 16, 17, 18, 19, 20}


    Public Overrides ReadOnly Property BEST61850CCVersionString As String
        Get
            Return "VER=05"
        End Get
    End Property

    ''' <summary>
    ''' Returns TRUE for BE1-11 device CCs below 12, since these IEDs only utilize capital characters in their 
    ''' setting names.
    ''' </summary>
    ''' <param name="deviceCC"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function EnforceAllCaps(ByVal deviceCC As Integer) As Boolean
        ' Any CC below 12 enforces capitals, including zero and negative values.
        If deviceCC < 12 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides ReadOnly Property ICDTemplateVersionString As String
        Get
            Return "VER=05"
        End Get
    End Property

    ''' <summary>
    ''' Example: "BE1-11-F*" becomes "BE1_11_Fx".
    ''' </summary>
    Public Overrides Function GetIEDName(ByVal templateName As String) As String
        Return templateName.Replace("*", "x").Replace("-", "_")
    End Function

    ''' <summary>
    ''' "BE1-11-" is seven characters long, so the letter tested here is the same character that
    ''' GetApplicationOption reads at index 7. Any other prefix falls through to the generic type.
    ''' </summary>
    Public Overrides Function GetIEDType(ByVal templateName As String) As String
        Dim iedType As String = String.Empty
        If templateName.StartsWith("BE1-11-F") Then
            iedType = "Feeder Relay"
        ElseIf templateName.StartsWith("BE1-11-G") Then
            iedType = "Generator Relay"
        ElseIf templateName.StartsWith("BE1-11-I") Then
            iedType = "Intertie Relay"
        ElseIf templateName.StartsWith("BE1-11-T") Then
            iedType = "Transformer Backup Relay"
        ElseIf templateName.StartsWith("BE1-11-M") Then
            iedType = "Motor Relay"
        ElseIf templateName.StartsWith("BE1-11-D") Then
            iedType = "DC Relay"
        Else
            iedType = "BE1-11 Relay"
        End If
        Return iedType
    End Function


    ''' <summary>
    ''' Keeps the first 21 characters and masks the ignored positions with '*'. Throws if the style
    ''' number is shorter than 21 characters. Example: "ABCDEFGHIJKLMNOPQRSTU" becomes
    ''' "ABCDEFGHI***M**P*****". Positions 7, 8 and 15 stay unmasked, so the option getters below
    ''' still work on the result.
    ''' </summary>
    Public Overrides Function GenerateTemplateName(styleNumber As String) As String

        Dim templateName As New StringBuilder(styleNumber.Substring(0, 21))
        For Each i In _ignoreLocations
            templateName.Chars(i) = "*"c
        Next

        Return templateName.ToString()
    End Function

    ''' <summary>
    ''' Returns the template verion for a given device CC. The template version is the digit
    ''' after the period in a BE1-11 35xxxx-XXxF-xxxx-xxxx template. 
    ''' </summary>
    ''' <param name="deviceCC">Device style number digit for the current device, NOT template digit</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetTemplateVersion(deviceCC As Integer) As Integer
        'There are 2 device CC's assigned to the first template version because the 
        'model had been released to the public and this was discovered much later
        Select Case deviceCC
            ' CCs below 8 fall to Case Else and return -1, so callers must treat -1 as an unknown
            ' version.
            Case 8, 9
                Return 1
            Case 10
                Return 2
            Case 11
                Return 3
            Case 12, 13, 14, 15, 16, 17
                Return 4
            Case Is >= 18
                Return 5
            Case Else
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Modifies a BE1-11 template based on the ending icd file template version identified 
    ''' </summary>
    ''' <param name="template"></param>
    ''' <param name="currentCCVersion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ModifyICDCCVersion(ByVal template As SCL, ByVal currentCCVersion As Integer) As Boolean

        ' Any exception during the repairs returns False, and the CC version string is then not
        ' updated.
        Try
            ' The LLN0 NamPlt is repointed to "LPL_LN0_NamPlt" before AddLPL_LN0_NamPltDOType
            ' creates that DOType if it is missing. These steps belong together so the reference
            ' always resolves.
            If currentCCVersion = 1 Then
                Dim server = DirectCast(template.IED(0).AccessPoint(0).Items(0), tServer)
                UpdateNamPltDOI(server.LDevice(0).LN0)
                UpdateRDRE_0LogicNode(server.LDevice(0).LN)
                UpdateLLN0NamPltType(template.DataTypeTemplates.LNodeType)
                UpdateRDRE_0LNodeType(template.DataTypeTemplates.LNodeType)
                AddLPL_LN0_NamPltDOType(template.DataTypeTemplates)
            End If

            ' Versions 1 and 2 both get the RFLO repairs, as does any value at or below 2.
            If currentCCVersion <= 2 Then
                Dim pbuilder As New BEST61850PrivateDataBuilder()
                Dim pdata = pbuilder.GetBEST61850PrivateData(template.IED(0), True)

                ' The RFLO repairs run only when the private data maps to template version 2 or
                ' higher. A result of -1 (unmapped) or 1 skips them.
                If GetTemplateVersion(pdata.BEST61850Data.icdFileVersion) >= 2 Then
                    VerifyRFLO_0_DOOrder(template.DataTypeTemplates)
                    UpdateFltLoopEnumValName(template.DataTypeTemplates)
                End If
            End If

            UpdateBEST61850CCVersion(template)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Modifies an ICD template for the BE1-11 relay when the icd file being opened has a
    ''' different version number than the BE1-11 relay icd file included with BESTCOMS.
    ''' </summary>
    ''' <param name="template">The template which will be modified</param>
    ''' <param name="sourceTemplate">The source template used to modify the target (template) template</param>
    ''' <param name="convertFromVersion">Value of the current icd version being opened</param>
    ''' <param name="convertToVersion">Value of the icd template version to which the current icd file will be converted</param>
    ''' <param name="templateName">The template name of the device</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ModifyICDTemplateVersion(ByVal template As SCL, ByVal sourceTemplate As SCL, ByVal convertFromVersion As Integer, ByVal convertToVersion As Integer, ByVal templateName As String) As Boolean
        Dim successful As Boolean = True

        ' Equal versions are passed to DowngradeTemplate.
        If convertFromVersion < convertToVersion Then
            'Upgrading the template to a higher version number
            successful = UpgradeTemplate(template, sourceTemplate, convertFromVersion, convertToVersion, templateName)
        Else
            'Downgrading the template to a lower version number
            successful = DowngradeTemplate(template, sourceTemplate, convertFromVersion, convertToVersion, templateName)
        End If

        Return successful
    End Function

    Public Overrides Sub UpdateStyleOptions(sender As Object, view As TemplateSelectionView, styleChartData As StyleChartData)
        ' The sender must be a StyleOptionComboBox, otherwise DirectCast throws
        ' InvalidCastException.
        Dim combo As StyleOptionComboBox = DirectCast(sender, StyleOptionComboBox)

        ' Changing the Application combo refills PhaseCT and Option1, because their allowed
        ' options depend on the application letter.
        If combo.Name.ToUpper = "APPLICATION" Then
            UpdateStyleCombo("PhaseCT", combo.SelectedItem.ToString, view, styleChartData)
            UpdateStyleCombo("Option1", combo.SelectedItem.ToString, view, styleChartData)
        End If
    End Sub

    Public Overrides Sub UpdateStyleOptionsGroup(optionName As String, view As TemplateSelectionView, styleChartData As StyleChartData)
        ' The name is compared ignoring case, but StyleChart is indexed with optionName exactly as
        ' passed.
        If optionName.ToUpper = "PHASECT" OrElse optionName.ToUpper = "OPTION1" Then
            ' The Application combo must exist and have a selected item, otherwise this throws.
            Dim application As String = DirectCast(view.uiStyleNumberGroup.Controls("Application"), StyleOptionComboBox). _
                SelectedItem.ToString

            view.uiStyleOptionsList.Items.Clear()

            Dim styleItem As StyleChartData.StyleChartItem = styleChartData.StyleChart(optionName)
            view.uiStyleOptionsGroup.Text = styleItem.OptionText

            For Each aOption As StyleChartData.StyleChartOptionsItem In styleItem.Options
                ' ApplicationField lists the applications an option is excluded from. Example:
                ' with application "M", an option whose ApplicationField contains "-M" is hidden.
                ' A Nothing ApplicationField always shows the option. The filter matches
                ' UpdateStyleCombo so the list and the combo agree.
                If aOption.ApplicationField Is Nothing OrElse Not aOption.ApplicationField.Contains(String.Format("-{0}", application)) Then
                    Dim styleOption As New ListViewItem(New String() {aOption.OptionIdentifier, aOption.OptionText})
                    view.uiStyleOptionsList.Items.Add(styleOption)
                End If
            Next
        Else
            MyBase.UpdateStyleOptionsGroup(optionName, view, styleChartData)
        End If
    End Sub

    Private Shared Sub UpdateStyleCombo(ByVal comboName As String, applicationOption As String, view As TemplateSelectionView, styleChartData As StyleChartData)
        Dim combo As StyleOptionComboBox = DirectCast(view.uiStyleNumberGroup.Controls(comboName), StyleOptionComboBox)

        combo.Items.Clear()

        Dim styleItem As StyleChartData.StyleChartItem = styleChartData.StyleChart(comboName)

        For Each aOption As StyleChartData.StyleChartOptionsItem In styleItem.Options
            If aOption.ApplicationField Is Nothing OrElse Not aOption.ApplicationField.Contains(String.Format("-{0}", applicationOption)) Then
                combo.Items.Add(aOption.OptionIdentifier)
            End If
        Next

        ' Throws ArgumentOutOfRangeException if every option was filtered out. When it does
        ' succeed, selecting index 0 after Clear raises the combo's SelectedIndexChanged event.
        combo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Downgrades the given ICD template
    ''' </summary>
    ''' <param name="template"></param>
    ''' <param name="sourceTemplate"></param>
    ''' <param name="convertFromVersion"></param>
    ''' <param name="convertToVersion"></param>
    ''' <param name="templateName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DowngradeTemplate(ByVal template As SCL, ByVal sourceTemplate As SCL, ByVal convertFromVersion As Integer, ByVal convertToVersion As Integer, ByVal templateName As String) As Boolean

        ' The blocks run from the highest version to the lowest, and each tests a range. A jump
        ' such as 5 to 1 therefore applies every intermediate removal. AndAlso skips the remaining
        ' steps after the first failure, and the template keeps the changes already made.
        Dim successful As Boolean = True
        Try
            Dim applicationOption As String = GetApplicationOption(templateName)
            Dim option1Option As String = GetOption1Option(templateName)
            Dim ctOption As String = GetCTOption(templateName)

            'version 4 -> version 3
            'Remove Deadbands for Sequence Volts and Current (do this for both MSQI's and both 1st and 2nd deadbands)
            If convertToVersion <= 3 AndAlso convertFromVersion >= 4 Then
                successful = successful AndAlso RemoveDeadbandToLogicNode(template, "MSQI", 1, "SeqA", "c1")
                successful = successful AndAlso RemoveDeadbandToLogicNode(template, "MSQI", 1, "SeqA", "c2")
                successful = successful AndAlso RemoveDeadbandToLogicNode(template, "MSQI", 1, "SeqA", "c3")
                successful = successful AndAlso RemoveDeadbandToLogicNode(template, "MSQI", 1, "SeqV", "c1")
                successful = successful AndAlso RemoveDeadbandToLogicNode(template, "MSQI", 1, "SeqV", "c2")
                successful = successful AndAlso RemoveDeadbandToLogicNode(template, "MSQI", 1, "SeqV", "c3")
                ' The second MSQI instance carries sequence-current deadbands only for CT options
                ' "6" and "2". The upgrade path uses the same test.
                If ctOption = "6" Or ctOption = "2" Then
                    successful = successful AndAlso RemoveDeadbandToLogicNode(template, "MSQI", 2, "SeqA", "c1")
                    successful = successful AndAlso RemoveDeadbandToLogicNode(template, "MSQI", 2, "SeqA", "c2")
                    successful = successful AndAlso RemoveDeadbandToLogicNode(template, "MSQI", 2, "SeqA", "c3")
                End If

            End If

            'version 3 (Feeder, Generator Intertie, motor, Transformer, DC) -> version 2 (Feeder, Generator Intertie, motor, Transformer, DC)
            'remove PDUP_2 for motor
            If convertToVersion <= 2 AndAlso convertFromVersion >= 3 Then
                ' PDUP_2 exists only for application "M" with Option1 "E" or "U", matching the
                ' condition in UpgradeTemplate.
                If applicationOption = "M" AndAlso (option1Option = "E" Or option1Option = "U") Then
                    'Remove P40Q mapping in PDUP_2
                    successful = successful AndAlso RemoveLogicNode(template, "PDUP", "PDUP_2", 1, "P40Q")
                    'Remove PDUP_2 from LNodeTypes
                    successful = successful AndAlso RemoveLogicNodeType(template, "PDUP", "PDUP_2")
                End If
            End If

            'version 2 (Feeder, Generator Intertie, motor, Transformer, DC) -> version 1 (Feeder, Generator Intertie(same as generator), motor, Transformer, DC)
            'Remove PTTR_1.7-14,  RDRE_0, FltLoop, ENS

            If convertToVersion = 1 AndAlso convertFromVersion >= 2 Then
                'Remove PTTR_1.Inst.7-14 from LPL
                successful = successful AndAlso RemoveLogicNode(template, "PTTR", "PTTR_1", 7, "P49RTD")
                successful = successful AndAlso RemoveLogicNode(template, "PTTR", "PTTR_1", 8, "P49RTD")
                successful = successful AndAlso RemoveLogicNode(template, "PTTR", "PTTR_1", 9, "P49RTD")
                successful = successful AndAlso RemoveLogicNode(template, "PTTR", "PTTR_1", 10, "P49RTD")
                successful = successful AndAlso RemoveLogicNode(template, "PTTR", "PTTR_1", 11, "P49RTD")
                successful = successful AndAlso RemoveLogicNode(template, "PTTR", "PTTR_1", 12, "P49RTD")
                successful = successful AndAlso RemoveLogicNode(template, "PTTR", "PTTR_1", 13, "P49RTD")
                successful = successful AndAlso RemoveLogicNode(template, "PTTR", "PTTR_1", 14, "P49RTD")

                'Remove RDRE_0 from LPL
                successful = successful AndAlso RemoveLogicNode(template, "RDRE", "RDRE_0", 1, "")
                'Remove RDRE_0 from LNodeTypes
                successful = successful AndAlso RemoveLogicNodeType(template, "RDRE", "RDRE_0")
                'Remove FltLoop and ENS
                successful = successful AndAlso RemoveDOFromLogicNodeType(template, "RFLO", "RFLO_0", "FltLoop")
                successful = successful AndAlso RemoveDOType(template, "ENS", "INS")

                successful = successful AndAlso RemoveEnumType(template, "FltLoop")

                ' PDIF_0 instance 2 exists only for application "T", matching the condition in
                ' UpgradeTemplate.
                If applicationOption = "T" Then
                    successful = successful AndAlso RemoveLogicNode(template, "PDIF", "PDIF_0", 2, "P87N")
                End If

            End If

        Catch ex As Exception
            successful = False
        End Try

        Return successful
    End Function

    ''' <summary>
    ''' Indexes 7, 8 and 15 are left unmasked by GenerateTemplateName. The name must be at least 16
    ''' characters long, or Substring throws.
    ''' </summary>
    Private Function GetApplicationOption(templateName As String) As String
        Return templateName.Substring(7, 1)
    End Function

    Private Function GetCTOption(templateName As String) As String
        Return templateName.Substring(8, 1)
    End Function

    Private Function GetOption1Option(templateName As String) As String
        Return templateName.Substring(15, 1)
    End Function

    ''' <summary>
    ''' The blocks run from the lowest version to the highest, and each tests a range. A jump such
    ''' as 1 to 4 therefore applies every intermediate addition, mirroring DowngradeTemplate in
    ''' reverse.
    ''' </summary>
    Private Function UpgradeTemplate(ByVal template As SCL, ByVal sourceTemplate As SCL, ByVal convertFromVersion As Integer, ByVal convertToVersion As Integer, ByVal templateName As String) As Boolean

        Dim successful As Boolean = True

        Try
            Dim applicationOption As String = GetApplicationOption(templateName)
            Dim option1Option As String = GetOption1Option(templateName)
            Dim ctOption As String = GetCTOption(templateName)

            'Upgrade the template
            'version 1 (Feeder, Generator, motor) -> version 2 (Feeder, Generator Intertie, motor, Transformer with 3V0 Meas, DC Relay)
            If convertToVersion >= 2 AndAlso convertFromVersion = 1 Then

                'add PTTR_1.7-14 to main protection LDevice
                successful = successful AndAlso AddLogicNode(template, sourceTemplate, "PTTR", "PTTR_1", 7, "P49RTD", True)
                successful = successful AndAlso AddLogicNode(template, sourceTemplate, "PTTR", "PTTR_1", 8, "P49RTD", True)
                successful = successful AndAlso AddLogicNode(template, sourceTemplate, "PTTR", "PTTR_1", 9, "P49RTD", True)
                successful = successful AndAlso AddLogicNode(template, sourceTemplate, "PTTR", "PTTR_1", 10, "P49RTD", True)
                successful = successful AndAlso AddLogicNode(template, sourceTemplate, "PTTR", "PTTR_1", 11, "P49RTD", True)
                successful = successful AndAlso AddLogicNode(template, sourceTemplate, "PTTR", "PTTR_1", 12, "P49RTD", True)
                successful = successful AndAlso AddLogicNode(template, sourceTemplate, "PTTR", "PTTR_1", 13, "P49RTD", True)
                successful = successful AndAlso AddLogicNode(template, sourceTemplate, "PTTR", "PTTR_1", 14, "P49RTD", True)

                'Add RDRE_0 add to main protection LDevice
                successful = successful AndAlso AddLogicNode(template, sourceTemplate, "RDRE", "RDRE_0", 1, "", True)
                'Add RDRE_0 to LNodeTypes
                successful = successful AndAlso AddLogicNodeType(template, sourceTemplate, "RDRE", "RDRE_0")

                'Add FltLoop and ENS
                successful = successful AndAlso AddDOToLogicNodeType(template, sourceTemplate, "RFLO", "RFLO_0", "FltLoop")
                successful = successful AndAlso AddDOType(template, sourceTemplate, "ENS", "INS")

                successful = successful AndAlso AddEnumType(template, sourceTemplate, "FltLoop")
                If applicationOption = "T" Then
                    successful = successful AndAlso AddLogicNode(template, sourceTemplate, "PDIF", "PDIF_0", 2, "P87N", True)
                End If

            End If

            'version 2 (Feeder, Generator Intertie, motor, Transformer with 3V0 Meas, DC Relay) -> version 3 (Feeder, Generator Intertie, motor, Transformer with 3V0 Meas, DC Relay)
            'Add PDUP_2 for motor 
            If convertToVersion >= 3 AndAlso convertFromVersion <= 2 Then
                If applicationOption = "M" AndAlso (option1Option = "E" Or option1Option = "U") Then
                    'Add P40Q mapping
                    successful = successful AndAlso AddLogicNode(template, sourceTemplate, "PDUP", "PDUP_2", 1, "P40Q", True)
                    'Add PDUP_2 to LNodeTypes
                    successful = successful AndAlso AddLogicNodeType(template, sourceTemplate, "PDUP", "PDUP_2")
                End If
            End If

            'version 3 (Feeder, Generator Intertie, motor, Transformer with 3V0 Meas, DC Relay) -> version 4 (Feeder, Generator Intertie, motor, Transformer with 3V0 Meas, DC Relay)
            'Add Deadbands for Sequence Volts and Current (do this for both MSQI's and both 1st and 2nd deadbands)
            If convertToVersion >= 4 AndAlso convertFromVersion <= 3 Then
                ' Each deadband is added with the value "1000" for c1 through c3.
                successful = successful AndAlso AddDeadbandToLogicNode(template, "MSQI", 1, "SeqA", "1000", "c1")
                successful = successful AndAlso AddDeadbandToLogicNode(template, "MSQI", 1, "SeqA", "1000", "c2")
                successful = successful AndAlso AddDeadbandToLogicNode(template, "MSQI", 1, "SeqA", "1000", "c3")
                successful = successful AndAlso AddDeadbandToLogicNode(template, "MSQI", 1, "SeqV", "1000", "c1")
                successful = successful AndAlso AddDeadbandToLogicNode(template, "MSQI", 1, "SeqV", "1000", "c2")
                successful = successful AndAlso AddDeadbandToLogicNode(template, "MSQI", 1, "SeqV", "1000", "c3")
                If ctOption = "6" Or ctOption = "2" Then
                    successful = successful AndAlso AddDeadbandToLogicNode(template, "MSQI", 2, "SeqA", "1000", "c1")
                    successful = successful AndAlso AddDeadbandToLogicNode(template, "MSQI", 2, "SeqA", "1000", "c2")
                    successful = successful AndAlso AddDeadbandToLogicNode(template, "MSQI", 2, "SeqA", "1000", "c3")
                End If
            End If

        Catch ex As Exception
            successful = False
        End Try

        Return successful

    End Function


    ''' <summary>
    ''' DOType ids are matched ignoring case. A new type is appended only when none matches, so
    ''' repeated runs do not duplicate it.
    ''' </summary>
    Private Sub AddLPL_LN0_NamPltDOType(ByVal dataTypes As tDataTypeTemplates)
        Dim nameplateDOType As tDOType = Nothing

        For Each dotype As tDOType In dataTypes.DOType
            If dotype.id.ToUpper = "LPL_LN0_NAMPLT" Then
                nameplateDOType = dotype
                Exit For
            End If
        Next

        If nameplateDOType Is Nothing Then
            nameplateDOType = New tDOType With {.id = "LPL_LN0_NamPlt", .cdc = "LPL"}

            Dim vendor As New tDA With {.name = "vendor", .bType = "VisString255", .fc = tFCEnum.DC}
            nameplateDOType.Items = New tDA() {vendor}

            nameplateDOType.Items.Add(New tDA With {.name = "swRev", .bType = "VisString255", .fc = tFCEnum.DC})
            nameplateDOType.Items.Add(New tDA With {.name = "d", .bType = "VisString255", .fc = tFCEnum.DC})
            nameplateDOType.Items.Add(New tDA With {.name = "configRev", .bType = "VisString255", .fc = tFCEnum.DC})
            nameplateDOType.Items.Add(New tDA With {.name = "ldNs", .bType = "VisString255", .fc = tFCEnum.EX})
            dataTypes.DOType.Add(nameplateDOType)
        Else
            CheckForDA(nameplateDOType, "vendor", "VisString255", tFCEnum.DC)
            CheckForDA(nameplateDOType, "swRev", "VisString255", tFCEnum.DC)
            CheckForDA(nameplateDOType, "d", "VisString255", tFCEnum.DC)
            CheckForDA(nameplateDOType, "configRev", "VisString255", tFCEnum.DC)
            CheckForDA(nameplateDOType, "ldNs", "VisString255", tFCEnum.EX)
        End If
    End Sub

    ''' <summary>
    ''' Every LNodeType with id "LLN0_0" is scanned, and the last match is the one updated. Its
    ''' NamPlt DO is pointed at the DOType that AddLPL_LN0_NamPltDOType guarantees.
    ''' </summary>
    Private Sub UpdateLLN0NamPltType(ByVal lnNodeTypes() As tLNodeType)
        Dim llnType As tLNodeType = Nothing

        For Each nodeType As tLNodeType In lnNodeTypes
            If nodeType.id.ToUpper = "LLN0_0" Then
                llnType = nodeType
            End If
        Next

        If llnType IsNot Nothing Then
            For Each do_x As tDO In llnType.DO
                If do_x.name.ToUpper = "NAMPLT" Then
                    do_x.type = "LPL_LN0_NamPlt"
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only the first RDRE instance 1 of type RDRE_0 is updated. Nothing changes if no such
    ''' instance exists.
    ''' </summary>
    Private Sub UpdateRDRE_0LogicNode(ByVal logicNodes() As tLN)
        Dim rdreLogicNode As tLN = Nothing

        For Each ln As tLN In logicNodes
            If ln.lnType.ToUpper = "RDRE_0" AndAlso ln.lnClass.ToUpper = "RDRE" AndAlso ln.inst = 1 Then
                rdreLogicNode = ln
                Exit For
            End If
        Next

        If rdreLogicNode IsNot Nothing Then
            Dim modDOI As tDOI = Nothing
            If rdreLogicNode.DOI IsNot Nothing Then
                For Each doi As tDOI In rdreLogicNode.DOI
                    If doi.name.ToUpper = "MOD" Then
                        modDOI = doi
                        Exit For
                    End If
                Next
            End If

            If modDOI Is Nothing Then
                modDOI = New tDOI With {.name = "Mod"}

                If rdreLogicNode.DOI Is Nothing Then
                    rdreLogicNode.DOI = New tDOI() {modDOI}
                Else
                    modDOI = rdreLogicNode.DOI.Add(modDOI)
                End If
            End If

            Dim modeDAI As tDAI = Nothing

            If modDOI.Items IsNot Nothing Then
                For Each item As tUnNaming In modDOI.Items
                    If TypeOf item Is tDAI AndAlso DirectCast(item, tDAI).name.ToUpper = "CTLMODEL" Then
                        modeDAI = DirectCast(item, tDAI)
                        Exit For
                    End If
                Next
            End If

            If modeDAI Is Nothing Then
                modeDAI = New tDAI() With {.name = "ctlModel"}
                modeDAI.Val = New tVal() {New tVal() With {.Value = "status-only"}}

                If modDOI.Items Is Nothing Then
                    modDOI.Items = New tDAI() {modeDAI}
                Else
                    modDOI.Items.Add(modeDAI)
                End If
            Else
                ' An existing ctlModel keeps any extra values, and only the first one is
                ' overwritten.
                If modeDAI.Val Is Nothing Then
                    modeDAI.Val = New tVal() {New tVal() With {.Value = "status-only"}}
                Else
                    modeDAI.Val(0).Value = "status-only"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every NamPlt DO on the last "RDRE_0" type is repointed. A NamPlt DO is added only when none
    ''' exists.
    ''' </summary>
    Private Sub UpdateRDRE_0LNodeType(ByVal lnNodeTypes() As tLNodeType)
        Dim rdreType As tLNodeType = Nothing

        For Each nodeType As tLNodeType In lnNodeTypes
            If nodeType.id.ToUpper = "RDRE_0" Then
                rdreType = nodeType
            End If
        Next

        If rdreType IsNot Nothing Then
            Dim nameplateDO As tDO = Nothing
            For Each do_x As tDO In rdreType.DO
                If do_x.name.ToUpper = "NAMPLT" Then
                    nameplateDO = do_x
                    do_x.type = "LPL_1_NamPlt"
                End If
            Next

            If nameplateDO Is Nothing Then
                nameplateDO = New tDO() With {.name = "NamPlt", .type = "LPL_1_NamPlt"}
                rdreType.DO.Add(nameplateDO)
            End If
        End If
    End Sub

    ''' <summary>
    ''' LN0 must already have a DOI array. For Each over Nothing throws, and ModifyICDCCVersion then
    ''' returns False.
    ''' </summary>
    Private Sub UpdateNamPltDOI(ByVal ln0Node As LN0)
        Dim nameplateDOI As tDOI = Nothing

        For Each doi As tDOI In ln0Node.DOI
            If doi.name.ToUpper = "NAMPLT" Then
                nameplateDOI = doi
                Exit For
            End If
        Next

        If nameplateDOI Is Nothing Then
            nameplateDOI = New tDOI With {.name = "NamPlt"}
            nameplateDOI = ln0Node.DOI.Add(nameplateDOI)
        End If

        CheckForDAI(nameplateDOI, "vendor", "Basler Electric")
        CheckForDAI(nameplateDOI, "configRev", "Rev. 1")
        CheckForDAI(nameplateDOI, "ldNs", "IEC 61850-7-4:2003")
    End Sub

    ''' <summary>
    ''' missing ends True only when no DO named FltLoop exists, and only in that case is a FltLoop DO
    ''' of type "ENS" appended. A return of False means FltLoop was already present.
    ''' </summary>
    Private Function AddMissingFltLoopDO(ByVal node As tLNodeType) As Boolean
        Dim missing As Boolean = True

        For Each do_x As tDO In node.DO
            If do_x.name.ToUpper = "FLTLOOP" Then
                missing = False
            End If
        Next

        If missing = True Then
            Dim missingDO As New tDO() With {.name = "FltLoop", .type = "ENS"}
            node.DO.Add(missingDO)
        End If

        Return missing
    End Function

    Private Sub UpdateFltLoopEnumValName(ByVal dataTypes As tDataTypeTemplates)
        For Each enum_x As tEnumType In dataTypes.EnumType
            If enum_x.id.ToUpper = "FLTLOOP" Then
                For Each enumVal_x As tEnumVal In enum_x.EnumVal
                    ' ord is compared as a string, so only the exact text "7" matches.
                    If enumVal_x.ord = "7" Then
                        enumVal_x.Value = "Others"
                    End If
                Next
            End If
        Next
    End Sub

    Private Sub VerifyRFLO_0_DOOrder(ByVal dataTypes As tDataTypeTemplates)
        For Each node As tLNodeType In dataTypes.LNodeType
            ' Unlike the other lookups in this class, lnClass and id are compared case-sensitively
            ' here.
            If node.lnClass = "RFLO" AndAlso node.id = "RFLO_0" Then
                VerifyRFLO_0_DOOrder(node)
            End If
        Next
    End Sub

    Private Sub VerifyRFLO_0_DOOrder(ByVal node As tLNodeType)
        ' A count other than 7 is acceptable only if FltLoop was the missing DO. If FltLoop is
        ' already present, the wrong count throws, and ModifyICDCCVersion returns False. The count
        ' is not checked again after the add.
        If node.DO.Count <> 7 Then
            If AddMissingFltLoopDO(node) = False Then
                Throw New Exception("RFLO_0 LNodeType does not contain 7 DO's.")
            End If
        End If

        Dim verified As Boolean = False
        Dim start As Integer = 0
        Dim wrongOrder As Boolean = False
        Dim newDO As tDO = Nothing
        Dim movesAtStart As Integer = 0

        ' The DOs must run Mod, Beh, Health, NamPlt, FltZ, FltDiskm, FltLoop at indexes 0 to 6. A
        ' misplaced DO is moved to the end and the scan resumes at the same index. Example: Mod,
        ' Beh, Health, NamPlt, FltLoop, FltZ, FltDiskm moves FltLoop to the end on the first pass,
        ' and the next pass from index 4 verifies the order. Indexes above 6 are not checked. Once
        ' every DO from an index on has been moved without the expected one turning up, it is
        ' missing and this throws.
        Do Until verified = True
            verified = True
            For i As Integer = start To node.DO.Count - 1
                Select Case i
                    Case 0
                        If node.DO(i).name.ToUpper <> "MOD" Then wrongOrder = True
                    Case 1
                        If node.DO(i).name.ToUpper <> "BEH" Then wrongOrder = True
                    Case 2
                        If node.DO(i).name.ToUpper <> "HEALTH" Then wrongOrder = True
                    Case 3
                        If node.DO(i).name.ToUpper <> "NAMPLT" Then wrongOrder = True
                    Case 4
                        If node.DO(i).name.ToUpper <> "FLTZ" Then wrongOrder = True
                    Case 5
                        If node.DO(i).name.ToUpper <> "FLTDISKM" Then wrongOrder = True
                    Case 6
                        If node.DO(i).name.ToUpper <> "FLTLOOP" Then wrongOrder = True
                End Select

                If wrongOrder Then
                    wrongOrder = False
                    movesAtStart = If(i = start, movesAtStart + 1, 1)
                    If i - 1 = -1 Then
                        start = 0
                    Else
                        start = i
                    End If
                    If movesAtStart > node.DO.Count - i Then
                        Throw New Exception("RFLO_0 LNodeType does not contain the expected DO's.")
                    End If
                    newDO = node.DO(i).Clone()
                    node.DO.RemoveAt(i)
                    node.DO.Add(newDO)
                    newDO = Nothing
                    verified = False
                    Exit For
                End If
            Next
        Loop

    End Sub

End Class
