' Builds two sections of a CDA document body inside the partial CCDA class: medications given
' during a visit, written into structureBody.component(14), and allergies, written into
' structureBody.component(1). Each method reads a class-level list, copies every item into a
' two-dimensional string grid, shows chosen grid columns as a narrative table in the section text,
' and then writes one coded entry per grid row. Table cells carry IDs built from the row index,
' and the coded entries point back to them with matching "#" references, so the table and the
' entries must come from the same grid in the same row order. An empty list still yields one
' placeholder row whose coded parts are marked with the NI null flavor.
Option Strict Off

Partial Public Class CCDA

#Region " Summary Section: Medications Administered "

    ''' <summary>
    ''' Reads the class-level aMedicationsAdministered list and the bMedicationsAdministered flag,
    ''' and fills both the section text and the section entries of structureBody.component(14). That
    ''' component and its section must already exist, because both are dereferenced without a check.
    ''' The table and the entries share the grid built below and are keyed by the same row numbers.
    ''' </summary>
    Private Sub SummaryAdministeredMedications(ByRef structureBody As POCD_MT000040StructuredBody, ByRef adminPersonName As PN, ByRef providerName As [ON], ByRef providerAddress As AD, ByRef providerTelephone As TEL)

        '********Create the table columns********
        Dim RxNormThead As New StrucDocTh : ReDim RxNormThead.Text(0) : RxNormThead.Text(0) = "RxNorm Code"
        Dim ProductThead As New StrucDocTh : ReDim ProductThead.Text(0) : ProductThead.Text(0) = "Product"
        Dim GenericThead As New StrucDocTh : ReDim GenericThead.Text(0) : GenericThead.Text(0) = "Generic Name"
        Dim BrandThead As New StrucDocTh : ReDim BrandThead.Text(0) : BrandThead.Text(0) = "Brand Name"
        Dim StrengthThead As New StrucDocTh : ReDim StrengthThead.Text(0) : StrengthThead.Text(0) = "Strength"
        Dim DoseThead As New StrucDocTh : ReDim DoseThead.Text(0) : DoseThead.Text(0) = "Dose"
        Dim RouteThead As New StrucDocTh : ReDim RouteThead.Text(0) : RouteThead.Text(0) = "Route"
        Dim FrequencyThead As New StrucDocTh : ReDim FrequencyThead.Text(0) : FrequencyThead.Text(0) = "Frequency"

        Dim mytable As New StrucDocTable()

        mytable.border = "1"
        mytable.width = "600"

        mytable.thead = New StrucDocThead()
        ReDim mytable.thead.tr(0)
        mytable.thead.tr(0) = New StrucDocTr()
        ' Eight header slots (0 to 7) match the eight grid columns the body loop shows: 0 to 4 and
        ' 7 to 9.
        ReDim mytable.thead.tr(0).Items(7)

        mytable.thead.tr(0).Items(0) = RxNormThead
        mytable.thead.tr(0).Items(1) = ProductThead
        mytable.thead.tr(0).Items(2) = GenericThead
        mytable.thead.tr(0).Items(3) = BrandThead
        mytable.thead.tr(0).Items(4) = StrengthThead
        mytable.thead.tr(0).Items(5) = DoseThead
        mytable.thead.tr(0).Items(6) = RouteThead
        mytable.thead.tr(0).Items(7) = FrequencyThead

        ' cnt is the last row index and never drops below zero, so an empty list still gets a
        ' one-row grid for the placeholder. With three medications cnt is 2, and the grid has rows
        ' 0 to 2.
        Dim cnt As Integer = 0
        If aMedicationsAdministered.Count > 0 Then
            cnt = aMedicationsAdministered.Count - 1
        End If

        Dim bNoKnownMedsAdministered As Boolean = False
        ' Each MedObjStruct field gets a fixed column number below, and later code reads those
        ' numbers directly. Columns 0 to 4 and 7 to 9 feed the table; 0, 2, 5, 6, 8, 10 and 15 to
        ' 17 feed the coded entry. Renumbering a field here means changing both loops.
        Dim aContent(cnt, 17) As String
        Dim medObj As New MedObjStruct()
        Dim row As Integer = 0
        Dim result As String
        If aMedicationsAdministered.Count > 0 Then
            For Each medObj In aMedicationsAdministered
                aContent(row, 0) = medObj.Rxcui
                aContent(row, 1) = medObj.Product
                aContent(row, 2) = medObj.GenericName
                aContent(row, 3) = medObj.BrandName
                aContent(row, 4) = medObj.Strength
                aContent(row, 5) = medObj.StrengthValue
                aContent(row, 6) = medObj.StrengthUnit
                aContent(row, 7) = medObj.Dose
                aContent(row, 8) = medObj.Route
                aContent(row, 9) = medObj.Frequency
                aContent(row, 10) = medObj.StartDate
                aContent(row, 11) = medObj.Status
                aContent(row, 12) = medObj.NDCCode
                aContent(row, 13) = medObj.FillInstructions
                aContent(row, 14) = medObj.PatientNotes
                aContent(row, 15) = medObj.RouteCode
                aContent(row, 16) = medObj.RouteCodeSystem
                aContent(row, 17) = medObj.RouteCodeSystemName

                ' Patient notes are folded into the Frequency cell (column 9), so they appear in
                ' the table's Frequency column. For Frequency "twice daily" and notes "with food",
                ' the cell becomes "twice daily, with food"; with a blank Frequency it holds only
                ' the notes.
                If Not medObj.PatientNotes Is Nothing Then
                    If medObj.PatientNotes.Trim() <> "" Then
                        result = ""
                        ' frequency must be entered before creating formatted string
                        If medObj.Frequency.Trim() <> "" Then
                            result = aContent(row, 9) & ", " & aContent(row, 14)
                        Else
                            result = aContent(row, 14)
                        End If
                        aContent(row, 9) = result
                    End If
                End If

                row = row + 1
            Next
        Else
            ' The placeholder row shows the no-known text in the Product cell only when the class
            ' flag bMedicationsAdministered is True; otherwise the cell is blank. Every other cell
            ' of this row stays Nothing, and the entry loop avoids reading most of them by testing
            ' bNoKnownMedsAdministered first.
            aContent(row, 0) = ""
            aContent(row, 1) = "No Known Medications Administered During Visit"
            If bMedicationsAdministered = False Then
                aContent(row, 1) = ""
            End If
            row = row + 1

            bNoKnownMedsAdministered = True
        End If

        '********Fill the table********
        ReDim mytable.tbody(aContent.GetLength(0) - 1)
        Dim rows, cols As Integer
        ' Each grid row gets its own tbody holding one tr. Because this loop and the entry loop
        ' walk the same row numbers, a cell ID made from rows matches a reference made from
        ' iEntryCount.
        For rows = 0 To aContent.GetLength(0) - 1
            mytable.tbody(rows) = New StrucDocTbody()
            ReDim mytable.tbody(rows).tr(0)
            Dim columns(aContent.GetLength(1) - 1) As StrucDocTd

            mytable.tbody(rows).tr(0) = New StrucDocTr()
            ' The Items array has a slot for each of the 18 grid columns. Displayed cells keep
            ' their grid column number as their position, and the slots of skipped columns stay
            ' Nothing.
            ReDim mytable.tbody(rows).tr(0).Items(aContent.GetLength(1) - 1) 'reserved for additional items
            For cols = 0 To aContent.GetLength(1) - 1
                Select Case cols
                    Case 5, 6, 10, 11, 12, 13, 14, 15, 16, 17
                        'Skip these columns by doing nothing. They are not displayed here.
                    Case Else
                        columns(cols) = New StrucDocTd()
                        ' Only the generic-name cell gets an ID, "AdministeredMed_" plus the row.
                        ' The originalText reference of the material in the matching coded entry
                        ' points to it.
                        If cols = 2 Then columns(cols).ID = "AdministeredMed_" + rows.ToString()
                        ReDim columns(cols).Text(0)
                        columns(cols).Text(0) = aContent(rows, cols)
                        mytable.tbody(rows).tr(0).Items(cols) = columns(cols) 'add columns(cols) in tr
                End Select
            Next
        Next

        ' Replaces any earlier section text with a single item, the table built above.
        structureBody.component(14).section.text = New StrucDocText()
        ReDim structureBody.component(14).section.text.Items(0)
        structureBody.component(14).section.text.Items(0) = mytable

        '********Write coded section entries********
        ReDim structureBody.component(14).section.entry(aContent.GetLength(0) - 1)
        ' One substanceAdministration entry per grid row, including the lone placeholder row when
        ' the list is empty.
        For iEntryCount As Integer = 0 To aContent.GetLength(0) - 1

            Dim tSubstanceAdministration As New POCD_MT000040SubstanceAdministration()
            tSubstanceAdministration.classCode = "SBADM"
            tSubstanceAdministration.moodCode = Nothing
            tSubstanceAdministration.moodCode = x_DocumentSubstanceMood.EVN
            ' On the placeholder row the whole substanceAdministration is flagged NI, and the
            ' effective time, dose, drug code and status value below are flagged NI as well.
            If bNoKnownMedsAdministered = True Then
                tSubstanceAdministration.nullFlavor = "NI"
            End If
            tSubstanceAdministration.templateId = New II(0) {}
            tSubstanceAdministration.templateId(0) = New II()
            tSubstanceAdministration.templateId(0).root = "2.16.840.1.113883.10.20.22.4.16"

            tSubstanceAdministration.id = New II(0) {}
            tSubstanceAdministration.id(0) = New II()
            tSubstanceAdministration.id(0).root = "1.3.6.1.4.1.22812.3.99930.3.4.9"
            ' The extension is the current local time to the second plus the offset hours,
            ' followed by "-MedicationsAdministered" and the row index, which separates entries
            ' built within the same second.
            tSubstanceAdministration.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-MedicationsAdministered" & iEntryCount.ToString()

            ' DRAW
            tSubstanceAdministration.statusCode = New CS()
            tSubstanceAdministration.statusCode.code = "completed" 'this is hardcoded to prevent the value of this field from changing in the source code after the generation of the CCDA. May also change the text status of this CCDA field to "completed".
            Dim oEffectiveTime As New IVL_TS
            ' Two slots: Items(0) is written as low and Items(1) as high, as the ItemsElementName
            ' entries set further down decide.
            ReDim oEffectiveTime.Items(1)

            Dim lowEffectiveTime As New IVXB_TS
            ' The placeholder test comes first because that row's StartDate cell is Nothing, and
            ' the Trim calls in the last branch would throw on it. "UNK" is matched exactly,
            ' without trimming.
            If bNoKnownMedsAdministered = True Then
                lowEffectiveTime.nullFlavor = "NI"
            ElseIf aContent(iEntryCount, 10) = "UNK" Then
                lowEffectiveTime.nullFlavor = "UNK"
            Else
                If aContent(iEntryCount, 10).Trim() <> "" And aContent(iEntryCount, 10).Trim() <> "-" Then
                    ' Only the calendar date is kept (yyyyMMdd), and CDate parses the text using
                    ' the current culture. A blank or "-" start date leaves value unset without
                    ' any null flavor.
                    lowEffectiveTime.value = CDate(aContent(iEntryCount, 10)).ToString("yyyyMMdd")
                End If
            End If
            lowEffectiveTime.inclusive = True
            oEffectiveTime.Items(0) = lowEffectiveTime

            ' The same object, not a copy, is used for low and high, so they are one IVXB_TS
            ' instance. The period therefore starts and ends on the same day, and any later change
            ' to high also changes low.
            oEffectiveTime.Items(1) = lowEffectiveTime
            ' ItemsElementName runs parallel to Items and tells the serializer which element each
            ' item becomes. The two arrays must keep the same length and order, or low and high
            ' are misnamed.
            ReDim oEffectiveTime.ItemsElementName(1)
            oEffectiveTime.ItemsElementName(0) = Nothing
            oEffectiveTime.ItemsElementName(0) = ItemsChoiceType2.low
            oEffectiveTime.ItemsElementName(1) = Nothing
            oEffectiveTime.ItemsElementName(1) = ItemsChoiceType2.high

            ReDim tSubstanceAdministration.effectiveTime(0)
            tSubstanceAdministration.effectiveTime(0) = New IVL_TS()
            tSubstanceAdministration.effectiveTime(0) = oEffectiveTime


            ' DRAW - routeCode
            If aContent(iEntryCount, 8) <> "" And aContent(iEntryCount, 15) <> "" And aContent(iEntryCount, 16) <> "" And aContent(iEntryCount, 17) <> "" Then
                ' A route code is written only when the route text, code, code system and code
                ' system name are all non-empty. In a VB string comparison Nothing equals "", so
                ' the placeholder row, whose cells are Nothing, gets no routeCode.
                tSubstanceAdministration.routeCode = New CE
                tSubstanceAdministration.routeCode.code = aContent(iEntryCount, 15)
                tSubstanceAdministration.routeCode.displayName = aContent(iEntryCount, 8)
                tSubstanceAdministration.routeCode.codeSystem = aContent(iEntryCount, 16)
                tSubstanceAdministration.routeCode.codeSystemName = aContent(iEntryCount, 17)
            End If


            ' DRAW - doseQuantity
            tSubstanceAdministration.doseQuantity = New IVL_PQ()
            ' The dose comes from StrengthValue and StrengthUnit (columns 5 and 6), not from the
            ' Dose column 7. If either of the two is "UNK", the whole dose becomes the UNK null
            ' flavor.
            If bNoKnownMedsAdministered = True Then
                tSubstanceAdministration.doseQuantity.nullFlavor = "NI"
            Else
                If aContent(iEntryCount, 5) <> "UNK" And aContent(iEntryCount, 6) <> "UNK" Then
                    tSubstanceAdministration.doseQuantity.value = aContent(iEntryCount, 5).ToString()
                    tSubstanceAdministration.doseQuantity.unit = aContent(iEntryCount, 6).ToString()
                Else
                    tSubstanceAdministration.doseQuantity.nullFlavor = "UNK"
                End If
            End If


            tSubstanceAdministration.consumable = New POCD_MT000040Consumable
            tSubstanceAdministration.consumable.typeCode = Nothing
            tSubstanceAdministration.consumable.manufacturedProduct = New POCD_MT000040ManufacturedProduct
            tSubstanceAdministration.consumable.manufacturedProduct.classCode = Nothing
            tSubstanceAdministration.consumable.manufacturedProduct.classCodeSpecified = True
            tSubstanceAdministration.consumable.manufacturedProduct.classCode = RoleClassManufacturedProduct.MANU

            ' create template id for this child element
            ReDim tSubstanceAdministration.consumable.manufacturedProduct.templateId(4)
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(0) = New II()
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(0).root = "2.16.840.1.113883.10.20.1.53"
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(1) = New II()
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(1).root = "2.16.840.1.113883.3.88.11.32.9"
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(2) = New II()
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(2).root = "1.3.6.1.4.1.19376.1.5.3.1.4.7.2"
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(2).assigningAuthorityName = "IHE PCC"
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(3) = New II()
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(3).root = "2.16.840.1.113883.3.88.11.83.8.2"
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(3).assigningAuthorityName = "HITSP C83"
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(4) = New II()
            tSubstanceAdministration.consumable.manufacturedProduct.templateId(4).root = "2.16.840.1.113883.10.20.22.4.23"

            Dim manufacturedMaterial1 As New POCD_MT000040Material()

            ' DRAW
            manufacturedMaterial1.code = New CE()
            ' For real rows the drug code is column 0 (Rxcui) in the code system labelled RxNorm,
            ' and its display name is the generic name from column 2.
            If bNoKnownMedsAdministered = True Then
                manufacturedMaterial1.code.nullFlavor = "NI"
            Else
                manufacturedMaterial1.code.code = aContent(iEntryCount, 0)
                manufacturedMaterial1.code.codeSystem = "2.16.840.1.113883.6.88"
                manufacturedMaterial1.code.codeSystemName = "RxNorm"
                manufacturedMaterial1.code.displayName = aContent(iEntryCount, 2)
            End If
            manufacturedMaterial1.code.originalText = New ED()
            manufacturedMaterial1.code.originalText.reference = New TEL()
            ' The reference points to the generic-name cell of the same row. For entry 0 the value
            ' is "#AdministeredMed_0", which matches the ID the table loop gave row 0.
            manufacturedMaterial1.code.originalText.reference.value = "#AdministeredMed_" + iEntryCount.ToString()

            ' DRAW
            manufacturedMaterial1.name = New EN
            ReDim manufacturedMaterial1.name.Text(0)
            ' On the placeholder row, name.Text(0) stays Nothing.
            If bNoKnownMedsAdministered = False Then
                manufacturedMaterial1.name.Text(0) = aContent(iEntryCount, 2)
            End If

            tSubstanceAdministration.consumable.manufacturedProduct.Item = New POCD_MT000040Material()
            tSubstanceAdministration.consumable.manufacturedProduct.Item = manufacturedMaterial1


            ' A single SUBJ relationship attaches a status observation to the administration.
            tSubstanceAdministration.entryRelationship = New POCD_MT000040EntryRelationship(0) {}
            tSubstanceAdministration.entryRelationship(0) = New POCD_MT000040EntryRelationship()
            tSubstanceAdministration.entryRelationship(0).typeCode = Nothing
            tSubstanceAdministration.entryRelationship(0).typeCode = x_ActRelationshipEntryRelationship.SUBJ

            Dim oObservation As New POCD_MT000040Observation()
            oObservation.classCode = "OBS"
            oObservation.moodCode = Nothing
            oObservation.moodCode = x_ActMoodDocumentObservation.EVN
            oObservation.templateId = New II(1) {}
            oObservation.templateId(0) = New II()
            oObservation.templateId(0).root = "2.16.840.1.113883.10.20.1.47"
            oObservation.templateId(1) = New II()
            oObservation.templateId(1).root = "2.16.840.1.113883.10.20.1.57"
            oObservation.code = New CD()
            oObservation.code.code = "33999-4"
            oObservation.code.codeSystem = "2.16.840.1.113883.6.1"
            oObservation.code.codeSystemName = "LOINC"
            oObservation.code.displayName = "Status"
            oObservation.statusCode = New CS()
            oObservation.statusCode.code = "completed"

            'DRAW
            oObservation.value = New ANY(0) {}
            Dim oMedicationStatusValue As New CE
            ' For every real row the status value is the fixed code displayed as "Active". The
            ' medObj.Status text copied into column 11 is not consulted.
            If bNoKnownMedsAdministered = True Then
                oMedicationStatusValue.nullFlavor = "NI"
            Else
                oMedicationStatusValue.code = "55561003"
                oMedicationStatusValue.displayName = "Active"
                oMedicationStatusValue.codeSystem = "2.16.840.1.113883.6.96"
            End If
            oObservation.value(0) = New CE
            oObservation.value(0) = oMedicationStatusValue

            tSubstanceAdministration.entryRelationship(0).Item = New POCD_MT000040Observation()
            tSubstanceAdministration.entryRelationship(0).Item = oObservation

            ' Each entry goes in at the same index as its grid row, with typeCode DRIV, and wraps
            ' the substanceAdministration built above.
            structureBody.component(14).section.entry(iEntryCount) = New POCD_MT000040Entry()
            structureBody.component(14).section.entry(iEntryCount).typeCode = Nothing
            structureBody.component(14).section.entry(iEntryCount).typeCode = x_ActRelationshipEntry.DRIV
            structureBody.component(14).section.entry(iEntryCount).Item = New POCD_MT000040SubstanceAdministration()
            structureBody.component(14).section.entry(iEntryCount).Item = tSubstanceAdministration

        Next

    End Sub
