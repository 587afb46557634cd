' Builds the medications section of a CDA structured body from the class-level list aMedications.
' The list is first flattened into an 18-column string grid. That grid then feeds two passes: one
' builds the human-readable narrative table, the other builds one coded SubstanceAdministration
' entry per row. Both passes walk the same row index, so table cell IDs and entry references line
' up. When the list is empty, a single placeholder row is produced, and the NKM flag switches the
' coded entry to nullFlavor "NI" values.
Imports CDAR2

Partial Public Class CCDA

    Private Sub SummaryMedications(ByRef structureBody As POCD_MT000040StructuredBody, ByRef adminPersonName As PN, _
                                        ByRef providerName As [ON], ByRef providerAddress As AD, ByRef providerTelephone As TEL)
        ' Set only when aMedications is empty. Both passes read this flag to choose nullFlavor
        ' "NI" over real data and to leave out the informant, relationships and precondition.
        Dim NKM As Boolean = False
        ' get the list of medications
        Dim thRxNormCode As New StrucDocTh
        thRxNormCode.Text = New String() {"RxNorm Code"}
        Dim thProd As New StrucDocTh
        thProd.Text = New String() {"Product"}
        Dim thGenericName As New StrucDocTh
        thGenericName.Text = New String() {"Generic Name"}
        Dim thBrandName As New StrucDocTh
        thBrandName.Text = New String() {"Brand Name"}
        Dim thStrength As New StrucDocTh
        thStrength.Text = New String() {"Strength"}
        Dim thDose As New StrucDocTh
        thDose.Text = New String() {"Dose"}
        Dim thRoute As New StrucDocTh
        thRoute.Text = New String() {"Route"}
        Dim thFrequency As New StrucDocTh
        thFrequency.Text = New String() {"Frequency"}
        Dim thStartDate As New StrucDocTh
        thStartDate.Text = New String() {"Date Started"}
        Dim thStatus As New StrucDocTh
        thStatus.Text = New String() {"Status"}
        Dim tableMed As New StrucDocTable
        tableMed.border = "1"
        tableMed.width = "600"
        tableMed.thead = New StrucDocThead
        tableMed.thead.tr = New StrucDocTr() {New StrucDocTr}
        ' The header holds ten cells. Body rows keep 18 slots but fill only the ten whose indices
        ' (0 to 4 and 7 to 11) match these headers in order.
        tableMed.thead.tr(0).Items = New Object(9) {thRxNormCode, thProd, thGenericName, thBrandName, thStrength, thDose, thRoute, thFrequency, thStartDate, thStatus}
        Dim lastRowM As Integer = 0
        Dim rowCountM As Integer = 0
        ' lastRowM is the upper bound, not the count. Three medications give bound 2, so rows 0 to
        ' 2. An empty list still gives one row for the placeholder. The second bound of 17 gives
        ' 18 columns.
        If aMedications.Count > 0 Then lastRowM = aMedications.Count - 1
        ' Columns 5, 6 and 12 to 17 hold data that only the coded entries use: strength value and
        ' unit, NDC code, fill instructions, patient notes and route coding.
        Dim aMedData(lastRowM, 17) As String
        If aMedications.Count > 0 Then
            Dim myMed As New CCDABuilder.CCDA.MedObjStruct
            For Each myMed In aMedications
                aMedData(rowCountM, 0) = myMed.Rxcui
                aMedData(rowCountM, 1) = myMed.Product
                aMedData(rowCountM, 2) = myMed.GenericName
                aMedData(rowCountM, 3) = myMed.BrandName
                aMedData(rowCountM, 4) = myMed.Strength
                aMedData(rowCountM, 5) = myMed.StrengthValue
                aMedData(rowCountM, 6) = myMed.StrengthUnit
                aMedData(rowCountM, 7) = myMed.Dose
                aMedData(rowCountM, 8) = myMed.Route
                aMedData(rowCountM, 9) = myMed.Frequency
                aMedData(rowCountM, 10) = myMed.StartDate
                aMedData(rowCountM, 11) = myMed.Status
                aMedData(rowCountM, 12) = myMed.NDCCode
                aMedData(rowCountM, 13) = myMed.FillInstructions
                aMedData(rowCountM, 14) = myMed.PatientNotes
                aMedData(rowCountM, 15) = myMed.RouteCode
                aMedData(rowCountM, 16) = myMed.RouteCodeSystem
                aMedData(rowCountM, 17) = myMed.RouteCodeSystemName

                ' Non-blank patient notes are folded into the displayed frequency cell. For
                ' example, frequency "BID" with notes "with food" shows "BID, with food", and an
                ' empty frequency shows just the notes. Column 14 still keeps the raw notes for
                ' the precondition built later.
                If Not myMed.PatientNotes Is Nothing Then
                    If myMed.PatientNotes.Trim <> "" Then
                        Dim freq As String = ""
                        If myMed.Frequency.Trim <> "" Then
                            freq = aMedData(rowCountM, 9) & ", " & aMedData(rowCountM, 14)
                        Else
                            freq = aMedData(rowCountM, 14)
                        End If
                        aMedData(rowCountM, 9) = freq
                    End If
                End If
                rowCountM += 1
            Next
        Else
            ' The placeholder row fills only columns 0 and 1. The other columns stay Nothing,
            ' which the entry pass never reads because NKM sends every branch to nullFlavor.
            aMedData(rowCountM, 0) = ""
            aMedData(rowCountM, 1) = "No Known Medications"
            ' When bMedications is False, the placeholder cell is blank instead of showing "No
            ' Known Medications".
            If Not bMedications Then
                aMedData(rowCountM, 1) = ""
            End If
            rowCountM += 1
            NKM = True
        End If

        ' Each data row gets its own tbody holding a single tr. The table therefore has as many
        ' tbody elements as the grid has rows.
        ReDim tableMed.tbody(aMedData.GetLength(0) - 1)
        For i As Integer = 0 To aMedData.GetLength(0) - 1
            tableMed.tbody(i) = New StrucDocTbody
            tableMed.tbody(i).tr = New StrucDocTr(0) {}
            Dim td1(aMedData.GetLength(1) - 1) As StrucDocTd
            tableMed.tbody(i).tr(0) = New StrucDocTr
            ' Items is sized to all 18 grid columns. Slots for skipped columns stay Nothing, so
            ' only ten cells per row carry content.
            tableMed.tbody(i).tr(0).Items = New Object(aMedData.GetLength(1) - 1) {}
            For j As Integer = 0 To aMedData.GetLength(1) - 1
                Select Case j
                    Case 5, 6, 12, 13, 14, 15, 16, 17
                        Continue For
                    Case Else
                        td1(j) = New StrucDocTd
                        ' The generic-name cell of row i gets ID "med_i". The coded entry for the
                        ' same row points back to it through originalText reference "#med_i".
                        If j = 2 Then
                            td1(j).ID = "med_" & i.ToString
                        End If
                        td1(j).Text = New String() {aMedData(i, j)}
                        tableMed.tbody(i).tr(0).Items(j) = td1(j)
                End Select
            Next
        Next
        ' Writes into the third component of the body, so component(2) and its section must
        ' already exist before this runs. Any earlier narrative text there is replaced.
        structureBody.component(2).section.text = New CDAR2.StrucDocText
        structureBody.component(2).section.text.Items = New Object(0) {tableMed}

        ' There is one entry per grid row, so an empty medication list still yields exactly one
        ' entry.
        ReDim structureBody.component(2).section.entry(aMedData.GetLength(0) - 1)
        For i As Integer = 0 To aMedData.GetLength(0) - 1
            Dim med As New POCD_MT000040SubstanceAdministration
            med.classCode = "SBADM"
            med.moodCode = Nothing
            med.moodCode = CDAR2.x_DocumentSubstanceMood.EVN
            ' For the placeholder row the whole administration is flagged as no information.
            If NKM Then
                med.nullFlavor = "NI"
            End If
            ' Six fixed template IDs are stamped on every entry, whatever the row data.
            ReDim med.templateId(5)
            med.templateId(0) = New II
            med.templateId(0).root = "2.16.840.1.113883.10.20.1.24"
            med.templateId(1) = New II
            med.templateId(1).root = "2.16.840.1.113883.3.88.11.32.8"
            med.templateId(2) = New II
            med.templateId(2).root = "1.3.6.1.4.1.19376.1.5.3.1.4.7.1"
            med.templateId(2).assigningAuthorityName = "IHE PCC"
            med.templateId(3) = New II
            med.templateId(3).root = "1.3.6.1.4.1.19376.1.5.3.1.4.7"
            med.templateId(3).assigningAuthorityName = "IHE PCC"
            med.templateId(4) = New II
            med.templateId(4).root = "2.16.840.1.113883.3.88.11.83.8"
            med.templateId(4).assigningAuthorityName = "HITSP C83"
            med.templateId(5) = New II
            med.templateId(5).root = "2.16.840.1.113883.10.20.22.4.16"

            med.id = New II() {New II}
            med.id(0).root = "a9ac62b5-c8e7-4ca9-8247-e08d51c846fb"

            med.statusCode = New CS
            med.statusCode.code = "completed"

            ' The effective time is an interval. Low comes from the start-date column, and high is
            ' always unknown.
            Dim ivlEffectiveTime As New IVL_TS
            ivlEffectiveTime.Items = New QTY(1) {}
            Dim effTimeLow As New IVXB_TS
            If NKM Then
                effTimeLow.nullFlavor = "NI"
            Else
                ' "UNK" becomes a nullFlavor. A blank or "-" start date leaves low with neither a
                ' value nor a nullFlavor. Anything else goes through CDate with the current
                ' culture and throws if it cannot be parsed. The "zzz" suffix, less its colon, is
                ' the signed offset, so a local time at UTC-5 ends in "-0500".
                If aMedData(i, 10) = "UNK" Then
                    effTimeLow.nullFlavor = "UNK"
                Else
                    If aMedData(i, 10).Trim <> "" And aMedData(i, 10).Trim <> "-" Then
                        effTimeLow.value = CDate(aMedData(i, 10)).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
                    End If
                End If
            End If

            ' Low stays inclusive even when it has neither a value nor a nullFlavor, that is, for
            ' a blank or "-" start date.
            effTimeLow.inclusive = True
            ivlEffectiveTime.Items(0) = effTimeLow
            Dim effTimeHigh As New IVXB_TS
            effTimeHigh.nullFlavor = "UNK"
            effTimeHigh.inclusive = True
            ivlEffectiveTime.Items(1) = effTimeHigh
            ' ItemsElementName runs parallel to Items and names each element for serialization.
            ' Position 0 must stay low and position 1 high to match the Items order above.
            ivlEffectiveTime.ItemsElementName = New ItemsChoiceType2(1) {}
            ivlEffectiveTime.ItemsElementName(0) = Nothing
            ivlEffectiveTime.ItemsElementName(0) = ItemsChoiceType2.low
            ivlEffectiveTime.ItemsElementName(1) = Nothing
            ivlEffectiveTime.ItemsElementName(1) = ItemsChoiceType2.high

            med.effectiveTime = New SXCM_TS() {New IVL_TS}
            med.effectiveTime(0) = ivlEffectiveTime

            ' A routeCode is written only when the route text, code, code system and system name
            ' are all present. In VB, comparing Nothing to "" counts as equal, so Nothing values
            ' also skip it. The placeholder row never gets a routeCode.
            If Not aMedData(i, 8) = "" And Not aMedData(i, 15) = "" And Not aMedData(i, 16) = "" And Not aMedData(i, 17) = "" Then
                med.routeCode = New CE
                med.routeCode.code = aMedData(i, 15)
                med.routeCode.displayName = aMedData(i, 8)
                med.routeCode.codeSystem = aMedData(i, 16)
                med.routeCode.codeSystemName = aMedData(i, 17)
            End If

            ' The dose quantity comes from the strength value and unit columns, not from the Dose
            ' column. If either of them is "UNK", the whole quantity becomes nullFlavor "UNK".
            med.doseQuantity = New IVL_PQ
            If NKM Then
                med.doseQuantity.nullFlavor = "NI"
            Else
                If aMedData(i, 5) <> "UNK" And aMedData(i, 6) <> "UNK" Then
                    med.doseQuantity.value = aMedData(i, 5).ToString
                    med.doseQuantity.unit = aMedData(i, 6).ToString
                Else
                    med.doseQuantity.nullFlavor = "UNK"
                End If
            End If

            med.consumable = New CDAR2.POCD_MT000040Consumable
            med.consumable.typeCode = Nothing

            med.consumable.manufacturedProduct = New CDAR2.POCD_MT000040ManufacturedProduct
            med.consumable.manufacturedProduct.classCode = Nothing
            med.consumable.manufacturedProduct.classCodeSpecified = True
            med.consumable.manufacturedProduct.classCode = CDAR2.RoleClassManufacturedProduct.MANU
            ' Five fixed template IDs mark the manufactured product; they do not change between
            ' rows.
            med.consumable.manufacturedProduct.templateId = New II(4) {}
            med.consumable.manufacturedProduct.templateId(0) = New II
            med.consumable.manufacturedProduct.templateId(0).root = "2.16.840.1.113883.10.20.1.53"
            med.consumable.manufacturedProduct.templateId(1) = New II
            med.consumable.manufacturedProduct.templateId(1).root = "2.16.840.1.113883.3.88.11.32.9"
            med.consumable.manufacturedProduct.templateId(2) = New II
            med.consumable.manufacturedProduct.templateId(2).root = "1.3.6.1.4.1.19376.1.5.3.1.4.7.2"
            med.consumable.manufacturedProduct.templateId(2).assigningAuthorityName = "IHE PCC"
            med.consumable.manufacturedProduct.templateId(3) = New II
            med.consumable.manufacturedProduct.templateId(3).root = "2.16.840.1.113883.3.88.11.83.8.2"
            med.consumable.manufacturedProduct.templateId(3).assigningAuthorityName = "HITSP C83"
            med.consumable.manufacturedProduct.templateId(4) = New II
            med.consumable.manufacturedProduct.templateId(4).root = "2.16.840.1.113883.10.20.22.4.23"
            Dim material As New CDAR2.POCD_MT000040Material
            material.classCode = Nothing
            material.code = New CE
            ' Real rows are coded in RxNorm, with the Rxcui as code and the generic name as
            ' display name. The placeholder row gets nullFlavor "NI". Both cases keep the
            ' reference to the narrative cell.
            If NKM Then
                material.code.nullFlavor = "NI"
            Else
                material.code.code = aMedData(i, 0)
                material.code.codeSystem = "2.16.840.1.113883.6.88"
                material.code.codeSystemName = "RxNorm"
                material.code.displayName = aMedData(i, 2)
            End If
            material.code.originalText = New ED
            material.code.originalText.reference = New TEL
            material.code.originalText.reference.value = "#med_" & i.ToString
            material.name = New EN()
            material.name.Text = New String(0) {}

            ' For the placeholder row, the single name slot is left Nothing.
            If Not NKM Then
                material.name.Text(0) = aMedData(i, 2)
            End If
            med.consumable.manufacturedProduct.Item = New Object

            med.consumable.manufacturedProduct.Item = material

            ' The informant, the three entry relationships and the notes precondition exist only
            ' for real medications. The placeholder entry carries none of them.
            If Not NKM Then
                med.informant = New POCD_MT000040Informant12() {New POCD_MT000040Informant12}
                Dim provider As New POCD_MT000040AssignedEntity
                provider.id = New II() {New II}
                provider.id(0).root = "f6543672-2d6a-4d9f-acd8-682672b639ed"

                provider.addr = New AD() {New AD}
                ' The same address and telephone parameters serve both the assigned entity and its
                ' represented organization.
                provider.addr(0) = providerAddress

                provider.telecom = New TEL() {New TEL}
                provider.telecom(0) = providerTelephone


                provider.assignedPerson = New POCD_MT000040Person
                provider.assignedPerson.name = New PN() {New PN}
                provider.assignedPerson.name(0) = adminPersonName

                provider.representedOrganization = New POCD_MT000040Organization
                provider.representedOrganization.id = New II() {New II}
                ' The organization identifier is a fixed root and extension, not taken from the
                ' provider parameters.
                provider.representedOrganization.id(0).root = "1.3.6.1.4.1.21367.2005.3.100"
                provider.representedOrganization.id(0).extension = "0002"
                provider.representedOrganization.name = New [ON]() {New [ON]}
                provider.representedOrganization.name(0) = providerName
                provider.representedOrganization.telecom = New TEL() {New TEL}
                provider.representedOrganization.telecom(0) = providerTelephone

                provider.representedOrganization.addr = New AD() {New AD}
                provider.representedOrganization.addr(0) = providerAddress

                med.informant(0).Item = New POCD_MT000040AssignedEntity()
                med.informant(0).Item = provider


                ' The three relationships are, in order: a SUBJ observation that codes the item as
                ' a prescription drug, a REFR observation for status, and a REFR supply.
                med.entryRelationship = New POCD_MT000040EntryRelationship(2) {}

                med.entryRelationship(0) = New POCD_MT000040EntryRelationship
                med.entryRelationship(0).typeCode = Nothing
                med.entryRelationship(0).typeCode = CDAR2.x_ActRelationshipEntryRelationship.SUBJ
                Dim templateObs1 As New POCD_MT000040Observation
                templateObs1.classCode = "OBS"
                templateObs1.moodCode = Nothing
                templateObs1.moodCode = CDAR2.x_ActMoodDocumentObservation.EVN
                templateObs1.templateId = New II() {New II}
                templateObs1.templateId(0).root = "2.16.840.1.113883.3.88.11.32.10"
                templateObs1.code = New CD
                templateObs1.code.code = "73639000"
                templateObs1.code.codeSystem = "2.16.840.1.113883.6.96"
                templateObs1.code.codeSystemName = "SNOMED CT"
                templateObs1.code.displayName = "Prescription Drug"

                med.entryRelationship(0).Item = New CDAR2.POCD_MT000040Observation
                med.entryRelationship(0).Item = templateObs1

                med.entryRelationship(1) = New POCD_MT000040EntryRelationship
                med.entryRelationship(1).typeCode = Nothing
                med.entryRelationship(1).typeCode = CDAR2.x_ActRelationshipEntryRelationship.REFR
                ' The status observation is always coded "Active". Column 11, the Status shown in
                ' the table, is never read here.
                Dim templateObs2 As New POCD_MT000040Observation
                templateObs2.classCode = "OBS"
                templateObs2.moodCode = Nothing
                templateObs2.moodCode = CDAR2.x_ActMoodDocumentObservation.EVN
                templateObs2.templateId = New II() {New II}
                templateObs2.templateId(0).root = "2.16.840.1.113883.10.20.1.47"
                templateObs2.code = New CD
                templateObs2.code.code = "55561003"
                templateObs2.code.codeSystem = "2.16.840.1.113883.6.96"
                templateObs2.code.codeSystemName = "SNOMED CT"
                templateObs2.code.displayName = "Active"

                med.entryRelationship(1).Item = New CDAR2.POCD_MT000040Observation
                med.entryRelationship(1).Item = templateObs2

                med.entryRelationship(2) = New POCD_MT000040EntryRelationship
                med.entryRelationship(2).typeCode = Nothing
                med.entryRelationship(2).typeCode = CDAR2.x_ActRelationshipEntryRelationship.REFR
                ' The supply relationship carries only a template ID and a fixed id root; it holds
                ' no quantity or fill data from the row.
                Dim templateSup1 As New POCD_MT000040Supply
                templateSup1.classCode = Nothing
                templateSup1.classCode = CDAR2.ActClassSupply.SPLY
                templateSup1.moodCode = Nothing
                templateSup1.moodCode = CDAR2.x_DocumentSubstanceMood.EVN
                templateSup1.templateId = New II() {New II}
                templateSup1.templateId(0).root = "2.16.840.1.113883.3.88.11.32.11"
                templateSup1.id = New II() {New II}
                templateSup1.id(0).root = "d2349f15-8828-4639-b799-9b7dda285421"

                med.entryRelationship(2).Item = New CDAR2.POCD_MT000040Supply
                med.entryRelationship(2).Item = templateSup1


                ' Non-blank patient notes also become a precondition criterion, with code "UNK"
                ' and the notes text as display name. The same text already appears in the
                ' frequency cell of the narrative table.
                If Not aMedData(i, 14) Is Nothing Then
                    If aMedData(i, 14).Trim <> "" Then
                        Dim notesPrecondition As New POCD_MT000040Precondition
                        notesPrecondition.templateId = New II() {New II}
                        notesPrecondition.templateId(0).root = "2.16.840.1.113883.10.20.22.4.25"
                        Dim notesCriterion As New CDAR2.POCD_MT000040Criterion
                        notesCriterion.code = New CD
                        notesCriterion.code.code = "ASSERTION"
                        notesCriterion.code.codeSystem = "2.16.840.1.113883.5.4"
                        notesCriterion.value = New CD

                        Dim cdValue As New CD
                        If NKM Then
                            cdValue.nullFlavor = "NI"
                        Else
                            cdValue.code = "UNK"
                            cdValue.displayName = aMedData(i, 14)
                            cdValue.codeSystem = "2.16.840.1.113883.6.96"
                        End If
                        notesCriterion.value = cdValue
                        notesPrecondition.criterion = New POCD_MT000040Criterion
                        notesPrecondition.criterion = notesCriterion
                        med.precondition = New POCD_MT000040Precondition() {New POCD_MT000040Precondition}
                        med.precondition(0) = notesPrecondition
                    End If
                End If
            End If

            ' Each entry links to the section with typeCode DRIV, and its position i matches
            ' narrative row i.
            structureBody.component(2).section.entry(i) = New CDAR2.POCD_MT000040Entry
            structureBody.component(2).section.entry(i).typeCode = Nothing
            structureBody.component(2).section.entry(i).typeCode = CDAR2.x_ActRelationshipEntry.DRIV
            structureBody.component(2).section.entry(i).Item = New Object
            structureBody.component(2).section.entry(i).Item = med
        Next
    End Sub
End Class
