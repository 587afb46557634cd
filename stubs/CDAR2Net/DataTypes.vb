' Stands in for the HL7 CDA R2 class library (data types, namespace CDAR2Net.base) that the CCDA
' class builds its documents from. Only the types and members the CCDA files use, written from
' those callers, with XmlSerializer attributes for CDA R2 XML in the namespace urn:hl7-org:v3.
Imports System.Xml.Serialization

Namespace CDAR2Net.base

    <XmlType([Namespace]:="urn:hl7-org:v3"),
     XmlInclude(GetType(CD)), XmlInclude(GetType(CE)), XmlInclude(GetType(CS)),
     XmlInclude(GetType(PQ)), XmlInclude(GetType(IVL_PQ)),
     XmlInclude(GetType(TS)), XmlInclude(GetType(IVXB_TS)), XmlInclude(GetType(SXCM_TS)), XmlInclude(GetType(IVL_TS)),
     XmlInclude(GetType(ED)), XmlInclude(GetType(ST)), XmlInclude(GetType(BL)), XmlInclude(GetType(II)), XmlInclude(GetType(TEL))>
    Public MustInherit Class ANY
        <XmlAttribute()> Public nullFlavor As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public MustInherit Class BIN
        Inherits ANY
        <XmlText()> Public Text As String()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class ED
        Inherits BIN
        <XmlElement("reference")> Public reference As TEL
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class ST
        Inherits ED
    End Class

    ' Name parts: the element name follows the subclass (see EN.Items).
    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class ENXP
        Inherits ST
        <XmlAttribute()> Public qualifier As String()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class enprefix
        Inherits ENXP
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class enfamily
        Inherits ENXP
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class engiven
        Inherits ENXP
    End Class

    ' Address parts: the element name follows the subclass (see AD.Items).
    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class ADXP
        Inherits ST
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class adxpstreetAddressLine
        Inherits ADXP
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class adxpcity
        Inherits ADXP
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class adxpstate
        Inherits ADXP
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class adxppostalCode
        Inherits ADXP
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class adxpcountry
        Inherits ADXP
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class EN
        Inherits ANY
        <XmlElement("prefix", GetType(enprefix)),
         XmlElement("family", GetType(enfamily)),
         XmlElement("given", GetType(engiven))>
        Public Items As ENXP()
        <XmlText()> Public Text As String()
        <XmlAttribute()> Public use As String()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class PN
        Inherits EN
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class [ON]
        Inherits EN
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class AD
        Inherits ANY
        <XmlElement("streetAddressLine", GetType(adxpstreetAddressLine)),
         XmlElement("city", GetType(adxpcity)),
         XmlElement("state", GetType(adxpstate)),
         XmlElement("postalCode", GetType(adxppostalCode)),
         XmlElement("country", GetType(adxpcountry))>
        Public Items As ADXP()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class TEL
        Inherits ANY
        <XmlAttribute()> Public value As String
        <XmlAttribute()> Public use As String()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class II
        Inherits ANY
        <XmlAttribute()> Public root As String
        <XmlAttribute()> Public extension As String
        <XmlAttribute()> Public assigningAuthorityName As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class CD
        Inherits ANY
        <XmlElement("originalText")> Public originalText As ED
        <XmlAttribute()> Public code As String
        <XmlAttribute()> Public codeSystem As String
        <XmlAttribute()> Public codeSystemName As String
        <XmlAttribute()> Public codeSystemVersion As String
        <XmlAttribute()> Public displayName As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class CE
        Inherits CD
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class CS
        Inherits CE
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class BL
        Inherits ANY
        <XmlAttribute()> Public value As Boolean
        <XmlIgnore()> Public valueSpecified As Boolean
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public MustInherit Class QTY
        Inherits ANY
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class TS
        Inherits QTY
        <XmlAttribute()> Public value As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class SXCM_TS
        Inherits TS
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class IVXB_TS
        Inherits TS
        ''' <summary>
        ''' In the CDA R2 schema the inclusive attribute defaults to true. This stub has no default
        ''' and no inclusiveSpecified field, so XmlSerializer writes inclusive on every low or high
        ''' bound, and writes it as "false" whenever the caller leaves it unset.
        ''' </summary>
        <XmlAttribute()> Public inclusive As Boolean
    End Class

    ' Interval of time: Items(i) is written as the element ItemsElementName(i) names.
    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class IVL_TS
        Inherits SXCM_TS
        <XmlElement("low", GetType(IVXB_TS)),
         XmlElement("high", GetType(IVXB_TS)),
         XmlElement("center", GetType(TS)),
         XmlChoiceIdentifier("ItemsElementName")>
        Public Items As QTY()
        <XmlIgnore()> Public ItemsElementName As ItemsChoiceType2()
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3", IncludeInSchema:=False)>
    Public Enum ItemsChoiceType2
        low
        high
        center
    End Enum

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class PQ
        Inherits QTY
        <XmlAttribute()> Public value As String
        <XmlAttribute()> Public unit As String
    End Class

    <XmlType([Namespace]:="urn:hl7-org:v3")>
    Public Class IVL_PQ
        Inherits PQ
    End Class

End Namespace
