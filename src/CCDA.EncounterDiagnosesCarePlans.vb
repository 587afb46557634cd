Partial Public Class CCDA

    ''' <summary>
    ''' Fills the Encounters section (component 9) with a table of the visit's diagnoses and one
    ''' Encounter Diagnosis act per row, each holding a Problem Observation with the diagnosis code.
    ''' An empty list gives a single NI entry.
    ''' </summary>
    Private Sub SummaryEncountersDiagnosis(ByRef structureBody As POCD_MT000040StructuredBody,
                                           ByRef adminPersonName As PN,
                                           ByRef providerName As [ON],
                                           ByRef providerAddress As AD,
                                           ByRef providerTelephone As TEL)
        Dim diagnosis As EncounterDiagnosisObjStruct
        ' Set only when the list is empty. It then forces nullFlavor NI on the date, the
        ' observation code and the value of the single entry, whatever the placeholder row's text
        ' says.
        Dim unknown As Boolean = False

        ' The header count also sets the width of every body row, so only aContent columns 0 to 3
        ' reach the table. Adding a header would also show column 4, the raw code.
        Dim headers() As String = {"Description", "Code", "Date", "Status"}
        Dim sTable As New StrucDocTable
        sTable.border = "1"
        sTable.width = "600"
        sTable.thead = New StrucDocThead
        sTable.thead.tr = New StrucDocTr(0) {}
        sTable.thead.tr(0) = New StrucDocTr
        sTable.thead.tr(0).Items = New Object(headers.Length - 1) {}
        For j As Integer = 0 To headers.Length - 1
            Dim sHeader As New StrucDocTh
            sHeader.Text = New String(0) {}
            sHeader.Text(0) = headers(j)
            sTable.thead.tr(0).Items(j) = sHeader
        Next

        Dim intLastRow As Integer = 0
        Dim i As Integer = 0
        ' With an empty list intLastRow stays 0, so aContent still has one row. For example, three
        ' diagnoses give intLastRow 2 and a 3 by 7 array, and so three rows and three entries.
        If aEncounterDiagnosis.Count > 0 Then intLastRow = aEncounterDiagnosis.Count - 1
        ' Columns 0 to 3 are shown. Columns 4 to 6 hold the code, code system and code system name
        ' for the entry.
        Dim aContent(intLastRow, 6) As String
        If aEncounterDiagnosis.Count > 0 Then
            For Each diagnosis In aEncounterDiagnosis
                aContent(i, 0) = diagnosis.Description
                ' The visible code cell joins the code with its system name, so code "123" with
                ' name "ABC" shows as "123 (ABC)". An empty name still leaves "()".
                aContent(i, 1) = diagnosis.Code & " (" & diagnosis.CodeSystemName & ")"
                ' The start date is kept as text here and is only parsed when the entries are
                ' built.
                aContent(i, 2) = diagnosis.StartDate
                aContent(i, 3) = diagnosis.Status
                aContent(i, 4) = diagnosis.Code
                aContent(i, 5) = diagnosis.CodeSystem
                aContent(i, 6) = diagnosis.CodeSystemName
                i += 1
            Next
        Else
            unknown = True
            ' i is not advanced, so the placeholder sits in row 0. Its Code, Date and Status cells
            ' stay Nothing.
            aContent(i, 0) = "No Known Encounter Diagnoses"
            ' As in the other sections, the row and its NI entry stay when the section is off,
            ' only the text is blank.
            If Not bEncounterDiagnosis Then
                aContent(i, 0) = ""
            End If
        End If

        ' Each row gets its own tbody holding a single tr, so the tbody array and aContent always
        ' have the same number of rows.
        sTable.tbody = New StrucDocTbody(aContent.GetLength(0) - 1) {}
        ' i is reused as the row index, and the entry loop reuses it again. The cell ID and the
        ' text reference are both built from that same number.
        For i = 0 To aContent.GetLength(0) - 1
            sTable.tbody(i) = New StrucDocTbody
            sTable.tbody(i).tr = New StrucDocTr(0) {}
            sTable.tbody(i).tr(0) = New StrucDocTr
            sTable.tbody(i).tr(0).Items = New Object(headers.Length - 1) {}
            For j As Integer = 0 To headers.Length - 1
                Dim sTd As New StrucDocTd
                If j = 0 Then
                    ' Target of the observation's "#encounterDiagnosis_" & i text reference.
                    sTd.ID = "encounterDiagnosis_" & i.ToString
                End If
                sTd.Text = New String(0) {}
                sTd.Text(0) = aContent(i, j)
                sTable.tbody(i).tr(0).Items(j) = sTd
            Next
        Next

        ' The section text is replaced, not appended to. component(9).section must already exist,
        ' or this line throws a NullReferenceException.
        structureBody.component(9).section.text = New StrucDocText
        structureBody.component(9).section.text.Items = New Object(0) {}
        structureBody.component(9).section.text.Items(0) = sTable

        ' Every existing entry in component(9) is discarded. There is one new entry per aContent
        ' row, so an empty list still yields one entry.
        structureBody.component(9).section.entry = New POCD_MT000040Entry(aContent.GetLength(0) - 1) {}
        For i = 0 To aContent.GetLength(0) - 1
            Dim effectiveTime As New IVL_TS
            effectiveTime.Items = New QTY(0) {}
            Dim low As New IVXB_TS
            ' The order matters. The unknown test comes first, so the placeholder row's Nothing
            ' date is never compared or trimmed. "UNK" maps to nullFlavor UNK. Blank or "-" leaves
            ' low with neither value nor nullFlavor. Any other text goes through CDate, which uses
            ' the current culture and throws on text it cannot read.
            If unknown Then
                low.nullFlavor = "NI"
            ElseIf aContent(i, 2) = "UNK" Then
                low.nullFlavor = "UNK"
            ElseIf aContent(i, 2).Trim <> "" And aContent(i, 2).Trim <> "-" Then
                ' Only the calendar day is written. Any time part of the parsed date is dropped,
                ' unlike the future appointments writer, which keeps time and offset.
                low.value = CDate(aContent(i, 2)).ToString("yyyyMMdd")
            End If
            low.inclusive = True
            effectiveTime.Items(0) = low
            effectiveTime.ItemsElementName = New ItemsChoiceType2(0) {}
            ' The single date is tagged as the low bound of the interval. No high bound is
            ' written.
            effectiveTime.ItemsElementName(0) = ItemsChoiceType2.low

            'Encounter Diagnosis
            Dim diagnosisAct As New POCD_MT000040Act
            diagnosisAct.classCode = x_ActClassDocumentEntryAct.ACT
            diagnosisAct.moodCode = x_DocumentActMood.EVN
            diagnosisAct.templateId = New II(0) {}
            diagnosisAct.templateId(0) = New II
            diagnosisAct.templateId(0).root = "2.16.840.1.113883.10.20.22.4.80"
            diagnosisAct.id = New II(0) {}
            diagnosisAct.id(0) = New II
            ' A fresh GUID is made for each act, so act ids differ on every run, even for the same
            ' diagnosis.
            diagnosisAct.id(0).root = Guid.NewGuid.ToString
            diagnosisAct.code = New CD
            diagnosisAct.code.code = "29308-4"
            diagnosisAct.code.codeSystem = "2.16.840.1.113883.6.1"
            diagnosisAct.code.codeSystemName = "LOINC"
            diagnosisAct.code.displayName = "Diagnosis"

            'Problem Observation
            Dim problemObs As New POCD_MT000040Observation
            problemObs.classCode = "OBS"
            problemObs.moodCode = x_ActMoodDocumentObservation.EVN
            problemObs.templateId = New II(0) {}
            problemObs.templateId(0) = New II
            problemObs.templateId(0).root = "2.16.840.1.113883.10.20.22.4.4"
            problemObs.id = New II(0) {}
            problemObs.id(0) = New II
            problemObs.id(0).root = Guid.NewGuid.ToString
            problemObs.code = New CD
            ' The observation code and its value are both NI for the placeholder. Otherwise the
            ' code is a fixed SNOMED CT concept, and the actual diagnosis goes in the value.
            If unknown Then
                problemObs.code.nullFlavor = "NI"
            Else
                problemObs.code.code = "282291009"
                problemObs.code.displayName = "Diagnosis"
                problemObs.code.codeSystem = "2.16.840.1.113883.6.96"
                problemObs.code.codeSystemName = "SNOMED CT"
            End If
            problemObs.text = New ED
            problemObs.text.reference = New TEL
            ' The leading "#" makes this a local reference. It resolves only while the table loop
            ' gives column 0 of the same row index the ID "encounterDiagnosis_" & i.
            problemObs.text.reference.value = "#encounterDiagnosis_" & i.ToString
            problemObs.statusCode = New CS
            ' The status is always "completed". The Status column from the list is shown in the
            ' table but never coded here.
            problemObs.statusCode.code = "completed"
            problemObs.effectiveTime = effectiveTime

            Dim val As New CD
            If unknown Then
                val.nullFlavor = "NI"
            Else
                ' The value is built from the hidden columns 4 to 6, so it carries the bare code
                ' rather than the "code (name)" text shown in column 1.
                val.code = aContent(i, 4)
                val.codeSystem = aContent(i, 5)
                val.codeSystemName = aContent(i, 6)
                val.displayName = aContent(i, 0)
            End If
            problemObs.value = New ANY(0) {}
            problemObs.value(0) = val

            diagnosisAct.entryRelationship = New POCD_MT000040EntryRelationship(0) {}
            diagnosisAct.entryRelationship(0) = New POCD_MT000040EntryRelationship
            diagnosisAct.entryRelationship(0).typeCode = x_ActRelationshipEntryRelationship.SUBJ
            diagnosisAct.entryRelationship(0).Item = problemObs

            structureBody.component(9).section.entry(i) = New POCD_MT000040Entry
            ' The entry is typed DRIV, while the plan-of-care appenders that follow use COMP for
            ' their entries.
            structureBody.component(9).section.entry(i).typeCode = x_ActRelationshipEntry.DRIV
            structureBody.component(9).section.entry(i).Item = diagnosisAct
        Next
    End Sub

    ''' <summary>
    ''' First writer of the Plan of Care section (component 10): sets its text to a table of the
    ''' care plans and its entries to one Plan of Care Activity act per row. The future
    ''' appointments, tests and referrals writers that run after it append their own tables and
    ''' entries. An empty list gives a single NI entry.
    ''' </summary>
    Private Sub SummaryCarePlans(ByRef structureBody As POCD_MT000040StructuredBody,
                                 ByRef adminPersonName As PN,
                                 ByRef providerName As [ON],
                                 ByRef providerAddress As AD,
                                 ByRef providerTelephone As TEL)
        Dim carePlan As CarePlanObjStruct
        ' This plays the same role as in the diagnoses writer: when set, it gives nullFlavor NI
        ' for both the date and the act code of the single entry.
        Dim unknown As Boolean = False

        ' The five headers cover aContent columns 0 to 4. Column 5, the code, is never shown.
        Dim headers() As String = {"Type", "Description", "Date", "Status", "Instructions"}
        Dim sTable As New StrucDocTable
        sTable.border = "1"
        sTable.width = "600"
        sTable.thead = New StrucDocThead
        sTable.thead.tr = New StrucDocTr(0) {}
        sTable.thead.tr(0) = New StrucDocTr
        sTable.thead.tr(0).Items = New Object(headers.Length - 1) {}
        For j As Integer = 0 To headers.Length - 1
            Dim sHeader As New StrucDocTh
            sHeader.Text = New String(0) {}
            sHeader.Text(0) = headers(j)
            sTable.thead.tr(0).Items(j) = sHeader
        Next

        Dim intLastRow As Integer = 0
        Dim i As Integer = 0
        ' An empty list keeps intLastRow at 0, so one placeholder row and one entry are still
        ' written.
        If aCarePlans.Count > 0 Then intLastRow = aCarePlans.Count - 1
        ' Columns 0 to 4 are shown. Column 5 holds the code for the entry.
        Dim aContent(intLastRow, 5) As String
        If aCarePlans.Count > 0 Then
            For Each carePlan In aCarePlans
                aContent(i, 0) = carePlan.DescriptionType
                aContent(i, 1) = carePlan.Description
                aContent(i, 2) = carePlan.StartDate
                ' Status and Instructions appear only in the table. Neither is coded on the act.
                aContent(i, 3) = carePlan.Status
                aContent(i, 4) = carePlan.Instructions
                aContent(i, 5) = carePlan.Code
                i += 1
            Next
        Else
            unknown = True
            ' The placeholder goes in column 1, not column 0, because the description column is
            ' the one given an ID and referenced by the act.
            aContent(i, 1) = "No Known Care Plans"
            If Not bCarePlans Then
                aContent(i, 1) = ""
            End If
        End If

        sTable.tbody = New StrucDocTbody(aContent.GetLength(0) - 1) {}
        For i = 0 To aContent.GetLength(0) - 1
            sTable.tbody(i) = New StrucDocTbody
            sTable.tbody(i).tr = New StrucDocTr(0) {}
            sTable.tbody(i).tr(0) = New StrucDocTr
            sTable.tbody(i).tr(0).Items = New Object(headers.Length - 1) {}
            For j As Integer = 0 To headers.Length - 1
                Dim sTd As New StrucDocTd
                If j = 1 Then
                    ' Target of the act's "#carePlan_" & i text reference.
                    sTd.ID = "carePlan_" & i.ToString
                End If
                sTd.Text = New String(0) {}
                sTd.Text(0) = aContent(i, j)
                sTable.tbody(i).tr(0).Items(j) = sTd
            Next
        Next

        ' Each of the later appenders gives its own table a caption, so this one labels the care
        ' plans table among the others.
        sTable.caption = New StrucDocCaption
        sTable.caption.Text = New String(0) {}
        sTable.caption.Text(0) = "Care Plans"

        ' The writers after this one grow these two arrays, so the care plans stay first.
        structureBody.component(10).section.text = New StrucDocText
        ' Items is reset to a single slot, so anything already in the section text is dropped. The
        ' appenders then find Items not Nothing and grow it from its current length.
        structureBody.component(10).section.text.Items = New Object(0) {}
        structureBody.component(10).section.text.Items(0) = sTable

        ' The entry array is replaced here, and the appenders take its length as their first free
        ' index. For example, two care plans leave entries 0 and 1, so the future appointments
        ' start at index 2.
        structureBody.component(10).section.entry = New POCD_MT000040Entry(aContent.GetLength(0) - 1) {}
        For i = 0 To aContent.GetLength(0) - 1
            Dim effectiveTime As New IVL_TS
            effectiveTime.Items = New QTY(0) {}
            Dim low As New IVXB_TS
            ' The same date rules apply as for diagnoses: NI first, then "UNK", then a day-only
            ' value parsed by CDate. Blank or "-" leaves the date empty.
            If unknown Then
                low.nullFlavor = "NI"
            ElseIf aContent(i, 2) = "UNK" Then
                low.nullFlavor = "UNK"
            ElseIf aContent(i, 2).Trim <> "" And aContent(i, 2).Trim <> "-" Then
                low.value = CDate(aContent(i, 2)).ToString("yyyyMMdd")
            End If
            low.inclusive = True
            effectiveTime.Items(0) = low
            effectiveTime.ItemsElementName = New ItemsChoiceType2(0) {}
            effectiveTime.ItemsElementName(0) = ItemsChoiceType2.low

            'Plan of Care Activity Act
            Dim carePlanAct As New POCD_MT000040Act
            carePlanAct.classCode = x_ActClassDocumentEntryAct.ACT
            ' Mood INT marks each plan as intended rather than done.
            carePlanAct.moodCode = x_DocumentActMood.INT
            carePlanAct.templateId = New II(0) {}
            carePlanAct.templateId(0) = New II
            carePlanAct.templateId(0).root = "2.16.840.1.113883.10.20.22.4.39"
            carePlanAct.id = New II(0) {}
            carePlanAct.id(0) = New II
            ' A new GUID is made for each act, so ids are not stable between runs.
            carePlanAct.id(0).root = Guid.NewGuid.ToString
            carePlanAct.code = New CD
            If unknown Then
                carePlanAct.code.nullFlavor = "NI"
            Else
                ' Care plan codes are SNOMED CT ids (Options reads snomed_ct_id and gives CodeSystem
                ' only as the name "SNOMED CT"), so the code is always labelled SNOMED CT.
                carePlanAct.code.code = aContent(i, 5)
                carePlanAct.code.codeSystem = "2.16.840.1.113883.6.96"
                carePlanAct.code.codeSystemName = "SNOMED CT"
                ' The display name is the description from column 1, the same text that the
                ' "#carePlan_" reference points at.
                carePlanAct.code.displayName = aContent(i, 1)
            End If
            carePlanAct.text = New ED
            carePlanAct.text.reference = New TEL
            ' This must match the ID the table loop sets on column 1 of the same row. Renaming
            ' either side breaks the link.
            carePlanAct.text.reference.value = "#carePlan_" & i.ToString
            carePlanAct.effectiveTime = effectiveTime

            structureBody.component(10).section.entry(i) = New POCD_MT000040Entry
            ' The entry is typed DRIV, while the entries that the later writers append to this
            ' array use COMP.
            structureBody.component(10).section.entry(i).typeCode = x_ActRelationshipEntry.DRIV
            structureBody.component(10).section.entry(i).Item = carePlanAct
        Next
    End Sub

End Class
