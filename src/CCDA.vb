' Keeps one clinical document object plus the patient, provider, encounter and list data meant for
' it, and moves that document to and from HL7 v3 XML with XmlSerializer. SetData first calls
' CleanData, which replaces the document and resets the data. It then stores the caller's objects
' and lists and raises SetOptions with the date range and section flags. LoadCDA replaces the
' document from a file, while OutputString and SaveCDA serialize whichever document is current.
' Load and save errors are shown in message boxes and do not reach the caller as exceptions.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Windows.Forms
Imports CDAR2

Partial Public Class CCDA


#Region "Event Definitions"

  ''' <summary>
  ''' Raised as the last step of SetData. It passes StartDt and EndDt, then the flags in the order
  ''' of that call, which differs from the order they are declared below.
  ''' </summary>
  Public Event SetOptions As SetOptionsEventHandler


  ''' <summary>
  ''' Set to 14 by every CleanData call.
  ''' </summary>
  Dim StructuredBody_UpperBound As Integer

#End Region

#Region "Member Declarations"

  ''' <summary>
  ''' The single document that OutputString and SaveCDA serialize. LoadCDA and CleanData swap in a
  ''' new instance rather than editing this one.
  ''' </summary>
  Dim doc As POCD_MT000040ClinicalDocument = New POCD_MT000040ClinicalDocument

#End Region

#Region "Object Declarations"

  Private StartDt, EndDt As String

  Dim oPatientObj As PatientObjStruct
  Dim oProviderObj As ProviderObjStruct
  Dim oAdminPersonObj As AdminPersonObjStruct
  Dim oEncounterObj As EncounterInfoStruct
  Dim aAdditionalProviders As ArrayList = New ArrayList
  Dim aProblems As ArrayList = New ArrayList
  Dim aMedications As ArrayList = New ArrayList
  Dim aAllergies As ArrayList = New ArrayList
  Dim aLabResults As ArrayList = New ArrayList
  Dim aSocialHistory As ArrayList = New ArrayList
  Dim aVitalSigns As ArrayList = New ArrayList
  Dim aProcedures As ArrayList = New ArrayList
  Dim aImmunizations As ArrayList = New ArrayList
  Dim aFunctionalCognitiveStatus As ArrayList = New ArrayList
  Dim aEncounterDiagnosis As ArrayList = New ArrayList
  Dim aCarePlans As ArrayList = New ArrayList
  Dim aReferrals As ArrayList = New ArrayList
  Dim aInstructions As ArrayList = New ArrayList
  Dim aVisitReasons As ArrayList = New ArrayList
  Dim aFutureAppointments As ArrayList = New ArrayList
  Dim aFutureScheduledTest As ArrayList = New ArrayList
  Dim aDiagnosticTestPending As ArrayList = New ArrayList
  Dim aRecommendedAids As ArrayList = New ArrayList
  Dim aMedicationsAdministered As ArrayList = New ArrayList

#End Region

#Region "Option Member Declarations"

  Dim bMedicationsAdministered As Boolean
  Dim bRecommendedAids As Boolean
  Dim bDiagnosticTestPending As Boolean
  Dim bFutureScheduledTest As Boolean
  Dim bFutureAppointments As Boolean
  Dim bInstructions As Boolean
  Dim bReferrals As Boolean
  Dim bCarePlans As Boolean
  Dim bEncounterDiagnosis As Boolean
  Dim bFunctionalStatus As Boolean
  Dim bImmunizations As Boolean
  Dim bProcedures As Boolean
  Dim bVitalSigns As Boolean
  Dim bProblems As Boolean
  Dim bMedications As Boolean
  Dim bAllergies As Boolean
  Dim bLabTests As Boolean
  Dim bSocialHistory As Boolean
  Dim bPatientSSN As Boolean
  Dim bPatientName As Boolean
  Dim bSex As Boolean
  Dim bDateOfBirth As Boolean
  Dim bRace As Boolean
  Dim bEthnicity As Boolean
  Dim bPrefferedLang As Boolean
  Dim bSmokingStatus As Boolean
  Dim bLabResultValues As Boolean
  Dim bProviderInfo As Boolean
  Dim bVisitDateAndLoc As Boolean
  Dim bVisitReason As Boolean
#End Region

#Region "Output Handler"

  Public Function OutputString() As String

    ' Passing urn:hl7-org:v3 as the default namespace places serialized elements that declare no
    ' namespace of their own in the HL7 v3 namespace. Because the target is a StringWriter, the
    ' XML declaration in the returned text names UTF-16.
    Dim SerializerObj As XmlSerializer = New XmlSerializer(doc.GetType, "urn:hl7-org:v3")
    Using sw As StringWriter = New StringWriter()
      SerializerObj.Serialize(sw, doc)
      OutputString = sw.ToString()
      sw.Close()
    End Using

  End Function

  Public Function LoadCDA(ByVal PathAndFileName As String) As String
    ' Stays False unless deserialization completes, so CStr at the end returns the string "False"
    ' on any failure and "True" on success.
    Dim loadResults As Boolean
    Try

      ' Unlike the serializers in OutputString and SaveCDA, this one is built without the
      ' urn:hl7-org:v3 default namespace argument.
      Dim ser As XmlSerializer = New XmlSerializer(GetType(POCD_MT000040ClinicalDocument))

      Using reader As XmlReader = XmlReader.Create(PathAndFileName)

        ' doc is assigned only after Deserialize returns, so a missing file or malformed XML
        ' leaves the previous document in place.
        doc = DirectCast(ser.Deserialize(reader), POCD_MT000040ClinicalDocument)
      End Using
      loadResults = True

    Catch ex As Exception
      ' The error is shown to the user and swallowed, and the method then returns "False"
      ' normally.
      MessageBox.Show("Failed to load xml document")
      MessageBox.Show(ex.ToString)

    End Try

    Return CStr(loadResults)
  End Function

  Public Function SaveCDA(ByVal fileName As String) As Boolean
    Try
      Dim stream As MemoryStream = New MemoryStream
      Dim xmlDoc As XmlDocument = New XmlDocument
      Dim SerializerObj As XmlSerializer = New XmlSerializer(doc.GetType, "urn:hl7-org:v3")
      ' Without a byte order mark, the bytes decoded for LoadXml begin directly with the XML
      ' declaration. The saved file also carries no BOM.
      Dim utf8NoBom = New System.Text.UTF8Encoding(False)
      Using twr = New XmlTextWriter(stream, utf8NoBom)
        SerializerObj.Serialize(twr, doc)
        ' The serialized bytes are reloaded as an XmlDocument only so a processing instruction can
        ' be inserted ahead of the root element, which the serializer alone does not emit.
        xmlDoc.LoadXml(System.Text.Encoding.UTF8.GetString(stream.ToArray))
        twr.Close()
      End Using

      ' With the quote characters substituted, the format gives type="text/xsl" href="CDA.xsl".
      ' That produces <?xml-stylesheet type="text/xsl" href="CDA.xsl"?> just before the root, with
      ' a relative href that resolves against the saved file's location.
      xmlDoc.InsertBefore(xmlDoc.CreateProcessingInstruction("xml-stylesheet", String.Format("type={0}text/xsl{1} href={2}{3}{4}", ControlChars.Quote, ControlChars.Quote, ControlChars.Quote, "CDA.xsl", ControlChars.Quote)), xmlDoc.DocumentElement)

      ' The file is opened only after the document is fully built, so a serialization error leaves
      ' an existing file untouched. False as the second argument overwrites instead of appending.
      Using sw = New StreamWriter(fileName, False, utf8NoBom)
        xmlDoc.Save(sw)

      End Using
      Return True
    Catch ex As Exception
      ' On any failure the user sees the error and the method returns False instead of throwing.
      MessageBox.Show("Error when trying to save CDA.")
      MessageBox.Show(ex.ToString)
      Return False
    End Try

  End Function

#End Region

  Private Sub CleanData()
    ' New lists replace whatever the fields hold. After an earlier SetData these are the
    ' caller's own lists, since SetData stores references rather than copies, so they are left
    ' as they are.
    aAdditionalProviders = New ArrayList
    aProblems = New ArrayList
    aSocialHistory = New ArrayList
    aMedications = New ArrayList
    aAllergies = New ArrayList
    aLabResults = New ArrayList
    aVitalSigns = New ArrayList
    aProcedures = New ArrayList
    aImmunizations = New ArrayList
    aFunctionalCognitiveStatus = New ArrayList
    aEncounterDiagnosis = New ArrayList
    aCarePlans = New ArrayList
    aReferrals = New ArrayList
    aInstructions = New ArrayList
    aVisitReasons = New ArrayList
    aFutureAppointments = New ArrayList
    aFutureScheduledTest = New ArrayList
    aDiagnosticTestPending = New ArrayList
    aRecommendedAids = New ArrayList
    aMedicationsAdministered = New ArrayList
    oPatientObj = Nothing
    oProviderObj = Nothing
    oAdminPersonObj = Nothing
    oEncounterObj = Nothing
    StructuredBody_UpperBound = 14
    ' Discards a document loaded by LoadCDA or left from an earlier call, so old content never
    ' mixes with the new data.
    doc = New POCD_MT000040ClinicalDocument
  End Sub

  ''' <summary>
  ''' Stores references to the caller's objects and lists without checking them. A list passed as
  ''' Nothing replaces the empty list CleanData made, leaving that field Nothing. SetData itself
  ''' adds nothing to the fresh document.
  ''' </summary>
  Public Sub SetData(ByVal PatientObj As PatientObjStruct, ByVal ProviderObj As ProviderObjStruct, ByVal AdminPersonObj As AdminPersonObjStruct, ByVal EncounterObj As EncounterInfoStruct,
                     ByVal AdditionalProvidersList As ArrayList, ByVal ProblemsList As ArrayList, ByVal MedicationList As ArrayList,
                     ByVal AllergyList As ArrayList, ByVal LabResultList As ArrayList, ByVal SocialHistoryList As ArrayList, ByVal VitalSignList As ArrayList,
                     ByVal ProcedureList As ArrayList, ByVal ImmunizationList As ArrayList, ByVal FunctionalStatusList As ArrayList,
                     ByVal EncountersList As ArrayList, ByVal CarePlanList As ArrayList, ByVal ReferralList As ArrayList, ByVal InstructionList As ArrayList,
                     ByVal FutureAppointmentsList As ArrayList, ByVal FutureTestList As ArrayList, ByVal DiagnosticPendingTestList As ArrayList, ByVal RecommendedAidsList As ArrayList,
                     ByVal VisitReasonsList As ArrayList, ByVal MedicationsAdministeredList As ArrayList)
    'First lets clean up all the data object and the xml document.
    CleanData()

    'Set data Lists and objects
    '-------------------------------------------------------------------------
    aProblems = ProblemsList
    aMedications = MedicationList
    aAllergies = AllergyList
    aLabResults = LabResultList
    aSocialHistory = SocialHistoryList
    aVitalSigns = VitalSignList
    aProcedures = ProcedureList
    aImmunizations = ImmunizationList
    aFunctionalCognitiveStatus = FunctionalStatusList
    ' EncountersList is kept as the encounter diagnosis list. On the following lines,
    ' FutureTestList and DiagnosticPendingTestList become the scheduled-test and pending-test
    ' lists.
    aEncounterDiagnosis = EncountersList
    aCarePlans = CarePlanList
    aReferrals = ReferralList
    aInstructions = InstructionList
    aFutureAppointments = FutureAppointmentsList
    aFutureScheduledTest = FutureTestList
    aDiagnosticTestPending = DiagnosticPendingTestList
    aRecommendedAids = RecommendedAidsList
    aMedicationsAdministered = MedicationsAdministeredList
    aVisitReasons = VisitReasonsList
    oPatientObj = PatientObj
    oProviderObj = ProviderObj
    oAdminPersonObj = AdminPersonObj
    oEncounterObj = EncounterObj
    aAdditionalProviders = AdditionalProvidersList

    ' Raised only after every field is stored and the document has been reset. The flags passed
    ' are whatever values the fields hold at this point.
    RaiseEvent SetOptions(StartDt, EndDt, bPatientName, bSex, bDateOfBirth, bRace, bEthnicity, bPrefferedLang, bSmokingStatus, bLabTests, bLabResultValues, bProblems, bMedications, bAllergies,
                          bVitalSigns, bReferrals, bCarePlans, bEncounterDiagnosis, bFunctionalStatus, bImmunizations, bProcedures, bProviderInfo, bVisitDateAndLoc, bVisitReason,
                          bPatientSSN, bInstructions, bFutureAppointments, bFutureScheduledTest, bDiagnosticTestPending, bRecommendedAids, bMedicationsAdministered)
  End Sub


End Class
