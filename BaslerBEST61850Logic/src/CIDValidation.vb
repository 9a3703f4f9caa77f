' Checks a configured IEC 61850 SCL (CID) document against its ICD template and a set of
' per-device limits, and reports every problem through events rather than exceptions. Validate is
' the entry point: it serializes the CID, runs XSD validation with schema files extracted to the
' temp folder, and then, for a recognized device, runs a chain of structural, value, count and
' GOOSE checks that stops at the first failure. Several checks share a recursive byte-size
' estimate (dataset → DO → DA → struct member → basic type), which signals failure with -1 after
' raising its own error. The private-section check and the version step also rewrite parts of the
' CID passed in, so validation changes its input.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text

''' <summary>
''' Keeps no per-call state apart from the validator, the private data builder and the database
''' helper, so one instance can be reused across CIDs. Every check reads the SCL object model it is
''' handed. A caller must attach handlers to the events below to learn why a check returned False.
''' </summary>
Friend Class CIDValidation
    ''' <summary>
    ''' Each event carries finished, user-readable text. ValidationError marks rule failures and
    ''' SchemaValidationError relays XSD failures from the validator. ValidationWarning covers
    ''' findings that do not fail validation, such as an out-of-range MAC address or an LN with
    ''' nothing published. DevMessage flags a basic type that the default-value check has no case
    ''' for.
    ''' </summary>
    Public Event ValidationError(ByVal message As String)
    Public Event SchemaValidationError(ByVal message As String)
    Public Event ValidationWarning(ByVal message As String)
    Public Event AddMessageToLog(ByVal message As String)
    Public Event PrivateError(ByVal message As String, ByVal ex As Exception)
    Public Event MessageBox(ByVal message As String)
    Public Event DevMessage(ByVal message As String)

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses at the end of the class can forward their
    ''' events through this class's own events.
    ''' </summary>
    Private WithEvents _xmlValidator As New XMLValidator()
    Private WithEvents _privateBuilder As New BEST61850PrivateDataBuilder()

    ''' <summary>
    ''' The same namespace is passed to the XML validator for both the SCL schema and the
    ''' private-section schema.
    ''' </summary>
    Public Const TARGETNAMESPACE As String = "http://www.iec.ch/61850/2003/SCL"
    ''' <summary>
    ''' These limits apply to a single IED and are summed over every LDevice of every server. The
    ''' count validators test them either in "over the max" mode or, when a caller is about to add
    ''' one more element, in "at the max" mode.
    ''' </summary>
    Friend Const MAX_GSECONTROL_ALLOWED As Integer = 4
    Friend Const MAX_DATASETS_ALLOWED As Integer = 12
    Friend Const MAX_REPORT_CONTROLS_ALLOWED As Integer = 8
    ''' <summary>
    ''' The format arguments are {0} element kind, {1} current count, {2} IED name and {3} limit.
    ''' AT_MAX_MESSAGE omits {1} but still receives it, so both messages share one argument list.
    ''' </summary>
    Friend Const OVER_MAX_MESSAGE As String = "{0} count ({1}) for IED {2} is over the maximum allowed ({3})."
    Friend Const AT_MAX_MESSAGE As String = "{0} count for IED {2} is already at the maximum allowed ({3})."
    Friend Const MAX_GOOSE_SUBSCRIBES_ALLOWED As Integer = 20


    ''' <summary>
    ''' This is the upper bound for the estimate from GetGoosePublishSize. An estimate of 1400
    ''' passes and 1401 fails ValidateGoosePublishSize.
    ''' </summary>
    Friend Const MAX_GOOSE_PACKET_SIZE_BYTES As Integer = 1400
    ''' <summary>
    ''' Added once per counted basic attribute, once per non-empty DO or SDO, once per nested struct
    ''' member and once per whole LN in the byte estimate.
    ''' </summary>
    Private Const GOOSE_PUBLISH_BYTE_OVERHEAD As Integer = 2
    ''' <summary>
    ''' Together with GOOSE_MAX_TIME_MAX this is an inclusive range: 4 and 65536 pass, while 3 and
    ''' 65537 fail.
    ''' </summary>
    Private Const GOOSE_MAX_TIME_MIN As Integer = 4
    Friend Const GOOSE_MAX_TIME_MAX As Integer = 65536
    ''' <summary>
    ''' Placed between the IED name and the dataset name to build the GOOSE reference, whose length
    ''' is capped at MAX_GOOSE_GCB_REF_LEN characters.
    ''' </summary>
    Private Const GOOSE_GCB_MIDDLE As String = "PRO/LLN0$"
    Private Const MAX_GOOSE_GCB_REF_LEN As Integer = 65
    ''' <summary>
    ''' An ExtRef intAddr with four or more '$'-separated fields must carry this value as its second
    ''' field.
    ''' </summary>
    Private Const INTADDR_REQ_FC As String = "CO"
    ''' <summary>
    ''' The maximum id length for every LNodeType, DOType, DAType and EnumType in the data type
    ''' templates.
    ''' </summary>
    Private Const STRING_64 As Integer = 64


    ''' <summary>
    ''' Used only by isBasler, to list the template names the database knows for a device name.
    ''' </summary>
    Private _db As New Best61850DB

    ''' <summary>
    ''' Returns the temp-folder path of the private-section schema after extracting it again, so a
    ''' copy left by an earlier run is never read. Each private-section validation calls this, so
    ''' the file is rewritten on every call.
    ''' </summary>
    Private Shared Function GetPrivateXSDFileName() As String

        ' GetTempPath returns a path that ends with a directory separator, so simple concatenation
        ' below yields a full file path.
        Dim tempPath As String = System.IO.Path.GetTempPath()

        Dim fileName As String = String.Format("{0}PrivateBEST61850.xsd", tempPath)

        'If the file already exists, delete it.
        If File.Exists(fileName) Then
            File.Delete(fileName)
        End If

        'Extract the embedded resource to the temp directory path.
        Utilities.ResourceUtilities.GetEmbeddedFile("PrivateBEST61850.xsd", fileName)

        Return fileName

    End Function

    ''' <summary>
    ''' Extracts the primary SCL schema and each companion schema file into the same temp folder and
    ''' returns only the primary path. The companions are written beside it so the validator can
    ''' find them from that folder.
    ''' </summary>
    Private Function GetSCLXSDFileName() As String

        Dim tempPath As String = System.IO.Path.GetTempPath()

        Dim primaryXSD As String = GetEmbeddedFile("SCL.xsd", String.Format("{0}SCL.xsd", tempPath))

        Dim resource As String = "SCL_BaseSimpleTypes.xsd"
        GetEmbeddedFile(resource, String.Format("{0}{1}", tempPath, resource))
        resource = "SCL_BaseTypes.xsd"
        GetEmbeddedFile(resource, String.Format("{0}{1}", tempPath, resource))
        resource = "SCL_Communication.xsd"
        GetEmbeddedFile(resource, String.Format("{0}{1}", tempPath, resource))
        resource = "SCL_DataTypeTemplates.xsd"
        GetEmbeddedFile(resource, String.Format("{0}{1}", tempPath, resource))
        resource = "SCL_Enums.xsd"
        GetEmbeddedFile(resource, String.Format("{0}{1}", tempPath, resource))
        resource = "SCL_IED.xsd"
        GetEmbeddedFile(resource, String.Format("{0}{1}", tempPath, resource))
        resource = "SCL_Substation.xsd"
        GetEmbeddedFile(resource, String.Format("{0}{1}", tempPath, resource))

        Return primaryXSD
    End Function

    ''' <summary>
    ''' Performs the same delete-then-extract steps as GetPrivateXSDFileName for any resource name.
    ''' It returns the target path it was given, not a path reported by the extractor.
    ''' </summary>
    Private Function GetEmbeddedFile(
        ByVal resourceName As String, _
        ByVal fileName As String) As String

        'If the file already exists, delete it.
        If File.Exists(fileName) Then
            File.Delete(fileName)
        End If

        'Extract the embedded resource to the temp directory path.
        Utilities.ResourceUtilities.GetEmbeddedFile(resourceName, fileName)

        Return fileName
    End Function

    ''' <summary>
    ''' Confirms that every LN in each CID LDevice also exists, matched by prefix, lnClass and inst,
    ''' in the ICD LDevice with the same inst. Only the first IED of each document is compared. A
    ''' CID LDevice whose inst matches no ICD LDevice is not checked, and extra ICD LNs are allowed,
    ''' so the CID may hold a subset of the ICD. The first missing LN raises one error and returns
    ''' False.
    ''' </summary>
    Private Function ValidateAllNodeStructure(ByVal cid As SCL, ByVal icd As SCL) As Boolean

        ' The nested loops pair each CID server LDevice with each ICD server LDevice. Items that
        ' are not servers, in either access-point list, are skipped by the TryCast.
        For Each accessP As tAccessPoint In cid.IED(0).AccessPoint
            If accessP.Items IsNot Nothing Then

                For Each cidItem As tUnNaming In accessP.Items
                    Dim cidServer As tServer = TryCast(cidItem, tServer)
                    If cidServer IsNot Nothing Then
                        For Each cidLD As tLDevice In cidServer.LDevice

                            For Each icdAccessP As tAccessPoint In icd.IED(0).AccessPoint
                                If icdAccessP.Items IsNot Nothing Then
                                    For Each icdItem As tUnNaming In icdAccessP.Items
                                        Dim icdServer As tServer = TryCast(icdItem, tServer)
                                        If icdServer IsNot Nothing Then
                                            For Each icdLD As tLDevice In icdServer.LDevice
                                                If cidLD.inst = icdLD.inst Then
                                                    If (cidLD.LN0.lnClass <> icdLD.LN0.lnClass AndAlso
                                                       cidLD.LN0.inst <> icdLD.LN0.inst) Then

                                                        RaiseEvent ValidationError("CID LN0 node lnClass and inst attributes do not match ICD file.")
                                                        Return False
                                                    End If

                                                    ' A missing LN array is treated as empty. If the ICD
                                                    ' list is empty, every CID LN fails; if the CID list
                                                    ' is empty, nothing is checked.
                                                    For Each cidLN As tLN In If(cidLD.LN, New tLN() {})
                                                        Dim lnFound As Boolean = False
                                                        For Each icdLN As tLN In If(icdLD.LN, New tLN() {})
                                                            ' Example: a CID LN with prefix "CTL", lnClass
                                                            ' "GGIO" and inst 1 matches only an ICD LN with
                                                            ' those same three values. The error text joins them
                                                            ' as "CTLGGIO1".
                                                            If cidLN.prefix = icdLN.prefix AndAlso
                                                               cidLN.lnClass = icdLN.lnClass AndAlso
                                                               cidLN.inst = icdLN.inst Then

                                                                lnFound = True
                                                                Exit For
                                                            End If
                                                        Next

                                                        If lnFound = False Then
                                                            RaiseEvent ValidationError(String.Format("LN {0}{1}{2} not found in ICD file.",
                                                                                                     cidLN.prefix,
                                                                                                     cidLN.lnClass,
                                                                                                     cidLN.inst))
                                                            Return False
                                                        End If
                                                    Next

                                                End If
                                            Next
                                        End If
                                    Next
                                End If

                            Next
                        Next
                    End If
                Next
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Looks up a control block by name. It scans the LN0 of every LDevice for a GSEControl whose
    ''' name equals gsecName and returns its estimated GOOSE size. If several match, the last one
    ''' found wins. If none matches, it returns -1, the same value the size estimate uses for an
    ''' error.
    ''' </summary>
    Friend Function GetGoosePublishSize(ByVal gsecName As String, ByVal ied As tIED, ByVal dataTypeTemplates As tDataTypeTemplates) As Integer
        Dim byteSize As Integer = -1

        For Each accessP As tAccessPoint In ied.AccessPoint
            If accessP.Items IsNot Nothing Then

                For Each item As tUnNaming In accessP.Items
                    Dim cidServer As tServer = TryCast(item, tServer)
                    If cidServer IsNot Nothing Then
                        For Each cidLD As tLDevice In cidServer.LDevice
                            ' A GSEControl array that is Nothing means the LDevice publishes
                            ' nothing and is skipped.
                            If cidLD.LN0.GSEControl IsNot Nothing Then
                                For Each GSEC As tGSEControl In cidLD.LN0.GSEControl

                                    If GSEC.name = gsecName Then
                                        byteSize = GetGoosePublishSize(ied, dataTypeTemplates, cidServer, cidLD, GSEC)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next


        Return byteSize

    End Function

    ''' <summary>
    ''' Returns False without raising an event when icd is Nothing. With validateSchemaOnly set,
    ''' only the XSD check and the private-section check run. Otherwise the CID must hold exactly
    ''' one IED that isBasler accepts, and its private-section version is reconciled with the device
    ''' rules. Each later check then runs only if every earlier one passed, so only the first
    ''' failing rule is reported. A passing run writes a success line through AddMessageToLog.
    ''' </summary>
    Friend Function Validate(ByVal icd As SCL, ByVal cid As SCL, ByVal cidName As String, ByVal validateSchemaOnly As Boolean, ByVal cidList As List(Of SCL)) As Boolean

        'Make sure ICD exists loaded
        If icd Is Nothing Then
            Return False
        End If

        'Run schema validation against CID
        Dim schemaValidSuccess As Boolean = False
        ' The CID object is serialized into memory so the XSD validator can read it as XML. The
        ' stream must be rewound, because Serialize leaves its position at the end.
        Using cidStream As New MemoryStream()

            Dim m_serializer As New XmlSerializer(GetType(SCL))

            m_serializer.Serialize(cidStream, cid)
            cidStream.Position = 0

            Dim sclXSDFileName As String = GetSCLXSDFileName()
            ' The last argument asks the validator to report its messages. Failures arrive as
            ' SchemaValidationError through XMLValidationError, and the message-box event only
            ' points the user to the log.
            schemaValidSuccess = _xmlValidator.Validate(cidStream, sclXSDFileName, TARGETNAMESPACE, True)

            If schemaValidSuccess = False Then
                RaiseEvent MessageBox("Validation Error: Refer to log for details.")
            End If

        End Using

        'Check if only schema validation is needed
        If validateSchemaOnly = True Then
            ' The recursive call after the version upgrade passes True for validateSchemaOnly.
            ' That call therefore returns from this branch and never reaches the version logic a
            ' second time.
            If schemaValidSuccess = True Then
                ' Check if BEST61850Private section passes validation
                Return ValidateBEST61850PrivateSection(cid.IED(0), cidList)
            Else
                Return False
            End If
        End If


        If schemaValidSuccess = True Then

            ' Count() is the LINQ count over the IED array. Zero IEDs and several IEDs both fail
            ' here, and everything after this point relies on IED(0).
            Dim cidIEDCount As Integer = cid.IED.Count()

            'Make sure only one IED in CID
            If cidIEDCount <> 1 Then
                ' The error names the cidName argument given by the caller, not the name stored in
                ' the IED element.
                RaiseEvent ValidationError(String.Format("IED {0} must have exactly one instance in the CID.", cidName))
                Return False
            Else

                ' If the private section does not name a known template together with the expected
                ' manufacturer string, validation ends here with an error.
                If Me.isBasler(cid) Then

                    'BEST61850 Specific Checks
                    'Load the correct DeviceRule
                    Dim rules As IDeviceRules
                    ' The private data is read with messages enabled. Its deviceName selects the
                    ' rule set, and its version string is compared with the newest version those
                    ' rules know.
                    Dim privateSect As BEST61850PrivateData = Me._privateBuilder.GetBEST61850PrivateData(cid.IED(0), True)
                    rules = DeviceRulesFactory.GetDeviceRules(privateSect.BEST61850Data.deviceName)
                    Dim currentCCVersion As Integer = BaseDeviceRules.GetBEST61850CCVersion(privateSect.BEST61850Data.BEST61850CCVersion)
                    Dim latestCCVersion As Integer = BaseDeviceRules.GetBEST61850CCVersion(rules.BEST61850CCVersionString)

                    ' Example: a CID at version 3 checked with rules at version 5 takes the
                    ' upgrade branch. At version 6 it fails as too new. At version 5 neither
                    ' branch runs, and the result so far stands.
                    If currentCCVersion > latestCCVersion Then
                        Dim msg As String = String.Format(
                            "The icd file, '{0}', was made by a newer version of BEST61850 and can not be validated.  " _
                            & "Please contact Basler Electric (www.basler.com) for the new version of BEST61850.",
                            cidName)
                        RaiseEvent ValidationError(msg)
                        schemaValidSuccess = False
                    ElseIf currentCCVersion < latestCCVersion Then
                        ' The upgrade works on the cid object it is given. On success, schema-only
                        ' validation runs again on that same object, and its result replaces the
                        ' running result.
                        Dim updateResult As Boolean = rules.ModifyICDCCVersion(cid, currentCCVersion)
                        If updateResult Then
                            'icd has been modified so we want to re-do the validation
                            schemaValidSuccess = Me.Validate(icd, cid, cidName, True, cidList)
                        Else
                            Dim msg As String = String.Format(
                                "An error was generated trying to update the icd file, '{0}' to the latest version.",
                                cidName)
                            RaiseEvent ValidationError(msg)
                            schemaValidSuccess = False
                        End If

                    End If

                    ' The header is updated only when the version step succeeded. A failed step
                    ' still falls through the chain below, where every check is then skipped.
                    If schemaValidSuccess Then
                        rules.UpdateHeader(cid.Header)
                    End If

                    ' From here on, each check is guarded by the running result. A failure
                    ' anywhere leaves schemaValidSuccess False and skips every check after it.
                    schemaValidSuccess = schemaValidSuccess AndAlso ValidateExpectedNodesExist(cid.IED(0))

                    'Check that full ICD structure is replicated in CID
                    If schemaValidSuccess Then
                        ' The CID is checked against the ICD only after its own node structure is
                        ' known to have servers, one LDevice, an LN0 and LNs.
                        schemaValidSuccess = ValidateAllNodeStructure(cid, icd)
                    End If

                    'Now, make sure we don't have to many values
                    If schemaValidSuccess Then
                        ' The argument True turns on messages. DAI values are checked against
                        ' their template types before the template ids themselves are
                        ' length-checked.
                        schemaValidSuccess = ValidateDefaultValues(cid.IED(0), cid.DataTypeTemplates, True)
                    End If

                    If schemaValidSuccess Then
                        schemaValidSuccess = ValidateDataTypeTemplates(cid.DataTypeTemplates)
                    End If

                    If schemaValidSuccess Then
                        schemaValidSuccess = ValidateIntAddr(cid.IED(0), cid.DataTypeTemplates, True)
                    End If

                    If schemaValidSuccess Then
                        ' The count checks use "over the max" mode, because the CID is complete
                        ' here and reaching a limit exactly is allowed.
                        schemaValidSuccess = ValidateGSEControlCount(cid.IED(0), cidName)
                    End If

                    If schemaValidSuccess Then
                        schemaValidSuccess = ValidateDatasetCount(cid.IED(0), cidName)
                    End If

                    If schemaValidSuccess Then
                        ' Runs the byte-size walk over every dataset to prove that each FCDA
                        ' resolves against the templates, whether or not a GOOSE control publishes
                        ' that dataset.
                        schemaValidSuccess = ValidateDatasetsData(cid.IED(0), cid.DataTypeTemplates)
                    End If

                    If schemaValidSuccess Then
                        schemaValidSuccess = ValidateReportControlCount(cid.IED(0), cidName)
                    End If

                    If schemaValidSuccess Then
                        ' This call may replace IED(0).Private(0) with rebuilt subscription data
                        ' before the subscription count below is read.
                        schemaValidSuccess = ValidateBEST61850PrivateSection(cid.IED(0), cidList)
                    End If

                    If schemaValidSuccess Then
                        If cid.IED(0).Private IsNot Nothing Then
                            ' The private data is rebuilt from cid.IED(0) after the previous step,
                            ' so the count covers any subscriptions that step added. An IED
                            ' without a Private element skips this count.
                            If Not ValidateGooseSubscribeCount(Me._privateBuilder.GetBEST61850PrivateData(cid.IED(0), True), cid.IED(0).name) Then
                                schemaValidSuccess = False
                            End If
                        End If
                    End If

                    If schemaValidSuccess Then
                        ' The GOOSE checks run last, in this order: size, MAC address (warnings
                        ' only), MaxTime, then reference-name length.
                        schemaValidSuccess = ValidateGoosePublishSize(cid.IED(0), cid.DataTypeTemplates)
                    End If

                    If schemaValidSuccess Then
                        schemaValidSuccess = ValidateGooseMacAddress(cid)
                    End If

                    If schemaValidSuccess Then
                        schemaValidSuccess = ValidateGooseMaxTime(cid, cid.IED(0).name)
                    End If

                    If schemaValidSuccess Then
                        schemaValidSuccess = ValidateGoosePublishNameLength(cid.IED(0))
                    End If

                    If Not schemaValidSuccess Then
                        Return False
                    End If
                Else
                    ' Reached for any single-IED CID that isBasler rejects, including one with no
                    ' Private element.
                    RaiseEvent ValidationError(String.Format("No Basler Electric IED product found for {0}", cid.IED(0).name))
                    Return False
                End If

                'Return the result of all tests
                RaiseEvent AddMessageToLog(String.Format("CID ({0}) validates against ICD file.", cidName))
                ' Reached only after every check in the chain passed.
                Return True

            End If
        End If

        ' Reached only when the XSD check failed in full-validation mode.
        Return False

    End Function

