' Declares the device-specific rules an implementation must supply: version strings, caps
' enforcement and template version chosen by a device CC number, IED name and type derived from a
' template name, template names built from a style number, and edits to an SCL model's CC and
' template versions, IED private section and header. It also declares how style options on a
' template selection view are refreshed from style chart data, either per sender or per option
' group.
Imports Basler.BEST61850.Interface
Imports Basler.BEST61850.Logic.CustomMapView.ViewModels
Imports Basler.BEST61850.Logic.SclObjectModel

Public Interface IDeviceRules
    ReadOnly Property BEST61850CCVersionString As String
    ReadOnly Property ICDTemplateVersionString As String
    Function EnforceAllCaps(deviceCC As Integer) As Boolean
    Function GetIEDName(templateName As String) As String
    Function GetIEDType(templateName As String) As String
    Function GenerateTemplateName(styleNumber As String) As String
    Function GetTemplateVersion(deviceCC As Integer) As Integer
    Function ModifyICDCCVersion(template As SCL, currentCCVersion As Integer) As Boolean
    Function ModifyICDTemplateVersion(template As SCL, sourceTemplate As SCL, convertFromVersion As Integer, convertToVersion As Integer, templateName As String) As Boolean
    Sub UpdateIEDPrivateSection(scl As SCL, templateVersion As String)
    Sub UpdateIEDPrivateSection(scl As SCL, deviceName As String, styleNumber As String, templateName As String, templateVersion As String)
    Sub UpdateBEST61850CCVersion(scl As SCL)
    Sub UpdateHeader(header As tHeader)
    Sub UpdateStyleOptions(sender As Object, view As TemplateSelectionView, styleChartData As StyleChartData)
    Sub UpdateStyleOptionsGroup(optionName As String, view As TemplateSelectionView, styleChartData As StyleChartData)
End Interface
