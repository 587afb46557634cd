' Stands in for the HL7 CDA R2 class library (section narrative block StrucDoc* and the vocabulary
' enums, namespace CDAR2Net) that the CCDA class builds its documents from. Only the types and
' members the CCDA files use, written from those callers, with XmlSerializer attributes for CDA R2
' XML in the namespace urn:hl7-org:v3; enum values are written by name.
Imports System.Xml.Serialization

Namespace CDAR2Net

    '--- narrative block ---------------------------------------------------------------------------

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class StrucDocText
        ''' <summary>
        ''' The stub maps only a table child. The CDA R2 text block also allows paragraph, list,
        ''' content and other elements, so XmlSerializer will not write any other object placed in
        ''' Items.
        ''' </summary>
        <XmlElement("table", GetType(StrucDocTable))> Public Items As Object()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class StrucDocTable
        <XmlElement("caption")> Public caption As StrucDocCaption
        <XmlElement("thead")> Public thead As StrucDocThead
        <XmlElement("tbody")> Public tbody As StrucDocTbody()
        <XmlAttribute()> Public border As String
        <XmlAttribute()> Public width As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class StrucDocCaption
        <XmlText()> Public Text As String()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class StrucDocThead
        <XmlElement("tr")> Public tr As StrucDocTr()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class StrucDocTbody
        <XmlElement("tr")> Public tr As StrucDocTr()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class StrucDocTr
        <XmlElement("th", GetType(StrucDocTh)),
         XmlElement("td", GetType(StrucDocTd))>
        Public Items As Object()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class StrucDocTh
        <XmlText()> Public Text As String()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class StrucDocTd
        <XmlAttribute("ID")> Public ID As String
        <XmlText()> Public Text As String()
    End Class

    '--- vocabulary ----------------------------------------------------------------------------------

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum x_ActClassDocumentEntryAct
        ''' <summary>
        ''' The stub holds only ACT. The CDA R2 vocabulary for this type lists more act classes,
        ''' which cannot be set or written here.
        ''' </summary>
        ACT
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum x_ActClassDocumentEntryOrganizer
        BATTERY
        CLUSTER
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum x_ActMoodDocumentObservation
        APT
        EVN
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum x_ActRelationshipEntry
        COMP
        DRIV
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum x_ActRelationshipEntryRelationship
        MFST
        REFR
        RSON
        SUBJ
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum x_ActRelationshipExternalReference
        REFR
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum x_DocumentActMood
        EVN
        INT
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum x_DocumentEncounterMood
        ARQ
        INT
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum x_DocumentProcedureMood
        EVN
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum x_DocumentSubstanceMood
        EVN
        INT
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum x_EncounterParticipant
        ATND
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum ActClassSupply
        SPLY
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Enum RoleClassManufacturedProduct
        MANU
    End Enum

End Namespace
