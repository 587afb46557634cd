' Builds the problems section of a clinical document from the class's aProblems list and bProblems
' flag. SummaryProblems first copies each problem into a two-dimensional string array, then draws
' the visible columns of that array as the section's narrative table, and then emits one coded
' entry per array row. Table cells and entries are tied together only by row index: cells
' Problem_n and ProblemStatus_n are referenced from entry n. The caller must already have created
' structureBody.component(0).section, whose text and entry arrays are replaced here.
Imports CDAr2
Imports System.Collections
Imports System.Xml.Serialization
Partial Public Class CCDA
#Region "Reader - Read from Documents"
#Region "Clinical Objects"
#End Region
#End Region

#Region "Private Subs - Build out Observations not currently covered by API"
    ''' <summary>
    ''' Places the given name, address and telephone objects into the informant of every coded
    ''' problem entry. None of the ByRef parameters is reassigned, so nothing is handed back through
    ''' them.
    ''' </summary>
    Private Sub SummaryProblems(ByRef structureBody As POCD_MT000040StructuredBody, ByRef adminPersonName As PN, ByRef adminPersonAddress As AD, ByRef adminPersonTelephone As TEL)
        Dim bNKP As Boolean
        Dim problemItem As ProblemsObjStruct
        Dim rowIdx As Integer
        Dim problemsTable As StrucDocTable
        Dim probThSNOMEDCode, probThDescription, probThStartDate, probThEndDate, probThStatus As StrucDocTh
        Dim problemTd As StrucDocTd() 'This will be an array of 8 that we loop over, creating a Tr and populating the Tds
        probThSNOMEDCode = New StrucDocTh
        ' Every header cell gets a one-element Text array holding its label. There are only five
        ' headers, matching data columns 0 to 4.
        probThSNOMEDCode.Text = New String(0) {}
        probThSNOMEDCode.Text(0) = "SNOMED Code"
        probThDescription = New StrucDocTh
        probThDescription.Text = New String(0) {}
        probThDescription.Text(0) = "Patient Problem"
        probThStartDate = New StrucDocTh
        probThStartDate.Text = New String(0) {}
        probThStartDate.Text(0) = "Start Date"
        probThEndDate = New StrucDocTh
        probThEndDate.Text = New String(0) {}
        probThEndDate.Text(0) = "End Date"
        probThStatus = New StrucDocTh
        probThStatus.Text = New String(0) {}
        probThStatus.Text(0) = "Status"

        problemsTable = New StrucDocTable
        problemsTable.border = "1"
        problemsTable.width = "100"
        problemsTable.thead = New StrucDocThead
        problemsTable.thead.tr = New StrucDocTr(0) {}
        problemsTable.thead.tr(0) = New StrucDocTr
        ' The header row has five cells, while each body row below is sized to eight slots.
        problemsTable.thead.tr(0).Items = New Object(4) {}
        problemsTable.thead.tr(0).Items(0) = probThSNOMEDCode
        problemsTable.thead.tr(0).Items(1) = probThDescription
        problemsTable.thead.tr(0).Items(2) = probThStartDate
        problemsTable.thead.tr(0).Items(3) = probThEndDate
        problemsTable.thead.tr(0).Items(4) = probThStatus

        Dim lastRowIdx As Integer
        lastRowIdx = 0
        rowIdx = 0
        If aProblems.Count > 0 Then
            lastRowIdx = aProblems.Count - 1
        End If
        ' There is one row per problem, or a single row when the list is empty, so the table and
        ' the entry list are never empty. With three problems lastRowIdx is 2 and data is 3 rows by
        ' 8 columns.
        Dim data(lastRowIdx, 7) As String 'Columns 5 to 7 hold the status code, code system and code system name
        ' The order of aProblems fixes each problem's row index, and that index becomes the n in
        ' the Problem_n and ProblemStatus_n IDs and in entry n.
        If aProblems.Count > 0 Then
            For Each problemItem In aProblems
                data(rowIdx, 0) = problemItem.SNOMEDCode
                data(rowIdx, 1) = problemItem.Description
                data(rowIdx, 2) = problemItem.StartDate
                data(rowIdx, 3) = problemItem.EndDate
                data(rowIdx, 4) = problemItem.Status
                data(rowIdx, 5) = problemItem.StatusCode
                data(rowIdx, 6) = problemItem.StatusCodeSystem
                data(rowIdx, 7) = problemItem.StatusCodeSystemName
                rowIdx += 1
            Next
        Else
            ' With no problems, a single placeholder row is built with an empty code. Because the
            ' code is empty, its entry later gets NI null flavors instead of coded values.
            bNKP = True
            data(rowIdx, 0) = ""
            data(rowIdx, 1) = "No Known Problems"
            ' When bProblems is False, even the "No Known Problems" text is blanked, leaving an
            ' entirely empty visible row.
            If bProblems = False Then
                data(rowIdx, 1) = ""
            End If
            rowIdx += 1
        End If

        ' Each data row gets its own tbody holding a single tr, so tbody(n) lines up with data row
        ' n.
        problemsTable.tbody = New StrucDocTbody(data.GetLength(0) - 1) {}
        For row = 0 To data.GetLength(0) - 1
            problemsTable.tbody(row) = New StrucDocTbody
            problemsTable.tbody(row).tr = New StrucDocTr(0) {}
            problemTd = New StrucDocTd(data.GetLength(1) - 1) {}
            'Loop over the array from above and format the table
            problemsTable.tbody(row).tr(0) = New StrucDocTr
            problemsTable.tbody(row).tr(0).Items = New Object(data.GetLength(1) - 1) {}
            For col = 0 To data.GetLength(1) - 1
                problemTd(col) = New StrucDocTd

                ' Cells for columns 5 to 7 are created but never attached, so Items(5) to Items(7)
                ' stay Nothing in every body row.
                If col = 5 Or col = 6 Or col = 7 Then
                    'Status code columns are not shown in the table
                Else
                    ' These IDs are the targets of the text references built for entry n further
                    ' down. Renaming them here without changing "#Problem_" and "#ProblemStatus_"
                    ' below breaks that link.
                    If col = 1 Then
                        'This is the patient problem description
                        problemTd(col).ID = "Problem_" & row.ToString
                    End If
                    If col = 4 Then
                        'This will be the Problem Status Code Display Name
                        problemTd(col).ID = "ProblemStatus_" & row.ToString
                    End If
                    problemTd(col).Text = New String(0) {}
                    problemTd(col).Text(0) = data(row, col)
                    problemsTable.tbody(row).tr(0).Items(col) = problemTd(col)
                End If
            Next
        Next
        'Set the component text to the table in the loops above
        structureBody.component(0).section.text = New StrucDocText
        ' The narrative table replaces whatever text the section already held.
        structureBody.component(0).section.text.Items = New Object(0) {}
        structureBody.component(0).section.text.Items(0) = problemsTable

        'Build entries for each problem
        structureBody.component(0).section.entry = New POCD_MT000040Entry(data.GetLength(0) - 1) {}
        ' The entry loop walks the same rows as the table, so an empty problem list still yields
        ' one entry.
        For ctr = 0 To data.GetLength(0) - 1
            Dim problemAct As New POCD_MT000040Act
            problemAct.classCode = New x_ActClassDocumentEntryAct()
            problemAct.classCode = x_ActClassDocumentEntryAct.ACT
            problemAct.moodCode = New x_DocumentActMood()
            problemAct.moodCode = x_DocumentActMood.EVN
            ' The act carries five template IDs. The fifth has no assigningAuthorityName.
            problemAct.templateId = New II(4) {}
            problemAct.templateId(0) = New II()
            problemAct.templateId(0).root = "2.16.840.1.113883.3.88.11.83.7"
            problemAct.templateId(0).assigningAuthorityName = "HITSP C83"
            problemAct.templateId(1) = New II()
            problemAct.templateId(1).root = "2.16.840.1.113883.10.20.1.27"
            problemAct.templateId(1).assigningAuthorityName = "HL7 SDTC CCD"
            problemAct.templateId(2) = New II()
            problemAct.templateId(2).root = "1.3.6.1.4.1.19376.1.5.3.1.4.5.2"
            problemAct.templateId(2).assigningAuthorityName = "IHE PCC"
            problemAct.templateId(3) = New II()
            problemAct.templateId(3).root = "1.3.6.1.4.1.19376.1.5.3.1.4.5.1"
            problemAct.templateId(3).assigningAuthorityName = "IHE PCC"
            problemAct.templateId(4) = New II()
            problemAct.templateId(4).root = "2.16.840.1.113883.10.20.22.4.3"
            ' The act's id and code are always null-flavored NA, and its statusCode is "active"
            ' for every entry whatever the problem's own status column says.
            problemAct.id = New II(0) {}
            problemAct.id(0) = New II()
            problemAct.id(0).nullFlavor = "NA"
            problemAct.code = New CD
            problemAct.code.nullFlavor = "NA"

            problemAct.statusCode = New CS
            problemAct.statusCode.code = "active"

            'All Problems to have Effective Times set
            Dim efT As New IVL_TS
            ' Index 0 is the low bound and index 1 the high bound. The ItemsElementName array set
            ' further down must list low and high in the same order.
            efT.Items = New QTY(1) {}
            Dim efTLow As New IVXB_TS
            ' The test is on the SNOMED code, not the date. Any row without a code gets NI for
            ' both bounds.
            If data(ctr, 0) <> "" Then
                'If the start date is UNK, mark it as unknown
                If data(ctr, 2) = "UNK" Then
                    efTLow.nullFlavor = "UNK"
                Else
                    ' CDate parses with the current culture. Under a month-first culture at UTC-5,
                    ' "3/15/2020 2:30 PM" becomes "20200315143000-0500" once the colon is removed
                    ' from the offset. A string CDate cannot parse raises InvalidCastException.
                    If data(ctr, 2).Trim <> "" And data(ctr, 2).Trim <> "-" Then
                        ' The format gives 14 digits of local date and time followed by the signed
                        ' four-digit offset, such as +0500.
                        efTLow.value = CDate(data(ctr, 2)).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
                    End If
                End If
            Else
                'Attach nullFlavor because there is no Observation
                efTLow.nullFlavor = "NI"
            End If
            efTLow.inclusive = True
            efT.Items(0) = efTLow
            Dim efTHigh As New IVXB_TS
            If data(ctr, 0) <> "" Then
                'If the end date is a dash or an empty string, consider it an empty element
                If data(ctr, 3) = "UNK" Then
                    efTHigh.nullFlavor = "UNK"
                Else
                    ' A blank or "-" end date gives the high bound null flavor NA. The low bound
                    ' has no such branch and is left without either a value or a null flavor.
                    If data(ctr, 3).Trim <> "" And data(ctr, 3).Trim <> "-" Then
                        efTHigh.value = CDate(data(ctr, 3)).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
                    Else
                        efTHigh.nullFlavor = "NA"
                    End If
                End If
            Else
                'Attach nullFlavor because there is no Observation
                efTHigh.nullFlavor = "NI"
            End If

            efTHigh.inclusive = True
            efT.Items(1) = efTHigh

            ' ItemsElementName tells the serializer which element name to use for each entry of
            ' Items, so the two arrays must stay parallel.
            efT.ItemsElementName = New ItemsChoiceType2(1) {}
            efT.ItemsElementName(0) = New ItemsChoiceType2
            efT.ItemsElementName(0) = ItemsChoiceType2.low
            efT.ItemsElementName(1) = New ItemsChoiceType2
            efT.ItemsElementName(1) = ItemsChoiceType2.high

            problemAct.effectiveTime = New IVL_TS
            ' The same efT object is also assigned to the observation's effectiveTime, so a later
            ' change to one changes both.
            problemAct.effectiveTime = efT

            'Problem Observation
            problemAct.entryRelationship = New POCD_MT000040EntryRelationship(0) {}
            problemAct.entryRelationship(0) = New POCD_MT000040EntryRelationship
            problemAct.entryRelationship(0).typeCode = New x_ActRelationshipEntryRelationship()
            problemAct.entryRelationship(0).typeCode = x_ActRelationshipEntryRelationship.SUBJ
            Dim problemObs As POCD_MT000040Observation
            problemObs = New POCD_MT000040Observation
            problemObs.classCode = "OBS"
            problemObs.moodCode = New x_ActMoodDocumentObservation()
            problemObs.moodCode = x_ActMoodDocumentObservation.EVN
            ' A code of "0" marks the whole observation NI. The checks below test only for an
            ' empty string, so a "0" row still gets a coded value, an informant and a status
            ' observation.
            If data(ctr, 0) = "" Or data(ctr, 0) = "0" Then
                problemObs.nullFlavor = "NI"
            End If
            problemObs.templateId = New II(2) {}
            problemObs.templateId(0) = New II()
            problemObs.templateId(0).root = "2.16.840.1.113883.10.20.1.28"
            problemObs.templateId(0).assigningAuthorityName = "HL7 SDTC CCD"
            problemObs.templateId(1) = New II()
            problemObs.templateId(1).root = "1.3.6.1.4.1.19376.1.5.3.1.4.5"
            problemObs.templateId(1).assigningAuthorityName = "IHE PCC"
            problemObs.templateId(2) = New II()
            problemObs.templateId(2).root = "2.16.840.1.113883.10.20.22.4.4"
            problemObs.templateId(2).assigningAuthorityName = "IHE PCC"
            problemObs.id = New II(0) {}
            problemObs.id(0) = New II()
            ' A fresh GUID is made on every run, so rebuilding the same data yields different
            ' observation IDs.
            problemObs.id(0).root = Guid.NewGuid.ToString
            problemObs.code = New CD
            ' Every coded problem gets the same fixed Diagnosis code. The actual problem code goes
            ' in the value below.
            If data(ctr, 0) <> "" Then
                problemObs.code.code = "282291009"
                problemObs.code.displayName = "Diagnosis"
                problemObs.code.codeSystem = "2.16.840.1.113883.6.96"
                problemObs.code.codeSystemName = "SNOMED-CT"
            Else
                problemObs.code.nullFlavor = "NI"
            End If

            problemObs.text = New ED
            problemObs.text.reference = New TEL
            ' This reference resolves only because ctr and the table's row counter index the same
            ' data row.
            problemObs.text.reference.value = "#" & "Problem_" & ctr.ToString

            problemObs.statusCode = New CS
            problemObs.statusCode.code = "completed"

            problemObs.effectiveTime = New IVL_TS
            problemObs.effectiveTime = efT

            problemObs.value = New ANY(0) {}
            Dim problemCode As CD
            problemCode = New CD
            ' The description column supplies displayName. It and the code must not be Nothing,
            ' since ToString is called on them.
            If data(ctr, 0) <> "" Then
                problemCode.code = data(ctr, 0).ToString
                problemCode.codeSystem = "2.16.840.1.113883.6.96" 'SNOMED CT
                problemCode.codeSystemName = "SNOMED CT"
                problemCode.displayName = data(ctr, 1).ToString
            End If
            ' The placeholder CD is replaced by problemCode for coded rows. Otherwise it stays and
            ' is marked NI.
            problemObs.value(0) = New CD
            If data(ctr, 0) <> "" Then
                problemObs.value(0) = problemCode
            Else
                problemObs.value(0).nullFlavor = "NI"
            End If

            ' Only coded rows get an informant.
            If data(ctr, 0) <> "" Then
                problemObs.informant = New POCD_MT000040Informant12(0) {}
                problemObs.informant(0) = New POCD_MT000040Informant12
                Dim informantAssignedEntity As New POCD_MT000040AssignedEntity
                informantAssignedEntity.id = New II(0) {}
                informantAssignedEntity.id(0) = New II
                ' This root is a fixed literal, identical for every entry and every document built
                ' here.
                informantAssignedEntity.id(0).root = "dbb80633-83a1-4618-bd98-2ebf5fd3f920"
                informantAssignedEntity.addr = New AD(0) {}
                informantAssignedEntity.addr(0) = New AD
                ' The freshly created AD is immediately replaced by the caller's object. The
                ' telecom and name slots below follow the same pattern.
                informantAssignedEntity.addr(0) = adminPersonAddress
                informantAssignedEntity.telecom = New TEL(0) {}
                informantAssignedEntity.telecom(0) = New TEL
                informantAssignedEntity.telecom(0) = adminPersonTelephone
                informantAssignedEntity.assignedPerson = New POCD_MT000040Person
                informantAssignedEntity.assignedPerson.name = New PN(0) {}
                informantAssignedEntity.assignedPerson.name(0) = New PN
                informantAssignedEntity.assignedPerson.name(0) = adminPersonName
                problemObs.informant(0).Item = New POCD_MT000040AssignedEntity()
                problemObs.informant(0).Item = informantAssignedEntity
            End If

            ' The status observation is attached only for coded rows, so the placeholder row has
            ' no ProblemStatus reference.
            If data(ctr, 0) <> "" Then
                problemObs.entryRelationship = New POCD_MT000040EntryRelationship(0) {}
                problemObs.entryRelationship(0) = New POCD_MT000040EntryRelationship
                problemObs.entryRelationship(0).typeCode = New x_ActRelationshipEntryRelationship()
                problemObs.entryRelationship(0).typeCode = x_ActRelationshipEntryRelationship.REFR

                Dim statusCodeObs As New POCD_MT000040Observation
                statusCodeObs.classCode = "OBS"
                statusCodeObs.moodCode = New x_ActMoodDocumentObservation()
                statusCodeObs.moodCode = x_ActMoodDocumentObservation.EVN

                statusCodeObs.templateId = New II(0) {}
                statusCodeObs.templateId(0) = New II
                statusCodeObs.templateId(0).root = "2.16.840.1.113883.10.20.22.4.6"
                statusCodeObs.code = New CE
                statusCodeObs.code.code = "33999-4"
                statusCodeObs.code.displayName = "Status"
                statusCodeObs.code.codeSystem = "2.16.840.1.113883.6.1"
                statusCodeObs.code.codeSystemName = "LOINC"
                statusCodeObs.text = New ED
                statusCodeObs.text.reference = New TEL()
                ' This points at the ProblemStatus_n cell, whose text is data column 4, the same
                ' value used as displayName below.
                statusCodeObs.text.reference.value = "#" & "ProblemStatus_" & ctr.ToString

                statusCodeObs.statusCode = New CS
                statusCodeObs.statusCode.code = "completed"

                statusCodeObs.value = New ANY(0) {}
                Dim statusValueCd As New CD
                ' For a coded problem, StatusCode, StatusCodeSystem, StatusCodeSystemName and
                ' Status must all be set. ToString on a Nothing string raises
                ' NullReferenceException.
                statusValueCd.code = data(ctr, 5).ToString
                statusValueCd.codeSystem = data(ctr, 6).ToString
                statusValueCd.codeSystemName = data(ctr, 7).ToString
                statusValueCd.displayName = data(ctr, 4).ToString
                statusCodeObs.value(0) = New CD
                statusCodeObs.value(0) = statusValueCd
                problemObs.entryRelationship(0).Item = New Object
                problemObs.entryRelationship(0).Item = statusCodeObs
            End If
            problemAct.entryRelationship(0).Item = New Object
            ' The nesting is entry, then act, then problem observation, then (for coded rows)
            ' status observation.
            problemAct.entryRelationship(0).Item = problemObs
            structureBody.component(0).section.entry(ctr) = New POCD_MT000040Entry
            structureBody.component(0).section.entry(ctr).typeCode = New x_ActRelationshipEntry
            ' Every entry, including the placeholder one, is typed DRIV and placed at the index
            ' matching its table row.
            structureBody.component(0).section.entry(ctr).typeCode = x_ActRelationshipEntry.DRIV
            structureBody.component(0).section.entry(ctr).Item = New Object
            structureBody.component(0).section.entry(ctr).Item = problemAct
        Next

    End Sub

#End Region
End Class
