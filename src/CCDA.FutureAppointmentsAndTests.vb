' Builds three narrative tables, each with matching coded entries, for future appointments, future
' scheduled tests and pending diagnostic tests, and appends all of them to component(10) of the
' structured body. Each method copies its list (aFutureAppointments, aFutureScheduledTest or
' aDiagnosticTestPending) into a two-dimensional string array. It renders the visible columns as
' table rows with ID attributes, then walks the same rows again to build one entry per row whose
' text reference points back at those IDs. The narrative Items and entry arrays are grown, never
' replaced, so the order in which the three methods run sets the order of their tables and entries
' in that shared section. An empty list still yields one placeholder row and one entry whose time
' has nullFlavor NI.
Imports CCDABuilder.ServiceDeliveryLocationObjStruct
Imports CCDABuilder.CCDA
Imports CCDABuilder.CareTeamMemberObjStruct
Imports System.Data.SqlClient
Imports CDAHelper

Partial Public Class CCDA


#Region "Document Sections"

#Region "Summary Document Sections"

    ''' <summary>
    ''' Renders the future appointment list as a three-column table (description, date, details) and
    ''' adds one intent-mood act per row to component(10). structureBody must already hold a section
    ''' at component(10).
    ''' </summary>
    Private Sub SummaryFutureAppointments(ByRef structureBody As POCD_MT000040.POCD_MT000040StructuredBody, ByRef adminPersonName As PN, ByRef providerName As [ON], ByRef providerAddress As AD, ByRef providerTelephone As TEL)
        ' Upper bound of the row dimension, not a count. It stays 0 for an empty list, so the
        ' array still gets the one placeholder row.
        Dim maxLoop As Integer = 0   'Dimension of the future appoint array to create

        ' Header cells are built first and placed into the single thead row below. Each StrucDocTh
        ' carries its label as a one-element Text array.
        Dim thDescription As New StrucDoc.StrucDocTh
        ReDim thDescription.Text(0)
        thDescription.Text(0) = "Description"
        Dim thDate As New StrucDoc.StrucDocTh
        ReDim thDate.Text(0)
        thDate.Text(0) = "Date"
        Dim thDetails As New StrucDoc.StrucDocTh
        ReDim thDetails.Text(0)
        thDetails.Text(0) = "Details"

        'Create the table
        Dim table As New StrucDoc.StrucDocTable
        table.border = "1"
        table.width = "600"

        table.thead = New StrucDoc.StrucDocThead
        ReDim table.thead.tr(0)
        table.thead.tr(0) = New StrucDoc.StrucDocTr
        ReDim table.thead.tr(0).Items(3)

        table.thead.tr(0).Items(0) = thDescription
        table.thead.tr(0).Items(1) = thDate
        table.thead.tr(0).Items(2) = thDetails

        Dim t As Integer = 0                        'Used for the number of time loops the string loads (rows)
        Dim strArray As String(,)                   'Array that fully describes the table
        Dim bNoKnownFutureAppointments As Boolean = False

        'Setup StrucDoc table with array or string elements
        If aFutureAppointments.Count > 0 Then maxLoop = aFutureAppointments.Count - 1
        ' The array gets maxLoop+1 rows and three columns. For example, three appointments give
        ' maxLoop 2 and a 3 by 3 array. The later loops read GetLength rather than the list, so
        ' the array size alone decides how many table rows and entries are made.
        ReDim strArray(maxLoop, 2)

        If aFutureAppointments.Count > 0 Then
            For Each objFuturesAppointment As FutureAppointmentObjStruct In aFutureAppointments
                strArray(t, 0) = objFuturesAppointment.Description
                ' The start date is kept as text here and only parsed when the entry's
                ' effectiveTime is built, so a value CDate cannot read fails there rather than
                ' while the table is filled.
                strArray(t, 1) = objFuturesAppointment.StartDate
                strArray(t, 2) = objFuturesAppointment.Details
                t = t + 1
            Next
        Else
            ' With no appointments, the single row carries placeholder text. This flag makes every
            ' entry use nullFlavor NI instead of parsing the date cell, which stays Nothing.
            bNoKnownFutureAppointments = True
            strArray(t, 0) = "No Known Future Appointments"
            ' When the bFutureAppointments field is False, the placeholder row is still emitted
            ' but its description cell is blank.
            If Not bFutureAppointments Then strArray(t, 0) = ""
            t = t + 1
        End If


        'Create the Table Elements
        ReDim table.tbody(strArray.GetLength(0) - 1)
        ' Each array row becomes its own tbody holding exactly one tr, so the tbody index, the row
        ' index and the later entry index t all line up.
        For intRowCount As Integer = 0 To strArray.GetLength(0) - 1
            table.tbody(intRowCount) = New StrucDoc.StrucDocTbody
            ReDim table.tbody(intRowCount).tr(0)
            ' A fresh cell array is made per row. Cells are created for every column, but only
            ' those copied into Items appear in the row.
            Dim tdTable(strArray.GetLength(1) - 1) As StrucDoc.StrucDocTd

            table.tbody(intRowCount).tr(0) = New StrucDoc.StrucDocTr
            ReDim table.tbody(intRowCount).tr(0).Items(strArray.GetLength(1) - 1)

            For intColumnCount As Integer = 0 To strArray.GetLength(1) - 1
                tdTable(intColumnCount) = New StrucDoc.StrucDocTd
                '01-20-2009 Removing the ID in all rows after 5
                If intColumnCount = 4 Or intColumnCount = 5 Then
                Else

                    ' Row-indexed IDs make each description cell addressable. The act built for
                    ' the same row points to it as '#AppointmentDescription_' plus its index, so
                    ' both suffixes must come from the same row number.
                    If intColumnCount = 0 Then
                        tdTable(intColumnCount).ID = "AppointmentDescription_" & intRowCount.ToString
                    End If
                    If intColumnCount = 2 Then
                        tdTable(intColumnCount).ID = "AppointmentDetails_" & intRowCount.ToString
                    End If


                    ReDim tdTable(intColumnCount).Text(0)
                    tdTable(intColumnCount).Text(0) = strArray(intRowCount, intColumnCount)
                    table.tbody(intRowCount).tr(0).Items(intColumnCount) = tdTable(intColumnCount)
                End If

            Next

        Next

        'Add table to section narrative
        Dim sectCount As Integer = 0
        ' The table is appended to the section narrative rather than replacing it. A missing text
        ' gets a new one-slot Items array used at index 0. Otherwise Items grows by one and the
        ' table goes into the new last slot.
        If structureBody.component(10).section.text Is Nothing Then
            structureBody.component(10).section.text = New StrucDoc.StrucDocText
            ReDim structureBody.component(10).section.text.Items(0)
        Else
            If Not structureBody.component(10).section.text.Items Is Nothing Then
                sectCount = structureBody.component(10).section.text.Items.GetLength(0)
            End If

            With structureBody.component(10).section.text
                ' ReDim Preserve keeps earlier tables. For example, with two tables already
                ' present, sectCount is 2, Items grows to three slots and this table lands at
                ' index 2. If Items was Nothing, sectCount stays 0 and a one-slot array is made.
                ReDim Preserve .Items(sectCount)
            End With
        End If
        table.caption = New StrucDoc.StrucDocCaption
        ReDim table.caption.Text(0)
        table.caption.Text(0) = "Future Appointments"

        structureBody.component(10).section.text.Items(sectCount) = table

        ' Entries are appended after any existing ones, so iEntCount starts at the current length,
        ' which is the index of the first new entry.
        Dim iEntCount As Integer = 0
        If Not structureBody.component(10).section.entry Is Nothing Then
            iEntCount = structureBody.component(10).section.entry.GetLength(0)
        End If
        With structureBody.component(10).section
            ' This grows the array by exactly one entry per table row. With 4 existing entries and
            ' 3 rows, the upper bound becomes 4 + 2 = 6, giving new slots 4, 5 and 6.
            ReDim Preserve .entry(iEntCount + (strArray.GetLength(0) - 1))
        End With

        ' t is reused as the row index here, starting again from 0.
        For t = 0 To strArray.GetLength(0) - 1  ' loop entries

            'Setup the dateObj & add low value and high value to the effectiveTime.
            Dim dateObj As New IVL_TS      'Creation of date object
            ReDim dateObj.Items(0)
            Dim dateStruc As New IVXB_TS
            ' The flag is tested before the date cell is touched, so the placeholder row's unset
            ' date never reaches the Trim or CDate calls below.
            If bNoKnownFutureAppointments Then
                dateStruc.nullFlavor = "NI"
            Else
                If strArray(t, 1) = "UNK" Then
                    dateStruc.nullFlavor = "UNK"
                Else
                    If Not strArray(t, 1).Trim = "" And Not strArray(t, 1).Trim = "-" Then
                        ' CDate parses using the current culture and throws on text it cannot
                        ' read. "UNK" sets nullFlavor UNK, while blank or "-" leaves both value
                        ' and nullFlavor unset. The "zzz" part, less its colon, writes the
                        ' signed UTC offset, so 14:05:09 at UTC-5 ends in "140509-0500".
                        dateStruc.value = CDate(strArray(t, 1)).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
                    End If
                End If
            End If

            ' Inclusive is set on every time value. This includes the NI and UNK cases and the
            ' blank case, where neither value nor nullFlavor is set.
            dateStruc.inclusive = True

            dateObj.Items(0) = dateStruc
            ReDim dateObj.ItemsElementName(0)
            dateObj.ItemsElementName(0) = Nothing
            ' ItemsElementName pairs by index with Items, so the single time is written as the
            ' interval's center element rather than as low or high.
            dateObj.ItemsElementName(0) = ItemsChoiceType2.center


            ' Each appointment becomes an ACT in intent mood (INT).
            Dim act As New POCD_MT000040.POCD_MT000040Act
            act.classCode = Nothing
            act.classCode = POCD_MT000040.x_ActClassDocumentEntryAct.ACT
            act.moodCode = Nothing
            act.moodCode = POCD_MT000040.x_DocumentActMood.INT
            ReDim act.templateId(3)
            act.templateId(0) = New II()
            act.templateId(0).root = "2.16.840.1.113883.10.20.22.4.39"

            ReDim act.id(0)
            act.id(0) = New II
            act.id(0).root = "1.3.6.1.4.1.22812.3.99930.3.4.13.1"
            ' The extension is the current local time to the second, then the 'zz' hour-only
            ' offset, then a fixed suffix. Every row built within the same second therefore gets
            ' the same extension.
            act.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-FutureAppointments"

            act.code = New CD()
            ' The act carries no coded type. Only its narrative reference and its time describe
            ' it.
            act.code.nullFlavor = "UNK"

            act.text = New ED
            act.text.reference = New TEL
            ' Points at the description cell of row t, whose ID was set in the table loop. The
            ' leading # makes it a reference to an ID inside the same document.
            act.text.reference.value = "#AppointmentDescription_" & t.ToString 'AppointmentDateTime_0

            act.effectiveTime = New IVL_TS
            act.effectiveTime = dateObj

            ' iEntCount is one of the new slots made by the ReDim Preserve above. COMP links the
            ' act to the section as a component.
            structureBody.component(10).section.entry(iEntCount) = New POCD_MT000040.POCD_MT000040Entry()
            structureBody.component(10).section.entry(iEntCount).typeCode = Nothing
            structureBody.component(10).section.entry(iEntCount).typeCode = POCD_MT000040.x_ActRelationshipEntry.COMP

            structureBody.component(10).section.entry(iEntCount).Item = New Object()

            structureBody.component(10).section.entry(iEntCount).Item = act
            'counter
            iEntCount = iEntCount + 1
        Next
    End Sub


    ''' <summary>
    ''' Follows the appointments pattern for the scheduled test list. It builds a two-column visible
    ''' table (description, date) backed by six array columns. Each row is wrapped as an outer
    ''' encounter holding a nested encounter that carries the test code.
    ''' </summary>
    Private Sub SummaryFutureTests(ByRef structureBody As POCD_MT000040.POCD_MT000040StructuredBody, ByRef adminPersonName As PN, ByRef providerName As [ON], ByRef providerAddress As AD, ByRef providerTelephone As TEL)
        Dim maxLoop As Integer = 0   'Dimension of the future scheduled tests array to create

        Dim thDescription As New StrucDoc.StrucDocTh
        ReDim thDescription.Text(0)
        thDescription.Text(0) = "Description"
        Dim thDate As New StrucDoc.StrucDocTh
        ReDim thDate.Text(0)
        thDate.Text(0) = "Date"


        'Create the table
        Dim table As New StrucDoc.StrucDocTable
        table.border = "1"
        table.width = "600"

        table.thead = New StrucDoc.StrucDocThead
        ReDim table.thead.tr(0)
        table.thead.tr(0) = New StrucDoc.StrucDocTr
        ReDim table.thead.tr(0).Items(2)

        table.thead.tr(0).Items(0) = thDescription
        table.thead.tr(0).Items(1) = thDate

        Dim t As Integer = 0                        'Used for the number of time loops the string loads (rows)
        Dim strArray As String(,)                   'Array that fully describes the table
        Dim bNoKnownFutureTest As Boolean = False

        'Setup StrucDoc table with array or string elements
        If aFutureScheduledTest.Count > 0 Then maxLoop = aFutureScheduledTest.Count - 1
        ' Six columns: 0 and 1 are shown in the table. Columns 2 to 5 hold the code, code system,
        ' code system name and plain description, used only for the coded entry.
        ReDim strArray(maxLoop, 5)

        If aFutureScheduledTest.Count > 0 Then
            For Each objScheduledTest As FutureTestObjStruct In aFutureScheduledTest
                ' The visible description always gets a bracketed suffix. For example, description
                ' X with system name S and code 123 shows 'X [S: 123]'.
                strArray(t, 0) = objScheduledTest.Description & " [" & objScheduledTest.CodeSystemName & ": " & objScheduledTest.TestCode & "]"
                ' The StartDate text is shown in the table exactly as stored and is parsed only
                ' when the entry time is built.
                strArray(t, 1) = objScheduledTest.StartDate

                strArray(t, 2) = objScheduledTest.TestCode
                strArray(t, 3) = objScheduledTest.CodeSystem
                strArray(t, 4) = objScheduledTest.CodeSystemName
                strArray(t, 5) = objScheduledTest.Description

                t = t + 1
            Next
        Else
            ' This is the empty-list placeholder row, as in the appointments method. When
            ' bFutureScheduledTest is False, its text is blank.
            bNoKnownFutureTest = True
            strArray(t, 0) = "No Known Future Scheduled Tests"
            If Not bFutureScheduledTest Then strArray(t, 0) = ""
            t = t + 1
        End If


        'Create the Table Elements
        ReDim table.tbody(strArray.GetLength(0) - 1)
        For intRowCount As Integer = 0 To strArray.GetLength(0) - 1
            table.tbody(intRowCount) = New StrucDoc.StrucDocTbody
            ReDim table.tbody(intRowCount).tr(0)
            Dim tdTable(strArray.GetLength(1) - 1) As StrucDoc.StrucDocTd

            table.tbody(intRowCount).tr(0) = New StrucDoc.StrucDocTr
            ReDim table.tbody(intRowCount).tr(0).Items(strArray.GetLength(1) - 1)

            For intColumnCount As Integer = 0 To strArray.GetLength(1) - 1
                tdTable(intColumnCount) = New StrucDoc.StrucDocTd


                'Start loading the description column with the id
                'The other columns are hidden but used to create the observation element
                If intColumnCount = 2 Or intColumnCount = 3 Or intColumnCount = 4 Or intColumnCount = 5 Then
                    'Don't insert the hidden columns
                Else
                    ' Only column 0 gets an ID. Both the nested encounter's originalText and its
                    ' text reference this cell. Columns 2 to 5 leave their Items slots as Nothing,
                    ' so each row's six-slot Items array has two cells filled.
                    If intColumnCount = 0 Then
                        tdTable(intColumnCount).ID = "scheduledTestDescription_" & intRowCount.ToString
                    End If


                    ReDim tdTable(intColumnCount).Text(0)
                    tdTable(intColumnCount).Text(0) = strArray(intRowCount, intColumnCount)
                    table.tbody(intRowCount).tr(0).Items(intColumnCount) = tdTable(intColumnCount)
                End If

            Next

        Next

        'Add table to section narrative
        Dim sectCount As Integer = 0
        ' The table is appended to component(10) exactly as in the appointments method, so it
        ' follows whatever that section already holds.
        If structureBody.component(10).section.text Is Nothing Then
            structureBody.component(10).section.text = New StrucDoc.StrucDocText
            ReDim structureBody.component(10).section.text.Items(0)
        Else
            If Not structureBody.component(10).section.text.Items Is Nothing Then
                sectCount = structureBody.component(10).section.text.Items.GetLength(0)
            End If

            With structureBody.component(10).section.text
                ReDim Preserve .Items(sectCount)
            End With
        End If
        table.caption = New StrucDoc.StrucDocCaption
        ReDim table.caption.Text(0)
        table.caption.Text(0) = "Future Scheduled Tests"

        structureBody.component(10).section.text.Items(sectCount) = table

        Dim iEntCount As Integer = 0
        If Not structureBody.component(10).section.entry Is Nothing Then
            iEntCount = structureBody.component(10).section.entry.GetLength(0)
        End If
        With structureBody.component(10).section
            ' Adds one new entry slot per row, after the existing entries.
            ReDim Preserve .entry(iEntCount + (strArray.GetLength(0) - 1))
        End With

        For t = 0 To strArray.GetLength(0) - 1  ' loop entries

            'Setup the dateObj & add low value and high value to the effectiveTime.
            Dim dateObj As New IVL_TS      'Creation of date object
            ReDim dateObj.Items(0)
            Dim dateStruc As New IVXB_TS
            If bNoKnownFutureTest Then
                dateStruc.nullFlavor = "NI"
            Else
                If strArray(t, 1) = "UNK" Then
                    dateStruc.nullFlavor = "UNK"
                Else
                    If Not strArray(t, 1).Trim = "" And Not strArray(t, 1).Trim = "-" Then
                        dateStruc.value = CDate(strArray(t, 1)).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
                    End If
                End If
            End If

            dateStruc.inclusive = True

            dateObj.Items(0) = dateStruc
            ReDim dateObj.ItemsElementName(0)
            dateObj.ItemsElementName(0) = Nothing
            dateObj.ItemsElementName(0) = ItemsChoiceType2.center


            'Create the container act
            'Encounter
            Dim container As New POCD_MT000040.POCD_MT000040Encounter
            ' The outer encounter is in intent mood. Its only content is the entryRelationship
            ' below, which holds the coded test.
            container.classCode = "ENC"
            container.moodCode = Nothing
            container.moodCode = POCD_MT000040.x_DocumentEncounterMood.INT
            ReDim container.templateId(3)
            container.templateId(0) = New II()
            container.templateId(0).root = "2.16.840.1.113883.10.20.22.4.40"

            ReDim container.id(0)
            container.id(0) = New II
            container.id(0).root = "1.3.6.1.4.1.22812.3.99930.3.3.4"
            container.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-FutureScheduledTests"

            ReDim container.entryRelationship(0)
            container.entryRelationship(0) = New POCD_MT000040.POCD_MT000040EntryRelationship
            container.entryRelationship(0).typeCode = Nothing
            ' The RSON typeCode links the nested encounter to the outer one as its reason.
            container.entryRelationship(0).typeCode = POCD_MT000040.x_ActRelationshipEntryRelationship.RSON

            ''''''Create the nested observation act for the original patient-supplied data
            Dim testEncounter As New POCD_MT000040.POCD_MT000040Encounter
            ' The nested encounter repeats the outer one's class, mood, id root and extension. It
            ' differs in its templateId and in carrying the code, text and time.
            testEncounter.classCode = "ENC"
            testEncounter.moodCode = Nothing
            testEncounter.moodCode = POCD_MT000040.x_DocumentEncounterMood.INT
            ReDim testEncounter.templateId(3)
            testEncounter.templateId(0) = New II()
            testEncounter.templateId(0).root = "2.16.840.1.113883.10.20.22.4.49"

            ReDim testEncounter.id(0)
            testEncounter.id(0) = New II
            testEncounter.id(0).root = "1.3.6.1.4.1.22812.3.99930.3.3.4"
            testEncounter.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-FutureScheduledTests"

            testEncounter.code = New CD()

            ' For the placeholder row, the code holds only nullFlavor NI, and the three fields
            ' below stay unset.
            If bNoKnownFutureTest Then
                testEncounter.code.nullFlavor = "NI"
            Else
                ' An empty code, code system or code system name is set to Nothing so that
                ' attribute is left out of the code.
                If Not strArray(t, 2) = "" Then
                    testEncounter.code.code = strArray(t, 2)
                Else
                    testEncounter.code.code = Nothing
                End If
                If Not strArray(t, 3) = "" Then
                    testEncounter.code.codeSystem = strArray(t, 3)
                Else
                    testEncounter.code.codeSystem = Nothing
                End If
                If Not strArray(t, 4) = "" Then
                    testEncounter.code.codeSystemName = strArray(t, 4)
                Else
                    testEncounter.code.codeSystemName = Nothing
                End If

                ' displayName is copied even when blank, unlike the three fields above, which
                ' become Nothing when empty.
                testEncounter.code.displayName = strArray(t, 5)
            End If

            testEncounter.code.originalText = New ED
            testEncounter.code.originalText.reference = New TEL
            ' originalText and text both point at the same cell, the scheduledTestDescription ID
            ' of row t.
            testEncounter.code.originalText.reference.value = "#scheduledTestDescription_" & t.ToString

            testEncounter.text = New ED
            testEncounter.text.reference = New TEL
            testEncounter.text.reference.value = "#scheduledTestDescription_" & t.ToString

            testEncounter.effectiveTime = New IVL_TS
            ' The interval built for this row goes only on the nested encounter. The outer
            ' container gets no effectiveTime.
            testEncounter.effectiveTime = dateObj

            container.entryRelationship(0).Item = New Object
            container.entryRelationship(0).Item = testEncounter

            structureBody.component(10).section.entry(iEntCount) = New POCD_MT000040.POCD_MT000040Entry
            structureBody.component(10).section.entry(iEntCount).typeCode = Nothing
            structureBody.component(10).section.entry(iEntCount).typeCode = POCD_MT000040.x_ActRelationshipEntry.COMP
            structureBody.component(10).section.entry(iEntCount).Item = New Object
            ' The section entry holds the outer container, so the test code sits one level down,
            ' inside its entryRelationship.
            structureBody.component(10).section.entry(iEntCount).Item = container

            'counter
            iEntCount = iEntCount + 1
        Next
    End Sub


    ''' <summary>
    ''' Uses the same table-then-entries pattern for pending diagnostic tests. Here each row becomes
    ''' a single observation in appointment mood (APT) with status new, rather than an act or a
    ''' nested encounter.
    ''' </summary>
    Private Sub SummaryDiagnosticTestsPending(ByRef structureBody As POCD_MT000040.POCD_MT000040StructuredBody, ByRef adminPersonName As PN, ByRef providerName As [ON], ByRef providerAddress As AD, ByRef providerTelephone As TEL)
        Dim maxLoop As Integer = 0   'Dimension of the diagnostic test pending array to create

        Dim thDescription As New StrucDoc.StrucDocTh
        ReDim thDescription.Text(0)
        thDescription.Text(0) = "Description"
        Dim thDate As New StrucDoc.StrucDocTh
        ReDim thDate.Text(0)
        thDate.Text(0) = "Date"

        'Create the table
        Dim table As New StrucDoc.StrucDocTable
        table.border = "1"
        table.width = "600"

        table.thead = New StrucDoc.StrucDocThead
        ReDim table.thead.tr(0)
        table.thead.tr(0) = New StrucDoc.StrucDocTr
        ReDim table.thead.tr(0).Items(2)

        table.thead.tr(0).Items(0) = thDescription
        table.thead.tr(0).Items(1) = thDate


        ' This is the row index for the entry loop. The fill loop counts with
        ' intCountDXTestPending instead.
        Dim intRow As Integer = 0

        Dim bNoKnownDiagnosticTestsPending As Boolean = False


        'Retrieve the count for the pending diagnostic tests array
        If aDiagnosticTestPending.Count > 0 Then maxLoop = aDiagnosticTestPending.Count - 1
        ' Columns 2 to 5 hold the test code, code system, code system name and plain description
        ' for the observation code. Only columns 0 and 1 reach the table.
        Dim strArray(maxLoop, 5) As String
        ' 0- Pending diagnostic test description
        ' 1 - scheduled test date

        Dim intCountDXTestPending As Integer = 0


        If aDiagnosticTestPending.Count > 0 Then
            For Each objDiagnosticTestPending As DiagnosticTestPendingObjStruct In aDiagnosticTestPending
                strArray(intCountDXTestPending, 0) = objDiagnosticTestPending.Description

                ' The suffix is added only when both TestCode and CodeSystem are non-empty. For
                ' example, X with code 123 and system name N shows 'X [N: 123]', while a missing
                ' code leaves just 'X'.
                If Not objDiagnosticTestPending.TestCode = "" And Not objDiagnosticTestPending.CodeSystem = "" Then
                    strArray(intCountDXTestPending, 0) = strArray(intCountDXTestPending, 0) & " [" & objDiagnosticTestPending.CodeSystemName & ": " & objDiagnosticTestPending.TestCode & "]"
                End If

                strArray(intCountDXTestPending, 1) = objDiagnosticTestPending.StartDate
                strArray(intCountDXTestPending, 2) = objDiagnosticTestPending.TestCode
                strArray(intCountDXTestPending, 3) = objDiagnosticTestPending.CodeSystem
                strArray(intCountDXTestPending, 4) = objDiagnosticTestPending.CodeSystemName

                strArray(intCountDXTestPending, 5) = objDiagnosticTestPending.Description

                intCountDXTestPending = intCountDXTestPending + 1

            Next

        Else
            ' This is the placeholder row. When bDiagnosticTestPending is False, its text is
            ' blank.
            bNoKnownDiagnosticTestsPending = True
            strArray(intCountDXTestPending, 0) = "No Known Pending Diagnostic Tests"

            If Not bDiagnosticTestPending Then strArray(intCountDXTestPending, 0) = ""

            intCountDXTestPending = intCountDXTestPending + 1

        End If


        'Create the Table Elements
        ReDim table.tbody(strArray.GetLength(0) - 1)
        For intRowCount As Integer = 0 To strArray.GetLength(0) - 1
            table.tbody(intRowCount) = New StrucDoc.StrucDocTbody
            ReDim table.tbody(intRowCount).tr(0)
            Dim tdTable(strArray.GetLength(1) - 1) As StrucDoc.StrucDocTd

            table.tbody(intRowCount).tr(0) = New StrucDoc.StrucDocTr
            ReDim table.tbody(intRowCount).tr(0).Items(strArray.GetLength(1) - 1)

            For intColumnCount As Integer = 0 To strArray.GetLength(1) - 1
                tdTable(intColumnCount) = New StrucDoc.StrucDocTd
                ' Columns 2 to 5 stay out of the row, leaving those Items slots as Nothing. Column
                ' 1 shows the raw date text, not the formatted value.
                If intColumnCount = 2 Or intColumnCount = 3 Or intColumnCount = 4 Or intColumnCount = 5 Then
                    'Don't insert the hidden columns
                Else
                    If intColumnCount = 0 Then
                        ' The observation built for the same row index references this ID in its
                        ' text.
                        tdTable(intColumnCount).ID = "pendingTestDescription_" & intRowCount.ToString
                    End If


                    ReDim tdTable(intColumnCount).Text(0)
                    tdTable(intColumnCount).Text(0) = strArray(intRowCount, intColumnCount)
                    table.tbody(intRowCount).tr(0).Items(intColumnCount) = tdTable(intColumnCount)
                End If

            Next

        Next

        'Add table to section narrative
        Dim sectCount As Integer = 0
        ' The table is appended to the same component(10) narrative as the two tables above,
        ' growing Items by one.
        If structureBody.component(10).section.text Is Nothing Then
            structureBody.component(10).section.text = New StrucDoc.StrucDocText
            ReDim structureBody.component(10).section.text.Items(0)
        Else
            If Not structureBody.component(10).section.text.Items Is Nothing Then
                sectCount = structureBody.component(10).section.text.Items.GetLength(0)
            End If

            With structureBody.component(10).section.text
                ReDim Preserve .Items(sectCount)
            End With
        End If
        table.caption = New StrucDoc.StrucDocCaption
        ReDim table.caption.Text(0)
        table.caption.Text(0) = "Diagnostic Tests Pending"

        structureBody.component(10).section.text.Items(sectCount) = table

        Dim iEntCount As Integer = 0

        If Not structureBody.component(10).section.entry Is Nothing Then
            iEntCount = structureBody.component(10).section.entry.GetLength(0)
        End If
        With structureBody.component(10).section
            ' Adds one entry slot per row, after the existing entries.
            ReDim Preserve .entry(iEntCount + (strArray.GetLength(0) - 1))
        End With

        For intRow = 0 To strArray.GetLength(0) - 1
            'Setup the dateObj & add low value and high value to the effectiveTime.
            Dim dateObj As New IVL_TS      'Creation of date object
            ReDim dateObj.Items(0)
            Dim dateStruc As New IVXB_TS

            ' Date handling matches the other two methods. The placeholder gets NI, UNK is kept as
            ' a nullFlavor, blank or '-' is left unset, and anything else is parsed with CDate.
            If bNoKnownDiagnosticTestsPending Then
                dateStruc.nullFlavor = "NI"
            Else
                If strArray(intRow, 1) = "UNK" Then
                    dateStruc.nullFlavor = "UNK"
                Else
                    If Not strArray(intRow, 1).Trim = "" And Not strArray(intRow, 1).Trim = "-" Then
                        dateStruc.value = CDate(strArray(intRow, 1)).ToString("yyyyMMddHHmmsszzz").Replace(":", "")
                    End If
                End If
            End If

            dateStruc.inclusive = True

            dateObj.Items(0) = dateStruc
            ReDim dateObj.ItemsElementName(0)
            dateObj.ItemsElementName(0) = Nothing
            dateObj.ItemsElementName(0) = ItemsChoiceType2.center

            Dim obs As New POCD_MT000040.POCD_MT000040Observation
            obs.classCode = "OBS"
            obs.moodCode = Nothing
            obs.moodCode = POCD_MT000040.x_ActMoodDocumentObservation.APT
            ReDim obs.templateId(3)
            obs.templateId(0) = New II()

            'Change templateId
            obs.templateId(0).root = "2.16.840.1.113883.10.20.22.4.44"

            ReDim obs.id(0)
            obs.id(0) = New II
            obs.id(0).root = "1.3.6.1.4.1.22812.3.99930.3.4.13.2"
            obs.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-DiagnosticTestsPending"

            obs.code = New CD()

            ' These code fields are copied as they are, blank values included. The scheduled tests
            ' method, by contrast, turns blank values into Nothing.
            If bNoKnownDiagnosticTestsPending Then
                obs.code.nullFlavor = "NI"
            Else
                obs.code.code = strArray(intRow, 2)
                obs.code.codeSystem = strArray(intRow, 3)
                obs.code.displayName = strArray(intRow, 5)
                obs.code.codeSystemName = strArray(intRow, 4)
            End If

            obs.text = New ED
            obs.text.reference = New TEL
            obs.text.reference.value = "#pendingTestDescription_" & intRow.ToString

            obs.statusCode = New CS
            ' Every pending observation, the placeholder included, gets statusCode new.
            obs.statusCode.code = "new"

            obs.effectiveTime = New IVL_TS
            obs.effectiveTime = dateObj

            structureBody.component(10).section.entry(iEntCount) = New POCD_MT000040.POCD_MT000040Entry
            structureBody.component(10).section.entry(iEntCount).typeCode = Nothing
            structureBody.component(10).section.entry(iEntCount).typeCode = POCD_MT000040.x_ActRelationshipEntry.COMP
            structureBody.component(10).section.entry(iEntCount).Item = New Object
            ' The observation is the entry item directly, with no wrapper act or encounter.
            structureBody.component(10).section.entry(iEntCount).Item = obs

            'counter
            iEntCount = iEntCount + 1
        Next

    End Sub



#End Region

#End Region

End Class
