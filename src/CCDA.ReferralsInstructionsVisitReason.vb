' Builds three sections of a CDA structured body (referrals, clinical instructions and visit
' reasons) from the class's aReferrals, aInstructions and aVisitReasons collections. Each method
' first copies its collection into a string grid tmpAr, then turns each grid row into its own
' tbody of a narrative table whose first cells carry IDs such as ReferralDescription_0.
' SummaryReferrals and SummaryInstuctions then build one coded entry per grid row, and each
' entry's text reference points back to its row's cell ID. An empty collection still yields one
' placeholder row, and a local bNoKnownData flag then puts null flavors in the coded fields.
' Referrals are appended to component(10), while instructions and visit reasons overwrite the
' narrative of components 12 and 13, so those components and their sections must already exist in
' structureBody.
Option Strict Off
Imports CDAr2


Partial Public Class CCDA


    ''' <summary>
    ''' Builds the Referrals table and one encounter entry per referral in component(10). Both the
    ''' table and the entries are appended after whatever that section already holds, so this can
    ''' run after other code has filled the section.
    ''' </summary>
    Private Sub SummaryReferrals(ByRef structureBody As POCD_MT000040StructuredBody,
                           ByRef adminPersonName As PN,
                           ByRef providerName As [ON],
                           ByRef providerAddress As AD,
                           ByRef providerTelephone As TEL)
        'CDA Builder R1
        'CCDA_R1_1_IG_Final_Sept2010.pdf

        'Referral entry
        '2.16.840.1.113883.10.20.22.4.40
        'Status Observation
        '2.16.840.1.113883.10.20.22.4.19
        Dim row As Integer = 0
        Dim col As Integer
        Dim i As Integer
        Dim bNoKnownData As Boolean

        'table row and column headers
        'Standard Specifiation 2.4.1 Narrative Block Banded Columns
        Dim trh_PrimaryProvider As New StrucDocTh
        ReDim trh_PrimaryProvider.Text(0)
        trh_PrimaryProvider.Text(0) = "Provider"

        Dim trh_Date As New StrucDocTh
        ReDim trh_Date.Text(0)
        trh_Date.Text(0) = "Date"

        Dim trh_Details As New StrucDocTh
        ReDim trh_Details.Text(0)
        trh_Details.Text(0) = "Details"

        'Narrative Block
        Dim tableX As New StrucDocTable
        tableX.border = "1"
        tableX.width = "600"
        tableX.thead = New StrucDocThead
        ReDim tableX.thead.tr(0)
        tableX.thead.tr(0) = New StrucDocTr
        ReDim tableX.thead.tr(0).Items(3)
        tableX.thead.tr(0).Items(0) = trh_PrimaryProvider
        tableX.thead.tr(0).Items(1) = trh_Date
        tableX.thead.tr(0).Items(2) = trh_Details


        Dim refObj As ReferralObjStruct
        Dim tmpAr(,) As String

        'table row and column data

        If aReferrals.Count > 0 Then
            ' The grid has one row per referral and ten columns (0 to 9), and only 0 to 8 are
            ' filled. For example, three referrals give tmpAr(2, 9), which is 3 rows by 10
            ' columns. An empty list still gets one row, for the placeholder.
            ReDim tmpAr(aReferrals.Count - 1, 9)
        Else
            ReDim tmpAr(0, 9)
        End If

        ' row and col are reset before filling. Below, col counts grid rows rather than columns,
        ' and it ends equal to the number of rows written.
        row = 0
        col = 0
        bNoKnownData = False

        If aReferrals.Count > 0 Then

            For Each refObj In aReferrals


                tmpAr(col, 0) = refObj.ProviderName
                tmpAr(col, 1) = refObj.StartDate
                tmpAr(col, 2) = refObj.Description
                tmpAr(col, 3) = refObj.Street1
                tmpAr(col, 4) = refObj.Street2
                tmpAr(col, 5) = refObj.City
                tmpAr(col, 6) = refObj.State
                tmpAr(col, 7) = refObj.Zip
                tmpAr(col, 8) = refObj.Telephone
                col += 1
            Next
        Else
            ' bNoKnownData marks the placeholder row. Every coded field built below then gets null
            ' flavor NI in place of referral data.
            bNoKnownData = True

            tmpAr(col, 0) = "No Known Referrals"

            ' The placeholder text shows only when bReferrals is True. Otherwise the row is blank,
            ' but it still produces a table row and an NI-filled entry.
            If bReferrals = False Then
                tmpAr(col, 0) = ""
            End If

            col += 1
        End If
        ' Each grid row gets its own tbody with a single tr, so the tbody index equals the grid
        ' row index used in the cell IDs.
        ReDim tableX.tbody((tmpAr.GetLength(0) - 1))

        For row = 0 To tmpAr.GetLength(0) - 1
            tableX.tbody(row) = New StrucDocTbody()
            ReDim tableX.tbody(row).tr(0)

            Dim std(tmpAr.GetLength(1) - 1) As StrucDocTd
            tableX.tbody(row).tr(0) = New StrucDocTr
            ' The row's Items array is sized to all ten grid columns, but only columns 0 to 2
            ' (provider, date, details) become cells. The address and phone columns feed only the
            ' coded entry.
            ReDim tableX.tbody(row).tr(0).Items(tmpAr.GetLength(1) - 1)

            For col = 0 To tmpAr.GetLength(1) - 1
                std(col) = New StrucDocTd()
                If col <= 2 Then
                    ' The ReferralDescription_n ID is the target of both text references built
                    ' below, "#ReferralDescription_" & row. Renaming one side breaks the link.
                    If col = 0 Then std(col).ID = "ReferralProvider_" & row.ToString
                    If col = 2 Then std(col).ID = "ReferralDescription_" & row.ToString
                    ReDim std(col).Text(0)
                    std(col).Text(0) = tmpAr(row, col) 'RowCell
                    tableX.tbody(row).tr(0).Items(col) = std(col)
                End If
            Next
        Next

        i = 0
        ' Either creates the section text with one slot at index 0, or grows Items by one slot
        ' while keeping existing content. For example, if one item is already present, i becomes
        ' 1, ReDim Preserve makes two slots, and the table lands at index 1.
        If structureBody.component(10).section.text Is Nothing Then
            structureBody.component(10).section.text = New StrucDocText
            ReDim structureBody.component(10).section.text.Items(0)
        Else
            If Not structureBody.component(10).section.text.Items Is Nothing Then
                i = structureBody.component(10).section.text.Items.Length
            End If

            With structureBody.component(10).section.text
                ReDim Preserve .Items(i)
            End With

        End If
        tableX.caption = New StrucDocCaption()
        ReDim tableX.caption.Text(0)
        tableX.caption.Text(0) = "Referrals"
        structureBody.component(10).section.text.Items(i) = tableX

        'add entries
        '2.16.840.1.113883.10.20.22.4.40
        'each row is a referral
        i = 0
        ' Entries are appended too. For example, with 2 existing entries and 3 grid rows, ReDim
        ' Preserve .entry(2 + 3 - 1) gives five slots, and the rows fill indexes 2, 3 and 4 as i
        ' advances.
        If Not structureBody.component(10).section.entry Is Nothing Then
            i = structureBody.component(10).section.entry.Length
        End If

        With structureBody.component(10).section
            ReDim Preserve .entry(i + tmpAr.GetLength(0) - 1)
        End With


        For row = 0 To tmpAr.GetLength(0) - 1
            '//------------------Referral Begin

            Dim referral_Effective_Time As New IVL_TS
            ReDim referral_Effective_Time.Items(0)
            Dim referral_Low_High As New IVXB_TS
            ' The placeholder row never reads its date cell. For a real row, a blank or "-" date
            ' leaves low with neither a value nor a nullFlavor. Any other text is parsed by CDate
            ' using the current culture and is written as yyyyMMdd.
            If bNoKnownData = True Then
                referral_Low_High.nullFlavor = "NI"
            Else
                If (tmpAr(row, 1).Trim <> "" And tmpAr(row, 1).Trim <> "-") Then
                    referral_Low_High.value = CDate(tmpAr(row, 1)).ToString("yyyyMMdd")
                End If
            End If
            referral_Low_High.inclusive = True
            referral_Effective_Time.Items(0) = referral_Low_High
            ReDim referral_Effective_Time.ItemsElementName(0)
            referral_Effective_Time.ItemsElementName(0) = New ItemsChoiceType2
            referral_Effective_Time.ItemsElementName(0) = ItemsChoiceType2.low

            Dim entry0_Referral As New POCD_MT000040Encounter
            entry0_Referral.classCode = "ENC"
            'unclear if its an actual event or a proposal[request] of an encounter
            'must maintain backwards compatibility to v1.1
            entry0_Referral.moodCode = New CDAr2.x_DocumentEncounterMood
            ' ARQ records the referral as a requested encounter rather than one that took place.
            entry0_Referral.moodCode = CDAr2.x_DocumentEncounterMood.ARQ
            ' Four templateId slots are allocated, but only the first gets a root.
            ReDim entry0_Referral.templateId(3)
            entry0_Referral.templateId(0) = New II
            entry0_Referral.templateId(0).root = "2.16.840.1.113883.10.20.22.4.40"

            ReDim entry0_Referral.id(0)
            entry0_Referral.id(0) = New II
            ' The root is fixed for every referral entry, so the extension alone tells entries
            ' apart.
            entry0_Referral.id(0).root = "1.3.6.1.4.1.22812.3.99930.3.4.13.1"
            ' The extension comes from the clock to the second plus the UTC offset hours (zz,
            ' e.g. "+02"), and the row index that separates entries built within the same second.
            entry0_Referral.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-Referrals" & row.ToString

            entry0_Referral.code = New CD
            entry0_Referral.code.nullFlavor = "UNK" '"NI" fail validation with null flavor information required

            entry0_Referral.text = New ED()
            entry0_Referral.text.reference = New TEL
            ' Points to the Details cell of the same table row, so the encounter's text is the
            ' referral description.
            entry0_Referral.text.reference.value = "#ReferralDescription_" & row.ToString

            entry0_Referral.effectiveTime = New IVL_TS

            entry0_Referral.effectiveTime = referral_Effective_Time
            ReDim entry0_Referral.performer(0)
            entry0_Referral.performer(0) = New POCD_MT000040Performer2

            Dim referral_AssignedEntity As POCD_MT000040AssignedEntity
            referral_AssignedEntity = New POCD_MT000040AssignedEntity
            ReDim referral_AssignedEntity.id(0)
            referral_AssignedEntity.id(0) = New II
            ' The placeholder gets a fixed OID root and a cleared classCode. Real rows get a new
            ' GUID on every build, so their ids differ between runs.
            If bNoKnownData = True Then
                referral_AssignedEntity.classCode = Nothing
                referral_AssignedEntity.id(0).root = "2.16.840.1.113883.3.3208.101.3"
            Else
                referral_AssignedEntity.id(0).root = System.Guid.NewGuid.ToString
            End If
            ReDim referral_AssignedEntity.addr(0)
            referral_AssignedEntity.addr(0) = New AD
            If bNoKnownData = True Then
                referral_AssignedEntity.addr(0).nullFlavor = "NI"
            Else
                Dim referral_AssignedEntity_addr_0 As New AD
                ' There are five address parts in a fixed order: two street lines, city, state and
                ' postal code. Each empty part gets NI, so the element is still emitted. VB's <>
                ' "" comparison also treats a Nothing field as empty.
                ReDim referral_AssignedEntity_addr_0.Items(4)

                referral_AssignedEntity_addr_0.Items(0) = New adxpstreetAddressLine
                If tmpAr(row, 3) <> "" Then
                    ReDim referral_AssignedEntity_addr_0.Items(0).Text(0)
                    referral_AssignedEntity_addr_0.Items(0).Text(0) = tmpAr(row, 3) 'provider address
                Else
                    referral_AssignedEntity_addr_0.Items(0).nullFlavor = "NI"
                End If

                referral_AssignedEntity_addr_0.Items(1) = New adxpstreetAddressLine
                If tmpAr(row, 4) <> "" Then
                    ReDim referral_AssignedEntity_addr_0.Items(1).Text(0)
                    referral_AssignedEntity_addr_0.Items(1).Text(0) = tmpAr(row, 4) 'provider address
                Else
                    referral_AssignedEntity_addr_0.Items(1).nullFlavor = "NI"
                End If

                referral_AssignedEntity_addr_0.Items(2) = New adxpcity
                If tmpAr(row, 5) <> "" Then
                    ReDim referral_AssignedEntity_addr_0.Items(2).Text(0)
                    referral_AssignedEntity_addr_0.Items(2).Text(0) = tmpAr(row, 5) 'provider address
                Else
                    referral_AssignedEntity_addr_0.Items(2).nullFlavor = "NI"
                End If

                referral_AssignedEntity_addr_0.Items(3) = New adxpstate
                If tmpAr(row, 6) <> "" Then
                    ReDim referral_AssignedEntity_addr_0.Items(3).Text(0)
                    referral_AssignedEntity_addr_0.Items(3).Text(0) = tmpAr(row, 6) 'provider address
                Else
                    referral_AssignedEntity_addr_0.Items(3).nullFlavor = "NI"
                End If

                referral_AssignedEntity_addr_0.Items(4) = New adxppostalCode
                If tmpAr(row, 7) <> "" Then
                    ReDim referral_AssignedEntity_addr_0.Items(4).Text(0)
                    referral_AssignedEntity_addr_0.Items(4).Text(0) = tmpAr(row, 7) 'provider address
                Else
                    referral_AssignedEntity_addr_0.Items(4).nullFlavor = "NI"
                End If

                referral_AssignedEntity.addr(0) = referral_AssignedEntity_addr_0
            End If


            ReDim referral_AssignedEntity.telecom(0)
            referral_AssignedEntity.telecom(0) = New TEL
            If bNoKnownData = True Then
                referral_AssignedEntity.telecom(0).nullFlavor = "NI"
            Else
                Dim refPhone As New TEL
                ' A non-empty phone becomes a "tel:" URI marked WP (work place). An empty one gets
                ' NI, like the address parts.
                If tmpAr(row, 8) <> "" Then
                    ReDim refPhone.use(0)
                    refPhone.use(0) = "WP"
                    refPhone.value = "tel:" & tmpAr(row, 8)
                Else
                    refPhone.nullFlavor = "NI"
                End If
                referral_AssignedEntity.telecom(0) = refPhone

            End If
            referral_AssignedEntity.assignedPerson = New POCD_MT000040Person

            ReDim referral_AssignedEntity.assignedPerson.name(0)
            referral_AssignedEntity.assignedPerson.name(0) = New PN
            If bNoKnownData = True Then
                referral_AssignedEntity.assignedPerson.classCode = Nothing
                referral_AssignedEntity.assignedPerson.determinerCode = Nothing
                referral_AssignedEntity.assignedPerson.name(0).nullFlavor = "NI"
            Else
                Dim refName As New PN
                ReDim refName.Text(0)
                ' The provider name goes in as the free text of a single PN, not split into name
                ' parts.
                refName.Text(0) = tmpAr(row, 0)
                referral_AssignedEntity.assignedPerson.name(0) = refName
            End If

            entry0_Referral.performer(0).assignedEntity = New POCD_MT000040AssignedEntity
            entry0_Referral.performer(0).assignedEntity = referral_AssignedEntity

            ReDim entry0_Referral.entryRelationship(0)
            entry0_Referral.entryRelationship(0) = New POCD_MT000040EntryRelationship
            entry0_Referral.entryRelationship(0).typeCode = New CDAr2.x_ActRelationshipEntryRelationship
            ' RSON links the status observation to the encounter as its reason.
            entry0_Referral.entryRelationship(0).typeCode = CDAr2.x_ActRelationshipEntryRelationship.RSON

            Dim entry0_Referral_Status_Observation As New POCD_MT000040Observation
            entry0_Referral_Status_Observation.classCode = "OBS"
            entry0_Referral_Status_Observation.moodCode = New CDAr2.x_ActMoodDocumentObservation
            entry0_Referral_Status_Observation.moodCode = CDAr2.x_ActMoodDocumentObservation.EVN
            ReDim entry0_Referral_Status_Observation.templateId(3)
            entry0_Referral_Status_Observation.templateId(0) = New II
            entry0_Referral_Status_Observation.templateId(0).root = "2.16.840.1.113883.10.20.22.4.19"
            ReDim entry0_Referral_Status_Observation.id(0)
            entry0_Referral_Status_Observation.id(0) = New II
            entry0_Referral_Status_Observation.id(0).root = "1.3.6.1.4.1.22812.3.99930.3.4.13.2"
            entry0_Referral_Status_Observation.id(0).extension = "1.3.6.1.4.1.22812.3.99930.3.4.1.3"
            entry0_Referral_Status_Observation.code = New CD
            ' A real referral gets a fixed SNOMED CT code; the placeholder gets NI instead.
            If bNoKnownData = True Then
                entry0_Referral_Status_Observation.code.nullFlavor = "NI"
            Else
                entry0_Referral_Status_Observation.code.code = "64572001"
                entry0_Referral_Status_Observation.code.codeSystem = "2.16.840.1.113883.6.96"
                entry0_Referral_Status_Observation.code.codeSystemName = "SNOMED CT"
            End If
            entry0_Referral_Status_Observation.text = New ED()
            entry0_Referral_Status_Observation.text.reference = New TEL
            ' The observation shares the encounter's text reference, so both point at the same
            ' Details cell.
            entry0_Referral_Status_Observation.text.reference.value = "#ReferralDescription_" & row.ToString

            entry0_Referral_Status_Observation.statusCode = New CS
            entry0_Referral_Status_Observation.statusCode.code = "completed"
            entry0_Referral_Status_Observation.effectiveTime = New IVL_TS

            Dim entry0_Referral_Status_Observation_Effective_Time As New IVL_TS
            ReDim entry0_Referral_Status_Observation_Effective_Time.Items(0)
            Dim entry0_Referral_Status_Observation_Low_High As New IVXB_TS
            ' The observation's time and value carry no data in either case: NI for the
            ' placeholder and UNK for real rows.
            If bNoKnownData = True Then
                entry0_Referral_Status_Observation_Low_High.nullFlavor = "NI"
            Else
                entry0_Referral_Status_Observation_Low_High.nullFlavor = "UNK"
            End If

            entry0_Referral_Status_Observation_Effective_Time.Items(0) = entry0_Referral_Status_Observation_Low_High
            ReDim entry0_Referral_Status_Observation_Effective_Time.ItemsElementName(0)
            entry0_Referral_Status_Observation_Effective_Time.ItemsElementName(0) = New ItemsChoiceType2
            entry0_Referral_Status_Observation_Effective_Time.ItemsElementName(0) = ItemsChoiceType2.low
            entry0_Referral_Status_Observation.effectiveTime = entry0_Referral_Status_Observation_Effective_Time
            ReDim entry0_Referral_Status_Observation.value(0)
            Dim entry0_Referral_Status_Observation_Val As New CD
            If bNoKnownData = True Then
                entry0_Referral_Status_Observation_Val.nullFlavor = "NI"
            Else
                entry0_Referral_Status_Observation_Val.nullFlavor = "UNK"
            End If
            entry0_Referral_Status_Observation.value(0) = New CD
            entry0_Referral_Status_Observation.value(0) = entry0_Referral_Status_Observation_Val

            entry0_Referral.entryRelationship(0).Item = New Object()
            entry0_Referral.entryRelationship(0).Item = entry0_Referral_Status_Observation

            ' i started at the previous entry count, so this writes into the slots added by the
            ' ReDim Preserve above.
            structureBody.component(10).section.entry(i) = New POCD_MT000040Entry
            structureBody.component(10).section.entry(i).typeCode = New CDAr2.x_ActRelationshipEntry
            ' DRIV marks the narrative as derived from this entry.
            structureBody.component(10).section.entry(i).typeCode = CDAr2.x_ActRelationshipEntry.DRIV


            structureBody.component(10).section.entry(i).Item = New Object()
            structureBody.component(10).section.entry(i).Item = entry0_Referral
            i += 1
        Next


        '//------------------Referral END
    End Sub
    ''' <summary>
    ''' Builds the Clinical Instructions table and one act entry per instruction in component(12).
    ''' Unlike referrals, this replaces the section's text and entry arrays, so anything placed
    ''' there earlier is lost.
    ''' </summary>
    Private Sub SummaryInstuctions(ByRef structureBody As POCD_MT000040StructuredBody,
                           ByRef adminPersonName As PN,
                           ByRef providerName As [ON],
                           ByRef providerAddress As AD,
                           ByRef providerTelephone As TEL)
        'CDA Builder R1
        'CCDA_R1_1_IG_Final_Sept2010.pdf

        'Patient Instruction entry
        '2.16.840.1.113883.10.20.22.4.20

        Dim row As Integer = 0
        Dim col As Integer
        Dim r As Integer
        Dim bNoKnownData As Boolean

        Dim trh_Description As New StrucDocTh
        ReDim trh_Description.Text(0)
        trh_Description.Text(0) = "Description"

        Dim trh_Blank As New StrucDocTh
        ReDim trh_Blank.Text(0)
        trh_Blank.Text(0) = ""

        'Narrative Block
        Dim tableX As New StrucDocTable
        tableX.border = "1"
        tableX.width = "600"
        tableX.thead = New StrucDocThead
        ReDim tableX.thead.tr(0)
        tableX.thead.tr(0) = New StrucDocTr
        ReDim tableX.thead.tr(0).Items(2)
        tableX.thead.tr(0).Items(0) = trh_Description
        tableX.thead.tr(0).Items(1) = trh_Blank

        Dim instructionObj As InstructionObjStruct
        Dim tmpAr(,) As String


        'table row and column data

        If aInstructions.Count > 0 Then
            ' Two columns per row, of which only column 0 is filled. Column 1 stays Nothing and
            ' yields an empty second cell under the blank header.
            ReDim tmpAr(aInstructions.Count - 1, 1)
        Else
            ReDim tmpAr(0, 1)
        End If

        row = 0
        col = 0
        bNoKnownData = False


        ' col again counts grid rows while the descriptions are copied, one per instruction.
        If aInstructions.Count > 0 Then
            For Each instructionObj In aInstructions


                tmpAr(col, 0) = instructionObj.Description
                col += 1
            Next
        Else

            bNoKnownData = True

            tmpAr(col, 0) = "No Known Clinical Instructions"

            ' Same rule as for referrals: the placeholder text appears only when bInstructions is
            ' True, and a blank row is still emitted.
            If bInstructions = False Then
                tmpAr(col, 0) = ""
            End If

            col += 1


        End If


        ReDim tableX.tbody((tmpAr.GetLength(0) - 1))

        For row = 0 To tmpAr.GetLength(0) - 1
            tableX.tbody(row) = New StrucDocTbody()
            ReDim tableX.tbody(row).tr(0)

            Dim std(tmpAr.GetLength(1) - 1) As StrucDocTd
            tableX.tbody(row).tr(0) = New StrucDocTr
            ReDim tableX.tbody(row).tr(0).Items(tmpAr.GetLength(1) - 1)

            For col = 0 To tmpAr.GetLength(1) - 1
                std(col) = New StrucDocTd()
                ' The instruction_n ID is referenced by the entry built for the same row,
                ' "#instruction_" & r.
                If col = 0 Then std(col).ID = "instruction_" & row.ToString
                ReDim std(col).Text(0)
                std(col).Text(0) = tmpAr(row, col) 'RowCell
                tableX.tbody(row).tr(0).Items(col) = std(col)
            Next
        Next

        tableX.caption = New StrucDocCaption()
        ReDim tableX.caption.Text(0)
        tableX.caption.Text(0) = "Clinical Instructions"

        ' Creates a new text object, so any existing narrative in component(12) is replaced.
        structureBody.component(12).section.text = New StrucDocText
        ReDim structureBody.component(12).section.text.Items(0)
        structureBody.component(12).section.text.Items(0) = tableX

        'add entries

        structureBody.component(12).section.entry = New POCD_MT000040Entry((tmpAr.GetLength(0) - 1)) {}
        ' The entry array was just recreated with one slot per grid row, so entry(r) lines up with
        ' table row r.
        For r = 0 To tmpAr.GetLength(0) - 1

            '//------------------InstructionBegin

            Dim entry0_Instruction As New POCD_MT000040Act
            entry0_Instruction.classCode = New CDAr2.x_ActClassDocumentEntryAct
            entry0_Instruction.classCode = CDAr2.x_ActClassDocumentEntryAct.ACT
            entry0_Instruction.moodCode = New CDAr2.x_DocumentActMood
            ' INT mood records the instruction as an intended act.
            entry0_Instruction.moodCode = CDAr2.x_DocumentActMood.INT
            ReDim entry0_Instruction.templateId(3)
            entry0_Instruction.templateId(0) = New II
            entry0_Instruction.templateId(0).root = "2.16.840.1.113883.10.20.22.4.20"

            ReDim entry0_Instruction.id(0)
            entry0_Instruction.id(0) = New II
            ' Every instruction entry receives this same fixed root with no extension.
            entry0_Instruction.id(0).root = "61a12a38-2016-4405-850f-243cef9802b2"

            entry0_Instruction.code = New CD
            ' Real instructions get a fixed SNOMED CT code with display name "instruction". The
            ' placeholder row gets NI.
            If bNoKnownData = False Then

                entry0_Instruction.code.code = "409073007"
                entry0_Instruction.code.codeSystem = "2.16.840.1.113883.6.96"
                entry0_Instruction.code.displayName = "instruction"
            Else
                entry0_Instruction.code.nullFlavor = "NI"
            End If

            entry0_Instruction.text = New ED()
            entry0_Instruction.text.reference = New TEL
            entry0_Instruction.text.reference.value = "#instruction_" & r.ToString

            entry0_Instruction.statusCode = New CS
            ' The status is "completed" for real and placeholder entries alike.
            entry0_Instruction.statusCode.code = "completed"

            structureBody.component(12).section.entry(r) = New POCD_MT000040Entry
            structureBody.component(12).section.entry(r).typeCode = New CDAr2.x_ActRelationshipEntry
            structureBody.component(12).section.entry(r).typeCode = CDAr2.x_ActRelationshipEntry.DRIV
            structureBody.component(12).section.entry(r).Item = New Object()
            structureBody.component(12).section.entry(r).Item = entry0_Instruction


            '//------------------InstructionEND
        Next
    End Sub
    ''' <summary>
    ''' Builds only the Reason for Visit narrative table in component(13); no coded entries are
    ''' made. It overwrites the section text and uses a narrower table (300) than the other two
    ''' sections.
    ''' </summary>
    Private Sub SummaryVisitReason(ByRef structureBody As POCD_MT000040StructuredBody,
                           ByRef adminPersonName As PN,
                           ByRef providerName As [ON],
                           ByRef providerAddress As AD,
                           ByRef providerTelephone As TEL)
        'CDA Builder R1
        'CCDA_R1_1_IG_Final_Sept2010.pdf

        'Reason for Visit
        '\2.16.840.1.113883.10.20.22.2.12
        '----------

        Dim row As Integer = 0
        Dim col As Integer
        Dim bNoKnownData As Boolean
        Dim tmpAr(,) As String

        Dim trh_Description As New StrucDocTh
        ReDim trh_Description.Text(0)
        trh_Description.Text(0) = "Description"


        Dim trh_Blank As New StrucDocTh
        ReDim trh_Blank.Text(0)
        trh_Blank.Text(0) = ""

        'Narrative Block
        Dim tableX As New StrucDocTable
        tableX.border = "1"
        tableX.width = "300"
        tableX.thead = New StrucDocThead
        ReDim tableX.thead.tr(0)
        tableX.thead.tr(0) = New StrucDocTr
        ReDim tableX.thead.tr(0).Items(1)
        tableX.thead.tr(0).Items(0) = trh_Description
        tableX.thead.tr(0).Items(1) = trh_Blank

        ' aVisitReasons is iterated as ReferralObjStruct, and only its Description is read.
        Dim visitReasonObj As ReferralObjStruct

        'table row and column data

        If aVisitReasons.Count > 0 Then
            ' Same shape as instructions: one row per reason, or one placeholder row, with only
            ' column 0 filled.
            ReDim tmpAr(aVisitReasons.Count - 1, 1)
        Else
            ReDim tmpAr(0, 1)
        End If

        row = 0
        col = 0
        bNoKnownData = False

        If aVisitReasons.Count > 0 Then
            For Each visitReasonObj In aVisitReasons


                tmpAr(col, 0) = visitReasonObj.Description
                col += 1
            Next
        Else

            bNoKnownData = True

            tmpAr(col, 0) = "No Known Visit Reasons"

            ' The placeholder text appears only when bVisitReason is True; otherwise the single
            ' row is blank.
            If bVisitReason = False Then
                tmpAr(col, 0) = ""
            End If

            col += 1


        End If


        ReDim tableX.tbody((tmpAr.GetLength(0) - 1))

        For row = 0 To tmpAr.GetLength(0) - 1
            tableX.tbody(row) = New StrucDocTbody()
            ReDim tableX.tbody(row).tr(0)

            Dim std(tmpAr.GetLength(1) - 1) As StrucDocTd
            tableX.tbody(row).tr(0) = New StrucDocTr
            ReDim tableX.tbody(row).tr(0).Items(tmpAr.GetLength(1) - 1)

            For col = 0 To tmpAr.GetLength(1) - 1
                std(col) = New StrucDocTd()
                ' The visitReason_n IDs label the cells, and nothing in these methods references
                ' them.
                If col = 0 Then std(col).ID = "visitReason_" & row.ToString
                ReDim std(col).Text(0)
                std(col).Text(0) = tmpAr(row, col) 'RowCell
                tableX.tbody(row).tr(0).Items(col) = std(col)
            Next
        Next

        ' A new text object replaces any earlier narrative in component(13), leaving the table as
        ' its only item.
        structureBody.component(13).section.text = New StrucDocText
        ReDim structureBody.component(13).section.text.Items(0)
        structureBody.component(13).section.text.Items(0) = tableX

    End Sub


End Class
