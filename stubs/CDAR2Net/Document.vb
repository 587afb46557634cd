' Stands in for the HL7 CDA R2 class library (POCD_MT000040 document classes, namespace CDAR2Net)
' that the CCDA class builds its documents from. Only the classes and members the CCDA files use,
' written from those callers, with XmlSerializer attributes for CDA R2 XML in the namespace
' urn:hl7-org:v3 (child elements in the order the CDA R2 schema gives them).
Imports System.Xml.Serialization
Imports CDAR2Net.base

Namespace CDAR2Net

    <XmlType([Namespace]:="urn:hl7-org:v3"), XmlRoot("ClinicalDocument", [Namespace]:="urn:hl7-org:v3", IsNullable:=False)>
    Public Class POCD_MT000040ClinicalDocument
        <XmlElement("realmCode")> Public realmCode As CS()
        <XmlElement("typeId")> Public typeId As POCD_MT000040InfrastructureRoottypeId
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("id")> Public id As II
        <XmlElement("code")> Public code As CE
        <XmlElement("title")> Public title As ST
        <XmlElement("effectiveTime")> Public effectiveTime As TS
        <XmlElement("confidentialityCode")> Public confidentialityCode As CE
        <XmlElement("languageCode")> Public languageCode As CS
        <XmlElement("recordTarget")> Public recordTarget As POCD_MT000040RecordTarget()
        <XmlElement("author")> Public author As POCD_MT000040Author()
        <XmlElement("informant")> Public informant As POCD_MT000040Informant12()
        <XmlElement("custodian")> Public custodian As POCD_MT000040Custodian
        <XmlElement("legalAuthenticator")> Public legalAuthenticator As POCD_MT000040LegalAuthenticator
        <XmlElement("documentationOf")> Public documentationOf As POCD_MT000040DocumentationOf()
        <XmlElement("componentOf")> Public componentOf As POCD_MT000040Component1
        <XmlElement("component")> Public component As POCD_MT000040Component2
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040InfrastructureRoottypeId
        Inherits II
    End Class

    '--- header ----------------------------------------------------------------------------------

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040RecordTarget
        <XmlElement("patientRole")> Public patientRole As POCD_MT000040PatientRole
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040PatientRole
        <XmlElement("id")> Public id As II()
        <XmlElement("addr")> Public addr As AD()
        <XmlElement("telecom")> Public telecom As TEL()
        <XmlElement("patient")> Public patient As POCD_MT000040Patient
        <XmlElement("providerOrganization")> Public providerOrganization As POCD_MT000040Organization
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Patient
        <XmlElement("name")> Public name As PN()
        <XmlElement("administrativeGenderCode")> Public administrativeGenderCode As CE
        <XmlElement("birthTime")> Public birthTime As TS
        <XmlElement("raceCode")> Public raceCode As CE
        <XmlElement("ethnicGroupCode")> Public ethnicGroupCode As CE
        <XmlElement("languageCommunication")> Public languageCommunication As POCD_MT000040LanguageCommunication()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040LanguageCommunication
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("languageCode")> Public languageCode As CS
        <XmlElement("preferenceInd")> Public preferenceInd As BL
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Organization
        <XmlElement("id")> Public id As II()
        <XmlElement("name")> Public name As [ON]()
        <XmlElement("telecom")> Public telecom As TEL()
        <XmlElement("addr")> Public addr As AD()
        <XmlAttribute()> Public nullFlavor As String
        <XmlAttribute()> Public classCode As String
        <XmlAttribute()> Public determinerCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Author
        <XmlElement("time")> Public time As TS
        <XmlElement("assignedAuthor")> Public assignedAuthor As POCD_MT000040AssignedAuthor
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040AssignedAuthor
        <XmlElement("id")> Public id As II()
        <XmlElement("addr")> Public addr As AD()
        <XmlElement("telecom")> Public telecom As TEL()
        <XmlElement("assignedPerson", GetType(POCD_MT000040Person))> Public Item As Object
        <XmlElement("representedOrganization")> Public representedOrganization As POCD_MT000040Organization
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Person
        <XmlElement("name")> Public name As PN()
        <XmlAttribute()> Public classCode As String
        <XmlAttribute()> Public determinerCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Informant12
        <XmlElement("assignedEntity", GetType(POCD_MT000040AssignedEntity))> Public Item As Object
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040AssignedEntity
        <XmlElement("id")> Public id As II()
        <XmlElement("addr")> Public addr As AD()
        <XmlElement("telecom")> Public telecom As TEL()
        <XmlElement("assignedPerson")> Public assignedPerson As POCD_MT000040Person
        <XmlElement("representedOrganization")> Public representedOrganization As POCD_MT000040Organization
        <XmlAttribute()> Public nullFlavor As String
        <XmlAttribute()> Public classCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Custodian
        <XmlElement("assignedCustodian")> Public assignedCustodian As POCD_MT000040AssignedCustodian
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040AssignedCustodian
        <XmlElement("representedCustodianOrganization")> Public representedCustodianOrganization As POCD_MT000040CustodianOrganization
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040CustodianOrganization
        <XmlElement("id")> Public id As II()
        <XmlElement("name")> Public name As [ON]
        <XmlElement("telecom")> Public telecom As TEL
        <XmlElement("addr")> Public addr As AD
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040LegalAuthenticator
        <XmlElement("time")> Public time As TS
        <XmlElement("signatureCode")> Public signatureCode As CS
        <XmlElement("assignedEntity")> Public assignedEntity As POCD_MT000040AssignedEntity
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040DocumentationOf
        <XmlElement("serviceEvent")> Public serviceEvent As POCD_MT000040ServiceEvent
        <XmlAttribute()> Public typeCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040ServiceEvent
        <XmlElement("effectiveTime")> Public effectiveTime As IVL_TS
        <XmlElement("performer")> Public performer As POCD_MT000040Performer1()
        <XmlAttribute()> Public classCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Performer1
        <XmlElement("functionCode")> Public functionCode As CE
        <XmlElement("assignedEntity")> Public assignedEntity As POCD_MT000040AssignedEntity
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Component1
        <XmlElement("encompassingEncounter")> Public encompassingEncounter As POCD_MT000040EncompassingEncounter
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040EncompassingEncounter
        <XmlElement("id")> Public id As II()
        <XmlElement("effectiveTime")> Public effectiveTime As IVL_TS
        <XmlElement("responsibleParty")> Public responsibleParty As POCD_MT000040ResponsibleParty
        <XmlElement("encounterParticipant")> Public encounterParticipant As POCD_MT000040EncounterParticipant()
        <XmlElement("location")> Public location As POCD_MT000040Location
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040ResponsibleParty
        <XmlElement("assignedEntity")> Public assignedEntity As POCD_MT000040AssignedEntity
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040EncounterParticipant
        <XmlElement("assignedEntity")> Public assignedEntity As POCD_MT000040AssignedEntity
        <XmlAttribute()> Public typeCode As x_EncounterParticipant
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Location
        <XmlElement("healthCareFacility")> Public healthCareFacility As POCD_MT000040HealthCareFacility
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040HealthCareFacility
        <XmlElement("id")> Public id As II()
        <XmlElement("location")> Public location As POCD_MT000040Place
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Place
        <XmlElement("name")> Public name As EN
    End Class

    '--- body --------------------------------------------------------------------------------------

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Component2
        <XmlElement("structuredBody", GetType(POCD_MT000040StructuredBody))> Public Item As Object
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040StructuredBody
        <XmlElement("component")> Public component As POCD_MT000040Component3()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Component3
        <XmlElement("section")> Public section As POCD_MT000040Section
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Section
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("code")> Public code As CE
        <XmlElement("title")> Public title As ST
        <XmlElement("text")> Public text As StrucDocText
        <XmlElement("entry")> Public entry As POCD_MT000040Entry()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Entry
        <XmlElement("act", GetType(POCD_MT000040Act)),
         XmlElement("encounter", GetType(POCD_MT000040Encounter)),
         XmlElement("observation", GetType(POCD_MT000040Observation)),
         XmlElement("organizer", GetType(POCD_MT000040Organizer)),
         XmlElement("procedure", GetType(POCD_MT000040Procedure)),
         XmlElement("substanceAdministration", GetType(POCD_MT000040SubstanceAdministration))>
        Public Item As Object
        <XmlAttribute()> Public typeCode As x_ActRelationshipEntry
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040EntryRelationship
        <XmlElement("act", GetType(POCD_MT000040Act)),
         XmlElement("encounter", GetType(POCD_MT000040Encounter)),
         XmlElement("observation", GetType(POCD_MT000040Observation)),
         XmlElement("supply", GetType(POCD_MT000040Supply))>
        Public Item As Object
        <XmlAttribute()> Public typeCode As x_ActRelationshipEntryRelationship
        ''' <summary>
        ''' The CDA R2 schema makes inversionInd optional. This stub has no inversionIndSpecified
        ''' field, so XmlSerializer writes the attribute on every entryRelationship, and writes it
        ''' as "false" when the caller never sets it.
        ''' </summary>
        <XmlAttribute()> Public inversionInd As Boolean
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Act
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("id")> Public id As II()
        <XmlElement("code")> Public code As CD
        <XmlElement("text")> Public text As ED
        <XmlElement("statusCode")> Public statusCode As CS
        <XmlElement("effectiveTime")> Public effectiveTime As IVL_TS
        <XmlElement("entryRelationship")> Public entryRelationship As POCD_MT000040EntryRelationship()
        <XmlElement("reference")> Public reference As POCD_MT000040Reference()
        <XmlAttribute()> Public classCode As x_ActClassDocumentEntryAct
        <XmlAttribute()> Public moodCode As x_DocumentActMood
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Reference
        <XmlElement("externalDocument", GetType(POCD_MT000040ExternalDocument))> Public Item As Object
        <XmlAttribute()> Public typeCode As x_ActRelationshipExternalReference
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040ExternalDocument
        <XmlElement("id")> Public id As II()
        <XmlElement("text")> Public text As ED
        <XmlAttribute()> Public classCode As String
        <XmlAttribute()> Public moodCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Observation
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("id")> Public id As II()
        <XmlElement("code")> Public code As CD
        <XmlElement("text")> Public text As ED
        <XmlElement("statusCode")> Public statusCode As CS
        <XmlElement("effectiveTime")> Public effectiveTime As IVL_TS
        <XmlElement("value")> Public value As ANY()
        <XmlElement("interpretationCode")> Public interpretationCode As CE()
        <XmlElement("informant")> Public informant As POCD_MT000040Informant12()
        <XmlElement("participant")> Public participant As POCD_MT000040Participant2()
        <XmlElement("entryRelationship")> Public entryRelationship As POCD_MT000040EntryRelationship()
        <XmlElement("referenceRange")> Public referenceRange As POCD_MT000040ReferenceRange()
        <XmlAttribute()> Public nullFlavor As String
        <XmlAttribute()> Public classCode As String
        <XmlAttribute()> Public moodCode As x_ActMoodDocumentObservation
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040ReferenceRange
        <XmlElement("observationRange")> Public observationRange As POCD_MT000040ObservationRange
        <XmlAttribute()> Public typeCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040ObservationRange
        <XmlElement("text")> Public text As ED
        <XmlAttribute()> Public moodCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Participant2
        <XmlElement("participantRole")> Public participantRole As POCD_MT000040ParticipantRole
        <XmlAttribute()> Public typeCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040ParticipantRole
        <XmlElement("playingEntity", GetType(POCD_MT000040PlayingEntity))> Public Item As Object
        <XmlAttribute()> Public classCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040PlayingEntity
        <XmlElement("code")> Public code As CE
        <XmlAttribute()> Public classCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Organizer
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("id")> Public id As II()
        <XmlElement("code")> Public code As CD
        <XmlElement("statusCode")> Public statusCode As CS
        <XmlElement("effectiveTime")> Public effectiveTime As IVL_TS
        <XmlElement("component")> Public component As POCD_MT000040Component4()
        <XmlAttribute()> Public classCode As x_ActClassDocumentEntryOrganizer
        <XmlAttribute()> Public moodCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Component4
        <XmlElement("observation", GetType(POCD_MT000040Observation))> Public Item As Object
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Encounter
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("id")> Public id As II()
        <XmlElement("code")> Public code As CD
        <XmlElement("text")> Public text As ED
        <XmlElement("effectiveTime")> Public effectiveTime As IVL_TS
        <XmlElement("performer")> Public performer As POCD_MT000040Performer2()
        <XmlElement("entryRelationship")> Public entryRelationship As POCD_MT000040EntryRelationship()
        <XmlAttribute()> Public classCode As String
        <XmlAttribute()> Public moodCode As x_DocumentEncounterMood
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Performer2
        <XmlElement("assignedEntity")> Public assignedEntity As POCD_MT000040AssignedEntity
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Procedure
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("id")> Public id As II()
        <XmlElement("code")> Public code As CD
        <XmlElement("text")> Public text As ED
        <XmlElement("statusCode")> Public statusCode As CS
        <XmlElement("effectiveTime")> Public effectiveTime As IVL_TS
        <XmlElement("performer")> Public performer As POCD_MT000040Performer2()
        <XmlAttribute()> Public classCode As String
        <XmlAttribute()> Public moodCode As x_DocumentProcedureMood
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040SubstanceAdministration
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("id")> Public id As II()
        <XmlElement("statusCode")> Public statusCode As CS
        <XmlElement("effectiveTime")> Public effectiveTime As SXCM_TS()
        <XmlElement("routeCode")> Public routeCode As CE
        <XmlElement("doseQuantity")> Public doseQuantity As IVL_PQ
        <XmlElement("consumable")> Public consumable As POCD_MT000040Consumable
        <XmlElement("informant")> Public informant As POCD_MT000040Informant12()
        <XmlElement("entryRelationship")> Public entryRelationship As POCD_MT000040EntryRelationship()
        <XmlElement("precondition")> Public precondition As POCD_MT000040Precondition()
        <XmlAttribute()> Public nullFlavor As String
        <XmlAttribute()> Public classCode As String
        <XmlAttribute()> Public moodCode As x_DocumentSubstanceMood
        <XmlAttribute()> Public negationInd As Boolean
        <XmlIgnore()> Public negationIndSpecified As Boolean
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Consumable
        <XmlElement("manufacturedProduct")> Public manufacturedProduct As POCD_MT000040ManufacturedProduct
        <XmlAttribute()> Public typeCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040ManufacturedProduct
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("manufacturedMaterial", GetType(POCD_MT000040Material))> Public Item As Object
        <XmlAttribute()> Public classCode As RoleClassManufacturedProduct
        <XmlIgnore()> Public classCodeSpecified As Boolean
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Material
        <XmlElement("code")> Public code As CE
        <XmlElement("name")> Public name As EN
        <XmlAttribute()> Public classCode As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Supply
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("id")> Public id As II()
        <XmlAttribute()> Public classCode As ActClassSupply
        <XmlAttribute()> Public moodCode As x_DocumentSubstanceMood
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Precondition
        <XmlElement("templateId")> Public templateId As II()
        <XmlElement("criterion")> Public criterion As POCD_MT000040Criterion
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class POCD_MT000040Criterion
        <XmlElement("code")> Public code As CD
        <XmlElement("value")> Public value As ANY
    End Class

End Namespace