#Region "BEST61850 Private Section"
    ''' <summary>
    ''' Validates the IED's private section and rebuilds its GOOSE subscription list from the ExtRef
    ''' inputs of the LNs. It fails at once if the node structure is missing, or if there is no
    ''' Private element or more than one. Otherwise it schema-checks the private data, passes each
    ''' ExtRef to the builder together with cidList, and collects every ExtRef whose source could
    ''' not be located into one error. cidNeededList is cleared and refilled with each distinct
    ''' ExtRef iedName.
    ''' </summary>
    Friend Function ValidateBEST61850PrivateSection(ByVal ied As tIED, ByVal cidList As List(Of SCL), Optional ByVal cidNeededList As CIDNames = Nothing, Optional displayMessages As Boolean = True) As Boolean
        Dim valid As Boolean = False

        Dim privateSect As BEST61850PrivateData

        'Make sure cidNeeded list is not nothing when it gets passed into the
        'recursive calls
        If cidNeededList Is Nothing Then
            ' Calling ContainsIED or Add on Nothing would throw. A caller that omits the list gets
            ' nothing back, because this new list is local.
            cidNeededList = New CIDNames(Nothing)
        End If

        ' The structure check runs first with the same message setting, so an IED without a server
        ' or LDevice never reaches the private-section reads.
        If Not Me.ValidateExpectedNodesExist(ied, displayMessages) Then
            Return False
        ElseIf ied.Private Is Nothing Then
            If displayMessages Then
                RaiseEvent ValidationError(String.Format("Private section for IED {0} does not exist.", ied.name))
            End If
            Return False
        ElseIf ied.Private.Count() > 1 Then
            If displayMessages Then
                RaiseEvent ValidationError(String.Format("IED {0} has too many Private sections.  Only one private section is allowed for a Basler IED.", ied.name))
            End If
            Return False
        ElseIf ied.Private(0).Any.Count = 1 Then

            ' This branch handles a private section that holds exactly one Any element, and the
            ' Else branch below handles any other count. The steps are the same, except that this
            ' branch also skips an ExtRef array that is empty.
            privateSect = Me._privateBuilder.GetBEST61850PrivateData(ied, displayMessages)
            ' This overload validates the private data object against the private-section XSD. The
            ' ExtRef walk runs only if that validation passes.
            valid = ValidateBEST61850PrivateSection(privateSect, displayMessages)

            If valid Then
                ' The list is cleared only after the schema check passes, so a failed check leaves
                ' the caller's list as it was.
                cidNeededList.Clear()
                Dim iedsNotFound As New StringBuilder
                'Goose Subscriptions to observe

                'Make sure all extref fields under LN value are checked
                For Each accessP As tAccessPoint In ied.AccessPoint
                    If accessP.Items IsNot Nothing Then

                        For Each item As tUnNaming In accessP.Items
                            Dim cidServer As tServer = TryCast(item, tServer)
                            If cidServer IsNot Nothing Then
                                For Each cidLD As tLDevice In cidServer.LDevice
                                    ' An LDevice with no LN array has no Inputs to scan.
                                    If cidLD.LN Is Nothing Then Continue For
                                    For Each LN As tLN In cidLD.LN

                                        If LN.Inputs IsNot Nothing AndAlso LN.Inputs.ExtRef IsNot Nothing AndAlso LN.Inputs.ExtRef.Count > 0 Then

                                            ' The ExtRef private data is read once per LN Inputs
                                            ' block, and each ExtRef's matching item is then
                                            ' looked up in it.
                                            Dim pData As BaslerExtRefDataPrivate = ExtRefPrivateBuilder.GetBaslerExtRefPrivateData(LN.Inputs)

                                            For Each ext As tExtRef In LN.Inputs.ExtRef

                                                Dim data As BaslerExtRefData = ExtRefPrivateBuilder.GetBaslerExtRefDataItem(pData, ext)

                                                ' On success the builder has updated the
                                                ' subscription inside privateSect, and
                                                ' ied.Private(0) is replaced at once with a fresh
                                                ' conversion. The IED therefore carries the latest
                                                ' subscription list even if a later ExtRef fails.
                                                If Not Me._privateBuilder.UpdateGooseSubscribesByExtRef(privateSect, data, ied.name, cidLD.inst, LN, ext, cidList, displayMessages) Then
                                                    If iedsNotFound.Length = 0 Then
                                                        iedsNotFound.Append(String.Format("Could not locate CIDs for the following ExtRef fields:{0}", ControlChars.CrLf))
                                                    End If
                                                    ' Example: iedName "RELAY2", ldInst "LD0", an empty
                                                    ' prefix, lnClass "GGIO", lnInst "1", doName "Ind1"
                                                    ' and daName "stVal" give
                                                    ' "RELAY2LD0$GGIO1$Ind1stVal". The '$' before the DO
                                                    ' is added only when doName is present.
                                                    iedsNotFound.Append(String.Format("{0}{1}{2}${3}{4}{5}",
                                                                                      ControlChars.CrLf, ext.iedName, ext.ldInst, ext.prefix, ext.lnClass, ext.lnInst))
                                                    If ext.doName IsNot Nothing AndAlso ext.doName.Length > 0 Then
                                                        iedsNotFound.Append(String.Format("${0}{1}",
                                                                                          ext.doName, ext.daName))
                                                    End If
                                                    ' valid stays False for the rest of the walk, but
                                                    ' later ExtRefs are still processed so the message
                                                    ' lists every unresolved one.
                                                    valid = False
                                                Else
                                                    ied.Private(0) = Me._privateBuilder.ConvertBEST61850PrivateDataToTPrivate(privateSect)
                                                End If
                                                ' Each ExtRef iedName is recorded once, including
                                                ' names whose CID could not be found, so the caller
                                                ' learns every CID that is needed.
                                                If Not cidNeededList.ContainsIED(ext.iedName) Then
                                                    cidNeededList.Add(Nothing, ext.iedName)
                                                End If
                                            Next

                                        End If

                                    Next
                                Next
                            End If
                        Next
                    End If
                Next

                ' The collected text is raised as a single error only when messages are on. The
                ' False result is returned either way.
                If displayMessages AndAlso valid = False AndAlso iedsNotFound.ToString.Length > 0 Then
                    RaiseEvent ValidationError(iedsNotFound.ToString())
                End If
            End If

            Return valid
        Else
            ' Performs the same steps as the branch above. An ExtRef array that exists but is
            ' empty is simply iterated with no effect.
            privateSect = Me._privateBuilder.GetBEST61850PrivateData(ied, displayMessages)
            valid = ValidateBEST61850PrivateSection(privateSect, displayMessages)

            If valid Then
                cidNeededList.Clear()
                Dim iedsNotFound As New StringBuilder
                'Goose Subscriptions to observe

                'Make sure all extref fields under LN value are checked
                For Each accessP As tAccessPoint In ied.AccessPoint
                    If accessP.Items IsNot Nothing Then

                        For Each item As tUnNaming In accessP.Items
                            Dim cidServer As tServer = TryCast(item, tServer)
                            If cidServer IsNot Nothing Then
                                For Each cidLD As tLDevice In cidServer.LDevice
                                    If cidLD.LN Is Nothing Then Continue For
                                    For Each LN As tLN In cidLD.LN

                                        If LN.Inputs IsNot Nothing AndAlso LN.Inputs.ExtRef IsNot Nothing Then

                                            Dim pData As BaslerExtRefDataPrivate = ExtRefPrivateBuilder.GetBaslerExtRefPrivateData(LN.Inputs)

                                            For Each ext As tExtRef In LN.Inputs.ExtRef

                                                Dim data As BaslerExtRefData = ExtRefPrivateBuilder.GetBaslerExtRefDataItem(pData, ext)

                                                If Not Me._privateBuilder.UpdateGooseSubscribesByExtRef(privateSect, data, ied.name, cidLD.inst, LN, ext, cidList, displayMessages) Then
                                                    If iedsNotFound.Length = 0 Then
                                                        iedsNotFound.Append(String.Format("Could not locate CIDs for the following ExtRef fields:{0}", ControlChars.CrLf))
                                                    End If
                                                    iedsNotFound.Append(String.Format("{0}{1}{2}${3}{4}{5}",
                                                                                      ControlChars.CrLf, ext.iedName, ext.ldInst, ext.prefix, ext.lnClass, ext.lnInst))
                                                    If ext.doName IsNot Nothing AndAlso ext.doName.Length > 0 Then
                                                        iedsNotFound.Append(String.Format("${0}{1}",
                                                                                          ext.doName, ext.daName))
                                                    End If
                                                    valid = False
                                                Else
                                                    ied.Private(0) = Me._privateBuilder.ConvertBEST61850PrivateDataToTPrivate(privateSect)
                                                End If
                                                If Not cidNeededList.ContainsIED(ext.iedName) Then
                                                    cidNeededList.Add(Nothing, ext.iedName)
                                                End If
                                            Next

                                        End If

                                    Next
                                Next
                            End If
                        Next
                    End If
                Next

                If displayMessages AndAlso valid = False AndAlso iedsNotFound.ToString.Length > 0 Then
                    RaiseEvent ValidationError(iedsNotFound.ToString())
                End If

            End If

            Return valid
        End If

    End Function
    ''' <summary>
    ''' Returns True only when all of these hold: the first IED has a Private element, the builder
    ''' reads private data from it without messages, and the Shared overload accepts that data
    ''' against the template names the database lists for its deviceName.
    ''' </summary>
    Private Function isBasler(ByVal cid As SCL) As Boolean
        Dim result As Boolean = False
        If cid.IED(0).Private IsNot Nothing Then
            Dim section As BEST61850PrivateData = Me._privateBuilder.GetBEST61850PrivateData(cid.IED(0), False)
            If section IsNot Nothing Then
                Dim templates As List(Of String) = Me._db.GetDeviceTemplateNames(section.BEST61850Data.deviceName)
                ' Qualifying the call with the class name selects the Shared two-argument
                ' overload.
                If CIDValidation.isBasler(section, templates) Then
                    result = True
                End If
            End If
        End If
        Return result
    End Function
    ''' <summary>
    ''' Shared so that callers without an instance can test a private section against a template
    ''' list. Both conditions are required: templateName must be in the list, and the manufacturer
    ''' must equal the fixed string exactly, with matching case.
    ''' </summary>
    Friend Shared Function isBasler(ByVal privateSection As BEST61850PrivateData, ByVal templates As List(Of String)) As Boolean
        Dim result As Boolean = False
        If templates.Contains(privateSection.BEST61850Data.templateName) AndAlso privateSection.BEST61850Data.manufacturer = "Basler Electric" Then
            result = True
        End If
        Return result
    End Function
    ''' <summary>
    ''' Serializes the private data object and validates it against the extracted private-section
    ''' schema, in the same namespace as the SCL schema. The message-box event is raised on failure
    ''' even when displayMessages is False, because displayMessages only controls the validator's
    ''' own messages.
    ''' </summary>
    Friend Function ValidateBEST61850PrivateSection(ByVal priv As BEST61850PrivateData, Optional ByVal displayMessages As Boolean = True) As Boolean


        Dim valid As Boolean = False

        'Generates the BEST61850 private section in the CID
        Using cidStream As New MemoryStream()

            Dim m_serializer As New XmlSerializer(GetType(BEST61850PrivateData))

            m_serializer.Serialize(cidStream, priv)
            cidStream.Position = 0

            Dim privateXSDFileName As String = GetPrivateXSDFileName()

            valid = _xmlValidator.Validate(cidStream, privateXSDFileName, TARGETNAMESPACE, displayMessages)

            If valid = False Then
                RaiseEvent MessageBox("Validation Error: Refer to log for details.")
            End If

        End Using

        Return valid

    End Function

