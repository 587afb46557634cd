' Builds a CDA R2 Continuity of Care Document as an object graph in the class field doc, using
' patient, provider, administrative-person and encounter data plus one ArrayList per clinical
' topic. SetData receives every argument first. The rest of the code reads class fields such as
' oPatientObj, oProviderObj, aAdditionalProviders, StartDt, EndDt and the b-prefixed flags, which
' decide which demographic and provider details appear. Shared header values are built once: a
' patient name, address and telecom, and an organisation name, address and telecom. Those
' organisation values are then attached to the record target, author, informant, custodian, legal
' authenticator, service-event performers and encompassing encounter. The structured body comes
' last. Each section gets its component, section, templateId, LOINC code and title here, and is
' then handed to a Summary routine that receives the whole body. The body is attached to doc only
' after every section routine has run.
Imports System.Data.SqlClient
Imports System
Imports System.Xml.XPath
Imports swfrmBase.clsHandler
Imports dbhelper.clsDBHelper
Imports CDAR2Net

Partial Public Class CCDA

    ''' <summary>
    ''' Returns nothing: the finished document is left in doc. Every list argument is passed
    ''' straight to SetData and is not read directly here. A date text that CDate cannot parse
    ''' throws InvalidCastException, as does an additional-provider entry that is not a
    ''' ProviderObjStruct. Either stops the method with doc only partly filled, since doc is written
    ''' step by step rather than swapped in at the end.
    ''' </summary>
    Public Sub GenerateCDA(ByVal PatientObj As PatientObjStruct, ByVal ProviderObj As ProviderObjStruct, ByVal AdminPersonObj As AdminPersonObjStruct, ByVal EncounterObj As EncounterInfoStruct, ByVal AdditionalProvidersList As ArrayList, ByVal ProblemsList As ArrayList, ByVal MedicationList As ArrayList, ByVal AllergyList As ArrayList, ByVal LabResultList As ArrayList, ByVal SocialHistoryList As ArrayList, ByVal VitalSignList As ArrayList, ByVal ProcedureList As ArrayList, ByVal ImmunizationList As ArrayList, ByVal FunctionalStatusList As ArrayList, ByVal EncountersList As ArrayList, ByVal CarePlanList As ArrayList, ByVal ReferralList As ArrayList, ByVal InstructionList As ArrayList, ByVal FutureAppointmentsList As ArrayList, ByVal FutureTestList As ArrayList, _
    ByVal DiagnosticPendingTestList As ArrayList, ByVal RecommendedAidsList As ArrayList, ByVal VisitReasonsList As ArrayList, ByVal MedicationsAdministeredList As ArrayList)


        'First set data
        Me.SetData(PatientObj, ProviderObj, AdminPersonObj, EncounterObj, AdditionalProvidersList, ProblemsList, MedicationList, AllergyList, LabResultList, SocialHistoryList, VitalSignList, ProcedureList, ImmunizationList, FunctionalStatusList, EncountersList, CarePlanList, ReferralList, InstructionList, FutureAppointmentsList, FutureTestList, _
        DiagnosticPendingTestList, RecommendedAidsList, VisitReasonsList, MedicationsAdministeredList)

        '------------------------------------
        'Name
        '------------------------------------
        Dim xmlPatientName As CDAR2Net.base.PN
        ' From here on the method reads fields such as oPatientObj instead of the PatientObj
        ' parameter, so the SetData call above must stay first. If it were moved, the header would
        ' be built from whatever those fields held before.
        xmlPatientName = New CDAR2Net.base.PN
        ' One "L" entry is the only use written for the patient name.
        xmlPatientName.use = New String(0) {}
        xmlPatientName.use(0) = "L"
        ' ENXP(3) allocates four slots, but only indices 0 to 2 (prefix, family, given) are
        ' assigned, so slot 3 stays Nothing.
        xmlPatientName.Items = New CDAR2Net.base.ENXP(3) {}
        xmlPatientName.Items(0) = New CDAR2Net.base.enprefix
        ' When bPatientName is False, the prefix, family and given parts still exist but carry no
        ' text or qualifier. They never reach the document, because the patient name is attached
        ' only under the same flag further down.
        If bPatientName Then
            xmlPatientName.Items(0).Text = New String(0) {}
            xmlPatientName.Items(0).Text(0) = oPatientObj.Title
        End If
        xmlPatientName.Items(1) = New CDAR2Net.base.enfamily
        If bPatientName Then
            xmlPatientName.Items(1).qualifier = New String(0) {}
            xmlPatientName.Items(1).qualifier(0) = "BR"
            xmlPatientName.Items(1).Text = New String(0) {}
            xmlPatientName.Items(1).Text(0) = oPatientObj.LastName
        End If
        xmlPatientName.Items(2) = New CDAR2Net.base.engiven
        If bPatientName Then
            xmlPatientName.Items(2).qualifier = New String(0) {}
            xmlPatientName.Items(2).qualifier(0) = "CL"
            xmlPatientName.Items(2).Text = New String(0) {}
            xmlPatientName.Items(2).Text(0) = oPatientObj.FirstName
        End If
        '------------------------------------
        'addr
        'Name in xpath: ( n1:recordTarget )[ 1 ] /n1:patientRole[ 1 ] /n1:addr[ 1 ]
        '------------------------------------
        Dim xmlPatientAddr As CDAR2Net.base.AD
        xmlPatientAddr = New CDAR2Net.base.AD
        ' ADXP(5) allocates six slots, in this order: first street line, optional second street
        ' line, city, state, postal code and country.
        xmlPatientAddr.Items = New CDAR2Net.base.ADXP(5) {}
        xmlPatientAddr.Items(0) = New CDAR2Net.base.adxpstreetAddressLine
        ' The VB string comparison treats Nothing the same as "", so a street value that is
        ' Nothing also takes the nullFlavor "NI" branch instead of failing.
        If oPatientObj.Address.Street1 <> "" Then
            xmlPatientAddr.Items(0).Text = New String(0) {}
            xmlPatientAddr.Items(0).Text(0) = oPatientObj.Address.Street1
        Else
            xmlPatientAddr.Items(0).nullFlavor = "NI"
        End If
        ' Unlike the other parts, the second street line has no NI fallback. When Street2 is
        ' empty, Items(1) is simply left Nothing.
        If oPatientObj.Address.Street2 <> "" Then
            xmlPatientAddr.Items(1) = New CDAR2Net.base.adxpstreetAddressLine
            xmlPatientAddr.Items(1).Text = New String(0) {}
            xmlPatientAddr.Items(1).Text(0) = oPatientObj.Address.Street2
        End If
        ' City, state, postal code and country follow the same rule as the first street line: the
        ' text when present, otherwise nullFlavor "NI". Each part is always created.
        xmlPatientAddr.Items(2) = New CDAR2Net.base.adxpcity
        If oPatientObj.Address.City <> "" Then
            xmlPatientAddr.Items(2).Text = New String(0) {}
            xmlPatientAddr.Items(2).Text(0) = oPatientObj.Address.City
        Else
            xmlPatientAddr.Items(2).nullFlavor = "NI"
        End If
        xmlPatientAddr.Items(3) = New CDAR2Net.base.adxpstate
        If oPatientObj.Address.State <> "" Then
            xmlPatientAddr.Items(3).Text = New String(0) {}
            xmlPatientAddr.Items(3).Text(0) = oPatientObj.Address.State
        Else
            xmlPatientAddr.Items(3).nullFlavor = "NI"
        End If
        xmlPatientAddr.Items(4) = New CDAR2Net.base.adxppostalCode
        If oPatientObj.Address.PostalCode <> "" Then
            xmlPatientAddr.Items(4).Text = New String(0) {}
            xmlPatientAddr.Items(4).Text(0) = oPatientObj.Address.PostalCode
        Else
            xmlPatientAddr.Items(4).nullFlavor = "NI"
        End If
        xmlPatientAddr.Items(5) = New CDAR2Net.base.adxpcountry
        If oPatientObj.Address.Country <> "" Then
            xmlPatientAddr.Items(5).Text = New String(0) {}
            xmlPatientAddr.Items(5).Text(0) = oPatientObj.Address.Country
        Else
            xmlPatientAddr.Items(5).nullFlavor = "NI"
        End If

        '------------------------------------
        'telecom
        '------------------------------------
        Dim xmlPatientTelecom As CDAR2Net.base.TEL = New CDAR2Net.base.TEL

        ' When the first phone is set, the value becomes "tel:" followed by the stored text
        ' unchanged, with use "HP". When it is empty, only nullFlavor "NI" is set and use stays
        ' unset.
        If oPatientObj.Phone1.Telephone <> "" Then
            xmlPatientTelecom.use = New String(0) {}
            xmlPatientTelecom.use(0) = "HP"
            xmlPatientTelecom.value = "tel:" + oPatientObj.Phone1.Telephone 'telecom
        Else
            xmlPatientTelecom.nullFlavor = "NI"
        End If

        '------------------------------------
        'Name
        '------------------------------------
        Dim xmlProviderName As CDAR2Net.base.ON = New CDAR2Net.base.ON

        ' xmlProviderName takes the provider's Name and is passed only to the body section
        ' routines. The header organisations use xmlOrgName, which is built from
        ' Address.OrganizationName.
        If bProviderInfo Then
            xmlProviderName.Text = New String(0) {}
            xmlProviderName.Text(0) = oProviderObj.Name
        End If
        '------------------------------------
        'telecom
        '------------------------------------
        Dim xmlOrgTelecom As CDAR2Net.base.TEL = New CDAR2Net.base.TEL

        ' When bProviderInfo is False, xmlOrgTelecom keeps neither a value nor a nullFlavor. It is
        ' still placed, as it stands, into the author, informant, legal authenticator and
        ' service-event performer blocks, which do not test the flag.
        If bProviderInfo Then
            If oProviderObj.Phone1.Telephone <> "" Then
                xmlOrgTelecom.use = New String(0) {}
                xmlOrgTelecom.use(0) = "WP"
                xmlOrgTelecom.value = "tel:" + oProviderObj.Phone1.Telephone 'telecom
            Else
                xmlOrgTelecom.nullFlavor = "NI"
            End If
        End If
        '------------------------------------
        'Name
        '------------------------------------
        Dim xmlOrgName As CDAR2Net.base.ON = New CDAR2Net.base.ON

        ' This name comes from Address.OrganizationName and is the one the header organisations
        ' use. When bProviderInfo is False it has no text at all.
        If bProviderInfo Then
            xmlOrgName.Text = New String(0) {}
            xmlOrgName.Text(0) = oProviderObj.Address.OrganizationName
        End If
        '------------------------------------
        'addr
        '------------------------------------
        Dim xmlOrgAddress As CDAR2Net.base.AD = New CDAR2Net.base.AD

        ' The six-slot array is allocated whatever the flag says. When bProviderInfo is False
        ' every slot stays Nothing, yet the address is still given to the author, informant, legal
        ' authenticator and performer entities below.
        xmlOrgAddress.Items = New CDAR2Net.base.ADXP(5) {}
        If bProviderInfo Then
            xmlOrgAddress.Items(0) = New CDAR2Net.base.adxpstreetAddressLine
            If oProviderObj.Address.Street1 <> "" Then
                xmlOrgAddress.Items(0).Text = New String(0) {}
                xmlOrgAddress.Items(0).Text(0) = oProviderObj.Address.Street1
            Else
                xmlOrgAddress.Items(0).nullFlavor = "NI"
            End If
        End If
        ' The provider's second street line, like the patient's, is added only when it is
        ' non-empty and has no NI fallback, so slot 1 can be Nothing even with bProviderInfo True.
        If bProviderInfo Then
            If oProviderObj.Address.Street2 <> "" Then
                xmlOrgAddress.Items(1) = New CDAR2Net.base.adxpstreetAddressLine
                xmlOrgAddress.Items(1).Text = New String(0) {}
                xmlOrgAddress.Items(1).Text(0) = oProviderObj.Address.Street2
            End If
        End If
        ' City, state, postal code and country of the provider each follow the same pattern as the
        ' first street line: created only under bProviderInfo, then filled with text or nullFlavor
        ' "NI".
        If bProviderInfo Then
            xmlOrgAddress.Items(2) = New CDAR2Net.base.adxpcity
            If oProviderObj.Address.City <> "" Then
                xmlOrgAddress.Items(2).Text = New String(0) {}
                xmlOrgAddress.Items(2).Text(0) = oProviderObj.Address.City
            Else
                xmlOrgAddress.Items(2).nullFlavor = "NI"
            End If
        End If
        If bProviderInfo Then
            xmlOrgAddress.Items(3) = New CDAR2Net.base.adxpstate
            If oProviderObj.Address.State <> "" Then
                xmlOrgAddress.Items(3).Text = New String(0) {}
                xmlOrgAddress.Items(3).Text(0) = oProviderObj.Address.State
            Else
                xmlOrgAddress.Items(3).nullFlavor = "NI"
            End If
        End If
        If bProviderInfo Then
            xmlOrgAddress.Items(4) = New CDAR2Net.base.adxppostalCode
            If oProviderObj.Address.PostalCode <> "" Then
                xmlOrgAddress.Items(4).Text = New String(0) {}
                xmlOrgAddress.Items(4).Text(0) = oProviderObj.Address.PostalCode
            Else
                xmlOrgAddress.Items(4).nullFlavor = "NI"
            End If
        End If
        If bProviderInfo Then
            xmlOrgAddress.Items(5) = New CDAR2Net.base.adxpcountry
            If oProviderObj.Address.Country <> "" Then
                xmlOrgAddress.Items(5).Text = New String(0) {}
                xmlOrgAddress.Items(5).Text(0) = oProviderObj.Address.Country
            Else
                xmlOrgAddress.Items(5).nullFlavor = "NI"
            End If
        End If


        '------------------------------------
        'Name
        '------------------------------------
        Dim xmlAdminName As CDAR2Net.base.PN
        ' The administrative person's name is built without any flag check and without qualifiers.
        ' Its three slots (prefix, family, given) are exactly filled, and Title, LastName and
        ' FirstName are copied even when empty.
        xmlAdminName = New CDAR2Net.base.PN
        xmlAdminName.Items = New CDAR2Net.base.ENXP(2) {}
        xmlAdminName.Items(0) = New CDAR2Net.base.enprefix
        xmlAdminName.Items(0).Text = New String(0) {}
        xmlAdminName.Items(0).Text(0) = oAdminPersonObj.Title
        xmlAdminName.Items(1) = New CDAR2Net.base.enfamily
        xmlAdminName.Items(1).Text = New String(0) {}
        xmlAdminName.Items(1).Text(0) = oAdminPersonObj.LastName
        xmlAdminName.Items(2) = New CDAR2Net.base.engiven
        xmlAdminName.Items(2).Text = New String(0) {}
        xmlAdminName.Items(2).Text(0) = oAdminPersonObj.FirstName


        '------------------------------------
        'addr
        '------------------------------------
        Dim xmlAuthorAddress As CDAR2Net.base.AD

        ' The author address is simply the organisation address. It therefore follows
        ' bProviderInfo, and so do the informant's address and the addresses handed to
        ' SummaryProblems.
        xmlAuthorAddress = xmlOrgAddress
        '------------------------------------
        'telecom
        '------------------------------------
        Dim xmlAuthorTelecom As CDAR2Net.base.TEL

        ' Likewise, the author telecom is the organisation telecom. When bProviderInfo is False it
        ' carries neither value nor nullFlavor.
        xmlAuthorTelecom = xmlOrgTelecom

        '------------------------------------
        'realmCode
        '------------------------------------
        Dim xmlRoot_realmCode As CDAR2Net.base.CS = New CDAR2Net.base.CS
        ' A one-element array is created first so that realmCode(0) can be assigned; the array has
        ' no other entries.
        Dim xmlRoot_realmCodelist(0) As CDAR2Net.base.CS
        doc.realmCode = xmlRoot_realmCodelist
        xmlRoot_realmCode.code = "US"
        doc.realmCode(0) = xmlRoot_realmCode
        '------------------------------------
        'typeId
        '------------------------------------
        doc.typeId = New CDAR2Net.POCD_MT000040InfrastructureRoottypeId
        ' Fixed root and extension for the CDA typeId. They do not depend on any input.
        doc.typeId.root = "2.16.840.1.113883.1.3"
        doc.typeId.extension = "POCD_HD000040"
        '------------------------------------
        'templateId
        '------------------------------------
        doc.templateId = New CDAR2Net.base.II(6) {}
        ' II(6) gives seven entries, and indices 0 to 6 are all assigned below. Only the last one,
        ' index 6, has no assigningAuthorityName.
        doc.templateId(0) = New CDAR2Net.base.II
        doc.templateId(0).root = "2.16.840.1.113883.10"
        doc.templateId(0).extension = "IMPL_CDAR2_LEVEL1"
        doc.templateId(0).assigningAuthorityName = "CDA/R2"
        doc.templateId(1) = New CDAR2Net.base.II
        doc.templateId(1).root = "2.16.840.1.113883.3.27.1776"
        doc.templateId(1).assigningAuthorityName = "CDA/R2"
        doc.templateId(2) = New CDAR2Net.base.II
        doc.templateId(2).root = "2.16.840.1.113883.10.20.1"
        doc.templateId(2).assigningAuthorityName = "CCD"
        doc.templateId(3) = New CDAR2Net.base.II
        doc.templateId(3).root = "2.16.840.1.113883.3.88.11.32.1"
        doc.templateId(3).assigningAuthorityName = "HITSP/C32"
        doc.templateId(4) = New CDAR2Net.base.II
        doc.templateId(4).root = "2.16.840.1.113883.10.20.3"
        doc.templateId(4).assigningAuthorityName = "CDA4CDT"
        doc.templateId(5) = New CDAR2Net.base.II
        doc.templateId(5).root = "1.3.6.1.4.1.19376.1.5.3.1.1.1"
        doc.templateId(5).assigningAuthorityName = "IHE PCC Medical Documents Specification"
        doc.templateId(6) = New CDAR2Net.base.II
        doc.templateId(6).root = "2.16.840.1.113883.10.20.22.1.1"

        '------------------------------------
        'id
        '------------------------------------
        doc.id = New CDAR2Net.base.II
        ' The root is fixed, but the extension is a fresh GUID on every call. Two runs for the
        ' same patient therefore produce documents with different ids.
        doc.id.root = "1.3.6.1.4.1.21367.2005.3.100" 'id
        doc.id.extension = Guid.NewGuid.ToString
        '------------------------------------
        'code
        '------------------------------------
        doc.code = New CDAR2Net.base.CE
        ' The document code is fixed; the code system is the one named LOINC on the lines below.
        doc.code.code = "34133-9" 'code
        doc.code.displayName = "SUMMARIZATION OF EPISODE NOTE"
        doc.code.codeSystem = "2.16.840.1.113883.6.1"
        doc.code.codeSystemName = "LOINC"
        '------------------------------------
        'title
        '------------------------------------
        doc.title = New CDAR2Net.base.ST
        doc.title.Text = New String(0) {}
        doc.title.Text(0) = "Continuity of Care Document"
        '------------------------------------
        'effectiveTime
        '------------------------------------
        doc.effectiveTime = New CDAR2Net.base.TS
        ' "yyyyMMddHHmmsszzz" less its colon gives 14 digits of local time followed by the signed
        ' UTC offset in hours and minutes, such as "+0500" or "-0700". Now is read again
        ' for the author time, the legal authenticator time and the service event, so these values
        ' can differ by the time taken between those lines.
        doc.effectiveTime.value = Now.ToString("yyyyMMddHHmmsszzz").Replace(":", "")
        '------------------------------------
        'confidentialityCode
        '------------------------------------
        doc.confidentialityCode = New CDAR2Net.base.CE
        ' Confidentiality is fixed to code "N" with display "Normal Sharing" for every document,
        ' whatever the patient data holds.
        doc.confidentialityCode.code = "N" 'confidentialityCode
        doc.confidentialityCode.displayName = "Normal Sharing"
        doc.confidentialityCode.codeSystem = "2.16.840.1.113883.5.25"
        doc.confidentialityCode.codeSystemName = "HL7 Confidentiality"
        '------------------------------------
        'languageCode
        '------------------------------------
        doc.languageCode = New CDAR2Net.base.CS
        ' The document language is fixed to "en-US". The patient's own language is handled
        ' separately under languageCommunication.
        doc.languageCode.code = "en-US" 'languageCode

        '------------------------------------
        'recordTarget
        '------------------------------------
        doc.recordTarget = New CDAR2Net.POCD_MT000040RecordTarget(0) {}
        doc.recordTarget(0) = New CDAR2Net.POCD_MT000040RecordTarget
        doc.recordTarget(0).patientRole = New CDAR2Net.POCD_MT000040PatientRole
        ' II(1) allocates two id slots. Slot 0 always holds PatientID. Slot 1 is filled only by
        ' the SSN block below and otherwise stays Nothing.
        doc.recordTarget(0).patientRole.id = New CDAR2Net.base.II(1) {}
        doc.recordTarget(0).patientRole.id(0) = New CDAR2Net.base.II
        doc.recordTarget(0).patientRole.id(0).root = "2.16.840.1.113883.19.5"
        doc.recordTarget(0).patientRole.id(0).extension = oPatientObj.PatientID 'id
        If bPatientSSN Then
            ' The outer test against "" is what keeps Trim from being called on Nothing, which
            ' would throw NullReferenceException. The inner test then rejects an SSN made only of
            ' spaces.
            If oPatientObj.SSN <> "" Then
                If oPatientObj.SSN.Trim <> "" Then
                    doc.recordTarget(0).patientRole.id(1) = New CDAR2Net.base.II
                    doc.recordTarget(0).patientRole.id(1).root = "2.16.840.1.113883.4.1"
                    doc.recordTarget(0).patientRole.id(1).extension = oPatientObj.SSN 'id
                    doc.recordTarget(0).patientRole.id(1).assigningAuthorityName = "SSN"
                End If
            End If
        End If
        ' The patient's address and telecom are attached whatever the flags say. Empty fields
        ' still appear, as parts with nullFlavor "NI".
        doc.recordTarget(0).patientRole.addr = New CDAR2Net.base.AD(0) {}
        doc.recordTarget(0).patientRole.addr(0) = New CDAR2Net.base.AD
        doc.recordTarget(0).patientRole.addr(0) = xmlPatientAddr
        doc.recordTarget(0).patientRole.telecom = New CDAR2Net.base.TEL(0) {}
        doc.recordTarget(0).patientRole.telecom(0) = New CDAR2Net.base.TEL
        doc.recordTarget(0).patientRole.telecom(0) = xmlPatientTelecom
        doc.recordTarget(0).patientRole.patient = New CDAR2Net.POCD_MT000040Patient
        ' The name element is added only when bPatientName is True. When it is False the patient
        ' element has no name at all, rather than a name with nullFlavor.
        If bPatientName Then
            doc.recordTarget(0).patientRole.patient.name = New CDAR2Net.base.PN(0) {}
            doc.recordTarget(0).patientRole.patient.name(0) = New CDAR2Net.base.PN
            doc.recordTarget(0).patientRole.patient.name(0) = xmlPatientName
        End If
        '------------------------------------
        'administrativeGenderCode
        '------------------------------------
        If bSex Then
            ' With bSex True the gender element is always present. If either Code or DisplayName
            ' is empty, it carries only nullFlavor "UNK"; having only one of the two is treated
            ' the same as having neither.
            doc.recordTarget(0).patientRole.patient.administrativeGenderCode = New CDAR2Net.base.CE
            ' VB's And evaluates both sides. That is harmless here, because comparing strings with
            ' "" never throws, even when a value is Nothing.
            If oPatientObj.Sex.Code <> "" And oPatientObj.Sex.DisplayName <> "" Then
                doc.recordTarget(0).patientRole.patient.administrativeGenderCode.code = oPatientObj.Sex.Code
                doc.recordTarget(0).patientRole.patient.administrativeGenderCode.displayName = oPatientObj.Sex.DisplayName
                doc.recordTarget(0).patientRole.patient.administrativeGenderCode.codeSystem = "2.16.840.1.113883.5.1"
                doc.recordTarget(0).patientRole.patient.administrativeGenderCode.codeSystemName = "HL7 AdministrativeGender"
            Else
                doc.recordTarget(0).patientRole.patient.administrativeGenderCode.nullFlavor = "UNK"
            End If
        End If
        '------------------------------------
        'birthTime
        '------------------------------------
        If bDateOfBirth Then
            doc.recordTarget(0).patientRole.patient.birthTime = New CDAR2Net.base.TS
            ' The text "UNK" is treated like an empty birth date. Any other text goes through
            ' CDate, which parses according to the current culture and throws InvalidCastException
            ' if it cannot, leaving doc partly built.
            If oPatientObj.BirthTime <> "" And oPatientObj.BirthTime <> "UNK" Then
                ' The format "yyyyMMdd" keeps only eight digits (year, month, day), so any time
                ' part in BirthTime is dropped.
                doc.recordTarget(0).patientRole.patient.birthTime.value = CDate(oPatientObj.BirthTime).ToString("yyyyMMdd")
            Else
                doc.recordTarget(0).patientRole.patient.birthTime.nullFlavor = "UNK"
            End If
        End If

        '------------------------------------
        'raceCode
        '------------------------------------
        If bRace Then
            doc.recordTarget(0).patientRole.patient.raceCode = New CDAR2Net.base.CE
            ' Race follows the same rule as gender: both Code and DisplayName must be non-empty,
            ' otherwise the element carries nullFlavor "UNK".
            If oPatientObj.Race.Code <> "" And oPatientObj.Race.DisplayName <> "" Then
                doc.recordTarget(0).patientRole.patient.raceCode.code = oPatientObj.Race.Code
                doc.recordTarget(0).patientRole.patient.raceCode.displayName = oPatientObj.Race.DisplayName
                doc.recordTarget(0).patientRole.patient.raceCode.codeSystem = "2.16.840.1.113883.6.238"
                doc.recordTarget(0).patientRole.patient.raceCode.codeSystemName = "OMB Standards for Race and Ethnicity"
            Else
                doc.recordTarget(0).patientRole.patient.raceCode.nullFlavor = "UNK"
            End If
        End If
        '------------------------------------
        'ethnicGroupCode
        '------------------------------------
        If bEthnicity Then
            doc.recordTarget(0).patientRole.patient.ethnicGroupCode = New CDAR2Net.base.CE
            ' Ethnicity uses the same rule and the same code system as race, differing only in the
            ' target element.
            If oPatientObj.Ethnicity.Code <> "" And oPatientObj.Ethnicity.DisplayName <> "" Then
                doc.recordTarget(0).patientRole.patient.ethnicGroupCode.code = oPatientObj.Ethnicity.Code
                doc.recordTarget(0).patientRole.patient.ethnicGroupCode.displayName = oPatientObj.Ethnicity.DisplayName
                doc.recordTarget(0).patientRole.patient.ethnicGroupCode.codeSystem = "2.16.840.1.113883.6.238"
                doc.recordTarget(0).patientRole.patient.ethnicGroupCode.codeSystemName = "OMB Standards for Race and Ethnicity"
            Else
                doc.recordTarget(0).patientRole.patient.ethnicGroupCode.nullFlavor = "UNK"
            End If
        End If
        '------------------------------------
        'languageCommunication
        '------------------------------------
        If bPrefferedLang Then
            ' With bPrefferedLang True, one languageCommunication entry is always created, with a
            ' single fixed templateId.
            doc.recordTarget(0).patientRole.patient.languageCommunication = New CDAR2Net.POCD_MT000040LanguageCommunication(0) {}
            doc.recordTarget(0).patientRole.patient.languageCommunication(0) = New CDAR2Net.POCD_MT000040LanguageCommunication
            doc.recordTarget(0).patientRole.patient.languageCommunication(0).templateId = New CDAR2Net.base.II(0) {}
            doc.recordTarget(0).patientRole.patient.languageCommunication(0).templateId(0) = New CDAR2Net.base.II
            doc.recordTarget(0).patientRole.patient.languageCommunication(0).templateId(0).root = "2.16.840.1.113883.3.88.11.32.2"
            doc.recordTarget(0).patientRole.patient.languageCommunication(0).languageCode = New CDAR2Net.base.CS
            ' preferenceInd is added only when a language code is present. An empty code yields a
            ' languageCode with nullFlavor "UNK" and no preference indicator.
            If oPatientObj.PreferedLanguageCode <> "" Then
                doc.recordTarget(0).patientRole.patient.languageCommunication(0).languageCode.code = oPatientObj.PreferedLanguageCode
                doc.recordTarget(0).patientRole.patient.languageCommunication(0).preferenceInd = New CDAR2Net.base.BL
                doc.recordTarget(0).patientRole.patient.languageCommunication(0).preferenceInd.value = True
                ' valueSpecified marks the boolean as present. Under the Specified convention
                ' these classes follow for value-type members, leaving it False keeps value out of
                ' the output.
                doc.recordTarget(0).patientRole.patient.languageCommunication(0).preferenceInd.valueSpecified = True
            Else
                doc.recordTarget(0).patientRole.patient.languageCommunication(0).languageCode.nullFlavor = "UNK"
            End If
        End If
        '------------------------------------
        'providerOrganization
        '------------------------------------
        doc.recordTarget(0).patientRole.providerOrganization = New CDAR2Net.POCD_MT000040Organization
        '------------------------------------
        'id
        '------------------------------------
        doc.recordTarget(0).patientRole.providerOrganization.id = New CDAR2Net.base.II(0) {}
        ' The provider organisation always gets this fixed root and extension, even when no name,
        ' telecom or address follows.
        doc.recordTarget(0).patientRole.providerOrganization.id(0) = New CDAR2Net.base.II
        doc.recordTarget(0).patientRole.providerOrganization.id(0).root = "1.3.6.1.4.1.21367.2005.3.100" 'id
        doc.recordTarget(0).patientRole.providerOrganization.id(0).extension = "1234567890"

        ' Name, telecom and address are added only when both bProviderInfo and bVisitDateAndLoc
        ' are True. If either is False, the organisation carries only its id.
        If bProviderInfo Then
            If bVisitDateAndLoc Then

                '------------------------------------
                'name
                '------------------------------------
                doc.recordTarget(0).patientRole.providerOrganization.name = New CDAR2Net.base.ON(0) {}
                doc.recordTarget(0).patientRole.providerOrganization.name(0) = New CDAR2Net.base.ON
                doc.recordTarget(0).patientRole.providerOrganization.name(0) = xmlOrgName
                '------------------------------------
                'telecom
                '------------------------------------
                doc.recordTarget(0).patientRole.providerOrganization.telecom = New CDAR2Net.base.TEL(0) {}
                doc.recordTarget(0).patientRole.providerOrganization.telecom(0) = New CDAR2Net.base.TEL
                doc.recordTarget(0).patientRole.providerOrganization.telecom(0) = xmlOrgTelecom
                '------------------------------------
                'addr
                '------------------------------------
                doc.recordTarget(0).patientRole.providerOrganization.addr = New CDAR2Net.base.AD(0) {}
                doc.recordTarget(0).patientRole.providerOrganization.addr(0) = New CDAR2Net.base.AD
                doc.recordTarget(0).patientRole.providerOrganization.addr(0) = xmlOrgAddress

            End If
        End If
        '------------------------------------
        'author
        '------------------------------------
        doc.author = New CDAR2Net.POCD_MT000040Author(0) {}
        doc.author(0) = New CDAR2Net.POCD_MT000040Author
        '------------------------------------
        'time
        '------------------------------------
        doc.author(0).time = New CDAR2Net.base.TS
        ' Now is read again here, so the author time can be later than doc.effectiveTime if the
        ' clock crosses a second between the two reads.
        doc.author(0).time.value = Now.ToString("yyyyMMddHHmmsszzz").Replace(":", "")
        '------------------------------------
        'assignedAuthor
        '------------------------------------
        doc.author(0).assignedAuthor = New CDAR2Net.POCD_MT000040AssignedAuthor
        '------------------------------------
        'id
        '------------------------------------
        doc.author(0).assignedAuthor.id = New CDAR2Net.base.II(0) {}
        ' The assigned author gets the same fixed id root and extension as the patient's provider
        ' organisation.
        doc.author(0).assignedAuthor.id(0) = New CDAR2Net.base.II
        doc.author(0).assignedAuthor.id(0).root = "1.3.6.1.4.1.21367.2005.3.100" 'id
        doc.author(0).assignedAuthor.id(0).extension = "1234567890"
        '------------------------------------
        'addr
        '------------------------------------
        doc.author(0).assignedAuthor.addr = New CDAR2Net.base.AD(0) {}
        doc.author(0).assignedAuthor.addr(0) = New CDAR2Net.base.AD
        doc.author(0).assignedAuthor.addr(0) = xmlAuthorAddress
        '------------------------------------
        'telecom
        '------------------------------------
        doc.author(0).assignedAuthor.telecom = New CDAR2Net.base.TEL(0) {}
        doc.author(0).assignedAuthor.telecom(0) = New CDAR2Net.base.TEL
        doc.author(0).assignedAuthor.telecom(0) = xmlAuthorTelecom
        ' The author's person is the administrative person, not the provider. It goes into the
        ' Item member of assignedAuthor, built as a separate object first.
        Dim assignedPerson As POCD_MT000040Person
        assignedPerson = New POCD_MT000040Person
        assignedPerson.name = New CDAR2Net.base.PN(0) {}
        assignedPerson.name(0) = New CDAR2Net.base.PN
        assignedPerson.name(0) = xmlAdminName
        doc.author(0).assignedAuthor.Item = assignedPerson
        '------------------------------------
        'representedOrganization
        '------------------------------------
        doc.author(0).assignedAuthor.representedOrganization = New CDAR2Net.POCD_MT000040Organization
        '------------------------------------
        'id
        '------------------------------------
        doc.author(0).assignedAuthor.representedOrganization.id = New CDAR2Net.base.II(0) {}
        ' The author's organisation always carries the fixed id. Name, telecom and address follow
        ' only under bProviderInfo.
        doc.author(0).assignedAuthor.representedOrganization.id(0) = New CDAR2Net.base.II
        doc.author(0).assignedAuthor.representedOrganization.id(0).root = "1.3.6.1.4.1.21367.2005.3.100" 'id
        doc.author(0).assignedAuthor.representedOrganization.id(0).extension = "1234567890"
        If bProviderInfo Then
            '------------------------------------
            'name
            '------------------------------------
            doc.author(0).assignedAuthor.representedOrganization.name = New CDAR2Net.base.ON(0) {}
            doc.author(0).assignedAuthor.representedOrganization.name(0) = New CDAR2Net.base.ON
            doc.author(0).assignedAuthor.representedOrganization.name(0) = xmlOrgName
            '------------------------------------
            'telecom
            '------------------------------------
            doc.author(0).assignedAuthor.representedOrganization.telecom = New CDAR2Net.base.TEL(0) {}
            doc.author(0).assignedAuthor.representedOrganization.telecom(0) = New CDAR2Net.base.TEL
            doc.author(0).assignedAuthor.representedOrganization.telecom(0) = xmlOrgTelecom
            '------------------------------------
            'addr
            '------------------------------------
            doc.author(0).assignedAuthor.representedOrganization.addr = New CDAR2Net.base.AD(0) {}
            doc.author(0).assignedAuthor.representedOrganization.addr(0) = New CDAR2Net.base.AD
            doc.author(0).assignedAuthor.representedOrganization.addr(0) = xmlOrgAddress
        End If
        '------------------------------------
        'informant
        '------------------------------------
        doc.informant = New CDAR2Net.POCD_MT000040Informant12(0) {}
        ' One informant is created. Its entity is built in a local variable and placed into Item
        ' only after all its parts are set.
        doc.informant(0) = New CDAR2Net.POCD_MT000040Informant12
        '------------------------------------
        'assignedEntity
        '------------------------------------
        Dim assignedEntity As POCD_MT000040AssignedEntity
        assignedEntity = New POCD_MT000040AssignedEntity
        '------------------------------------
        'id
        '------------------------------------
        assignedEntity.id = New CDAR2Net.base.II(0) {}
        assignedEntity.id(0) = New CDAR2Net.base.II
        assignedEntity.id(0).root = "1.3.6.1.4.1.21367.2005.3.100" 'id
        ' The informant's entity uses the shared id root with the fixed extension "0".
        assignedEntity.id(0).extension = "0"
        '------------------------------------
        'addr
        '------------------------------------
        assignedEntity.addr = New CDAR2Net.base.AD(0) {}
        assignedEntity.addr(0) = New CDAR2Net.base.AD
        ' The informant's address and telecom come from the author values, which are the
        ' organisation values, so they too depend on bProviderInfo.
        assignedEntity.addr(0) = xmlAuthorAddress
        '------------------------------------
        'telecom
        '------------------------------------
        assignedEntity.telecom = New CDAR2Net.base.TEL(0) {}
        assignedEntity.telecom(0) = New CDAR2Net.base.TEL
        assignedEntity.telecom(0) = xmlAuthorTelecom
        '------------------------------------
        'assignedPerson
        '------------------------------------
        assignedEntity.assignedPerson = New CDAR2Net.POCD_MT000040Person
        '------------------------------------
        'name
        '------------------------------------
        assignedEntity.assignedPerson.name = New CDAR2Net.base.PN(0) {}
        assignedEntity.assignedPerson.name(0) = New CDAR2Net.base.PN
        ' The informant's person name is the administrative person's name, the same value used for
        ' the author.
        assignedEntity.assignedPerson.name(0) = xmlAdminName
        '------------------------------------
        'representedOrganization
        '------------------------------------
        assignedEntity.representedOrganization = New CDAR2Net.POCD_MT000040Organization
        ' As with the author, the informant's organisation gets name, address and telecom only
        ' under bProviderInfo. Unlike the author's, it has no id.
        If bProviderInfo Then
            '------------------------------------
            'name
            '------------------------------------
            assignedEntity.representedOrganization.name = New CDAR2Net.base.ON(0) {}
            ' The name element is set straight to the shared xmlOrgName instance, without a new
            ' ON being created first as in the other organisations.
            assignedEntity.representedOrganization.name(0) = xmlOrgName
            '------------------------------------
            'addr
            '------------------------------------
            assignedEntity.representedOrganization.addr = New CDAR2Net.base.AD(0) {}
            assignedEntity.representedOrganization.addr(0) = New CDAR2Net.base.AD
            assignedEntity.representedOrganization.addr(0) = xmlOrgAddress
            '------------------------------------
            'telecom
            '------------------------------------
            assignedEntity.representedOrganization.telecom = New CDAR2Net.base.TEL(0) {}
            assignedEntity.representedOrganization.telecom(0) = New CDAR2Net.base.TEL
            assignedEntity.representedOrganization.telecom(0) = xmlOrgTelecom
        End If
        ' Item is assigned last, so the informant receives an entity whose address, telecom,
        ' person and organisation are already complete.
        doc.informant(0).Item = assignedEntity

        '------------------------------------
        'custodian
        '------------------------------------
        doc.custodian = New CDAR2Net.POCD_MT000040Custodian
        '------------------------------------
        'assignedCustodian
        '------------------------------------
        doc.custodian.assignedCustodian = New CDAR2Net.POCD_MT000040AssignedCustodian
        '------------------------------------
        'representedCustodianOrganization
        '------------------------------------
        doc.custodian.assignedCustodian.representedCustodianOrganization = New CDAR2Net.POCD_MT000040CustodianOrganization
        '------------------------------------
        'id
        '------------------------------------
        doc.custodian.assignedCustodian.representedCustodianOrganization.id = New CDAR2Net.base.II(0) {}
        ' The custodian organisation uses the shared root with its own fixed extension "0002".
        doc.custodian.assignedCustodian.representedCustodianOrganization.id(0) = New CDAR2Net.base.II
        doc.custodian.assignedCustodian.representedCustodianOrganization.id(0).root = "1.3.6.1.4.1.21367.2005.3.100" 'id
        doc.custodian.assignedCustodian.representedCustodianOrganization.id(0).extension = "0002"
        If bProviderInfo Then
            '------------------------------------
            'name
            '------------------------------------
            doc.custodian.assignedCustodian.representedCustodianOrganization.name = New CDAR2Net.base.ON
            ' The custodian's name, telecom and address are single values rather than one-element
            ' arrays as elsewhere, because the custodian organisation type declares them that way.
            doc.custodian.assignedCustodian.representedCustodianOrganization.name = xmlOrgName
            '------------------------------------
            'telecom
            '------------------------------------
            doc.custodian.assignedCustodian.representedCustodianOrganization.telecom = New CDAR2Net.base.TEL
            doc.custodian.assignedCustodian.representedCustodianOrganization.telecom = xmlOrgTelecom
            '------------------------------------
            'addr
            '------------------------------------
            doc.custodian.assignedCustodian.representedCustodianOrganization.addr = New CDAR2Net.base.AD
            doc.custodian.assignedCustodian.representedCustodianOrganization.addr = xmlOrgAddress
        End If
        '------------------------------------
        'legalAuthenticator
        '------------------------------------
        doc.legalAuthenticator = New CDAR2Net.POCD_MT000040LegalAuthenticator
        '------------------------------------
        'time
        '------------------------------------
        doc.legalAuthenticator.time = New CDAR2Net.base.TS
        ' A third separate read of Now, so the legal authenticator time can also differ by a
        ' second or so from the document time.
        doc.legalAuthenticator.time.value = Now.ToString("yyyyMMddHHmmsszzz").Replace(":", "")
        '------------------------------------
        'signatureCode
        '------------------------------------
        doc.legalAuthenticator.signatureCode = New CDAR2Net.base.CS
        ' The signature code is fixed to "S" for every document; no input is consulted.
        doc.legalAuthenticator.signatureCode.code = "S" 'signatureCode
        '------------------------------------
        'assignedEntity
        '------------------------------------
        Dim xmlAutheticatorAssignedEntity As POCD_MT000040AssignedEntity
        xmlAutheticatorAssignedEntity = New POCD_MT000040AssignedEntity
        ' The authenticator entity carries nullFlavor "NI" and is still given an id, address,
        ' telecom, person and organisation below.
        xmlAutheticatorAssignedEntity.nullFlavor = "NI"
        '------------------------------------
        'id
        '------------------------------------
        xmlAutheticatorAssignedEntity.id = New CDAR2Net.base.II(0) {}
        xmlAutheticatorAssignedEntity.id(0) = New CDAR2Net.base.II
        xmlAutheticatorAssignedEntity.id(0).root = "2.16.840.1.113883.4.6" 'id
        ' The authenticator id takes oProviderObj.ProviderID without checking bProviderInfo, so
        ' the provider's id appears even when the rest of the provider's details are left out.
        xmlAutheticatorAssignedEntity.id(0).extension = oProviderObj.ProviderID
        '------------------------------------
        'addr
        '------------------------------------
        xmlAutheticatorAssignedEntity.addr = New CDAR2Net.base.AD(0) {}
        xmlAutheticatorAssignedEntity.addr(0) = New CDAR2Net.base.AD

        ' The authenticator address and telecom are the organisation values, and appear whatever
        ' the flag says.
        xmlAutheticatorAssignedEntity.addr(0) = xmlOrgAddress
        '------------------------------------
        'telecom
        '------------------------------------
        xmlAutheticatorAssignedEntity.telecom = New CDAR2Net.base.TEL(0) {}
        xmlAutheticatorAssignedEntity.telecom(0) = New CDAR2Net.base.TEL
        xmlAutheticatorAssignedEntity.telecom(0) = xmlOrgTelecom
        '------------------------------------
        'assignedPerson
        '------------------------------------
        xmlAutheticatorAssignedEntity.assignedPerson = New CDAR2Net.POCD_MT000040Person
        '------------------------------------
        'name
        '------------------------------------
        xmlAutheticatorAssignedEntity.assignedPerson.name = New CDAR2Net.base.PN(0) {}
        xmlAutheticatorAssignedEntity.assignedPerson.name(0) = New CDAR2Net.base.PN
        ' The authenticator's person name is the administrative person's name, not the provider's
        ' name.
        xmlAutheticatorAssignedEntity.assignedPerson.name(0) = xmlAdminName
        '------------------------------------
        'representedOrganization
        '------------------------------------
        xmlAutheticatorAssignedEntity.representedOrganization = New CDAR2Net.POCD_MT000040Organization
        ' The authenticator's organisation is created in every case, but gets name, address and
        ' telecom only under bProviderInfo, and never an id.
        If bProviderInfo Then
            '------------------------------------
            'name
            '------------------------------------
            xmlAutheticatorAssignedEntity.representedOrganization.name = New CDAR2Net.base.ON(0) {}
            xmlAutheticatorAssignedEntity.representedOrganization.name(0) = New CDAR2Net.base.ON
            xmlAutheticatorAssignedEntity.representedOrganization.name(0) = xmlOrgName
            '------------------------------------
            'addr
            '------------------------------------
            xmlAutheticatorAssignedEntity.representedOrganization.addr = New CDAR2Net.base.AD(0) {}
            xmlAutheticatorAssignedEntity.representedOrganization.addr(0) = New CDAR2Net.base.AD

            xmlAutheticatorAssignedEntity.representedOrganization.addr(0) = xmlOrgAddress
            '------------------------------------
            'telecom
            '------------------------------------
            xmlAutheticatorAssignedEntity.representedOrganization.telecom = New CDAR2Net.base.TEL(0) {}
            xmlAutheticatorAssignedEntity.representedOrganization.telecom(0) = New CDAR2Net.base.TEL
            xmlAutheticatorAssignedEntity.representedOrganization.telecom(0) = xmlOrgTelecom
        End If
        doc.legalAuthenticator.assignedEntity = xmlAutheticatorAssignedEntity

        '------------------------------------
        'documentationOf
        '------------------------------------
        doc.documentationOf = New CDAR2Net.POCD_MT000040DocumentationOf(0) {}
        ' One documentationOf entry is built, with typeCode "DOC". Its serviceEvent holds the time
        ' range and the performers.
        doc.documentationOf(0) = New CDAR2Net.POCD_MT000040DocumentationOf
        '------------------------------------
        'typeCode
        '------------------------------------
        doc.documentationOf(0).typeCode = "DOC" 'typeCode
        '------------------------------------
        'serviceEvent
        '------------------------------------
        doc.documentationOf(0).serviceEvent = New CDAR2Net.POCD_MT000040ServiceEvent
        '------------------------------------
        'classCode
        '------------------------------------
        doc.documentationOf(0).serviceEvent.classCode = "PCPR" 'classCode
        '------------------------------------
        'effectiveTime
        '------------------------------------
        doc.documentationOf(0).serviceEvent.effectiveTime = New CDAR2Net.base.IVL_TS
        ' The interval carries both a single value, the current time, and low and high bounds. The
        ' bounds come from StartDt and EndDt, so value does not have to fall between them.
        doc.documentationOf(0).serviceEvent.effectiveTime.value = Now.ToString("yyyyMMddHHmmsszzz").Replace(":", "") 'effectiveTime
        ' Items and ItemsElementName are parallel arrays: ItemsElementName(i) names the element
        ' written for Items(i). Two slots each give one low and one high bound.
        doc.documentationOf(0).serviceEvent.effectiveTime.Items = New CDAR2Net.base.QTY(1) {}
        doc.documentationOf(0).serviceEvent.effectiveTime.Items(0) = New CDAR2Net.base.IVXB_TS
        ' StartDt.Trim is called directly, so StartDt must not be Nothing. An empty or blank
        ' StartDt leaves the low bound without a value, but it is still written with inclusive
        ' set.
        If StartDt.Trim <> "" Then
            ' The value is set through a TS cast, because value belongs to TS while inclusive
            ' belongs to IVXB_TS. A StartDt with no time part gives six zero digits for the time,
            ' then the local UTC offset with its colon removed.
            DirectCast(doc.documentationOf(0).serviceEvent.effectiveTime.Items(0), CDAR2Net.base.TS).value = CDate(StartDt).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
        End If
        ' inclusive is set on the low bound whether or not StartDt supplied a value.
        DirectCast(doc.documentationOf(0).serviceEvent.effectiveTime.Items(0), CDAR2Net.base.IVXB_TS).inclusive = True
        doc.documentationOf(0).serviceEvent.effectiveTime.Items(1) = New CDAR2Net.base.IVXB_TS
        ' EndDt follows the same rules as StartDt: it must not be Nothing, and a blank value
        ' leaves the high bound empty.
        If EndDt.Trim <> "" Then
            DirectCast(doc.documentationOf(0).serviceEvent.effectiveTime.Items(1), CDAR2Net.base.TS).value = CDate(EndDt).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
        End If

        DirectCast(doc.documentationOf(0).serviceEvent.effectiveTime.Items(1), CDAR2Net.base.IVXB_TS).inclusive = True
        ' Index 0 is tagged low and index 1 high, matching the order in which Items(0) and
        ' Items(1) were filled. Swapping either array alone would mislabel the bounds.
        doc.documentationOf(0).serviceEvent.effectiveTime.ItemsElementName = New CDAR2Net.base.ItemsChoiceType2(1) {}
        doc.documentationOf(0).serviceEvent.effectiveTime.ItemsElementName(0) = New CDAR2Net.base.ItemsChoiceType2
        doc.documentationOf(0).serviceEvent.effectiveTime.ItemsElementName(0) = CDAR2Net.base.ItemsChoiceType2.low
        doc.documentationOf(0).serviceEvent.effectiveTime.ItemsElementName(1) = New CDAR2Net.base.ItemsChoiceType2
        doc.documentationOf(0).serviceEvent.effectiveTime.ItemsElementName(1) = CDAR2Net.base.ItemsChoiceType2.high
        '------------------------------------
        'performer assignedEntity
        '------------------------------------
        Dim xmlSerEvAssignedEntity As POCD_MT000040AssignedEntity
        ' This entity describes the primary performer. It is also reused below as the encompassing
        ' encounter's responsible party and attending participant.
        xmlSerEvAssignedEntity = New POCD_MT000040AssignedEntity
        '------------------------------------
        'id
        '------------------------------------
        xmlSerEvAssignedEntity.id = New CDAR2Net.base.II(0) {}
        xmlSerEvAssignedEntity.id(0) = New CDAR2Net.base.II
        xmlSerEvAssignedEntity.id(0).root = "2.16.840.1.113883.4.6" 'id
        ' Like the legal authenticator, the primary performer's id uses ProviderID with no
        ' bProviderInfo check.
        xmlSerEvAssignedEntity.id(0).extension = oProviderObj.ProviderID

        '------------------------------------
        'addr
        '------------------------------------
        xmlSerEvAssignedEntity.addr = New CDAR2Net.base.AD(0) {}
        xmlSerEvAssignedEntity.addr(0) = New CDAR2Net.base.AD

        xmlSerEvAssignedEntity.addr(0) = xmlOrgAddress
        '------------------------------------
        'telecom
        '------------------------------------
        xmlSerEvAssignedEntity.telecom = New CDAR2Net.base.TEL(0) {}
        xmlSerEvAssignedEntity.telecom(0) = New CDAR2Net.base.TEL
        xmlSerEvAssignedEntity.telecom(0) = xmlOrgTelecom
        '------------------------------------
        'assignedPerson
        '------------------------------------
        xmlSerEvAssignedEntity.assignedPerson = New CDAR2Net.POCD_MT000040Person
        '------------------------------------
        'name
        '------------------------------------
        xmlSerEvAssignedEntity.assignedPerson.name = New CDAR2Net.base.PN(0) {}
        xmlSerEvAssignedEntity.assignedPerson.name(0) = New CDAR2Net.base.PN
        ' The primary performer's person name is again the administrative person's name; the
        ' provider's own Name is not used here.
        xmlSerEvAssignedEntity.assignedPerson.name(0) = xmlAdminName
        '------------------------------------
        'representedOrganization
        '------------------------------------
        Dim representedOrganization As CDAR2Net.POCD_MT000040Organization
        representedOrganization = New CDAR2Net.POCD_MT000040Organization
        '------------------------------------
        'id
        '------------------------------------
        representedOrganization.id = New CDAR2Net.base.II(0) {}
        representedOrganization.id(0) = New CDAR2Net.base.II
        representedOrganization.id(0).root = "1.3.6.1.4.1.21367.2005.3.100" 'id
        ' The fixed extension "0001" is shared with each additional provider's organisation and
        ' with the health care facility.
        representedOrganization.id(0).extension = "0001"

        ' The primary performer's organisation name is the composed text below, not xmlOrgName,
        ' so it can differ from the other header organisations. When bProviderInfo is False, the
        ' organisation keeps only its fixed id.
        If bProviderInfo Then
            ' Example: if OrganizationName is O, City is C, phone is P and the other fields are
            ' empty, the text becomes "O, C, Tel: P". Empty fields add no separator. An empty
            ' OrganizationName leaves the whole text "", whatever else is set.
            Dim providerOrgText As String = ""
            If oProviderObj.Address.OrganizationName <> "" Then
                providerOrgText = oProviderObj.Address.OrganizationName
                If oProviderObj.Address.Street1 <> "" Then
                    providerOrgText += ", " + oProviderObj.Address.Street1
                End If
                If oProviderObj.Address.Street2 <> "" Then
                    providerOrgText += ", " + oProviderObj.Address.Street2
                End If
                If oProviderObj.Address.City <> "" Then
                    providerOrgText += ", " + oProviderObj.Address.City
                End If
                If oProviderObj.Address.State <> "" Then
                    providerOrgText += ", " + oProviderObj.Address.State
                End If
                If oProviderObj.Address.PostalCode <> "" Then
                    providerOrgText += ", " + oProviderObj.Address.PostalCode
                End If
                ' A phone text equal to the literal "__________@" is left out, exactly as an empty
                ' phone is.
                If oProviderObj.Phone1.Telephone <> "" And oProviderObj.Phone1.Telephone <> "__________@" Then
                    providerOrgText += ", Tel: " + oProviderObj.Phone1.Telephone
                End If
            End If
            '------------------------------------
            'name
            '------------------------------------
            representedOrganization.name = New CDAR2Net.base.ON(0) {}
            representedOrganization.name(0) = New CDAR2Net.base.ON

            representedOrganization.name(0).Text = New String(0) {}
            ' The name element is always given one text entry when bProviderInfo is True, even
            ' when providerOrgText is still "".
            representedOrganization.name(0).Text(0) = providerOrgText

            '------------------------------------
            'telecom
            '------------------------------------
            representedOrganization.telecom = New CDAR2Net.base.TEL(0) {}
            representedOrganization.telecom(0) = New CDAR2Net.base.TEL
            ' Telecom and address here are the shared organisation values, while the name is the
            ' composed text, so the organisation can repeat its address in both places.
            representedOrganization.telecom(0) = xmlOrgTelecom
            '------------------------------------
            'addr
            '------------------------------------
            representedOrganization.addr = New CDAR2Net.base.AD(0) {}
            representedOrganization.addr(0) = New CDAR2Net.base.AD
            representedOrganization.addr(0) = xmlOrgAddress
        End If
        ' The organisation is attached whatever the flag says. With bProviderInfo False it holds
        ' only the fixed id.
        xmlSerEvAssignedEntity.representedOrganization = representedOrganization
        '------------------------------------
        'performer
        '------------------------------------
        doc.documentationOf(0).serviceEvent.performer = New CDAR2Net.POCD_MT000040Performer1(0) {}
        doc.documentationOf(0).serviceEvent.performer(0) = New CDAR2Net.POCD_MT000040Performer1
        '------------------------------------
        'functionCode
        '------------------------------------
        doc.documentationOf(0).serviceEvent.performer(0).functionCode = New CDAR2Net.base.CE
        ' The primary performer's function code is fixed to "PP" with display "Primary Care
        ' Provider". Additional providers added below get no function code.
        doc.documentationOf(0).serviceEvent.performer(0).functionCode.code = "PP" 'functionCode
        doc.documentationOf(0).serviceEvent.performer(0).functionCode.codeSystem = "2.16.840.1.113883.12.443" 'functionCode
        doc.documentationOf(0).serviceEvent.performer(0).functionCode.displayName = "Primary Care Provider" 'functionCode
        '------------------------------------
        'assignedEntity
        '------------------------------------
        doc.documentationOf(0).serviceEvent.performer(0).assignedEntity = New CDAR2Net.POCD_MT000040AssignedEntity
        doc.documentationOf(0).serviceEvent.performer(0).assignedEntity = xmlSerEvAssignedEntity 'assignedEntity
        '------------------------------------
        'additional providers
        '------------------------------------
        If bProviderInfo Then
            ' With bProviderInfo False or an empty list, performer keeps its single primary entry
            ' and the loop never runs.
            If aAdditionalProviders.Count > 0 Then

                Dim itemCount As Integer = aAdditionalProviders.Count

                ' performer already holds the primary provider at index 0. ReDim Preserve with
                ' upper bound itemCount gives itemCount + 1 slots and keeps index 0. For example,
                ' 3 additional providers give indices 0 to 3.
                ReDim Preserve doc.documentationOf(0).serviceEvent.performer(itemCount)

                Dim performerIndex As Integer = 0

                ' For Each casts each ArrayList item to ProviderObjStruct, so an entry of any
                ' other type throws InvalidCastException partway through, after the performer
                ' array has already been enlarged.
                For Each provider As ProviderObjStruct In aAdditionalProviders
                    performerIndex = performerIndex + 1

                    Dim xmlSerEvAssignedEntity2 As POCD_MT000040AssignedEntity
                    xmlSerEvAssignedEntity2 = New POCD_MT000040AssignedEntity

                    ' The additional provider's name is a PN holding only one text entry, built
                    ' from provider.Name with no prefix, family or given parts.
                    Dim addProviderName As CDAR2Net.base.PN
                    addProviderName = New CDAR2Net.base.PN
                    addProviderName.Text = New String(0) {}
                    addProviderName.Text(0) = provider.Name

                    xmlSerEvAssignedEntity2.id = New CDAR2Net.base.II(0) {}
                    xmlSerEvAssignedEntity2.id(0) = New CDAR2Net.base.II
                    ' The id root is a new GUID for each provider on each call, so the same
                    ' additional provider gets a different root every time. Only the extension,
                    ' its ProviderID, stays stable.
                    xmlSerEvAssignedEntity2.id(0).root = Guid.NewGuid.ToString
                    xmlSerEvAssignedEntity2.id(0).extension = provider.ProviderID

                    xmlSerEvAssignedEntity2.addr = New CDAR2Net.base.AD(0) {}
                    xmlSerEvAssignedEntity2.addr(0) = New CDAR2Net.base.AD
                    ' The address and telecom are the primary organisation's values, not this
                    ' provider's own. The provider's own address shows up only in the composed
                    ' organisation name below.
                    xmlSerEvAssignedEntity2.addr(0) = xmlOrgAddress
                    xmlSerEvAssignedEntity2.telecom = New CDAR2Net.base.TEL(0) {}
                    xmlSerEvAssignedEntity2.telecom(0) = New CDAR2Net.base.TEL
                    xmlSerEvAssignedEntity2.telecom(0) = xmlOrgTelecom
                    xmlSerEvAssignedEntity2.assignedPerson = New CDAR2Net.POCD_MT000040Person
                    xmlSerEvAssignedEntity2.assignedPerson.name = New CDAR2Net.base.PN(0) {}
                    xmlSerEvAssignedEntity2.assignedPerson.name(0) = New CDAR2Net.base.PN
                    xmlSerEvAssignedEntity2.assignedPerson.name(0) = addProviderName

                    'Represented Organization
                    xmlSerEvAssignedEntity2.representedOrganization = New CDAR2Net.POCD_MT000040Organization
                    xmlSerEvAssignedEntity2.representedOrganization.id = New CDAR2Net.base.II(0) {}
                    xmlSerEvAssignedEntity2.representedOrganization.id(0) = New CDAR2Net.base.II
                    xmlSerEvAssignedEntity2.representedOrganization.id(0).root = "1.3.6.1.4.1.21367.2005.3.100" 'id
                    ' Each additional provider's organisation gets the same fixed id as the
                    ' primary performer's organisation.
                    xmlSerEvAssignedEntity2.representedOrganization.id(0).extension = "0001"

                    Dim addProviderAddress As String

                    addProviderAddress = ""
                    ' The same composition rule as providerOrgText is used. The text stays empty
                    ' when this provider's OrganizationName is empty, even if its street or city
                    ' are set.
                    If provider.Address.OrganizationName <> "" Then
                        addProviderAddress = provider.Address.OrganizationName
                        If provider.Address.Street1 <> "" Then
                            addProviderAddress += ", " + provider.Address.Street1
                        End If
                        If provider.Address.Street2 <> "" Then
                            addProviderAddress += ", " + provider.Address.Street2
                        End If
                        If provider.Address.City <> "" Then
                            addProviderAddress += ", " + provider.Address.City
                        End If
                        If provider.Address.State <> "" Then
                            addProviderAddress += ", " + provider.Address.State
                        End If
                        If provider.Address.PostalCode <> "" Then
                            addProviderAddress += ", " + provider.Address.PostalCode
                        End If
                        If provider.Phone1.Telephone <> "" And provider.Phone1.Telephone <> "__________@" Then
                            addProviderAddress += ", Tel: " + provider.Phone1.Telephone
                        End If
                    End If

                    ' The name gets one text entry even when addProviderAddress is "", mirroring
                    ' the primary performer's organisation.
                    xmlSerEvAssignedEntity2.representedOrganization.name = New CDAR2Net.base.ON(0) {}
                    xmlSerEvAssignedEntity2.representedOrganization.name(0) = New CDAR2Net.base.ON
                    xmlSerEvAssignedEntity2.representedOrganization.name(0).Text = New String(0) {}

                    xmlSerEvAssignedEntity2.representedOrganization.name(0).Text(0) = addProviderAddress
                    xmlSerEvAssignedEntity2.representedOrganization.telecom = New CDAR2Net.base.TEL(0) {}
                    xmlSerEvAssignedEntity2.representedOrganization.telecom(0) = New CDAR2Net.base.TEL
                    xmlSerEvAssignedEntity2.representedOrganization.telecom(0) = xmlOrgTelecom
                    xmlSerEvAssignedEntity2.representedOrganization.addr = New CDAR2Net.base.AD(0) {}
                    xmlSerEvAssignedEntity2.representedOrganization.addr(0) = New CDAR2Net.base.AD
                    xmlSerEvAssignedEntity2.representedOrganization.addr(0) = xmlOrgAddress

                    ' performerIndex runs from 1 to itemCount, which stays within the bound set by
                    ' the ReDim Preserve.
                    doc.documentationOf(0).serviceEvent.performer(performerIndex) = New CDAR2Net.POCD_MT000040Performer1
                    doc.documentationOf(0).serviceEvent.performer(performerIndex).assignedEntity = New CDAR2Net.POCD_MT000040AssignedEntity
                    ' The performer entry is created before its assignedEntity is set, so every
                    ' slot from 1 to itemCount ends up holding a complete performer.
                    doc.documentationOf(0).serviceEvent.performer(performerIndex).assignedEntity = xmlSerEvAssignedEntity2 'assignedEntity

                Next
            End If
        End If


        '------------------------------------
        'componentOf
        '------------------------------------
        Dim xmlComponent1 As POCD_MT000040Component1
        ' componentOf holds the encompassing encounter. It is assembled in locals and attached to
        ' doc only once complete.
        xmlComponent1 = New CDAR2Net.POCD_MT000040Component1
        '------------------------------------
        'encompassingEncounter
        '------------------------------------
        Dim encompassingEncounter As CDAR2Net.POCD_MT000040EncompassingEncounter = New CDAR2Net.POCD_MT000040EncompassingEncounter
        '------------------------------------
        'id
        '------------------------------------
        encompassingEncounter.id = New CDAR2Net.base.II(0) {}
        encompassingEncounter.id(0) = New CDAR2Net.base.II
        encompassingEncounter.id(0).root = "2.16.840.1.113883.4.6" 'id
        ' The encounter id takes VisitId from the encounter data under a fixed root.
        encompassingEncounter.id(0).extension = oEncounterObj.VisitId


        Dim xmlComponent1EncounterEffectiveTime As CDAR2Net.base.IVL_TS = New CDAR2Net.base.IVL_TS
        ' This second interval is built separately from the service event's. Low and high are
        ' filled from the same StartDt and EndDt texts, and parsed again here.
        xmlComponent1EncounterEffectiveTime.Items = New CDAR2Net.base.QTY(1) {}
        xmlComponent1EncounterEffectiveTime.Items(0) = New CDAR2Net.base.IVXB_TS
        ' The same precondition applies: StartDt must not be Nothing. A blank value leaves the low
        ' bound without a value but with inclusive set.
        If StartDt.Trim <> "" Then
            DirectCast(xmlComponent1EncounterEffectiveTime.Items(0), CDAR2Net.base.TS).value = CDate(StartDt).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
        End If

        DirectCast(xmlComponent1EncounterEffectiveTime.Items(0), CDAR2Net.base.IVXB_TS).inclusive = True
        xmlComponent1EncounterEffectiveTime.Items(1) = New CDAR2Net.base.IVXB_TS
        ' Unlike the service event's interval, the high bound here never gets inclusive set, and
        ' the interval has no single value.
        If EndDt.Trim <> "" Then
            DirectCast(xmlComponent1EncounterEffectiveTime.Items(1), CDAR2Net.base.TS).value = CDate(EndDt).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
        End If
        ' The tags are again low at index 0 and high at index 1, so they must stay aligned with
        ' Items.
        xmlComponent1EncounterEffectiveTime.ItemsElementName = New CDAR2Net.base.ItemsChoiceType2(1) {}
        xmlComponent1EncounterEffectiveTime.ItemsElementName(0) = New CDAR2Net.base.ItemsChoiceType2
        xmlComponent1EncounterEffectiveTime.ItemsElementName(0) = CDAR2Net.base.ItemsChoiceType2.low
        xmlComponent1EncounterEffectiveTime.ItemsElementName(1) = New CDAR2Net.base.ItemsChoiceType2
        xmlComponent1EncounterEffectiveTime.ItemsElementName(1) = CDAR2Net.base.ItemsChoiceType2.high

        '------------------------------------------------------------------
        encompassingEncounter.effectiveTime = New CDAR2Net.base.IVL_TS
        ' The locally built interval replaces the newly created one, so the encounter's
        ' effectiveTime is the StartDt to EndDt range built above.
        encompassingEncounter.effectiveTime = xmlComponent1EncounterEffectiveTime
        '------------------------------------
        'responsibleParty
        '------------------------------------
        encompassingEncounter.responsibleParty = New CDAR2Net.POCD_MT000040ResponsibleParty
        '------------------------------------
        'assignedEntity
        '------------------------------------
        encompassingEncounter.responsibleParty.assignedEntity = xmlSerEvAssignedEntity 'assignedEntity
        '------------------------------------
        'encounterParticipant
        '------------------------------------
        encompassingEncounter.encounterParticipant = New CDAR2Net.POCD_MT000040EncounterParticipant(0) {}
        ' The responsible party above and this participant both point at xmlSerEvAssignedEntity.
        ' Any later change to that entity therefore shows up in the performer, the responsible
        ' party and the participant alike.
        encompassingEncounter.encounterParticipant(0) = New CDAR2Net.POCD_MT000040EncounterParticipant
        '------------------------------------
        'typeCode
        '------------------------------------
        encompassingEncounter.encounterParticipant(0).typeCode = New CDAR2Net.x_EncounterParticipant
        ' The participant's type is the ATND value of x_EncounterParticipant.
        encompassingEncounter.encounterParticipant(0).typeCode = CDAR2Net.x_EncounterParticipant.ATND 'typeCode
        '------------------------------------
        'assignedEntity
        '------------------------------------
        encompassingEncounter.encounterParticipant(0).assignedEntity = xmlSerEvAssignedEntity 'assignedEntity
        '------------------------------------
        'location
        '------------------------------------
        encompassingEncounter.location = New CDAR2Net.POCD_MT000040Location
        '------------------------------------
        'healthCareFacility
        '------------------------------------
        encompassingEncounter.location.healthCareFacility = New CDAR2Net.POCD_MT000040HealthCareFacility
        '------------------------------------
        'id
        '------------------------------------
        encompassingEncounter.location.healthCareFacility.id = New CDAR2Net.base.II(0) {}
        encompassingEncounter.location.healthCareFacility.id(0) = New CDAR2Net.base.II

        encompassingEncounter.location.healthCareFacility.id(0).root = "1.3.6.1.4.1.21367.2005.3.100" 'id
        ' The health care facility uses the shared id root with extension "0001", the same as the
        ' performer organisations.
        encompassingEncounter.location.healthCareFacility.id(0).extension = "0001"
        '------------------------------------
        'location
        '------------------------------------
        Dim place As CDAR2Net.POCD_MT000040Place
        place = New CDAR2Net.POCD_MT000040Place

        Dim placeName As String = ""
        ' The place name starts with the raw StartDt text, not reformatted. Example: if StartDt is
        ' S and only OrganizationName O and City C are set, the name is "S, O, C". An empty
        ' StartDt makes it start with ", ".
        placeName = StartDt
        ' Unlike the performer text, this one does not require OrganizationName, ignores the phone
        ' and ignores bProviderInfo, so provider address fields appear here even when other
        ' provider details are left out.
        If oProviderObj.Address.OrganizationName <> "" Then
            placeName += ", " + oProviderObj.Address.OrganizationName
        End If
        If oProviderObj.Address.Street1 <> "" Then
            placeName += ", " + oProviderObj.Address.Street1
        End If
        If oProviderObj.Address.Street2 <> "" Then
            placeName += ", " + oProviderObj.Address.Street2
        End If
        If oProviderObj.Address.City <> "" Then
            placeName += ", " + oProviderObj.Address.City
        End If
        If oProviderObj.Address.State <> "" Then
            placeName += ", " + oProviderObj.Address.State
        End If
        If oProviderObj.Address.PostalCode <> "" Then
            placeName += ", " + oProviderObj.Address.PostalCode
        End If

        place.name = New CDAR2Net.base.EN
        place.name.Text = New String(0) {}
        place.name.Text(0) = placeName
        ' The place name is the only facility detail beyond the fixed id; no address or telecom is
        ' attached to the facility.
        encompassingEncounter.location.healthCareFacility.location = place 'location
        xmlComponent1.encompassingEncounter = encompassingEncounter 'encompassingEncounter
        ' componentOf is set once the encounter is complete; doc.component is set only after the
        ' body below.
        doc.componentOf = xmlComponent1 'componentOf

        '---------------------------------------------------------
        'Structure body start
        '---------------------------------------------------------
        Dim structuredBody As POCD_MT000040StructuredBody
        ' The body's component array is sized from StructuredBody_UpperBound rather than from the
        ' number of sections written here. Any slot this method does not assign, such as 11, stays
        ' Nothing unless one of the Summary routines sets it.
        structuredBody = New CDAR2Net.POCD_MT000040StructuredBody
        ' This method writes indices 0 to 10 and 12 to 14 directly, so StructuredBody_UpperBound
        ' must be at least 14, or those writes throw IndexOutOfRangeException.
        structuredBody.component = New CDAR2Net.POCD_MT000040Component3(StructuredBody_UpperBound) {}
        '------------------------------------------------------------------------------
        'Section - Problems
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(0) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(0).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(0).section.templateId = New CDAR2Net.base.II(3) {}
        ' II(3) allocates four slots, but only index 0 is set here; the others stay Nothing unless
        ' SummaryProblems fills them.
        structuredBody.component(0).section.templateId(0) = New CDAR2Net.base.II
        structuredBody.component(0).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.5.1" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(0).section.code = New CDAR2Net.base.CE
        structuredBody.component(0).section.code.code = "11450-4" 'code
        structuredBody.component(0).section.code.displayName = "PROBLEM LIST"
        structuredBody.component(0).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(0).section.code.codeSystemName = "LOINC"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(0).section.title = New CDAR2Net.base.ST
        structuredBody.component(0).section.title.Text = New String(0) {}
        structuredBody.component(0).section.title.Text(0) = "PROBLEMS"

        ' The Problems routine gets the whole body, not just component(0), plus the administrative
        ' name and the author address and telecom, which equal the organisation values. It runs
        ' only after component(0) and its section exist.
        SummaryProblems(structuredBody, xmlAdminName, xmlAuthorAddress, xmlAuthorTelecom)

        '------------------------------------------------------------------------------
        'Section - Allergies
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(1) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(1).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(1).section.templateId = New CDAR2Net.base.II(0) {}
        ' The Allergies section has a single templateId slot, and it is filled here.
        structuredBody.component(1).section.templateId(0) = New CDAR2Net.base.II
        structuredBody.component(1).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.6.1" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(1).section.code = New CDAR2Net.base.CE
        structuredBody.component(1).section.code.code = "48765-2" 'code
        structuredBody.component(1).section.code.displayName = "ALLERGIES, ADVERSE REACTIONS, ALERTS"
        structuredBody.component(1).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(1).section.code.codeSystemName = "LOINC"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(1).section.title = New CDAR2Net.base.ST
        structuredBody.component(1).section.title.Text = New String(0) {}
        structuredBody.component(1).section.title.Text(0) = "ALLERGIES, ADVERSE REACTIONS, ALERTS"

        ' SummaryAllergies receives only the body, with no author or provider values.
        SummaryAllergies(structuredBody)


        '------------------------------------------------------------------------------
        'Section - Medications
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(2) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(2).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(2).section.templateId = New CDAR2Net.base.II(2) {}
        ' II(2) gives three slots, of which only index 0 is set here.
        structuredBody.component(2).section.templateId(0) = New CDAR2Net.base.II
        structuredBody.component(2).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.1.1" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(2).section.code = New CDAR2Net.base.CE
        structuredBody.component(2).section.code.code = "10160-0" 'code
        structuredBody.component(2).section.code.displayName = "History of medication use"
        structuredBody.component(2).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(2).section.code.codeSystemName = "LOINC"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(2).section.title = New CDAR2Net.base.ST
        structuredBody.component(2).section.title.Text = New String(0) {}
        structuredBody.component(2).section.title.Text(0) = "MEDICATIONS"


        ' This and the later section routines get xmlProviderName (the provider's Name), not
        ' xmlOrgName, which the header organisations use.
        SummaryMedications(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)
        '------------------------------------------------------------------------------
        'Section - Lab results
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(3) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(3).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(3).section.templateId = New CDAR2Net.base.II(3) {}
        structuredBody.component(3).section.templateId(0) = New CDAR2Net.base.II
        ' As with Problems, four templateId slots are allocated and only index 0 is set.
        structuredBody.component(3).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.3.1" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(3).section.code = New CDAR2Net.base.CE
        structuredBody.component(3).section.code.code = "30954-2" 'code
        structuredBody.component(3).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(3).section.code.codeSystemName = "LOINC"
        structuredBody.component(3).section.code.displayName = "STUDIES SUMMARY"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(3).section.title = New CDAR2Net.base.ST
        structuredBody.component(3).section.title.Text = New String(0) {}
        structuredBody.component(3).section.title.Text(0) = "LAB RESULTS"

        ' SummaryTestResults, like SummaryAllergies, receives only the body.
        SummaryTestResults(structuredBody)

        '------------------------------------------------------------------------------
        'Section - Social History
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(4) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(4).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(4).section.templateId = New CDAR2Net.base.II(0) {}
        structuredBody.component(4).section.templateId(0) = New CDAR2Net.base.II
        structuredBody.component(4).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.17" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(4).section.code = New CDAR2Net.base.CE
        structuredBody.component(4).section.code.code = "29762-2" 'code
        structuredBody.component(4).section.code.displayName = "Social History"
        structuredBody.component(4).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(4).section.code.codeSystemName = "LOINC"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(4).section.title = New CDAR2Net.base.ST
        structuredBody.component(4).section.title.Text = New String(0) {}
        structuredBody.component(4).section.title.Text(0) = "SOCIAL HISTORY"


        ' SummarySocialHistory receives only the body, after component(4) has its single
        ' templateId, code and title.
        SummarySocialHistory(structuredBody)

        '------------------------------------------------------------------------------
        'Section - Vital signs
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(5) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(5).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(5).section.templateId = New CDAR2Net.base.II(0) {}
        structuredBody.component(5).section.templateId(0) = New CDAR2Net.base.II
        structuredBody.component(5).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.4.1" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(5).section.code = New CDAR2Net.base.CE
        structuredBody.component(5).section.code.code = "8716-3" 'code
        structuredBody.component(5).section.code.displayName = "Vital Signs"
        structuredBody.component(5).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(5).section.code.codeSystemName = "LOINC"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(5).section.title = New CDAR2Net.base.ST
        structuredBody.component(5).section.title.Text = New String(0) {}
        structuredBody.component(5).section.title.Text(0) = "VITAL SIGNS"


        ' SummaryVitalSigns receives only the body, after component(5) is set up.
        SummaryVitalSigns(structuredBody)

        '------------------------------------------------------------------------------
        'Section - Procedures
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(6) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(6).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(6).section.templateId = New CDAR2Net.base.II(3) {}
        structuredBody.component(6).section.templateId(0) = New CDAR2Net.base.II
        structuredBody.component(6).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.7.1" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(6).section.code = New CDAR2Net.base.CE
        structuredBody.component(6).section.code.code = "47519-4" 'code
        structuredBody.component(6).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(6).section.code.codeSystemName = "LOINC"
        structuredBody.component(6).section.code.displayName = "History of Procedures"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(6).section.title = New CDAR2Net.base.ST
        structuredBody.component(6).section.title.Text = New String(0) {}
        structuredBody.component(6).section.title.Text(0) = "PROCEDURES"

        ' Procedures is the first of the sections built at indices 6 to 10, 12 and 13 that
        ' allocate four templateId slots and set only index 0.
        SummaryProcedures(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)

        '------------------------------------------------------------------------------
        'Section - Immunizations
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(7) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(7).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(7).section.templateId = New CDAR2Net.base.II(3) {}
        structuredBody.component(7).section.templateId(0) = New CDAR2Net.base.II
        structuredBody.component(7).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.2.1" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(7).section.code = New CDAR2Net.base.CE
        structuredBody.component(7).section.code.code = "11369-6" 'code
        structuredBody.component(7).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(7).section.code.codeSystemName = "LOINC"
        structuredBody.component(7).section.code.displayName = "History of Immunizations"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(7).section.title = New CDAR2Net.base.ST
        structuredBody.component(7).section.title.Text = New String(0) {}
        structuredBody.component(7).section.title.Text(0) = "IMMUNIZATIONS"

        ' Immunizations is handed the same admin name, provider name, organisation address and
        ' telecom as Procedures.
        SummaryImmunizations(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)

        '------------------------------------------------------------------------------
        'Section - Functional and cognitive status
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(8) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(8).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(8).section.templateId = New CDAR2Net.base.II(3) {}
        structuredBody.component(8).section.templateId(0) = New CDAR2Net.base.II
        structuredBody.component(8).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.14" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(8).section.code = New CDAR2Net.base.CE
        structuredBody.component(8).section.code.code = "47420-5" 'code
        structuredBody.component(8).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(8).section.code.codeSystemName = "LOINC"
        structuredBody.component(8).section.code.displayName = "Functional Status"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(8).section.title = New CDAR2Net.base.ST
        structuredBody.component(8).section.title.Text = New String(0) {}
        structuredBody.component(8).section.title.Text(0) = "FUNCTIONAL AND COGNITIVE STATUS"

        ' Functional and cognitive status uses component(8) and the same four shared values.
        SummaryFunctionalCognitiveStatus(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)

        '------------------------------------------------------------------------------
        'Section - Encounters
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(9) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(9).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(9).section.templateId = New CDAR2Net.base.II(3) {}
        structuredBody.component(9).section.templateId(0) = New CDAR2Net.base.II
        structuredBody.component(9).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.22.1" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(9).section.code = New CDAR2Net.base.CE
        structuredBody.component(9).section.code.code = "46240-8" 'code
        structuredBody.component(9).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(9).section.code.codeSystemName = "LOINC"
        structuredBody.component(9).section.code.displayName = "History of Encounters"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(9).section.title = New CDAR2Net.base.ST
        structuredBody.component(9).section.title.Text = New String(0) {}
        structuredBody.component(9).section.title.Text(0) = "ENCOUNTERS DIAGNOSIS"


        ' The section code's display is "History of Encounters", while its title reads "ENCOUNTERS
        ' DIAGNOSIS".
        SummaryEncountersDiagnosis(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)

        '------------------------------------------------------------------------------
        'Section with Care Plan, Future Appointments, Future Test, Diagnostic Pending and Referrals
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(10) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(10).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(10).section.templateId = New CDAR2Net.base.II(3) {}
        structuredBody.component(10).section.templateId(0) = New CDAR2Net.base.II
        ' Only this one section, at component(10), is built here for care plans, future
        ' appointments, future tests, pending diagnostics and referrals together.
        structuredBody.component(10).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.10" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(10).section.code = New CDAR2Net.base.CE
        structuredBody.component(10).section.code.code = "18776-5" 'code
        structuredBody.component(10).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(10).section.code.codeSystemName = "LOINC"
        structuredBody.component(10).section.code.displayName = "Treatment Plan"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(10).section.title = New CDAR2Net.base.ST
        structuredBody.component(10).section.title.Text = New String(0) {}
        structuredBody.component(10).section.title.Text(0) = "PLAN OF CARE"

        ' Five routines run in a row after component(10) is built, each receiving the whole body
        ' and the same four shared values. No other component is built between them.
        SummaryCarePlans(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)
        SummaryFutureAppointments(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)
        SummaryFutureTests(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)
        SummaryDiagnosticTestsPending(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)
        SummaryReferrals(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)

        '------------------------------------------------------------------------------
        'Section - Instructions
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(12) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(12).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(12).section.templateId = New CDAR2Net.base.II(3) {}
        ' Index 11 is skipped: the Instructions section goes to component(12), and nothing in this
        ' method assigns component(11).
        structuredBody.component(12).section.templateId(0) = New CDAR2Net.base.II
        structuredBody.component(12).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.45" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(12).section.code = New CDAR2Net.base.CE
        structuredBody.component(12).section.code.code = "69730-0" 'code
        structuredBody.component(12).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(12).section.code.codeSystemName = "LOINC"
        structuredBody.component(12).section.code.displayName = "Instructions"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(12).section.title = New CDAR2Net.base.ST
        structuredBody.component(12).section.title.Text = New String(0) {}
        structuredBody.component(12).section.title.Text(0) = "INSTRUCTIONS"

        ' The Instructions routine runs once component(12) has its templateId, code and title.
        SummaryInstuctions(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)


        ' SummaryRecommendedAids is called with the same values straight after Instructions, and
        ' no component of its own is built for it here.
        SummaryRecommendedAids(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)

        '------------------------------------------------------------------------------
        'Section - Reason for visit
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(13) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(13).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(13).section.templateId = New CDAR2Net.base.II(3) {}
        structuredBody.component(13).section.templateId(0) = New CDAR2Net.base.II
        ' The Reason for visit section goes to component(13), with four templateId slots of which
        ' only index 0 is set.
        structuredBody.component(13).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.12" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(13).section.code = New CDAR2Net.base.CE
        structuredBody.component(13).section.code.code = "29299-5" 'code
        structuredBody.component(13).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(13).section.code.codeSystemName = "LOINC"
        structuredBody.component(13).section.code.displayName = "REASON FOR VISIT"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(13).section.title = New CDAR2Net.base.ST
        structuredBody.component(13).section.title.Text = New String(0) {}
        structuredBody.component(13).section.title.Text(0) = "REASON FOR VISIT"


        ' The visit-reason routine receives the body and the same four shared values.
        SummaryVisitReason(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)

        '------------------------------------------------------------------------------
        'Section - MEDICATIONS ADMINISTERED
        '------------------------------------------------------------------------------
        '------------------------------------
        'component
        '------------------------------------
        structuredBody.component(14) = New CDAR2Net.POCD_MT000040Component3
        '------------------------------------
        'section
        '------------------------------------
        structuredBody.component(14).section = New CDAR2Net.POCD_MT000040Section
        '------------------------------------
        'templateId
        '------------------------------------
        structuredBody.component(14).section.templateId = New CDAR2Net.base.II(0) {}
        ' The last section, at index 14, has a single templateId slot. It is the highest index
        ' this method writes, which sets the minimum value for StructuredBody_UpperBound.
        structuredBody.component(14).section.templateId(0) = New CDAR2Net.base.II
        structuredBody.component(14).section.templateId(0).root = "2.16.840.1.113883.10.20.22.2.38" 'templateId
        '------------------------------------
        'code
        '------------------------------------
        structuredBody.component(14).section.code = New CDAR2Net.base.CE
        structuredBody.component(14).section.code.code = "29549-3" 'code
        structuredBody.component(14).section.code.displayName = "Medications Administered"
        structuredBody.component(14).section.code.codeSystem = "2.16.840.1.113883.6.1"
        structuredBody.component(14).section.code.codeSystemName = "LOINC"
        '------------------------------------
        'title
        '------------------------------------
        structuredBody.component(14).section.title = New CDAR2Net.base.ST
        structuredBody.component(14).section.title.Text = New String(0) {}
        structuredBody.component(14).section.title.Text(0) = "MEDICATIONS ADMINISTERED"

        ' The administered-medications routine is the last Summary call; after it returns, the
        ' body holds every section built here.
        SummaryAdministeredMedications(structuredBody, xmlAdminName, xmlProviderName, xmlOrgAddress, xmlOrgTelecom)

        ' The body is attached to doc only at the end, so a failure in any section routine leaves
        ' doc without a component while the header is already set.
        doc.component = New CDAR2Net.POCD_MT000040Component2
        doc.component.Item = structuredBody

    End Sub
End Class
