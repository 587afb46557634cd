' Fills the procedures, immunizations and functional or cognitive status sections of a CDA
' structured body, held in components 6, 7 and 8, from collections and flags kept elsewhere in the
' class. Each method follows the same path: it builds a narrative table, copies every source item
' into one row of a two-dimensional string array, renders only some of those columns as cells, and
' then walks the same rows again to build one coded entry per row. Each narrative row's first cell
' carries an ID that the matching entry points back to with a "#" reference, so table row i and
' entry i must stay aligned. When a collection is empty, a single placeholder row is made and most
' coded fields in its entry get nullFlavor NI instead of data. The caller must already have
' created these components and their sections, because the methods write straight into them.
Imports System.Runtime.InteropServices
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.Xml.XPath

Partial Public Class CCDA


    ''' <summary>
    ''' Writes the procedures narrative and entries into component 6 from aProcedures. Each row
    ''' becomes a procedure act with a low-only effective time and a performer taken from the
    ''' provider parameters, or from NI placeholders when the list is empty. adminPersonName becomes
    ''' the performer's person name.
    ''' </summary>
    Private Sub SummaryProcedures(ByRef structureBody As POCD_MT000040StructuredBody,
                                  ByRef adminPersonName As PN,
                                  ByRef providerName As [ON],
                                  ByRef providerAddress As AD,
                                  ByRef providerTelephone As TEL)
        Dim procedure As ProcedureObjStruct
        ' Stays False unless aProcedures is empty; it then steers every NI branch in the entry
        ' loop.
        Dim unknown As Boolean

        Dim sHeaderDescription As New StrucDocTh
        sHeaderDescription.Text = New String(0) {}
        sHeaderDescription.Text(0) = "Description"

        Dim sHeaderDate As New StrucDocTh
        sHeaderDate.Text = New String(0) {}
        sHeaderDate.Text(0) = "Date"

        ' The header has two cells, matching the only two content columns (0 and 1) that reach the
        ' table body.
        Dim sTable As New StrucDocTable
        sTable.border = "1"
        sTable.width = "600"
        sTable.thead = New StrucDocThead
        sTable.thead.tr = New StrucDocTr(0) {}
        sTable.thead.tr(0) = New StrucDocTr
        sTable.thead.tr(0).Items = New Object(1) {}
        sTable.thead.tr(0).Items(0) = sHeaderDescription
        sTable.thead.tr(0).Items(1) = sHeaderDate


        ' aContent gets one row per procedure, or exactly one row when there are none, because a
        ' VB array bound of intRow gives intRow + 1 rows. For example, 3 procedures give intRow 2
        ' and a 3-by-7 array. Columns 0 and 1 are the visible text, and columns 2 to 6 hold the
        ' raw parts for the coded entry.
        Dim intRow As Integer = 0
        Dim i As Integer = 0
        If aProcedures.Count > 0 Then intRow = aProcedures.Count - 1
        Dim aContent(intRow, 6) As String
        If aProcedures.Count > 0 Then
            ' Rows are filled in enumeration order with i counting up from 0, which relies on
            ' aContent having exactly Count rows.
            For Each procedure In aProcedures
                ' Description D, code system name S and code C become the visible text "D [S: C]".
                aContent(i, 0) = procedure.Description & " [" & procedure.CodeSystemName & ": " & procedure.Code & "]"
                aContent(i, 1) = procedure.StartDate
                aContent(i, 2) = procedure.Description
                aContent(i, 3) = procedure.Code
                aContent(i, 4) = procedure.CodeSystem
                aContent(i, 5) = procedure.CodeSystemName
                aContent(i, 6) = procedure.CodeSystemVersion
                i += 1
            Next
        Else
            ' The placeholder row leaves columns 1 to 6 as Nothing. The unknown flag keeps the
            ' entry loop from reading them as dates or codes.
            unknown = True
            aContent(i, 0) = "No Known Procedures"
            ' With bProcedures False the placeholder text is blanked, so the section still gets
            ' one empty row and one NI entry.
            If Not bProcedures Then
                aContent(i, 0) = ""
            End If
            i += 1
        End If

        ' Each row gets its own tbody holding a single tr, rather than one tbody with many rows.
        sTable.tbody = New StrucDocTbody(aContent.GetLength(0) - 1) {}
        For i = 0 To aContent.GetLength(0) - 1
            sTable.tbody(i) = New StrucDocTbody
            sTable.tbody(i).tr = New StrucDocTr(0) {}
            Dim sTd(aContent.GetLength(1) - 1) As StrucDocTd

            sTable.tbody(i).tr(0) = New StrucDocTr
            sTable.tbody(i).tr(0).Items = New Object(aContent.GetLength(1) - 1) {}
            For j As Integer = 0 To aContent.GetLength(1) - 1
                Select Case j
                    ' Columns 2 to 6 feed only the coded entry, so their slots in the row's Items
                    ' array stay Nothing.
                    Case 2, 3, 4, 5, 6
                    Case Else
                        sTd(j) = New StrucDocTd
                        If j = 0 Then
                            ' This ID is the anchor that the entry's text and originalText
                            ' references ("#PROCEDURES_" plus the same i) point to. Renaming one
                            ' side without the other breaks the link.
                            sTd(j).ID = "PROCEDURES_" & i.ToString
                        End If
                        sTd(j).Text = New String(0) {}
                        sTd(j).Text(0) = aContent(i, j)
                        sTable.tbody(i).tr(0).Items(j) = sTd(j)
                End Select
            Next
        Next

        ' Replaces any narrative already in component 6 with this single table.
        structureBody.component(6).section.text = New StrucDocText
        structureBody.component(6).section.text.Items = New Object(0) {}
        structureBody.component(6).section.text.Items(0) = sTable

        ' Entries are created one per aContent row, so table row i and entry i describe the same
        ' procedure.
        structureBody.component(6).section.entry = New POCD_MT000040Entry(aContent.GetLength(0) - 1) {}
        For i = 0 To aContent.GetLength(0) - 1
            Dim procedureAct As New POCD_MT000040Procedure
            procedureAct.classCode = "PROC"
            procedureAct.moodCode = x_DocumentProcedureMood.EVN
            procedureAct.templateId = New II((3 - 1)) {}
            procedureAct.templateId(0) = New II
            procedureAct.templateId(0).root = "2.16.840.1.113883.10.20.22.4.14"
            procedureAct.id = New II(0) {}
            procedureAct.id(0) = New II
            procedureAct.id(0).root = "2.16.840.1.113883.3.3208.101.10"
            ' The extension is the current local time to the second, plus the hour offset from the
            ' "zz" specifier, plus a fixed suffix. It depends on the clock, not on the procedure
            ' row.
            procedureAct.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-ProcedureActivity"

            procedureAct.code = New CD
            ' In the unknown case the code carries only NI. Otherwise code, system, system name
            ' and display name come from columns 3, 4, 5 and 2.
            If unknown Then
                procedureAct.code.nullFlavor = "NI"
            Else

                procedureAct.code.code = aContent(i, 3)
                procedureAct.code.codeSystem = aContent(i, 4)
                procedureAct.code.codeSystemName = aContent(i, 5)
                procedureAct.code.displayName = aContent(i, 2)
                ' A Nothing version counts as empty here, because VB string comparison treats
                ' Nothing as "", so codeSystemVersion is set only for real text.
                If aContent(i, 6) <> "" Then
                    procedureAct.code.codeSystemVersion = aContent(i, 6)
                End If

            End If
            ' Both originalText and text point to the same narrative cell.
            procedureAct.code.originalText = New ED
            procedureAct.code.originalText.reference = New TEL
            procedureAct.code.originalText.reference.value = "#PROCEDURES_" & i.ToString

            procedureAct.text = New ED
            procedureAct.text.reference = New TEL
            procedureAct.text.reference.value = "#PROCEDURES_" & i.ToString

            procedureAct.statusCode = New CS
            ' Every procedure entry, including the placeholder, is written as completed.
            procedureAct.statusCode.code = "completed"

            Dim effectiveTimeProc As New IVL_TS
            effectiveTimeProc.Items = New QTY(0) {}

            Dim lowProc As New IVXB_TS
            If unknown Then
                lowProc.nullFlavor = "NI"
            Else

                ' "UNK" gives nullFlavor UNK. Blank and "-" leave low with neither a value nor
                ' a nullFlavor. Any other text that is not a date reaches CDate and throws.
                If aContent(i, 1) = "UNK" Then
                    lowProc.nullFlavor = "UNK"
                Else

                    If aContent(i, 1).Trim <> "" And aContent(i, 1).Trim <> "-" Then
                        ' CDate parses with the current culture, and the "yyyyMMdd" format keeps
                        ' only the eight-digit date, so any time of day is dropped.
                        lowProc.value = CDate(aContent(i, 1)).ToString("yyyyMMdd")
                    End If
                End If
            End If
            ' Only a low bound is ever added. ItemsElementName(0) = low tells the XML serializer
            ' which element name the IVXB_TS in Items(0) takes.
            lowProc.inclusive = True
            effectiveTimeProc.Items(0) = lowProc
            effectiveTimeProc.ItemsElementName = New ItemsChoiceType2(0) {}
            effectiveTimeProc.ItemsElementName(0) = New ItemsChoiceType2
            effectiveTimeProc.ItemsElementName(0) = ItemsChoiceType2.low

            procedureAct.effectiveTime = New IVL_TS
            procedureAct.effectiveTime = effectiveTimeProc
            procedureAct.performer = New POCD_MT000040Performer2(0) {}
            procedureAct.performer(0) = New POCD_MT000040Performer2

            Dim assignedEntity As New POCD_MT000040AssignedEntity
            assignedEntity.id = New II(0) {}
            assignedEntity.id(0) = New II
            ' Every part of the performer follows the same split: NI placeholders when unknown,
            ' otherwise the provider objects passed in. The assigned entity's id root also differs
            ' between the two cases.
            If unknown = True Then
                assignedEntity.classCode = Nothing
                assignedEntity.id(0).root = "2.16.840.1.113883.3.3208.101.3"

            Else
                assignedEntity.id(0).root = "f6543672-2d6a-4d9f-acd8-682672b639ed"

            End If
            ' Slot 0 first gets a new AD. In the known case providerAddress replaces it, so the
            ' new object is kept only for the NI case; the telecom and name blocks below work the
            ' same way.
            assignedEntity.addr = New AD(0) {}
            assignedEntity.addr(0) = New AD
            If unknown = True Then
                assignedEntity.addr(0).nullFlavor = "NI"
            Else
                assignedEntity.addr(0) = providerAddress
            End If

            assignedEntity.telecom = New TEL(0) {}
            assignedEntity.telecom(0) = New TEL
            If unknown = True Then
                assignedEntity.telecom(0).nullFlavor = "NI"
            Else
                assignedEntity.telecom(0) = providerTelephone
            End If

            assignedEntity.assignedPerson = New POCD_MT000040Person
            assignedEntity.assignedPerson.name = New PN(0) {}
            assignedEntity.assignedPerson.name(0) = New PN
            If unknown = True Then
                assignedEntity.assignedPerson.classCode = Nothing
                assignedEntity.assignedPerson.determinerCode = Nothing
                assignedEntity.assignedPerson.name(0).nullFlavor = "NI"

            Else
                assignedEntity.assignedPerson.name(0) = adminPersonName

            End If

            ' The organization's id root and extension below are set in both cases, so even the NI
            ' organization carries them.
            assignedEntity.representedOrganization = New POCD_MT000040Organization
            If unknown = True Then
                assignedEntity.representedOrganization.classCode = Nothing
                assignedEntity.representedOrganization.determinerCode = Nothing
                assignedEntity.representedOrganization.nullFlavor = "NI"
            End If

            assignedEntity.representedOrganization.id = New II(0) {}
            assignedEntity.representedOrganization.id(0) = New II
            assignedEntity.representedOrganization.id(0).root = "1.3.6.1.4.1.21367.2005.3.100"
            assignedEntity.representedOrganization.id(0).extension = "0002"

            assignedEntity.representedOrganization.name = New [ON](0) {}
            assignedEntity.representedOrganization.name(0) = New [ON]
            If unknown = True Then
                assignedEntity.representedOrganization.name(0).nullFlavor = "NI"
            Else
                assignedEntity.representedOrganization.name(0) = providerName
            End If

            assignedEntity.representedOrganization.telecom = New TEL(0) {}
            assignedEntity.representedOrganization.telecom(0) = New TEL
            If unknown = True Then
                assignedEntity.representedOrganization.telecom(0).nullFlavor = "NI"
            Else
                ' providerTelephone and providerAddress fill both the assigned entity and its
                ' represented organization.
                assignedEntity.representedOrganization.telecom(0) = providerTelephone
            End If

            assignedEntity.representedOrganization.addr = New AD(0) {}
            assignedEntity.representedOrganization.addr(0) = New AD
            If unknown = True Then
                assignedEntity.representedOrganization.addr(0).nullFlavor = "NI"
            Else
                assignedEntity.representedOrganization.addr(0) = providerAddress
            End If
            procedureAct.performer(0).assignedEntity = New POCD_MT000040AssignedEntity
            procedureAct.performer(0).assignedEntity = assignedEntity

            ' entry(i) matches table row i, so the "#PROCEDURES_" references resolve to the right
            ' cell. This section leaves the entry's typeCode unset, unlike the other two.
            structureBody.component(6).section.entry(i) = New POCD_MT000040Entry
            structureBody.component(6).section.entry(i).Item = New POCD_MT000040Procedure
            structureBody.component(6).section.entry(i).Item = procedureAct

        Next

    End Sub
    ''' <summary>
    ''' Writes the immunizations narrative and entries into component 7 from aImmunizations, one
    ''' substance administration per row. A row with both a refusal code and a refusal description
    ''' also gets a refusal-reason observation and negationInd True.
    ''' </summary>
    Private Sub SummaryImmunizations(ByRef structureBody As POCD_MT000040StructuredBody,
                                     ByRef adminPersonName As PN,
                                     ByRef providerName As [ON],
                                     ByRef providerAddress As AD,
                                     ByRef providerTelephone As TEL)
        Dim immunization As ImmunizationObjStruct
        Dim unknown As Boolean

        Dim sHeaderVaccineName As New StrucDocTh
        sHeaderVaccineName.Text = New String(0) {}
        sHeaderVaccineName.Text(0) = "Vaccine Name"

        Dim sHeaderDate As New StrucDocTh
        sHeaderDate.Text = New String(0) {}
        sHeaderDate.Text(0) = "Date"

        Dim sHeaderStatus As New StrucDocTh
        sHeaderStatus.Text = New String(0) {}
        sHeaderStatus.Text(0) = "Status"

        ' The three headers match content columns 0, 1 and 2, the only ones rendered as cells.
        Dim sTable As New StrucDocTable
        sTable.border = "1"
        sTable.width = "600"
        sTable.thead = New StrucDocThead
        sTable.thead.tr = New StrucDocTr(0) {}


        sTable.thead.tr(0) = New StrucDocTr
        sTable.thead.tr(0).Items = New Object(2) {}
        sTable.thead.tr(0).Items(0) = sHeaderVaccineName
        sTable.thead.tr(0).Items(1) = sHeaderDate
        sTable.thead.tr(0).Items(2) = sHeaderStatus

        Dim intRow As Integer = 0
        Dim i As Integer = 0
        If aImmunizations.Count > 0 Then intRow = aImmunizations.Count - 1
        ' Eleven columns (0 to 10). Columns 0 to 2 are the visible Vaccine Name, Date and Status
        ' text. Columns 3 to 10 hold, in order, the code, system, refusal code, refusal
        ' description, system name, vaccine name, dose value and dose unit for the entry.
        Dim aContent(intRow, 10) As String
        If aImmunizations.Count > 0 Then
            For Each immunization In aImmunizations
                ' Same combined form as procedures, for example "V [S: C]" for vaccine name V,
                ' system name S and code C.
                aContent(i, 0) = immunization.VaccineName & " [" & immunization.CodeSystemName & ": " & immunization.Code & "]"
                aContent(i, 1) = immunization.VaccineDate
                aContent(i, 2) = immunization.VaccineStatus

                aContent(i, 3) = immunization.Code
                aContent(i, 4) = immunization.CodeSystem

                aContent(i, 5) = immunization.RefusalCode
                aContent(i, 6) = immunization.RefusalDescription
                aContent(i, 7) = immunization.CodeSystemName

                aContent(i, 8) = immunization.VaccineName


                aContent(i, 9) = immunization.DoseValue
                aContent(i, 10) = immunization.DoseUnit
                i += 1
            Next
        Else
            aContent(i, 0) = "No Known Immunizations"
            ' Blanked when bImmunizations is False, leaving one empty row and one NI entry.
            ' unknown is set just after, but only the entry loop reads it.
            If Not bImmunizations Then
                aContent(i, 0) = ""
            End If
            i += 1
            unknown = True
        End If

        sTable.tbody = New StrucDocTbody(aContent.GetLength(0) - 1) {}
        For i = 0 To aContent.GetLength(0) - 1
            sTable.tbody(i) = New StrucDocTbody
            sTable.tbody(i).tr = New StrucDocTr(0) {}
            Dim sTd(aContent.GetLength(1) - 1) As StrucDocTd

            sTable.tbody(i).tr(0) = New StrucDocTr
            sTable.tbody(i).tr(0).Items = New Object(aContent.GetLength(1) - 1) {}
            For j As Integer = 0 To aContent.GetLength(1) - 1
                Select Case j
                    ' Only the first three columns become cells; every other Items slot stays
                    ' Nothing.
                    Case 0, 1, 2

                        sTd(j) = New StrucDocTd
                        If j = 0 Then
                            ' This is the anchor for the material's originalText reference,
                            ' "#immunization_" plus the same i. The prefix is lowercase here,
                            ' unlike the procedures prefix.
                            sTd(j).ID = "immunization_" & i.ToString
                        End If
                        sTd(j).Text = New String(0) {}
                        sTd(j).Text(0) = aContent(i, j)
                        sTable.tbody(i).tr(0).Items(j) = sTd(j)
                End Select
            Next
        Next

        ' Replaces any narrative already in component 7 with this table.
        structureBody.component(7).section.text = New StrucDocText
        structureBody.component(7).section.text.Items = New Object(0) {}
        structureBody.component(7).section.text.Items(0) = sTable
        'Immunizations
        structureBody.component(7).section.entry = New POCD_MT000040Entry(aContent.GetLength(0) - 1) {}
        For i = 0 To aContent.GetLength(0) - 1

            Dim substanceAdmin As New POCD_MT000040SubstanceAdministration
            substanceAdmin.classCode = "SBADM"
            substanceAdmin.moodCode = x_DocumentSubstanceMood.EVN
            ' negationInd starts False and becomes True below only when a refusal reason is
            ' attached. negationIndSpecified True makes the serializer write it in both cases.
            substanceAdmin.negationInd = False
            substanceAdmin.negationIndSpecified = True
            If unknown = True Then
                ' With no immunizations, the whole administration is flagged NI as well as its
                ' parts.
                substanceAdmin.nullFlavor = "NI"
            End If

            substanceAdmin.templateId = New II((5 - 1)) {}
            substanceAdmin.templateId(0) = New II
            substanceAdmin.templateId(0).root = "2.16.840.1.113883.10.20.22.4.52"

            substanceAdmin.id = New II(0) {}
            substanceAdmin.id(0) = New II
            substanceAdmin.id(0).root = "a9ac62b5-c8e7-4ca9-8247-e08d51c846fb"

            substanceAdmin.statusCode = New CS
            ' The status text is copied unchanged from VaccineStatus. In the placeholder row
            ' column 2 is Nothing, so no status code value is set.
            substanceAdmin.statusCode.code = aContent(i, 2)

            Dim effectiveTime As New IVL_TS
            effectiveTime.Items = New QTY(0) {}

            Dim low As New IVXB_TS
            ' Same date rules as procedures: NI when unknown, UNK for the literal "UNK", nothing
            ' for blank or "-", and otherwise an eight-digit yyyyMMdd value from CDate.
            If unknown = True Then
                low.nullFlavor = "NI"

            Else

                If aContent(i, 1) = "UNK" Then
                    low.nullFlavor = "UNK"

                Else

                    If aContent(i, 1).Trim <> "" And aContent(i, 1).Trim <> "-" Then
                        low.value = CDate(aContent(i, 1)).ToString("yyyyMMdd")
                    End If
                End If
            End If
            low.inclusive = True
            effectiveTime.Items(0) = low

            effectiveTime.ItemsElementName = New ItemsChoiceType2(0) {}
            effectiveTime.ItemsElementName(0) = New ItemsChoiceType2
            effectiveTime.ItemsElementName(0) = ItemsChoiceType2.low


            ' effectiveTime here is an array of SXCM_TS, so the IVL_TS interval is stored as its
            ' single element.
            substanceAdmin.effectiveTime = New SXCM_TS(0) {}
            substanceAdmin.effectiveTime(0) = New IVL_TS
            substanceAdmin.effectiveTime(0) = effectiveTime

            substanceAdmin.doseQuantity = New IVL_PQ

            If unknown = True Then
                substanceAdmin.doseQuantity.nullFlavor = "NI"
            Else

                ' If either the dose value or the unit is "UNK", the whole quantity gets
                ' nullFlavor UNK. Otherwise both strings are copied as they stand, even when
                ' blank.
                If aContent(i, 9) <> "UNK" And aContent(i, 10) <> "UNK" Then
                    substanceAdmin.doseQuantity.value = aContent(i, 9).ToString
                    substanceAdmin.doseQuantity.unit = aContent(i, 10).ToString

                Else
                    substanceAdmin.doseQuantity.nullFlavor = "UNK"

                End If
            End If

            substanceAdmin.consumable = New POCD_MT000040Consumable
            substanceAdmin.consumable.typeCode = Nothing
            ' The consumable wraps a manufactured product with a MANU class code;
            ' classCodeSpecified True makes that class code serialized.
            substanceAdmin.consumable.manufacturedProduct = New POCD_MT000040ManufacturedProduct
            substanceAdmin.consumable.manufacturedProduct.classCode = RoleClassManufacturedProduct.MANU
            substanceAdmin.consumable.manufacturedProduct.classCodeSpecified = True
            substanceAdmin.consumable.manufacturedProduct.templateId = New II((4 - 1)) {}
            substanceAdmin.consumable.manufacturedProduct.templateId(0) = New II
            substanceAdmin.consumable.manufacturedProduct.templateId(0).root = "2.16.840.1.113883.10.20.22.4.54"

            Dim material As New POCD_MT000040Material
            material.code = New CE
            ' The vaccine code is built from columns 3, 4, 7 and 8. Column 0 is not reused because
            ' it holds the combined display string.
            If unknown = True Then
                material.code.nullFlavor = "NI"
            Else

                material.code.code = aContent(i, 3)
                material.code.codeSystem = aContent(i, 4)
                material.code.codeSystemName = aContent(i, 7)
                material.code.displayName = aContent(i, 8)
            End If
            ' The originalText reference ties the vaccine code back to the narrative cell for the
            ' same row.
            material.code.originalText = New ED
            material.code.originalText.reference = New TEL
            material.code.originalText.reference.value = "#immunization_" & i.ToString

            substanceAdmin.consumable.manufacturedProduct.Item = New POCD_MT000040Material
            substanceAdmin.consumable.manufacturedProduct.Item = material
            If Not unknown Then
                ' A refusal is added only when column 6 (description) and column 5 (code) are both
                ' neither empty nor a single space; Nothing counts as empty. A row with only one
                ' of the two gets no refusal and keeps negationInd False.
                If (aContent(i, 6) <> " ") And (aContent(i, 6) <> "") And (aContent(i, 5) <> " ") And (aContent(i, 5) <> "") Then
                    substanceAdmin.entryRelationship = New POCD_MT000040EntryRelationship(2) {}
                    substanceAdmin.entryRelationship(0) = New POCD_MT000040EntryRelationship

                    ' RSON links the observation as the reason for the administration.
                    substanceAdmin.entryRelationship(0).typeCode = x_ActRelationshipEntryRelationship.RSON
                    ' A refusal reason means the vaccine was not given.
                    substanceAdmin.negationInd = True

                    Dim refusalReasonObs As New POCD_MT000040Observation
                    refusalReasonObs.classCode = "OBS"
                    refusalReasonObs.moodCode = x_ActMoodDocumentObservation.EVN
                    refusalReasonObs.templateId = New II((1 - 1)) {}
                    refusalReasonObs.templateId(0) = New II

                    refusalReasonObs.templateId(0).root = "2.16.840.1.113883.10.20.22.4.53"

                    refusalReasonObs.id = New II(0) {}
                    refusalReasonObs.id(0) = New II
                    refusalReasonObs.id(0).root = "2a620155-9d11-439e-92b3-5d9815ff4dd8"

                    refusalReasonObs.code = New CD
                    refusalReasonObs.code.code = aContent(i, 5)
                    ' The refusal code is always tagged with the ActReason code system, whatever
                    ' system the source refusal code came from.
                    refusalReasonObs.code.codeSystem = "2.16.840.1.113883.5.8"
                    refusalReasonObs.code.codeSystemName = "ActReason"
                    refusalReasonObs.code.displayName = aContent(i, 6)

                    refusalReasonObs.statusCode = New CS
                    refusalReasonObs.statusCode.code = "completed"

                    substanceAdmin.entryRelationship(0).Item = New POCD_MT000040Observation
                    substanceAdmin.entryRelationship(0).Item = refusalReasonObs

                End If
            End If


            structureBody.component(7).section.entry(i) = New POCD_MT000040Entry
            ' Entries in this section and the functional status section are marked COMP.
            structureBody.component(7).section.entry(i).typeCode = x_ActRelationshipEntry.COMP
            structureBody.component(7).section.entry(i).Item = New POCD_MT000040SubstanceAdministration
            structureBody.component(7).section.entry(i).Item = substanceAdmin
        Next

    End Sub
    ''' <summary>
    ''' Writes the functional and cognitive status narrative and entries into component 8 from
    ''' aFunctionalCognitiveStatus. Each row becomes one observation whose second template and fixed
    ''' code depend on the item's IsCognitive flag, while the item's own code goes into the
    ''' observation value.
    ''' </summary>
    Private Sub SummaryFunctionalCognitiveStatus(ByRef structureBody As POCD_MT000040StructuredBody,
                                                 ByRef adminPersonName As PN,
                                                 ByRef providerName As [ON],
                                                 ByRef providerAddress As AD,
                                                 ByRef providerTelephone As TEL)

        Dim functionalCognitiveStatus As FunctionalStatusObjStruct
        Dim unknown As Boolean

        Dim sHeaderDescription As New StrucDocTh
        sHeaderDescription.Text = New String(0) {}
        sHeaderDescription.Text(0) = "Description"

        Dim sHeaderCode As New StrucDocTh
        sHeaderCode.Text = New String(0) {}
        sHeaderCode.Text(0) = "Code"

        Dim sHeaderDate As New StrucDocTh
        sHeaderDate.Text = New String(0) {}
        sHeaderDate.Text(0) = "Date"

        Dim sHeaderStatus As New StrucDocTh
        sHeaderStatus.Text = New String(0) {}
        sHeaderStatus.Text(0) = "Status"

        ' Four headers match content columns 0 to 3.
        Dim sTable As New StrucDocTable
        sTable.border = "1"
        sTable.width = "600"
        sTable.thead = New StrucDocThead
        sTable.thead.tr = New StrucDocTr(0) {}
        sTable.thead.tr(0) = New StrucDocTr
        sTable.thead.tr(0).Items = New Object(4) {}
        sTable.thead.tr(0).Items(0) = sHeaderDescription
        sTable.thead.tr(0).Items(1) = sHeaderCode
        sTable.thead.tr(0).Items(2) = sHeaderDate
        sTable.thead.tr(0).Items(3) = sHeaderStatus


        Dim intRow As Integer = 0
        Dim i As Integer = 0
        ' Reset explicitly, although the method only sets it to True when the list is empty.
        unknown = False
        If aFunctionalCognitiveStatus.Count > 0 Then intRow = aFunctionalCognitiveStatus.Count - 1
        ' Seven columns. Columns 0 to 3 feed the Description, Code, Date and Status cells, and 4
        ' and 5 keep the raw code and system. Column 6 stores IsCognitive as "Y" or "N", so the
        ' entry loop can pick templates and codes from the string array alone.
        Dim aContent(intRow, 6) As String
        If aFunctionalCognitiveStatus.Count > 0 Then
            For Each functionalCognitiveStatus In aFunctionalCognitiveStatus
                aContent(i, 0) = functionalCognitiveStatus.Description
                ' The Code cell shows the code with its system in brackets, for example "C (S)"
                ' for code C in system S.
                aContent(i, 1) = functionalCognitiveStatus.Code & " (" & functionalCognitiveStatus.CodeSystem & ")"
                aContent(i, 2) = functionalCognitiveStatus.StartDate
                aContent(i, 3) = functionalCognitiveStatus.Status

                aContent(i, 4) = functionalCognitiveStatus.Code
                aContent(i, 5) = functionalCognitiveStatus.CodeSystem
                If functionalCognitiveStatus.IsCognitive Then
                    aContent(i, 6) = "Y"
                Else
                    aContent(i, 6) = "N"
                End If

                i += 1
            Next
        Else
            unknown = True
            aContent(i, 0) = "No Known Functional or Cognitive Status"
            ' Blanked when bFunctionalStatus is False, leaving one empty row and one NI entry.
            If Not bFunctionalStatus Then
                aContent(i, 0) = ""
            End If
            i += 1
        End If

        sTable.tbody = New StrucDocTbody(aContent.GetLength(0) - 1) {}
        For i = 0 To aContent.GetLength(0) - 1
            sTable.tbody(i) = New StrucDocTbody
            sTable.tbody(i).tr = New StrucDocTr(0) {}
            Dim sTd(aContent.GetLength(1) - 1) As StrucDocTd
            sTable.tbody(i).tr(0) = New StrucDocTr
            sTable.tbody(i).tr(0).Items = New Object(aContent.GetLength(1) - 1) {}
            For j As Integer = 0 To aContent.GetLength(1) - 1
                sTd(j) = New StrucDocTd
                ' Cells for columns 4 to 6 are created but never placed, so Items(4) to Items(6)
                ' stay Nothing.
                If j = 4 Or j = 5 Or j = 6 Then

                Else
                    If j = 0 Then
                        ' This is the anchor for the observation's "#functionalDescription_" text
                        ' reference with the same i.
                        sTd(j).ID = "functionalDescription_" & i.ToString
                    End If
                    sTd(j).Text = New String(0) {}
                    sTd(j).Text(0) = aContent(i, j)
                    sTable.tbody(i).tr(0).Items(j) = sTd(j)
                End If

            Next
        Next

        ' Replaces any narrative in component 8 with this table and sizes the entry array to the
        ' same row count.
        structureBody.component(8).section.text = New StrucDocText
        structureBody.component(8).section.text.Items = New Object(0) {}
        structureBody.component(8).section.text.Items(0) = sTable
        structureBody.component(8).section.entry = New POCD_MT000040Entry(aContent.GetLength(0) - 1) {}
        For i = 0 To aContent.GetLength(0) - 1
            Dim effectiveTime As New IVL_TS
            effectiveTime.Items = New QTY(0) {}


            Dim low As New IVXB_TS
            ' NI when unknown, UNK for the literal "UNK", and no value for blank or "-".
            If unknown = True Then
                low.nullFlavor = "NI"

            Else

                If aContent(i, 2) = "UNK" Then
                    low.nullFlavor = "UNK"

                Else

                    If aContent(i, 2).Trim <> "" And aContent(i, 2).Trim <> "-" Then
                        ' Unlike the other two sections, this keeps the time and offset, giving
                        ' 19 characters, for example 14 digits followed by "+0100".
                        low.value = CDate(aContent(i, 2)).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
                    End If
                End If
            End If

            low.inclusive = True
            effectiveTime.Items(0) = low


            effectiveTime.ItemsElementName = New ItemsChoiceType2(0) {}
            effectiveTime.ItemsElementName(0) = New ItemsChoiceType2
            effectiveTime.ItemsElementName(0) = ItemsChoiceType2.low


            Dim observation As New POCD_MT000040Observation
            observation.classCode = "OBS"
            observation.moodCode = x_ActMoodDocumentObservation.EVN
            observation.templateId = New II(3) {}
            observation.templateId(0) = New II

            ' Both branches share the first template root and differ only in the second. Any value
            ' other than "Y" takes the functional branch, including the placeholder row, whose
            ' column 6 is Nothing.
            If aContent(i, 6) = "Y" Then

                observation.templateId(0).root = "2.16.840.1.113883.10.20.22.4.4"

                observation.templateId(1) = New II
                observation.templateId(1).root = "2.16.840.1.113883.10.20.22.4.73"

            Else

                observation.templateId(0).root = "2.16.840.1.113883.10.20.22.4.4"

                observation.templateId(1) = New II
                observation.templateId(1).root = "2.16.840.1.113883.10.20.22.4.68"

            End If

            observation.id = New II(0) {}
            observation.id(0) = New II
            observation.id(0).root = "ab1791b0-5c71-11db-b0de-0800200c9a66"
            ' Built like the procedure id extension: local time to the second with the hour
            ' offset, then a fixed suffix.
            observation.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-FunctionalStatusObservation"


            observation.code = New CD
            If unknown = True Then
                observation.code.nullFlavor = "NI"

            Else
                ' The observation code is a fixed SNOMED CT finding chosen by the cognitive flag;
                ' the item's own code goes into the value below.
                If aContent(i, 6) = "Y" Then
                    observation.code.code = "373930000"
                    observation.code.displayName = "Cognitive Function Finding"
                    observation.code.codeSystem = "2.16.840.1.113883.6.96"
                    observation.code.codeSystemName = "SNOMED CT"
                Else
                    observation.code.code = "248536006"
                    observation.code.displayName = "Finding of Functional Performance and activity"
                    observation.code.codeSystem = "2.16.840.1.113883.6.96"
                    observation.code.codeSystemName = "SNOMED CT"
                End If


            End If

            observation.text = New ED
            observation.text.reference = New TEL
            ' Points at the Description cell of the same narrative row.
            observation.text.reference.value = "#functionalDescription_" & i.ToString

            observation.statusCode = New CS
            ' Every observation, including the placeholder, is written as completed, whatever the
            ' Status column shows.
            observation.statusCode.code = "completed"

            observation.effectiveTime = New IVL_TS
            observation.effectiveTime = effectiveTime

            Dim val As CD
            observation.value = New ANY(0) {}
            val = New CD
            If unknown = True Then
                val.nullFlavor = "NI"
            Else
                ' The value uses column 4 with the SNOMED CT system fixed. The item's CodeSystem
                ' in column 5 appears only in the narrative Code cell, and the display name is the
                ' description from column 0.
                val.code = aContent(i, 4)
                val.codeSystem = "2.16.840.1.113883.6.96"
                val.codeSystemName = "SNOMED CT"
                val.displayName = aContent(i, 0)
            End If
            observation.value(0) = New PQ
            observation.value(0) = val

            structureBody.component(8).section.entry(i) = New POCD_MT000040Entry
            structureBody.component(8).section.entry(i).typeCode = x_ActRelationshipEntry.COMP
            structureBody.component(8).section.entry(i).Item = New Object
            ' Item ends up holding the observation. The entry index matches the narrative row, so
            ' the "#functionalDescription_" reference resolves.
            structureBody.component(8).section.entry(i).Item = observation
        Next
    End Sub

End Class