#End Region


#Region " Create HITSP ALLERGIES Section "

    ''' <summary>
    ''' Reads the class-level aAllergies list and the bAllergies flag, and fills the section text
    ''' and the section entries of structureBody.component(1), which must already hold a section.
    ''' Each grid row becomes an act that wraps an allergy observation. That observation in turn
    ''' holds a status observation and a reaction observation, and each of them references a table
    ''' cell by row index.
    ''' </summary>
    Private Sub SummaryAllergies(ByRef structureBody As POCD_MT000040StructuredBody)

        '********Create the table columns********
        Dim sHeadingCode As New StrucDocTh() : ReDim sHeadingCode.Text(0) : sHeadingCode.Text(0) = "Code"
        Dim sHeadingCodeSystem As New StrucDocTh() : ReDim sHeadingCodeSystem.Text(0) : sHeadingCodeSystem.Text(0) = "CodeSystem"
        Dim sHeadingSubstance As New StrucDocTh() : ReDim sHeadingSubstance.Text(0) : sHeadingSubstance.Text(0) = "Allergy Substance"
        Dim sHeadingReaction As New StrucDocTh() : ReDim sHeadingReaction.Text(0) : sHeadingReaction.Text(0) = "Reaction"
        Dim sHeadingStatus As New StrucDocTh() : ReDim sHeadingStatus.Text(0) : sHeadingStatus.Text(0) = "Status"

        Dim mytable As New StrucDocTable()

        mytable.border = "1"
        ' The table width is set to "100", unlike the "600" used for the medications table.
        mytable.width = "100"

        mytable.thead = New StrucDocThead()
        ReDim mytable.thead.tr(0)
        mytable.thead.tr(0) = New StrucDocTr()
        ' Six header slots (0 to 5) hold five headings. The body shows grid columns 0 to 3 and 5,
        ' and grid column 4 is never filled.
        ReDim mytable.thead.tr(0).Items(5)

        mytable.thead.tr(0).Items(0) = sHeadingCode
        mytable.thead.tr(0).Items(1) = sHeadingCodeSystem
        mytable.thead.tr(0).Items(2) = sHeadingSubstance
        mytable.thead.tr(0).Items(3) = sHeadingReaction
        mytable.thead.tr(0).Items(4) = sHeadingStatus

        ' As in the medications section, cnt is never below zero, so an empty list still gets one
        ' grid row for the placeholder.
        Dim cnt As Integer = 0
        If aAllergies.Count > 0 Then
            cnt = aAllergies.Count - 1
        End If

        Dim bNoKnownAllergies As Boolean = False
        ' Columns: 0 medication code, 1 code system, 2 substance, 3 reaction, 5 status, 6 status
        ' code, 7 reaction code, 8 severity code, 9 start date. The entry loop reads these by
        ' number, so any change must be made in both loops.
        Dim sContent(cnt, 9) As String
        Dim allergyObj As New AllergyObjStruct()
        Dim row As Integer = 0
        If aAllergies.Count > 0 Then
            For Each allergyObj In aAllergies
                sContent(row, 0) = allergyObj.MedicationCode
                sContent(row, 1) = allergyObj.CodeSystem
                sContent(row, 2) = allergyObj.Medication
                sContent(row, 3) = allergyObj.Reaction
                sContent(row, 5) = allergyObj.Status
                sContent(row, 6) = allergyObj.StatusCode
                sContent(row, 7) = allergyObj.ReactionCode
                sContent(row, 8) = allergyObj.SeverityCode
                sContent(row, 9) = allergyObj.StartDate

                row = row + 1
            Next

        Else
            ' The placeholder row shows "No Known Allergies" in the substance cell only when
            ' bAllergies is True; otherwise the cell is blank. Its other cells stay Nothing.
            bNoKnownAllergies = True

            sContent(row, 0) = ""
            sContent(row, 2) = "No Known Allergies"
            If bAllergies = False Then
                sContent(row, 2) = ""
            End If
            row = row + 1
        End If

        '********Fill the table********
        ReDim mytable.tbody(sContent.GetLength(0) - 1)
        Dim rows, cols As Integer
        For rows = 0 To sContent.GetLength(0) - 1
            mytable.tbody(rows) = New StrucDocTbody()
            ReDim mytable.tbody(rows).tr(0)
            Dim columns(sContent.GetLength(1) - 1) As StrucDocTd

            mytable.tbody(rows).tr(0) = New StrucDocTr()
            ReDim mytable.tbody(rows).tr(0).Items(sContent.GetLength(1) - 1) 'reserved for additional items
            For cols = 0 To sContent.GetLength(1) - 1
                ' A cell object is created for every column, but only the displayed ones are
                ' placed into the row. Skipped slots in Items stay Nothing, so each displayed cell
                ' keeps its grid column number as its position.
                columns(cols) = New StrucDocTd()
                If cols = 6 Or cols = 7 Or cols = 8 Or cols = 9 Or cols = 4 Then
                    'Skip these columns by doing nothing. They are not displayed here.
                Else
                    ' These cell IDs are the targets of the entry references "#allergyProduct_",
                    ' "#allergyStatus_" and "#allergyReaction_", all keyed by the same row index.
                    If cols = 2 Then columns(cols).ID = "allergyProduct_" + rows.ToString()
                    If cols = 3 Then columns(cols).ID = "allergyReaction_" + rows.ToString()
                    If cols = 5 Then columns(cols).ID = "allergyStatus_" + rows.ToString()
                    ReDim columns(cols).Text(0)
                    columns(cols).Text(0) = sContent(rows, cols)
                    mytable.tbody(rows).tr(0).Items(cols) = columns(cols) 'add columns(cols) in tr
                End If
            Next
        Next

        ' Replaces any earlier text of component(1) with the table as its only item.
        structureBody.component(1).section.text = New StrucDocText()
        ReDim structureBody.component(1).section.text.Items(0)
        structureBody.component(1).section.text.Items(0) = mytable

        '********Write coded section entries********
        ReDim structureBody.component(1).section.entry(sContent.GetLength(0) - 1)
        ' One act entry per grid row. The placeholder row produces an entry whose inner
        ' observations are all marked NI.
        For iEntryCount As Integer = 0 To sContent.GetLength(0) - 1
            Dim oAct As New POCD_MT000040Act()
            oAct.classCode = Nothing
            oAct.classCode = x_ActClassDocumentEntryAct.ACT
            oAct.moodCode = Nothing
            oAct.moodCode = x_DocumentActMood.EVN
            oAct.templateId = New II(3) {}
            oAct.templateId(0) = New II()
            oAct.templateId(0).root = "2.16.840.1.113883.10.20.22.4.30"
            oAct.id = New II(0) {}
            oAct.id(0) = New II()
            ' This root is a fixed constant, so every allergy act in every document carries the
            ' same id. The allergy observation and the reaction below follow the same pattern.
            oAct.id(0).root = "61a12a38-2016-4405-850f-243cef9802b2"
            oAct.code = New CD()
            ' The act's code carries only the NA null flavor, and its status is fixed at "active".
            oAct.code.nullFlavor = "NA"
            oAct.statusCode = New CS()
            oAct.statusCode.code = "active"

            Dim oEffectiveTime As New IVL_TS
            ' Only a low bound is given here, unlike the medications entry, which also writes a
            ' high.
            ReDim oEffectiveTime.Items(0)
            Dim lowEffectiveTime As New IVXB_TS
            If bNoKnownAllergies = True Then
                lowEffectiveTime.nullFlavor = "NI"
            ElseIf sContent(iEntryCount, 9) = "UNK" Then
                lowEffectiveTime.nullFlavor = "UNK"
            ElseIf sContent(iEntryCount, 9).Trim() <> "" And sContent(iEntryCount, 9).Trim() <> "-" Then
                ' Keeps the full time plus the UTC offset. The zzz specifier yields an offset such
                ' as "+05:30", and Replace strips its colon to give "+0530". The rest of the
                ' format has no separators, so only that colon is removed.
                lowEffectiveTime.value = CDate(sContent(iEntryCount, 9)).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
            End If
            lowEffectiveTime.inclusive = True
            oEffectiveTime.Items(0) = lowEffectiveTime

            ReDim oEffectiveTime.ItemsElementName(0)
            oEffectiveTime.ItemsElementName(0) = Nothing
            oEffectiveTime.ItemsElementName(0) = ItemsChoiceType2.low

            oAct.effectiveTime = New IVL_TS()
            ' The same IVL_TS instance is shared by the act, the allergy observation and the
            ' reaction observation. Changing the time for one of them changes it for all three.
            oAct.effectiveTime = oEffectiveTime

            oAct.entryRelationship = New POCD_MT000040EntryRelationship(0) {}
            oAct.entryRelationship(0) = New POCD_MT000040EntryRelationship()
            oAct.entryRelationship(0).typeCode = Nothing
            oAct.entryRelationship(0).typeCode = x_ActRelationshipEntryRelationship.SUBJ
            ' On the act's relationship inversionInd is False, while both relationships nested in
            ' the allergy observation below set it to True.
            oAct.entryRelationship(0).inversionInd = False


            Dim oObservation As New POCD_MT000040Observation()
            oObservation.classCode = "OBS"
            oObservation.moodCode = Nothing
            oObservation.moodCode = x_ActMoodDocumentObservation.EVN
            ' On the placeholder row the allergy observation is flagged NI, and so are its status
            ' observation and reaction observation.
            If bNoKnownAllergies = True Then
                oObservation.nullFlavor = "NI"
            End If
            oObservation.templateId = New II(0) {}
            oObservation.templateId(0) = New II()
            oObservation.templateId(0).root = "2.16.840.1.113883.10.20.22.4.7"
            oObservation.id = New II(0) {}
            oObservation.id(0) = New II()
            oObservation.id(0).root = "0a794f49-e40a-4799-b8ee-8fe7ad38c378"
            oObservation.code = New CD()
            ' The observation code is "ASSERTION" in the code system given on the next line; the
            ' actual finding goes in value.
            oObservation.code.code = "ASSERTION"
            oObservation.code.codeSystem = "2.16.840.1.113883.5.4"
            oObservation.statusCode = New CS()
            oObservation.statusCode.code = "completed"

            oObservation.effectiveTime = New IVL_TS()
            oObservation.effectiveTime = oEffectiveTime

            oObservation.value = New ANY(0) {}
            Dim oAllergyValue As New CE
            If bNoKnownAllergies = True Then
                oAllergyValue.nullFlavor = "NI"
            Else
                ' Every real row gets the same fixed value, displayed as "Propensity to adverse
                ' reaction to drug", whatever the substance is.
                oAllergyValue.code = "419511003"
                oAllergyValue.displayName = "Propensity to adverse reaction to drug"
                oAllergyValue.codeSystem = "2.16.840.1.113883.6.96"
                oAllergyValue.codeSystemName = "SNOMED CT"
            End If
            oObservation.value(0) = New CE
            oObservation.value(0) = oAllergyValue

            oObservation.participant = New POCD_MT000040Participant2(0) {}
            oObservation.participant(0) = New POCD_MT000040Participant2()
            ' The substance goes in as a CSM participant whose playing entity is typed MMAT. Its
            ' code comes from column 0 with column 2 as display name, and its code system is
            ' always the one labelled RxNorm, even though the table shows column 1 as the code
            ' system.
            oObservation.participant(0).typeCode = "CSM"
            oObservation.participant(0).participantRole = New POCD_MT000040ParticipantRole()
            oObservation.participant(0).participantRole.classCode = "MANU"
            oObservation.participant(0).participantRole.Item = New POCD_MT000040PlayingEntity()

            Dim oPlayingEntity As New POCD_MT000040PlayingEntity()
            oPlayingEntity.classCode = "MMAT"
            oPlayingEntity.code = New CE()
            If bNoKnownAllergies = True Then
                oPlayingEntity.code.nullFlavor = "NI"
            Else
                oPlayingEntity.code.code = sContent(iEntryCount, 0)
                oPlayingEntity.code.displayName = sContent(iEntryCount, 2)
                oPlayingEntity.code.codeSystem = "2.16.840.1.113883.6.88"
                oPlayingEntity.code.codeSystemName = "RxNorm"
            End If

            oPlayingEntity.code.originalText = New ED()
            oPlayingEntity.code.originalText.reference = New TEL()
            ' Points to the substance cell of the same row: for entry 0 the reference is
            ' "#allergyProduct_0", the ID the table loop gave that cell.
            oPlayingEntity.code.originalText.reference.value = "#allergyProduct_" + iEntryCount.ToString()

            oObservation.participant(0).participantRole.Item = oPlayingEntity

            oObservation.entryRelationship = New POCD_MT000040EntryRelationship(2) {}
            oObservation.entryRelationship(0) = New POCD_MT000040EntryRelationship()
            oObservation.entryRelationship(0).typeCode = Nothing
            oObservation.entryRelationship(0).typeCode = x_ActRelationshipEntryRelationship.SUBJ
            ' inversionInd is True on both nested relationships (status here and reaction below).
            ' The nested observation is the subject of, or the manifestation within, the allergy
            ' observation.
            oObservation.entryRelationship(0).inversionInd = True


            ' The status observation is attached through the SUBJ relationship set up just above.
            ' Its text references the Status cell of the table row.
            Dim oStatusObservation As New POCD_MT000040Observation()
            oStatusObservation.classCode = "OBS"
            oStatusObservation.moodCode = Nothing
            oStatusObservation.moodCode = x_ActMoodDocumentObservation.EVN
            If bNoKnownAllergies = True Then
                oStatusObservation.nullFlavor = "NI"
            End If
            oStatusObservation.templateId = New II(0) {}
            oStatusObservation.templateId(0) = New II()
            oStatusObservation.templateId(0).root = "2.16.840.1.113883.10.20.22.4.28"
            oStatusObservation.code = New CD()
            If bNoKnownAllergies = True Then
                oStatusObservation.code.nullFlavor = "NI"
            Else
                oStatusObservation.code.code = "33999-4"
                oStatusObservation.code.displayName = "STATUS"
                oStatusObservation.code.codeSystem = "2.16.840.1.113883.6.1"
                oStatusObservation.code.codeSystemName = "LOINC"
            End If
            oStatusObservation.text = New ED()
            oStatusObservation.text.reference = New TEL()
            oStatusObservation.text.reference.value = "#allergyStatus_" + iEntryCount.ToString()
            oStatusObservation.statusCode = New CS()
            oStatusObservation.statusCode.code = "completed"

            oStatusObservation.value = New ANY(0) {}

            oStatusObservation.value(0) = New CE()
            ' The value is built from the Status text (column 5) and StatusCode (column 6), not
            ' from SeverityCode. Both must be non-empty; otherwise the value becomes UNK.
            Dim oSeverityValue As New CE
            If bNoKnownAllergies = True Then
                oSeverityValue.nullFlavor = "NI"
            Else
                If sContent(iEntryCount, 5) <> "" And sContent(iEntryCount, 6) <> "" Then
                    oSeverityValue.code = sContent(iEntryCount, 6)
                    oSeverityValue.displayName = sContent(iEntryCount, 5)
                    oSeverityValue.codeSystem = "2.16.840.1.113883.6.96"
                    oSeverityValue.codeSystemName = "SNOMED CT"
                Else
                    oSeverityValue.nullFlavor = "UNK"
                End If
            End If
            oStatusObservation.value(0) = oSeverityValue

            oObservation.entryRelationship(0).Item = New Object
            oObservation.entryRelationship(0).Item = oStatusObservation

            oObservation.entryRelationship(1) = New POCD_MT000040EntryRelationship()
            oObservation.entryRelationship(1).typeCode = Nothing
            ' The second relationship, typed MFST, attaches the reaction observation.
            oObservation.entryRelationship(1).typeCode = x_ActRelationshipEntryRelationship.MFST
            oObservation.entryRelationship(1).inversionInd = True

            Dim oReactionObservation As New POCD_MT000040Observation()
            oReactionObservation.classCode = "OBS"
            oReactionObservation.moodCode = Nothing
            oReactionObservation.moodCode = x_ActMoodDocumentObservation.EVN
            If bNoKnownAllergies = True Then
                oReactionObservation.nullFlavor = "NI"
            End If
            oReactionObservation.templateId = New II(0) {}
            oReactionObservation.templateId(0) = New II()
            oReactionObservation.templateId(0).root = "2.16.840.1.113883.10.20.22.4.9"
            oReactionObservation.id = New II(0) {}
            oReactionObservation.id(0) = New II()
            oReactionObservation.id(0).root = "4adc1020-7b14-11db-9fe1-0800200c9a64"
            oReactionObservation.code = New CD()
            If bNoKnownAllergies = True Then
                oReactionObservation.code.nullFlavor = "NI"
            Else
                ' Real rows give the reaction observation's code the NA null flavor, and the
                ' placeholder gives it NI.
                oReactionObservation.code.nullFlavor = "NA" 'no codes for Allergies Reactions at this time 
            End If

            oReactionObservation.text = New ED()
            oReactionObservation.text.reference = New TEL()
            oReactionObservation.text.reference.value = "#allergyReaction_" + iEntryCount.ToString()
            oReactionObservation.statusCode = New CS()
            oReactionObservation.statusCode.code = "completed"
            oReactionObservation.effectiveTime = New IVL_TS()
            oReactionObservation.effectiveTime = oEffectiveTime

            oReactionObservation.value = New ANY(0) {}
            oReactionObservation.value(0) = New CD()
            Dim oAllergyReaction As New CD
            ' This test is not guarded by bNoKnownAllergies. On the placeholder row both cells are
            ' Nothing, which compares equal to "", so the reaction value gets UNK while the
            ' observation around it is marked NI.
            If sContent(iEntryCount, 7) <> "" And sContent(iEntryCount, 3) <> "" Then
                oAllergyReaction.code = sContent(iEntryCount, 7)
                oAllergyReaction.displayName = sContent(iEntryCount, 3)
                oAllergyReaction.codeSystem = "2.16.840.1.113883.6.96"
            Else
                oAllergyReaction.nullFlavor = "UNK"
            End If
            oReactionObservation.value(0) = oAllergyReaction
            oObservation.entryRelationship(1).Item = New Object
            oObservation.entryRelationship(1).Item = oReactionObservation

            ' The allergy observation, with its status and reaction children, becomes the subject
            ' of the act.
            oAct.entryRelationship(0).Item = New POCD_MT000040Observation()
            oAct.entryRelationship(0).Item = oObservation

            ' The entry goes in at the grid row's index with typeCode DRIV and holds the act,
            ' keeping entries in the same order as the table rows they reference.
            structureBody.component(1).section.entry(iEntryCount) = New POCD_MT000040Entry()
            structureBody.component(1).section.entry(iEntryCount).typeCode = Nothing
            structureBody.component(1).section.entry(iEntryCount).typeCode = x_ActRelationshipEntry.DRIV
            structureBody.component(1).section.entry(iEntryCount).Item = New Object
            structureBody.component(1).section.entry(iEntryCount).Item = oAct

        Next

    End Sub
#End Region


End Class