#End Region

    ''' <summary>
    ''' Raises a warning for each GSE MAC address outside the range named in the message. It scans
    ''' all subnets and every connected IED, not only the CID's own IED. It never fails validation
    ''' and always returns True.
    ''' </summary>
    Private Function ValidateGooseMacAddress(ByVal cid As SCL) As Boolean

        ' Each SubNetwork is read without a Nothing check on the SubNetwork array, while a missing
        ' ConnectedAP list is skipped.
        For Each subnet As tSubNetwork In cid.Communication.SubNetwork
            If subnet.ConnectedAP Is Nothing Then Continue For
            For Each iedCommAp As tConnectedAP In subnet.ConnectedAP

                If iedCommAp.GSE IsNot Nothing Then

                    For Each gse As tGSE In iedCommAp.GSE

                        For Each gseAddress As tP In gse.Address
                            ' The address type is matched without regard to case, but the pattern
                            ' is case-sensitive and needs upper-case hex. For example,
                            ' "01-0C-CD-01-01-A3" passes, while "01-0C-CD-01-02-00" and
                            ' "01-0c-cd-01-00-00" both draw a warning.
                            If gseAddress.type.ToLower = "mac-address" AndAlso Not Regex.Match(gseAddress.Value, "^01-0C-CD-01-0[01]-[0-9A-F]{2}$").Success Then
                                RaiseEvent ValidationWarning(String.Format(
                                                             "Goose Mac Address of {0} within GSE {1} does not fit within the acceptable range of 01-0C-CD-01-00-00 to 01-0C-CD-01-01-FF.",
                                                             gseAddress.Value,
                                                             gse.cbName))
                            End If
                        Next
                    Next

                End If
            Next
        Next


        Return True

    End Function

    ''' <summary>
    ''' Checks only the GSE entries of connected access points whose iedName equals this IED. A GSE
    ''' with no MaxTime is accepted. The first out-of-range value stops the scan with an error.
    ''' </summary>
    Private Function ValidateGooseMaxTime(ByVal cid As SCL, ByVal iedName As String) As Boolean

        For Each subnet As tSubNetwork In cid.Communication.SubNetwork
            If subnet.ConnectedAP Is Nothing Then Continue For
            For Each iedCommAp As tConnectedAP In subnet.ConnectedAP

                If iedName = iedCommAp.iedName Then
                    If iedCommAp.GSE IsNot Nothing Then

                        For Each gse As tGSE In iedCommAp.GSE
                            If gse.MaxTime IsNot Nothing Then
                                ' Example: a MaxTime of 1000 passes, 2 fails for being under
                                ' GOOSE_MAX_TIME_MIN, and 70000 fails for being over
                                ' GOOSE_MAX_TIME_MAX.
                                If gse.MaxTime.Value > GOOSE_MAX_TIME_MAX Or gse.MaxTime.Value < GOOSE_MAX_TIME_MIN Then
                                    RaiseEvent ValidationError(String.Format(
                                                               "The MaxTime for GSE {0} must be between {1} and {2}.  It is currently set to {3}.",
                                                               gse.cbName,
                                                               GOOSE_MAX_TIME_MIN,
                                                               GOOSE_MAX_TIME_MAX,
                                                               gse.MaxTime.Value))
                                    Return False
                                End If
                            End If
                        Next

                    End If
                End If
            Next
        Next

        Return True
    End Function
    ''' <summary>
    ''' Builds the GOOSE reference as IED name + "PRO/LLN0$" + dataset name for each GSEControl and
    ''' fails on the first one longer than 65 characters. Example: a 20-character IED name plus the
    ''' 9-character middle leaves room for a dataset name of at most 36 characters.
    ''' </summary>
    Private Function ValidateGoosePublishNameLength(ByVal ied As tIED) As Boolean

        For Each accessP As tAccessPoint In ied.AccessPoint
            If accessP.Items IsNot Nothing Then

                For Each item As tUnNaming In accessP.Items
                    Dim cidServer As tServer = TryCast(item, tServer)
                    If cidServer IsNot Nothing Then
                        For Each cidLD As tLDevice In cidServer.LDevice
                            If cidLD.LN0.GSEControl IsNot Nothing Then
                                For Each GSEC As tGSEControl In cidLD.LN0.GSEControl

                                    ' The middle part is fixed, so the actual LDevice inst and LN0
                                    ' class in the CID do not affect this length.
                                    Dim iedDatasetName As String = String.Format("{0}{1}{2}", ied.name, GOOSE_GCB_MIDDLE, GSEC.datSet)

                                    If iedDatasetName.Length > MAX_GOOSE_GCB_REF_LEN Then
                                        RaiseEvent ValidationError(String.Format(
                                                                   "The max length of the GOOSE GCB reference must be " _
                                                                   & "less than or equal to {0} characters.  Either the " _
                                                                   & "Dataset ({2}) or file name ({3}) must be shortened.  " _
                                                                   & "The current value is {1}.",
                                                                   MAX_GOOSE_GCB_REF_LEN,
                                                                   iedDatasetName,
                                                                   GSEC.datSet,
                                                                   ied.name))
                                        Return False
                                    End If
                                Next
                            End If

                        Next
                    End If
                Next
            End If

        Next

        Return True

    End Function

    ''' <summary>
    ''' Estimates every published GOOSE message and stops at the first one that is either over
    ''' MAX_GOOSE_PACKET_SIZE_BYTES or could not be estimated.
    ''' </summary>
    Private Function ValidateGoosePublishSize(ByVal ied As tIED, ByVal dataTypeTemplates As tDataTypeTemplates) As Boolean


        For Each accessP As tAccessPoint In ied.AccessPoint
            If accessP.Items IsNot Nothing Then

                For Each item As tUnNaming In accessP.Items
                    Dim cidServer As tServer = TryCast(item, tServer)
                    If cidServer IsNot Nothing Then
                        For Each cidLD As tLDevice In cidServer.LDevice
                            If cidLD.LN0.GSEControl IsNot Nothing Then
                                For Each GSEC As tGSEControl In cidLD.LN0.GSEControl

                                    'Must check the datasets now.  If calculated size of goose message is greater than
                                    '1400 bytes, error out and tell user.
                                    Dim gseSize As Integer = GetGoosePublishSize(ied, dataTypeTemplates, cidServer, cidLD, GSEC)
                                    ' The size limit is tested first, but -1 is never over the
                                    ' limit, so an unresolved dataset falls through to the next
                                    ' test.
                                    If gseSize > MAX_GOOSE_PACKET_SIZE_BYTES Then
                                        RaiseEvent ValidationError(String.Format(
                                                                   "The Goose Publish size of {0} is over the size allowed for a packet ({1}).",
                                                                   gseSize,
                                                                   MAX_GOOSE_PACKET_SIZE_BYTES))
                                        Return False
                                    ElseIf gseSize = -1 Then
                                        ' A value of -1 means a dataset item could not be
                                        ' resolved. The helper has already raised that error, so
                                        ' no second message is added here.
                                        Return False
                                    End If
                                Next
                            End If

                        Next
                    End If
                Next
            End If

        Next


        Return True

    End Function

    ''' <summary>
    ''' Adds up the lengths of three strings built from the IED, LDevice, LN0 and control block, the
    ''' fixed amounts 45 and 33, and the dataset's byte count. Example: IED "IED1", inst "LD0",
    ''' lnClass "LLN0", name "GC1", datSet "DS1" and appID "APP" give lengths 19, 16 and 3, so 38 +
    ''' 45 + 33 = 116 bytes before the dataset. A datSet that names no dataset in LN0 adds 0 instead
    ''' of failing.
    ''' </summary>
    Private Function GetGoosePublishSize(ByVal ied As tIED, ByVal dataTypeTemplates As tDataTypeTemplates, ByVal s As tServer, ByVal ld As tLDevice, ByVal gsec As tGSEControl) As Integer
        ''The goose publish is calculated below.  It calculates 
        ''the total size of the Publish PDU.
        Dim totalByteCount As Integer = 0


        'Set the opaque name string
        Dim gocbRefName As String = String.Format("{0}{1}/{2}$GO${3}", ied.name, ld.inst, ld.LN0.lnClass, gsec.name)
        Dim datSetReference As String = String.Format("{0}{1}/{2}${3}", ied.name, ld.inst, ld.LN0.lnClass, gsec.datSet)
        Dim gcbNameString As String = gsec.appID

        'Publish Pdu
        totalByteCount += gocbRefName.Length
        totalByteCount += datSetReference.Length
        totalByteCount += gcbNameString.Length
        totalByteCount += 45

        '   discriminator data
        Dim bytesInDataset As Integer = 0

        ' Only the first dataset with a matching name is counted. An error from its walk makes the
        ' whole estimate -1.
        If ld.LN0.DataSet IsNot Nothing Then
            For Each dataset As tDataSet In ld.LN0.DataSet
                If gsec.datSet = dataset.name Then
                    'Get the number of bytes in the dataset and store it in bytesInDataset
                    bytesInDataset = GetDatasetByteCount(dataset, s, dataTypeTemplates)

                    If bytesInDataset = -1 Then
                        'Something is not set correctly
                        Return -1
                    End If

                    Exit For
                End If
            Next
        End If

        'Return Total Bytes (dataset + other fields)
        Return 33 + totalByteCount + bytesInDataset

    End Function

    ''' <summary>
    ''' Sums the estimated bytes of every FCDA in the dataset. It returns -1 at the first FCDA that
    ''' is malformed or does not resolve, after an error has been raised. Each FCDA must name an
    ''' LDevice and an LN. With no doName the whole LN is counted; otherwise only the named DO or DA
    ''' is counted.
    ''' </summary>
    Private Function GetDatasetByteCount(ByVal dataset As tDataSet, ByVal server As tServer, ByVal dataTypeTemplates As tDataTypeTemplates) As Integer

        Dim count As Integer = 0

        ' An empty dataset sums to 0 and is not an error here.
        For Each GSEDataSetItem As tFCDA In dataset.FCDA

            'Normally GOOSE will only allow LNs to be published.  Do a check here to make sure
            'that a fully qualified DO or DA wasn't specified in the dataset.

            'Make sure device wasn't specified for publishing
            If GSEDataSetItem.ldInst Is Nothing OrElse GSEDataSetItem.ldInst.Length = 0 Then
                RaiseEvent ValidationError(String.Format(
                                           "Dataset {0} is trying to publish an entire server, which is not allowed.",
                                           dataset.name))
                Return -1
            End If

            'Make sure LNode wasn't specified for publishing
            If GSEDataSetItem.prefix Is Nothing OrElse GSEDataSetItem.prefix.Length = 0 Then
                ' This error needs all three of prefix, lnClass and lnInst to be empty. If any one
                ' of them is set, the item passes on to the lookups.
                If GSEDataSetItem.lnClass Is Nothing OrElse GSEDataSetItem.lnClass.Length = 0 Then
                    If GSEDataSetItem.lnInst Is Nothing OrElse GSEDataSetItem.lnInst.Length = 0 Then
                        RaiseEvent ValidationError(String.Format(
                                           "Dataset {0} is trying to publish an entire LDevice, which is not allowed.",
                                           dataset.name))
                        Return -1
                    End If
                End If
            End If


            'Make sure DO or DA are requested
            If GSEDataSetItem.doName Is Nothing OrElse GSEDataSetItem.doName.Length = 0 Then

                ' GetLNByteCount handles both the LLN0 setting-group case and ordinary LNs, and
                ' adds its own per-LN overhead.
                Dim returnCount As Integer = GetLNByteCount(GSEDataSetItem, server, dataTypeTemplates)

                If returnCount = -1 Then
                    Return returnCount
                Else
                    count += returnCount
                End If
            Else
                'Now check if the daName exists.  If it doesn't exist, just get the
                'name of the DO.
                Dim returnCount As Integer = -1

                'If DO referenced is asking for a SGCB block
                If GSEDataSetItem.lnClass = "LLN0" AndAlso GSEDataSetItem.fc = tFCEnum.SP Then
                    ' LLN0 with the SP constraint is treated as the setting-group block and needs
                    ' no LNodeType lookup. Without a daName, the DO name itself is passed as the
                    ' DOType id, so only "SGCB" resolves. With a daName, the attribute is looked
                    ' up in the fixed setting-group table.
                    If GSEDataSetItem.daName Is Nothing OrElse GSEDataSetItem.daName.Length = 0 Then
                        returnCount = GetDOByteCount(GSEDataSetItem.doName,
                                                     GSEDataSetItem.fc,
                                                     dataTypeTemplates)
                    Else
                        returnCount = GetDAByteCount(GSEDataSetItem.daName,
                                                     Nothing,
                                                     GSEDataSetItem.fc,
                                                     dataTypeTemplates)
                    End If
                Else
                    ' For any other LN, the DO list of its LNodeType is found first. Nothing means
                    ' the LN was not found, and that error has already been raised.
                    Dim doNameList As tDO() = GetDOArrayByFCDA(GSEDataSetItem, server, dataTypeTemplates)

                    If doNameList Is Nothing Then
                        Return -1
                    End If

                    If GSEDataSetItem.daName Is Nothing OrElse GSEDataSetItem.daName.Length = 0 Then
                        ' These calls use the overloads that take the DO array, which look up the
                        ' DOType through SCLManager before counting.
                        returnCount = GetDOByteCount(GSEDataSetItem.doName,
                                                         doNameList,
                                                         GSEDataSetItem.fc,
                                                         dataTypeTemplates)
                    Else
                        returnCount = GetDAByteCount(GSEDataSetItem.daName,
                                                         GSEDataSetItem.doName,
                                                         doNameList,
                                                         GSEDataSetItem.fc,
                                                         dataTypeTemplates)
                    End If
                End If

                ' A single bad FCDA aborts the whole dataset, so the partial count is discarded.
                If returnCount = -1 Then
                    Return returnCount
                Else
                    count += returnCount

                End If

            End If
        Next

        Return count
    End Function

    ''' <summary>
    ''' Finds the LN that an FCDA points to in the given server and returns the DO list of its
    ''' LNodeType. LN0 is tried first, when ldInst, lnClass and lnInst match. Otherwise the LNs are
    ''' matched on prefix, lnClass and inst. Inst values are compared as text, so an FCDA lnInst of
    ''' "01" never matches inst 1. If nothing matches, an error is raised and Nothing is returned.
    ''' </summary>
    Private Function GetDOArrayByFCDA(ByVal fcda As tFCDA, ByVal server As tServer, ByVal dataTypeTemplates As tDataTypeTemplates) As tDO()

        For Each lDevice As tLDevice In server.LDevice
            If lDevice.inst = fcda.ldInst Then

                If lDevice.LN0.lnClass = fcda.lnClass AndAlso lDevice.LN0.inst.ToString = fcda.lnInst Then
                    For Each lNodeType As tLNodeType In dataTypeTemplates.LNodeType
                        If lDevice.LN0.lnType = lNodeType.id Then
                            Return lNodeType.DO
                        End If
                    Next
                End If

                For Each ln As tLN In lDevice.LN
                    If ln.prefix = fcda.prefix AndAlso ln.lnClass = fcda.lnClass Then
                        Dim l As UInteger = ln.inst
                        ' The LN inst is converted to its decimal text for the comparison with the
                        ' FCDA's lnInst string.
                        If l.ToString = fcda.lnInst Then
                            For Each lNodeType As tLNodeType In dataTypeTemplates.LNodeType
                                If ln.lnType = lNodeType.id Then
                                    Return lNodeType.DO
                                End If
                            Next
                        End If
                    End If
                Next

            End If
        Next

        RaiseEvent ValidationError(String.Format(
                                   "Could not find LNodeType within LDevice {0} with a prefix of {1}, an lnClass of {2}, and an inst of {3}",
                                   fcda.ldInst,
                                   fcda.prefix,
                                   fcda.lnClass,
                                   fcda.lnInst))
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts every DO of the LN's type under the FCDA's functional constraint and adds
    ''' GOOSE_PUBLISH_BYTE_OVERHEAD once for the LN. A DO with no attribute under that constraint
    ''' contributes 0. If every DO contributes 0, only a warning is raised and the result is 2.
    ''' </summary>
    Private Function GetLNByteCount(ByVal fcda As tFCDA, ByVal server As tServer, ByVal dataTypeTemplates As tDataTypeTemplates) As Integer
        Dim count As Integer = 0

        ' For LLN0 under SP, the setting-group case reuses the fixed table behind the "SGCB" id.
        If fcda.lnClass = "LLN0" AndAlso fcda.fc = tFCEnum.SP Then
            Dim sgcbValue As Integer = GetDOByteCount("SGCB", tFCEnum.SP, dataTypeTemplates)
            If sgcbValue = -1 Then
                Return -1 'Return the value.  it has error checked itself
            End If
            count += sgcbValue
        Else
            Dim doArray As tDO() = GetDOArrayByFCDA(fcda,
                                                    server,
                                                    dataTypeTemplates)

            If doArray Is Nothing Then
                Return -1
            End If

            For Each lnItem As tDO In doArray

                ' The DO's type id goes to the id-based overload, which counts only attributes
                ' whose fc matches.
                Dim doCount As Integer = GetDOByteCount(lnItem.type,
                                                        fcda.fc,
                                                        dataTypeTemplates)

                If doCount = -1 Then
                    Return -1 'Return the value.  it has error checked itself
                ElseIf doCount > 0 Then
                    count += doCount
                End If
            Next
        End If

        If count = 0 Then
            RaiseEvent ValidationWarning(String.Format(
                                         "No nodes appear to be broadcast for LNodeType {0}",
                                         fcda.lnClass))
        End If
        Return count + GOOSE_PUBLISH_BYTE_OVERHEAD
    End Function

    ''' <summary>
    ''' Resolves a DO name to its DOType through SCLManager, using the DO array of the LN's type,
    ''' and then counts it by id. A name that does not resolve raises an error and returns -1.
    ''' </summary>
    Private Function GetDOByteCount(ByVal doName As String, ByVal doArray() As tDO, ByVal fc As tFCEnum, ByVal dataTypeTemplates As tDataTypeTemplates) As Integer

        Dim doType As tDOType = SCLManager.GetDOType(doArray,
                                               doName,
                                               dataTypeTemplates)

        If doType Is Nothing Then
            RaiseEvent ValidationError(String.Format(
                                       "No DO found for {0}",
                                       doName))
            Return -1
        Else
            Return GetDOByteCount(doType.id,
                                  fc,
                                  dataTypeTemplates)
        End If

    End Function

    ''' <summary>
    ''' Counts an SDO by name within a DOType. The first tSDO with that name is counted through its
    ''' type id; if none matches, an error is raised and -1 is returned.
    ''' </summary>
    Private Function GetDOByteCount(ByVal doName As String, ByVal doType As tDOType, ByVal fc As tFCEnum, ByVal dataTypeTemplates As tDataTypeTemplates) As Integer

        For Each doTypeItem As tBaseElement In doType.Items
            Dim doTypeTemp As tSDO = TryCast(doTypeItem, tSDO)
            If doTypeTemp IsNot Nothing Then
                If doTypeTemp.name = doName Then
                    Return GetDOByteCount(doTypeTemp.type,
                                          fc,
                                          dataTypeTemplates)
                End If
            End If
        Next
        RaiseEvent ValidationError(String.Format(
                                   "No DO found for {0}",
                                   doName))
        Return -1
    End Function

    ''' <summary>
    ''' Core DO estimate by DOType id. For "SGCB" under SP it adds the five fixed setting-group
    ''' attributes, 1+1+1+8+1 = 12 bytes, with no overhead. Otherwise it sums each SDO (its own
    ''' count plus GOOSE_PUBLISH_BYTE_OVERHEAD) and each DA whose fc matches, then adds the overhead
    ''' once if anything was counted. An id not found among the DOTypes stays -1 and raises an
    ''' error. A type that is found but has nothing under fc returns 0.
    ''' </summary>
    Private Function GetDOByteCount(ByVal doTypeID As String, ByVal fc As tFCEnum, ByVal dataTypeTemplates As tDataTypeTemplates) As Integer

        Dim byteCount As Integer = -1

        If doTypeID = "SGCB" AndAlso fc = tFCEnum.SP Then
            byteCount = 0
            'ActSG
            byteCount += GetDAByteCount("ActSG",
                                        Nothing,
                                        tFCEnum.SP,
                                        dataTypeTemplates)
            'CnfEdit
            byteCount += GetDAByteCount("CnfEdit",
                                        Nothing,
                                        tFCEnum.SP,
                                        dataTypeTemplates)
            'EditSG
            byteCount += GetDAByteCount("EditSG",
                                        Nothing,
                                        tFCEnum.SP,
                                        dataTypeTemplates)
            'LActTm
            byteCount += GetDAByteCount("LActTm",
                                        Nothing,
                                        tFCEnum.SP,
                                        dataTypeTemplates)
            'NumOfSG
            byteCount += GetDAByteCount("NumOfSG",
                                        Nothing,
                                        tFCEnum.SP,
                                        dataTypeTemplates)
        Else

            For Each doType As tDOType In dataTypeTemplates.DOType

                If doType.id = doTypeID Then

                    byteCount = 0

                    ' Example for fc ST: a DOType with stVal (BOOLEAN), q (Quality) and t
                    ' (Timestamp) under ST, and ctlModel under CF, counts (2+1) + (2+2) + (2+8) =
                    ' 17. ctlModel adds 0, and the DO overhead then brings the total to 19.
                    For Each doTypeItem As Object In doType.Items
                        Dim doTypeTemp As tSDO = TryCast(doTypeItem, tSDO)
                        If doTypeTemp IsNot Nothing Then
                            ' The inner loop only confirms that the SDO's type is present as a
                            ' DOType. An SDO whose type is not among them adds nothing and raises
                            ' no error.
                            For Each doTypeLoop As tDOType In dataTypeTemplates.DOType
                                If doTypeTemp.type = doTypeLoop.id Then
                                    Dim doCount As Integer = GetDOByteCount(doTypeTemp.type,
                                                                            fc,
                                                                            dataTypeTemplates)

                                    If doCount = -1 Then
                                        Return -1 'Return the value.  it has error checked itself
                                    ElseIf doCount > 0 Then
                                        byteCount += GOOSE_PUBLISH_BYTE_OVERHEAD + doCount
                                    End If
                                End If
                            Next
                        Else
                            Dim doTypeDA As tDA = TryCast(doTypeItem, tDA)
                            If doTypeDA IsNot Nothing Then
                                Dim daCount As Integer = GetDAByteCount(doTypeDA.name,
                                                                        doType,
                                                                        fc,
                                                                        dataTypeTemplates)
                                If daCount = -1 Then
                                    Return -1 'Return the value.  it has error checked itself
                                ElseIf daCount > 0 Then
                                    byteCount += daCount
                                End If
                            End If
                        End If
                    Next

                    ' The overhead is added only to a DO that contributed bytes. A DO with no
                    ' attributes under fc therefore stays at 0, and callers can skip it.
                    If byteCount > 0 Then
                        byteCount += GOOSE_PUBLISH_BYTE_OVERHEAD
                    End If

                    Exit For

                End If
            Next
        End If

        ' -1 here means no DOType with this id was found. Failures inside the loop have already
        ' returned.
        If byteCount = -1 Then
            RaiseEvent ValidationError(String.Format(
                                       "No DOType found for {0}",
                                       doTypeID))
            Return -1
        End If

        Return byteCount
    End Function

    ''' <summary>
    ''' Resolves the DO by name through SCLManager and then counts the named attribute inside it. A
    ''' DO that does not resolve raises an error and returns -1.
    ''' </summary>
    Private Function GetDAByteCount(ByVal daName As String, ByVal doName As String, ByVal doArray() As tDO, ByVal fc As tFCEnum, ByVal dataTypeTemplates As tDataTypeTemplates) As Integer

        Dim doType As tDOType = SCLManager.GetDOType(doArray,
                                               doName,
                                               dataTypeTemplates)

        If doType Is Nothing Then
            RaiseEvent ValidationError(String.Format(
                                       "No DO found for {0}",
                                       doName))
            Return -1
        Else
            Return GetDAByteCount(daName,
                                  doType,
                                  fc,
                                  dataTypeTemplates)
        End If


    End Function

    ''' <summary>
    ''' Counts one attribute by name under the functional constraint. With no DOType and SP, it uses
    ''' the fixed setting-group sizes. A dotted name such as "Oper.ctlVal" is resolved through
    ''' SCLManager.GetDAType. A plain name is looked up among the DOType's DAs with a matching fc.
    ''' Names that resolve to nothing give 0, not -1.
    ''' </summary>
    Private Function GetDAByteCount(ByVal daName As String, ByVal doType As tDOType, ByVal fc As tFCEnum, ByVal dataTypeTemplates As tDataTypeTemplates) As Integer

        Dim byteCount As Integer = 0

        'Used to get the value of SGCB values
        If doType Is Nothing AndAlso fc = tFCEnum.SP Then
            ' These sizes have no overhead added. An unlisted name adds 0.
            Select Case daName
                Case "ActSG"
                    byteCount += GetBytesByType("INT8U")
                Case "CnfEdit"
                    byteCount += GetBytesByType("BOOLEAN")
                Case "EditSG"
                    byteCount += GetBytesByType("INT8U")
                Case "LActTm"
                    byteCount += GetBytesByType("Timestamp")
                Case "NumOfSG"
                    byteCount += GetBytesByType("INT8U")
            End Select
        ElseIf daName.Contains(".") Then
            Dim daReturn As SCLManager.DATypeReturn = SCLManager.GetDAType(doType, daName, dataTypeTemplates, fc.ToString)
            ' A struct result sums its members through GetBDAByteCount, with no overhead for the
            ' struct itself. A basic type gets one overhead.
            If daReturn.daType IsNot Nothing Then
                For Each BDAItem As tBDA In daReturn.daType.BDA
                    byteCount += GetBDAByteCount(BDAItem, dataTypeTemplates)
                Next
            ElseIf daReturn.bType IsNot Nothing Then
                byteCount += GOOSE_PUBLISH_BYTE_OVERHEAD + GetBytesByType(daReturn.bType)
            End If

        Else
            For Each daTypeItem As tBaseElement In doType.Items
                Dim daTypeTemp As tDA = TryCast(daTypeItem, tDA)
                If daTypeTemp IsNot Nothing Then
                    If daTypeTemp.name = daName AndAlso daTypeTemp.fc = fc Then
                        ' A struct DA adds its members from the DAType whose id equals the DA's
                        ' type. A basic DA returns at once with one overhead; for example, FLOAT32
                        ' gives 2 + 4 = 6.
                        If daTypeTemp.bType.ToLower = "struct" Then
                            'Search the dataTypeTemplates for the struct type
                            For Each daLoop As tDAType In dataTypeTemplates.DAType
                                If daLoop.id = daTypeTemp.type Then
                                    For Each BDAItem As tBDA In daLoop.BDA
                                        byteCount += GetBDAByteCount(BDAItem, dataTypeTemplates)
                                    Next
                                End If
                            Next
                        Else
                            Return GOOSE_PUBLISH_BYTE_OVERHEAD + GetBytesByType(daTypeTemp.bType)
                        End If
                    End If
                End If
            Next
        End If

        Return byteCount

    End Function

    ''' <summary>
    ''' Recursive size of a struct member. A basic type costs the overhead plus the type's size. A
    ''' struct adds, for each nested member, that member's size plus another overhead. Example: a
    ''' struct with one FLOAT32 member gives 2 + (2 + 4) = 8. A struct type id that matches no
    ''' DAType gives 0.
    ''' </summary>
    Private Function GetBDAByteCount(ByVal bda As tBDA, ByVal dataTypeTemplates As tDataTypeTemplates) As Integer

        If bda.bType.ToLower = "struct" Then
            Dim byteCount As Integer = 0

            For Each daTypeLoop As tDAType In dataTypeTemplates.DAType
                If daTypeLoop.id = bda.type Then
                    For Each subBDA As tBDA In daTypeLoop.BDA
                        byteCount = byteCount + GOOSE_PUBLISH_BYTE_OVERHEAD + GetBDAByteCount(subBDA, dataTypeTemplates)
                    Next
                End If
            Next

            Return byteCount
        Else
            Return GOOSE_PUBLISH_BYTE_OVERHEAD + GetBytesByType(bda.bType)
        End If

    End Function

    ''' <summary>
    ''' Returns the byte size of a basic type name, compared without regard to case. Sized string
    ''' types take the number after their prefix, so "VisString255" gives 255, "Octet64" gives 64
    ''' and "Unicode255" gives 255. Any unrecognized name, including "struct", counts as 1.
    ''' </summary>
    Private Function GetBytesByType(ByVal bType As String) As Integer
        Select Case bType.ToLower
            Case "boolean",
                 "int8",
                 "int8u"
                Return 1
            Case "int16",
                "int16u",
                "quality"
                Return 2
            Case "int24",
                 "int24u"
                Return 3
            Case "int32",
                 "int32u", "float32",
                 "tcmd",
                 "enum",
                 "bitstring",
                 "dbpos",
                 "codedenum"
                Return 4
            Case "timestamp"
                Return 8
            Case "entrytime"
                Return 6
            Case "float64"
                Return 8
            Case "int128"
                Return 16
            Case Else
                If bType.ToLower.StartsWith("visstring") Then
                    Return CType(bType.Substring(9), Integer)

                ElseIf bType.ToLower.StartsWith("octet") Then
                    Return CType(bType.Substring(5), Integer)
                ElseIf bType.ToLower.StartsWith("unicode") Then
                    Return CType(bType.Substring(7), Integer)
                Else
                    Return 1
                End If
        End Select
    End Function

    ''' <summary>
    ''' Sums the GSEControl elements over the LN0 of every LDevice. In the default mode, 4 passes
    ''' and 5 fails. With atMaxCount set, which is used before adding one more, 4 already fails.
    ''' </summary>
    Friend Function ValidateGSEControlCount(ByVal ied As tIED, ByVal iedName As String, Optional ByVal atMaxCount As Boolean = False) As Boolean
        Dim gseControlCount As Integer = 0


        For Each accessP As tAccessPoint In ied.AccessPoint
            If accessP.Items IsNot Nothing Then

                For Each item As tUnNaming In accessP.Items
                    Dim cidServer As tServer = TryCast(item, tServer)
                    If cidServer IsNot Nothing Then
                        For Each cidLD As tLDevice In cidServer.LDevice
                            If cidLD.LN0.GSEControl IsNot Nothing Then
                                gseControlCount += cidLD.LN0.GSEControl.Count
                            End If
                        Next
                    End If
                Next

            End If
        Next

        If Not atMaxCount AndAlso gseControlCount > MAX_GSECONTROL_ALLOWED Then
            RaiseEvent ValidationError(String.Format(OVER_MAX_MESSAGE,
                                                     "GSEControl",
                                                     gseControlCount,
                                                     iedName,
                                                     MAX_GSECONTROL_ALLOWED))
            Return False
        ElseIf atMaxCount AndAlso gseControlCount >= MAX_GSECONTROL_ALLOWED Then
            ' The message for this mode omits the count and states only that the limit has been
            ' reached.
            RaiseEvent ValidationError(String.Format(AT_MAX_MESSAGE,
                                                     "GSEControl",
                                                     gseControlCount,
                                                     iedName,
                                                     MAX_GSECONTROL_ALLOWED))
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' Sums the datasets over the LN0 of every LDevice. In the default mode, 12 passes and 13
    ''' fails; with atMaxCount set, 12 already fails.
    ''' </summary>
    Friend Function ValidateDatasetCount(ByVal ied As tIED, ByVal iedName As String, Optional ByVal atMaxCount As Boolean = False) As Boolean
        Dim datasetCount As Integer = 0

        For Each accessP As tAccessPoint In ied.AccessPoint
            If accessP.Items IsNot Nothing Then

                For Each item As tUnNaming In accessP.Items
                    Dim cidServer As tServer = TryCast(item, tServer)
                    If cidServer IsNot Nothing Then
                        For Each cidLD As tLDevice In cidServer.LDevice
                            If cidLD.LN0.DataSet IsNot Nothing Then
                                datasetCount += cidLD.LN0.DataSet.Count
                            End If
                        Next
                    End If
                Next

            End If
        Next

        If Not atMaxCount AndAlso datasetCount > MAX_DATASETS_ALLOWED Then
            RaiseEvent ValidationError(String.Format(OVER_MAX_MESSAGE,
                                                     "Dataset",
                                                     datasetCount,
                                                     iedName,
                                                     MAX_DATASETS_ALLOWED))
            Return False
        ElseIf atMaxCount AndAlso datasetCount >= MAX_DATASETS_ALLOWED Then
            RaiseEvent ValidationError(String.Format(AT_MAX_MESSAGE,
                                                     "Dataset",
                                                     datasetCount,
                                                     iedName,
                                                     MAX_DATASETS_ALLOWED))
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Unlike the count checks, this walks every dataset even after a failure, so each bad dataset
    ''' is reported, and returns False if any failed. The size itself is discarded; only -1 matters.
    ''' </summary>
    Friend Function ValidateDatasetsData(ByVal ied As tIED, ByVal dataTypeTemplates As tDataTypeTemplates) As Boolean

        Dim valid As Boolean = True

        For Each accessP As tAccessPoint In ied.AccessPoint
            If accessP.Items IsNot Nothing Then

                For Each item As tUnNaming In accessP.Items
                    Dim cidServer As tServer = TryCast(item, tServer)
                    If cidServer IsNot Nothing Then
                        For Each cidLD As tLDevice In cidServer.LDevice
                            If cidLD.LN0.DataSet IsNot Nothing Then
                                For Each cidDataset As tDataSet In cidLD.LN0.DataSet

                                    'Get the byte count for each fcda indirectly
                                    'by just passing in the dataset
                                    Dim byteSize As Integer = GetDatasetByteCount(cidDataset, cidServer, dataTypeTemplates)

                                    ' The walk has already raised the specific error, and this
                                    ' adds one naming the dataset.
                                    If byteSize = -1 Then
                                        RaiseEvent ValidationError(String.Format(
                                                                   "{0} contains items that are not part of the icd file.",
                                                                   cidDataset.name))
                                        valid = False
                                    End If

                                Next
                            End If
                        Next
                    End If
                Next

            End If
        Next
        Return valid
    End Function

    ''' <summary>
    ''' Sums the ReportControl elements over the LN0 of every LDevice. In the default mode, 8 passes
    ''' and 9 fails; with atMaxCount set, 8 already fails.
    ''' </summary>
    Friend Function ValidateReportControlCount(ByVal ied As tIED, ByVal iedname As String, Optional ByVal atMaxCount As Boolean = False) As Boolean
        Dim reportControlCount As Integer = 0

        For Each accessP As tAccessPoint In ied.AccessPoint
            If accessP.Items IsNot Nothing Then

                For Each item As tUnNaming In accessP.Items
                    Dim cidServer As tServer = TryCast(item, tServer)
                    If cidServer IsNot Nothing Then
                        For Each cidLD As tLDevice In cidServer.LDevice
                            If cidLD.LN0.ReportControl IsNot Nothing Then
                                reportControlCount += cidLD.LN0.ReportControl.Count
                            End If
                        Next
                    End If
                Next

            End If
        Next

        If Not atMaxCount AndAlso reportControlCount > MAX_REPORT_CONTROLS_ALLOWED Then
            RaiseEvent ValidationError(String.Format(OVER_MAX_MESSAGE,
                                                     "Report Control",
                                                     reportControlCount,
                                                     iedname,
                                                     MAX_REPORT_CONTROLS_ALLOWED))
            Return False
        ElseIf atMaxCount AndAlso reportControlCount >= MAX_REPORT_CONTROLS_ALLOWED Then
            RaiseEvent ValidationError(String.Format(AT_MAX_MESSAGE,
                                                     "Report Control",
                                                     reportControlCount,
                                                     iedname,
                                                     MAX_REPORT_CONTROLS_ALLOWED))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Fails when the private data object is Nothing. A missing subscription list counts as zero.
    ''' Example: 20 subscriptions pass and 21 fail.
    ''' </summary>
    Friend Function ValidateGooseSubscribeCount(ByVal p As BEST61850PrivateData, ByVal iedName As String) As Boolean

        If p Is Nothing Then
            RaiseEvent ValidationError(String.Format("Private section is created for IED {0}, but no data is in it.",
                                                     iedName))
            Return False
        ElseIf p.GooseSubscription IsNot Nothing AndAlso p.GooseSubscription.Count > MAX_GOOSE_SUBSCRIBES_ALLOWED Then
            RaiseEvent ValidationError(String.Format(OVER_MAX_MESSAGE,
                                                     "GOOSE Subscribe",
                                                     p.GooseSubscription.Count,
                                                     iedName,
                                                     MAX_GOOSE_SUBSCRIBES_ALLOWED))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks the intAddr of every ExtRef in every LN Inputs block, split on '$'. Field 0 must
    ''' equal prefix+lnClass+inst of an LN in the same LDevice. Field 1 must be "CO" when there are
    ''' four or more fields. Field 2 names a DO of that LN's type, and fields 3 onward name an SDO
    ''' or DA path. The intAddr must also start with "ctlggio", end with "stval" or "ctlval" (any
    ''' case), and have a DO name starting with "SPCSO". The first problem returns False.
    ''' </summary>
    Friend Function ValidateIntAddr(ByVal ied As tIED, ByVal dataTypeTemplates As tDataTypeTemplates, ByVal displayMessage As Boolean) As Boolean

        For Each accessP As tAccessPoint In ied.AccessPoint
            If accessP.Items IsNot Nothing Then

                For Each item As tUnNaming In accessP.Items
                    Dim cidServer As tServer = TryCast(item, tServer)
                    If cidServer IsNot Nothing Then
                        For Each cidLD As tLDevice In cidServer.LDevice
                            If cidLD.LN Is Nothing Then Continue For
                            For Each LN As tLN In cidLD.LN
                                If LN.Inputs IsNot Nothing AndAlso LN.Inputs.ExtRef IsNot Nothing Then
                                    ' Duplicate intAddr values are detected only within one LN's
                                    ' Inputs. The same intAddr under two different LNs is allowed.
                                    Dim intAddrsAlreadyUsed As New List(Of String)
                                    For Each extRef As tExtRef In LN.Inputs.ExtRef
                                        ' When intAddr is missing, an empty string is split, so
                                        ' parts stays valid until the required-value check just
                                        ' below rejects it.
                                        Dim parts() As String = If(extRef.intAddr, String.Empty).Split("$"c)
                                        Dim LNodeTypeValid As Boolean = False

                                        'Make sure intAddr is populated
                                        If extRef.intAddr Is Nothing OrElse extRef.intAddr = String.Empty Then
                                            If displayMessage Then
                                                RaiseEvent ValidationError(String.Format(
                                                                           "Error with ExtRef field under LN {0}.  intAddr is required.",
                                                                           LN.lnType))
                                            End If
                                            Return False
                                        End If

                                        'Make sure that intAddr is not used again
                                        If intAddrsAlreadyUsed.Contains(extRef.intAddr) Then
                                            If displayMessage Then
                                                RaiseEvent ValidationError(String.Format(
                                                                           "Error with ExtRef field under LN {0}.  intAddr {1} reused.",
                                                                           LN.lnType,
                                                                           extRef.intAddr))
                                            End If
                                            Return False
                                        End If
                                        ' The value is recorded before the remaining checks, but
                                        ' any failure returns at once, so the record only matters
                                        ' for later ExtRefs under the same LN.
                                        intAddrsAlreadyUsed.Add(extRef.intAddr)

                                        'Make sure intAddr starts with the necessary fc portion
                                        If parts.Length >= 4 Then
                                            ' With fewer than four fields the fc position is not
                                            ' checked, so "CTLGGIO1$CO$SPCSO1" relies on the DO
                                            ' lookup alone.
                                            If parts(1) <> INTADDR_REQ_FC Then
                                                If displayMessage Then
                                                    RaiseEvent ValidationError(String.Format(
                                                                           "Error with ExtRef field under LN{0}. intAddr fc is required to be {1}",
                                                                           LN.lnType,
                                                                           INTADDR_REQ_FC))
                                                End If
                                                Return False
                                            End If
                                        End If

                                        'Make sure intAddr is contained in the LNodeType
                                        LNodeTypeValid = False

                                        For Each lNodeItem As tLN In cidLD.LN
                                            ' Example: "CTLGGIO1$CO$SPCSO1$Oper$ctlVal" matches an
                                            ' LN with prefix "CTL", lnClass "GGIO" and inst 1,
                                            ' then the DO SPCSO1, and then Oper as either an SDO
                                            ' or a DA of that DO's type.
                                            If String.Format("{0}{1}{2}", lNodeItem.prefix, lNodeItem.lnClass, lNodeItem.inst) = parts(0) Then
                                                For Each LNodeTypeItem As tLNodeType In dataTypeTemplates.LNodeType
                                                    If LNodeTypeItem.id = lNodeItem.lnType Then
                                                        For Each doName As tDO In LNodeTypeItem.DO
                                                            If doName.name = parts(2) Then
                                                                For Each doType As tDOType In dataTypeTemplates.DOType
                                                                    If doType.id = doName.type Then
                                                                        ' With exactly three fields, finding the DO is
                                                                        ' enough.
                                                                        If parts.Length >= 4 Then
                                                                            For Each doBaseItem As tBaseElement In doType.Items
                                                                                Dim sdoName As tSDO = TryCast(doBaseItem, tSDO)
                                                                                If sdoName IsNot Nothing AndAlso sdoName.name = parts(3) Then


                                                                                    For Each sdoType As tDOType In dataTypeTemplates.DOType
                                                                                        If sdoType.id = sdoName.type Then

                                                                                            ' For an SDO, field 4 (joined with field 5 as "a.b"
                                                                                            ' when present) is looked up as an attribute path
                                                                                            ' under the SDO's type, with the fc taken from field
                                                                                            ' 1. With only four fields, finding the SDO is
                                                                                            ' enough.
                                                                                            If parts.Length >= 5 Then
                                                                                                Dim checkPartsValue As String = parts(4)
                                                                                                If parts.Length >= 6 Then
                                                                                                    checkPartsValue = String.Format("{0}.{1}", parts(4), parts(5))
                                                                                                End If

                                                                                                Dim daReturn As SCLManager.DATypeReturn = SCLManager.GetDAType(sdoType, checkPartsValue, dataTypeTemplates, parts(1))
                                                                                                If daReturn.daType IsNot Nothing OrElse daReturn.bType IsNot Nothing Then
                                                                                                    LNodeTypeValid = True
                                                                                                End If
                                                                                            Else
                                                                                                'the sdoType is valid
                                                                                                LNodeTypeValid = True
                                                                                            End If
                                                                                        End If
                                                                                        If LNodeTypeValid Then
                                                                                            Exit For
                                                                                        End If
                                                                                    Next
                                                                                End If

                                                                                Dim daName As tDA = TryCast(doBaseItem, tDA)
                                                                                ' For a DA, field 3 is joined with field 4 when
                                                                                ' present, for example "Oper.ctlVal", and resolved
                                                                                ' with the fc from field 1. A result that has either
                                                                                ' a DAType or a basic type counts as found.
                                                                                If daName IsNot Nothing AndAlso daName.name = parts(3) Then
                                                                                    Dim checkPartsValue As String = parts(3)
                                                                                    If parts.Length >= 5 Then
                                                                                        checkPartsValue = String.Format("{0}.{1}", parts(3), parts(4))
                                                                                    End If

                                                                                    Dim daReturn As SCLManager.DATypeReturn = SCLManager.GetDAType(doType, checkPartsValue, dataTypeTemplates, parts(1))
                                                                                    If daReturn.daType IsNot Nothing OrElse daReturn.bType IsNot Nothing Then
                                                                                        LNodeTypeValid = True
                                                                                    End If
                                                                                End If
                                                                                If LNodeTypeValid Then
                                                                                    Exit For
                                                                                End If
                                                                            Next
                                                                        Else
                                                                            'The doType is valid
                                                                            LNodeTypeValid = True
                                                                        End If
                                                                    End If
                                                                    If LNodeTypeValid Then
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            End If
                                                            If LNodeTypeValid Then
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                    If LNodeTypeValid Then
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            If LNodeTypeValid Then
                                                Exit For
                                            End If
                                        Next
                                        ' Every Exit For above stops as soon as one path resolves,
                                        ' so reaching this point with False means no LN, DO, SDO
                                        ' or DA path matched.
                                        If Not LNodeTypeValid Then
                                            If displayMessage Then
                                                RaiseEvent ValidationError(String.Format(
                                                                           "Error with ExtRef field under LN {0}.  intAddr {1} not found.",
                                                                           LN.lnType,
                                                                           extRef.intAddr))
                                            End If
                                            Return False
                                        Else
                                            'LNodeType is valid now we want to check that the field IntAddr starts with CTLGGIO
                                            If extRef.intAddr.Substring(0, 7).ToLower() <> "ctlggio" Then
                                                If displayMessage Then
                                                    RaiseEvent ValidationError(String.Format(
                                                                                         "ExtRef field with intAddr of {0} must be a CTLGGIO.",
                                                                                         extRef.intAddr))

                                                End If
                                                Return False
                                            End If
                                            'We need to verify the intAddr ends with stVal or ctlVal
                                            If extRef.intAddr.Substring(extRef.intAddr.Length - 5, 5).ToLower() <> "stval" AndAlso
                                                extRef.intAddr.Substring(extRef.intAddr.Length - 6, 6).ToLower() <> "ctlval" Then
                                                If displayMessage Then
                                                    RaiseEvent ValidationError(String.Format(
                                                                                         "ExtRef field with intAddr of {0} must use either stVal or ctlVal",
                                                                                         extRef.intAddr))

                                                End If
                                                Return False
                                            End If

                                            'Now, we have to check that the first letters are SPCSO, as required.
                                            If Not extRef.intAddr.Split("$"c)(2).ToUpper.StartsWith("SPCSO") Then
                                                If displayMessage Then
                                                    RaiseEvent ValidationError(String.Format(
                                                                                         "ExtRef field with intAddr of {0} can only be mapped to SPCSO nodes.",
                                                                                         extRef.intAddr))
                                                End If
                                                Return False
                                            End If


                                        End If
                                    Next
                                End If
                            Next
                        Next
                    End If
                Next

            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Requires each access point to have an Items list, and every item in it must be a server with
    ''' exactly one LDevice that has an LN0 and at least one LN. An item of any other type fails the
    ''' check.
    ''' </summary>
    Private Function ValidateExpectedNodesExist(ByVal ied As tIED, Optional ByVal displayMessages As Boolean = True) As Boolean

        For Each accessP As tAccessPoint In ied.AccessPoint
            If accessP.Items IsNot Nothing Then

                For Each item As tUnNaming In accessP.Items
                    Dim cidServer As tServer = TryCast(item, tServer)

                    ' The tests are ordered so that each missing level gets its own message: no
                    ' server, then no LDevice, then more than one LDevice, then no LN0, then no
                    ' LNs.
                    If cidServer Is Nothing Then
                        If displayMessages Then
                            RaiseEvent ValidationError("No Server node found.")
                        End If
                        Return False
                    ElseIf cidServer.LDevice.Length = 0 Then
                        If displayMessages Then
                            RaiseEvent ValidationError("No LDevice node found.")
                        End If
                        Return False
                    ElseIf cidServer.LDevice.Count <> 1 Then
                        If displayMessages Then
                            RaiseEvent ValidationError("LDevice must have exactly one instance in the IED.")
                        End If
                        Return False
                    Else
                        For Each l As tLDevice In cidServer.LDevice
                            If l.LN0 Is Nothing Then
                                If displayMessages Then
                                    RaiseEvent ValidationError("No LN0 node found.")
                                End If

                                Return False
                            End If
                        Next
                        ' Only LDevice(0) is checked here, which is the only LDevice once the
                        ' exactly-one rule above has passed.
                        If cidServer.LDevice(0).LN.Count = 0 Then
                            If displayMessages Then
                                RaiseEvent ValidationError("No LN nodes found.")
                            End If
                            Return False
                        End If
                    End If
                Next
            Else
                'No accessPoint, server or LDevice

                If displayMessages Then
                    RaiseEvent ValidationError("No Server node found.")
                End If
                ' An access point whose Items is Nothing is reported as having no server.
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Checks every Val of every DAI in every DOI against the attribute's basic type in the
    ''' templates. The DO type is found from the LN's lnType and the DOI name, and the DA from the
    ''' DAI name. A Val is type-checked only when both the DA and its basic type resolve. Basic
    ''' types without a case raise DevMessage and are accepted. The first bad value returns False.
    ''' </summary>
    Private Function ValidateDefaultValues(ByVal ied As tIED, ByVal dataTypeTemplates As tDataTypeTemplates, ByVal displayMessage As Boolean) As Boolean

        For Each accessP As tAccessPoint In ied.AccessPoint
            If accessP.Items IsNot Nothing Then

                For Each item As tUnNaming In accessP.Items
                    Dim cidServer As tServer = TryCast(item, tServer)
                    If cidServer IsNot Nothing Then
                        For Each cidLD As tLDevice In cidServer.LDevice
                            If cidLD.LN Is Nothing Then Continue For
                            For Each LN As tLN In cidLD.LN
                                If LN.DOI IsNot Nothing Then
                                    For Each doiItem As tDOI In LN.DOI
                                        If doiItem.Items IsNot Nothing Then
                                            For i As Integer = 0 To doiItem.Items.Count - 1
                                                Dim daiItem As tDAI = TryCast(doiItem.Items(i), tDAI)
                                                If daiItem IsNot Nothing Then
                                                    If daiItem.Val IsNot Nothing Then
                                                        For Each valItem As tVal In daiItem.Val


                                                            'We found a value, but now we need to check against the templates
                                                            'that it is not too long.
                                                            Dim doTypeLook As tDOType
                                                            Dim daReturn As SCLManager.DATypeReturn


                                                            ' Because the DO type comes from the LN's lnType and
                                                            ' the DOI name, a DOI name that is not a DO of that
                                                            ' LN type fails the whole check.
                                                            doTypeLook = SCLManager.GetDOType(LN.lnType, doiItem.name, dataTypeTemplates)

                                                            If doTypeLook Is Nothing Then
                                                                RaiseEvent ValidationError(String.Format(
                                                                                           "No DO found for {0}",
                                                                                           doiItem.name))
                                                                Return False
                                                            End If

                                                            daReturn = SCLManager.GetDAType(doTypeLook, daiItem.name, dataTypeTemplates, Nothing)

                                                            ' The case labels compare bType exactly, so "Enum"
                                                            ' and "VisString255" must match the template's
                                                            ' spelling and case.
                                                            If daReturn.da IsNot Nothing AndAlso daReturn.bType IsNot Nothing Then
                                                                Select Case daReturn.bType
                                                                    Case "VisString255"
                                                                        ' Example: a 256-character value fails, and a
                                                                        ' 255-character value passes.
                                                                        If valItem.Value.Length > 255 Then
                                                                            RaiseEvent ValidationError(String.Format(
                                                                                                     "{0}${1}${2} value ""{3}"" is to long",
                                                                                                     LN.lnType,
                                                                                                     doiItem.name,
                                                                                                     daReturn.da.name,
                                                                                                     valItem.Value))
                                                                            Return False
                                                                        End If
                                                                    ' The value must equal the text of one EnumVal of
                                                                    ' the DA's enum type. If that enum type cannot be
                                                                    ' found, or has no values, every value is rejected.
                                                                    Case "Enum"
                                                                        'get all the enum values from
                                                                        'SCLManager.DATypeReturn return.da.type
                                                                        Dim eTyp As tEnumType = GetEnum(daReturn.da.type, dataTypeTemplates)
                                                                        Dim hasMatch As Boolean = False
                                                                        If eTyp IsNot Nothing AndAlso eTyp.EnumVal IsNot Nothing Then
                                                                            'Now, we check to make sure that the value in the CID matches
                                                                            'what is in the template.
                                                                            For Each eVal As tEnumVal In eTyp.EnumVal
                                                                                ' Or, unlike OrElse, keeps scanning after a match,
                                                                                ' but the result is the same.
                                                                                hasMatch = (hasMatch Or (eVal.Value = valItem.Value))
                                                                            Next
                                                                        End If
                                                                        If Not hasMatch Then
                                                                            RaiseEvent ValidationError(String.Format(
                                                                                                          "{0}${1}${2} contains invalid value ""{3}"" of type {4}",
                                                                                                          LN.lnType,
                                                                                                          doiItem.name,
                                                                                                          daReturn.da.name,
                                                                                                          valItem.Value,
                                                                                                          daReturn.bType))
                                                                            Return False
                                                                        End If

                                                                    Case "BOOLEAN"
                                                                        Dim bResult As Byte
                                                                        Dim boolResult As Boolean
                                                                        ' Accepts "true" or "false" in any case, or any
                                                                        ' whole number from 0 to 255, such as "1".
                                                                        If Not Boolean.TryParse(valItem.Value, boolResult) AndAlso Not Byte.TryParse(valItem.Value, bResult) Then
                                                                            RaiseEvent ValidationError(String.Format(
                                                                                                          "{0}${1}${2} contains invalid value ""{3}"" of type {4}",
                                                                                                          LN.lnType,
                                                                                                          doiItem.name,
                                                                                                          daReturn.da.name,
                                                                                                          valItem.Value,
                                                                                                          daReturn.bType))
                                                                            Return False
                                                                        End If
                                                                    Case "INT32U"
                                                                        Dim iResult As UInt32
                                                                        ' A negative number or a value above the type's
                                                                        ' range fails TryParse, so "-1" is rejected for
                                                                        ' INT32U.
                                                                        If Not UInt32.TryParse(valItem.Value, iResult) Then
                                                                            RaiseEvent ValidationError(String.Format(
                                                                                                          "{0}${1}${2} contains invalid value ""{3}"" of type {4}",
                                                                                                          LN.lnType,
                                                                                                          doiItem.name,
                                                                                                          daReturn.da.name,
                                                                                                          valItem.Value,
                                                                                                          daReturn.bType))
                                                                            Return False
                                                                        End If
                                                                    Case "INT32"
                                                                        Dim iResult As Int32
                                                                        If Not Int32.TryParse(valItem.Value, iResult) Then
                                                                            RaiseEvent ValidationError(String.Format(
                                                                                                          "{0}${1}${2} contains invalid value ""{3}"" of type {4}",
                                                                                                          LN.lnType,
                                                                                                          doiItem.name,
                                                                                                          daReturn.da.name,
                                                                                                          valItem.Value,
                                                                                                          daReturn.bType))
                                                                            Return False
                                                                        End If
                                                                    Case "INT16U"
                                                                        Dim iResult As UInt16
                                                                        If Not UInt16.TryParse(valItem.Value, iResult) Then
                                                                            RaiseEvent ValidationError(String.Format(
                                                                                                          "{0}${1}${2} contains invalid value ""{3}"" of type {4}",
                                                                                                          LN.lnType,
                                                                                                          doiItem.name,
                                                                                                          daReturn.da.name,
                                                                                                          valItem.Value,
                                                                                                          daReturn.bType))
                                                                            Return False
                                                                        End If
                                                                    Case "INT16"
                                                                        Dim iResult As Int16
                                                                        If Not Int16.TryParse(valItem.Value, iResult) Then
                                                                            RaiseEvent ValidationError(String.Format(
                                                                                                          "{0}${1}${2} contains invalid value ""{3}"" of type {4}",
                                                                                                          LN.lnType,
                                                                                                          doiItem.name,
                                                                                                          daReturn.da.name,
                                                                                                          valItem.Value,
                                                                                                          daReturn.bType))
                                                                            Return False
                                                                        End If
                                                                    Case "INT8U"
                                                                        Dim iResult As Byte
                                                                        If Not Byte.TryParse(valItem.Value, iResult) Then
                                                                            RaiseEvent ValidationError(String.Format(
                                                                                                          "{0}${1}${2} contains invalid value ""{3}"" of type {4}",
                                                                                                          LN.lnType,
                                                                                                          doiItem.name,
                                                                                                          daReturn.da.name,
                                                                                                          valItem.Value,
                                                                                                          daReturn.bType))
                                                                            Return False
                                                                        End If
                                                                    Case "INT8"
                                                                        Dim iResult As SByte
                                                                        If Not SByte.TryParse(valItem.Value, iResult) Then
                                                                            RaiseEvent ValidationError(String.Format(
                                                                                                          "{0}${1}${2} contains invalid value ""{3}"" of type {4}",
                                                                                                          LN.lnType,
                                                                                                          doiItem.name,
                                                                                                          daReturn.da.name,
                                                                                                          valItem.Value,
                                                                                                          daReturn.bType))
                                                                            Return False
                                                                        End If
                                                                    Case "FLOAT32"
                                                                        Dim iResult As Single
                                                                        ' Single.TryParse without an explicit culture
                                                                        ' follows the current culture's decimal separator.
                                                                        If Not Single.TryParse(valItem.Value, iResult) Then
                                                                            RaiseEvent ValidationError(String.Format(
                                                                                                          "{0}${1}${2} contains invalid value ""{3}"" of type {4}",
                                                                                                          LN.lnType,
                                                                                                          doiItem.name,
                                                                                                          daReturn.da.name,
                                                                                                          valItem.Value,
                                                                                                          daReturn.bType))
                                                                            Return False
                                                                        End If
                                                                    Case "FLOAT64"
                                                                        Dim iResult As Double
                                                                        If Not Double.TryParse(valItem.Value, iResult) Then
                                                                            RaiseEvent ValidationError(String.Format(
                                                                                                          "{0}${1}${2} contains invalid value ""{3}"" of type {4}",
                                                                                                          LN.lnType,
                                                                                                          doiItem.name,
                                                                                                          daReturn.da.name,
                                                                                                          valItem.Value,
                                                                                                          daReturn.bType))
                                                                            Return False
                                                                        End If
                                                                    Case Else
                                                                        ' Basic types not listed are reported to developers
                                                                        ' and accepted.
                                                                        RaiseEvent DevMessage(String.Format("unsupported btype {0} please add to case statement", daReturn.bType))
                                                                End Select
                                                            End If

                                                        Next
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            Next
                        Next
                    End If
                Next

            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns the first EnumType whose id equals name, or Nothing when there are no enum types or
    ''' none matches.
    ''' </summary>
    Private Function GetEnum(ByVal name As String, ByVal dataTypeTemplates As tDataTypeTemplates) As tEnumType
        If dataTypeTemplates.EnumType IsNot Nothing Then
            For Each enumType As tEnumType In dataTypeTemplates.EnumType
                If enumType.id = name Then
                    Return enumType
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Fails on the first LNodeType, DOType, DAType or EnumType id longer than 64 characters: 64
    ''' passes and 65 fails. Sections that are Nothing are skipped.
    ''' </summary>
    Private Function ValidateDataTypeTemplates(ByVal dataTypeTemplates As tDataTypeTemplates, Optional ByVal displayMessages As Boolean = True) As Boolean

        If dataTypeTemplates.LNodeType IsNot Nothing Then
            For Each lNodeType As tLNodeType In dataTypeTemplates.LNodeType
                If lNodeType.id.Length > STRING_64 Then
                    If displayMessages Then
                        RaiseEvent ValidationError(String.Format("Data Type Template LNodeType '{0}' id is longer than {1} characters", lNodeType.id, STRING_64))
                    End If
                    Return False
                End If
            Next
        End If

        If dataTypeTemplates.DOType IsNot Nothing Then
            For Each dOType As tDOType In dataTypeTemplates.DOType
                If dOType.id.Length > STRING_64 Then
                    If displayMessages Then
                        RaiseEvent ValidationError(String.Format("Data Type Template DOType '{0}' id is longer than {1} characters", dOType.id, STRING_64))
                    End If
                    Return False
                End If
            Next
        End If

        If dataTypeTemplates.DAType IsNot Nothing Then
            For Each dAType As tDAType In dataTypeTemplates.DAType
                If dAType.id.Length > STRING_64 Then
                    If displayMessages Then
                        RaiseEvent ValidationError(String.Format("Data Type Template DAType '{0}' id is longer than {1} characters", dAType.id, STRING_64))
                    End If
                    Return False
                End If
            Next
        End If

        If dataTypeTemplates.EnumType IsNot Nothing Then
            For Each enumType As tEnumType In dataTypeTemplates.EnumType
                If enumType.id.Length > STRING_64 Then
                    If displayMessages Then
                        RaiseEvent ValidationError(String.Format("Data Type Template EnumType '{0}' id is longer than {1} characters", enumType.id, STRING_64))
                    End If
                    Return False
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Forwards each XSD validator error as SchemaValidationError, keeping it separate from rule
    ''' failures.
    ''' </summary>
    Private Sub XMLValidationError(ByVal message As String) Handles _xmlValidator.ValidationError
        RaiseEvent SchemaValidationError(message)
    End Sub

    ''' <summary>
    ''' One method handles two builder events. The optional exception parameter lets it match the
    ''' event that has no exception, and in that case PrivateError passes Nothing.
    ''' </summary>
    Private Sub PrivateBuilderError(ByVal message As String, Optional ByVal ex As Exception = Nothing) Handles _privateBuilder.PrivateError, _privateBuilder.PrivateErrorWithException
        RaiseEvent PrivateError(message, ex)
    End Sub

End Class
