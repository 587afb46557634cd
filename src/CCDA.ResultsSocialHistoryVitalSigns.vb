' Builds three sections of a CDA structured body (lab results, social history and vital signs)
' from lists held on the class. Each method first copies its list into a rows-by-columns string
' grid. It then renders some of those columns as a table in the section text, and walks the same
' grid again to build coded observations, so narrative row i and entry i come from the same grid
' row. An empty list yields one placeholder row and sets a local flag that turns codes, ids, times
' and values into "NI" null flavors. Each method writes into a fixed component slot (3, 4 or 5),
' which must already hold a section before the call.
Partial Public Class CCDA

    ''' <summary>
    ''' Fills component(3) with lab results. The table shows LOINC code, test name, result and date,
    ''' and the entry is one BATTERY organizer holding an observation per grid row. Whether result
    ''' values appear depends on bLabResultValues, and the placeholder text for an empty list
    ''' depends on bLabTests.
    ''' </summary>
    Private Sub SummaryTestResults(ByRef structureBody As POCD_MT000040StructuredBody)

        'Create Section 
        'Create Text
        Dim bNullFlavor As Boolean

        Dim strLOINCCode As New StrucDocTh
        strLOINCCode.Text = New String(0) {"LOINC Code"}

        Dim strTest As New StrucDocTh
        strTest.Text = New String(0) {"Test"}

        Dim strResult As New StrucDocTh
        strResult.Text = New String(0) {"Result"}

        Dim strDate As New StrucDocTh
        strDate.Text = New String(0) {"Date Performed"}

        'Create Table
        Dim strTable As New StrucDocTable
        strTable.border = "1"
        strTable.width = "600"
        strTable.thead = New StrucDocThead()
        strTable.thead.tr = New StrucDocTr(0) {}
        strTable.thead.tr(0) = New StrucDocTr()
        strTable.thead.tr(0).Items = New Object(4) {}

        strTable.thead.tr(0).Items(0) = strLOINCCode
        strTable.thead.tr(0).Items(1) = strTest
        strTable.thead.tr(0).Items(2) = strResult
        strTable.thead.tr(0).Items(3) = strDate

        'Populate Table
        Dim intCount As Integer = 0
        Dim intRowCount As Integer = 0
        If aLabResults.Count > 0 Then intCount = aLabResults.Count - 1

        ' The list is copied into a rows-by-10 grid: 0 LOINC, 1 test name, 2 unit, 3 raw value, 4
        ' display result, 5 abnormal flag, 6 date, 7-8 SNOMED, 9 normal range. There is always at
        ' least one row, so 3 results give aLabData(2, 9) and an empty list gives aLabData(0, 9).
        Dim aLabData(,) As String = New String(intCount, 9) {}
        If aLabResults.Count > 0 Then

            'add coded values to the variables
            For Each objLabStruct As LabResultObjStruct In aLabResults
                aLabData(intRowCount, 0) = objLabStruct.LOINCCode
                aLabData(intRowCount, 1) = objLabStruct.TestName
                aLabData(intRowCount, 2) = objLabStruct.Unit
                aLabData(intRowCount, 3) = objLabStruct.ResultValue
                ' With result values enabled, column 4 joins value and unit for display:
                ' ResultValue "5.2" with Unit "mg/dL" gives "5.2 mg/dL", while Unit "1", "UNK" or
                ' "" leaves just "5.2". Otherwise column 4 reads "NA" and column 5 stays unset.
                If bLabResultValues Then
                    aLabData(intRowCount, 4) = objLabStruct.ResultValue
                    'add units to result value column 4
                    If objLabStruct.Unit <> "" And objLabStruct.Unit <> "1" And objLabStruct.Unit <> "UNK" Then
                        aLabData(intRowCount, 4) = aLabData(intRowCount, 4) + " " + objLabStruct.Unit
                    End If
                    aLabData(intRowCount, 5) = objLabStruct.AbnormalFlag
                Else
                    aLabData(intRowCount, 4) = "NA"
                End If

                aLabData(intRowCount, 6) = objLabStruct.TestDate
                aLabData(intRowCount, 7) = objLabStruct.SNOMEDCode
                aLabData(intRowCount, 8) = objLabStruct.SNOMEDDescription
                aLabData(intRowCount, 9) = objLabStruct.NormalRange
                intRowCount = intRowCount + 1

            Next
        Else
            ' Empty list: one placeholder row whose name cell reads "No Known Test Results", or
            ' nothing when bLabTests is off. Every other column stays Nothing, which is why later
            ' steps test bNullFlavor before reading them.
            bNullFlavor = True
            aLabData(intRowCount, 0) = ""
            aLabData(intRowCount, 1) = "No Known Test Results"
            If Not bLabTests Then aLabData(intRowCount, 1) = ""
            intRowCount = intRowCount + 1
        End If

        ' One tbody per grid row, each holding a single tr.
        strTable.tbody = New StrucDocTbody(aLabData.GetLength(0) - 1) {}
        For i As Integer = 0 To aLabData.GetLength(0) - 1 Step 1
            strTable.tbody(i) = New StrucDocTbody()
            strTable.tbody(i).tr = New StrucDocTr(0) {}

            'Set Cell Values
            Dim cell(aLabData.GetLength(1) - 1) As StrucDocTd
            strTable.tbody(i).tr(0) = New StrucDocTr()
            ' Items is sized to all ten columns, so hidden columns leave Nothing gaps at their
            ' indexes; only columns 0, 1, 4 and 6 receive cells.
            strTable.tbody(i).tr(0).Items = New Object(aLabData.GetLength(1) - 1) {}
            For j As Integer = 0 To aLabData.GetLength(1) - 1 Step 1

                Select Case j
                    Case 2, 3, 5, 7, 8, 9
                        'Do not add this to the narratvie
                    Case Else
                        cell(j) = New StrucDocTd()
                        ' The ResultName_i ID is the anchor that obs.text.reference points to
                        ' below ("#ResultName_" + i), tying each entry to its narrative row, so
                        ' both must use the same i.
                        If j = 1 Then cell(j).ID = "ResultName_" + i.ToString()
                        If j = 2 Then cell(j).ID = "ResultUnit_" + i.ToString()

                        cell(j).Text = New String(0) {aLabData(i, j)}
                        strTable.tbody(i).tr(0).Items(j) = cell(j)
                End Select

            Next
        Next

        'Add Table
        structureBody.component(3).section.text = New StrucDocText()
        ' Replaces any text already on component(3); the caller must have created
        ' component(3).section first.
        structureBody.component(3).section.text.Items = New Object(0) {}
        structureBody.component(3).section.text.Items(0) = strTable

        'Add Enteries
        structureBody.component(3).section.entry = New POCD_MT000040Entry(0) {}
        ' All observations go under a single organizer in entry(0), unlike social history, which
        ' gets one entry per row.
        Dim entryOrg As New POCD_MT000040Organizer
        entryOrg.classCode = Nothing
        entryOrg.classCode = x_ActClassDocumentEntryOrganizer.BATTERY       'BATTERY
        entryOrg.moodCode = "EVN"                                            'EVN      
        entryOrg.templateId = New II(0) {}                            'template id
        entryOrg.templateId(0) = New II()
        entryOrg.templateId(0).root = "2.16.840.1.113883.10.20.22.4.1"
        entryOrg.id = New II(0) {}
        entryOrg.id(0) = New II()
        entryOrg.id(0).root = "2.16.840.1.113883.3.72"
        ' The extension is the current local time followed by signed offset hours from "zz", e.g.
        ' "...HHmmss-05-LabResultsOrganizer".
        entryOrg.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-LabResultsOrganizer"
        entryOrg.code = New CD
        ' With no results the organizer code is "NI"; otherwise it gets the fixed SNOMED code and
        ' display name whatever the individual tests are.
        If bNullFlavor Then
            entryOrg.code.nullFlavor = "NI"
        Else
            entryOrg.code.code = "43789009"                             'Lab Tests SNOMED Code
            entryOrg.code.codeSystem = "2.16.840.1.113883.6.96"
            entryOrg.code.codeSystemName = "SNOMED CT "
            entryOrg.code.displayName = "CBC WO DIFFERENTIAL"                       'Lab Tests SNOMED Description
        End If

        entryOrg.statusCode = New CS()
        entryOrg.statusCode.code = "completed"
        entryOrg.component = New POCD_MT000040Component4(aLabData.GetLength(0) - 1) {}

        For i As Integer = 0 To aLabData.GetLength(0) - 1 Step 1

            Dim obs As New POCD_MT000040Observation                                                                  ' add observation to component
            obs.classCode = "OBS"
            obs.moodCode = Nothing
            obs.moodCode = x_ActMoodDocumentObservation.EVN                                    'EVN
            ' In the placeholder case the observation itself and its id, code, time and value are
            ' all marked "NI".
            If bNullFlavor = True Then
                obs.nullFlavor = "NI"
            End If
            obs.templateId = New II(0) {}                            'template id
            obs.templateId(0) = New II()
            obs.templateId(0).root = "2.16.840.1.113883.10.20.22.4.2"
            obs.id = New II(0) {}
            obs.id(0) = New II()

            If bNullFlavor Then
                obs.id(0).nullFlavor = "NI"
            Else
                obs.id(0).root = "2.16.840.1.113883.3.72"
                ' The row index suffix keeps ids distinct among observations built within the same
                ' second.
                obs.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-Results" & i.ToString()
            End If
            obs.code = New CD()
            If bNullFlavor Then
                obs.code.nullFlavor = "NI"
            Else
                ' Code and display name come from grid columns 0 and 1 under the LOINC code
                ' system.
                obs.code.code = aLabData(i, 0)
                obs.code.codeSystem = "2.16.840.1.113883.6.1"
                obs.code.displayName = aLabData(i, 1)
                obs.code.codeSystemName = "LOINC"
            End If

            obs.text = New ED()
            obs.text.reference = New TEL()
            ' The "#" prefix makes this a local reference to the table cell ID assigned in the
            ' narrative loop.
            obs.text.reference.value = "#ResultName_" + i.ToString()

            obs.statusCode = New CS()
            obs.statusCode.code = "completed"
            Dim effectiveTime As New IVL_TS
            effectiveTime.Items = New QTY(0) {}
            Dim effectiveTimeHigh As New IVXB_TS
            If bNullFlavor Then
                effectiveTimeHigh.nullFlavor = "NI"
            Else
                ' Date column handling: "UNK" becomes nullFlavor UNK, and blank or "-" leaves high
                ' without a value. Anything else is parsed by CDate and written as yyyyMMdd; text
                ' that isn't a date throws here.
                If aLabData(i, 6) = "UNK" Then
                    effectiveTimeHigh.nullFlavor = "UNK"
                Else
                    If aLabData(i, 6).Trim() <> "" And aLabData(i, 6).Trim() <> "-" Then effectiveTimeHigh.value = CDate(aLabData(i, 6)).ToString("yyyyMMdd")
                End If
            End If
            ' The bound is marked inclusive even when it only carries a null flavor.
            effectiveTimeHigh.inclusive = True
            effectiveTime.Items(0) = effectiveTimeHigh
            ' ItemsElementName runs parallel to Items and names the single item as the interval's
            ' high bound, so the two arrays must stay the same length.
            effectiveTime.ItemsElementName = New ItemsChoiceType2(0) {}
            effectiveTime.ItemsElementName(0) = New ItemsChoiceType2()
            effectiveTime.ItemsElementName(0) = ItemsChoiceType2.high
            obs.effectiveTime = New IVL_TS()
            obs.effectiveTime = effectiveTime

            ' value(0) starts as an empty PQ that the branches below either fill or replace.
            obs.value = New ANY(0) {}
            obs.value(0) = New PQ()
            If bNullFlavor Then

                obs.value(0).nullFlavor = "NI"

            Else

                If bLabResultValues Then
                    Dim pqValue As New PQ
                    ' A PQ needs both the raw unit and the raw value (columns 2 and 3, not the
                    ' display text in column 4); if either is empty the value is nullFlavor UNK.
                    ' With values disabled the PQ is marked "NA", matching the "NA" narrative
                    ' cell.
                    If aLabData(i, 2).ToString() <> "" And aLabData(i, 3).ToString() <> "" Then
                        pqValue.unit = aLabData(i, 2).ToString()
                        pqValue.value = aLabData(i, 3).ToString()
                    Else
                        pqValue.nullFlavor = "UNK"
                    End If

                    obs.value(0) = pqValue
                Else
                    obs.value(0).nullFlavor = "NA"
                End If
            End If

            obs.interpretationCode = New CE(0) {}
            obs.interpretationCode(0) = New CE()

            ' A reference range is built only for real results. Its text stays a one-element array
            ' holding Nothing when column 9 is blank.
            If Not bNullFlavor Then
                obs.referenceRange = New POCD_MT000040ReferenceRange(0) {}
                obs.referenceRange(0) = New POCD_MT000040ReferenceRange()
                obs.referenceRange(0).typeCode = Nothing
                obs.referenceRange(0).observationRange = New POCD_MT000040ObservationRange()
                obs.referenceRange(0).observationRange.moodCode = Nothing
                obs.referenceRange(0).observationRange.text = New ED()
                obs.referenceRange(0).observationRange.text.Text = New String(0) {}

                If aLabData(i, 9).ToString() <> "" Then
                    obs.referenceRange(0).observationRange.text.Text(0) = aLabData(i, 9).ToString()
                End If
            End If

            ' component(i) pairs with grid row i; the array was sized to the row count above.
            entryOrg.component(i) = New POCD_MT000040Component4()
            entryOrg.component(i).Item = New POCD_MT000040Observation
            entryOrg.component(i).Item = obs
        Next

        structureBody.component(3).section.entry(0) = New POCD_MT000040Entry()
        structureBody.component(3).section.entry(0).Item = New POCD_MT000040Organizer
        structureBody.component(3).section.entry(0).Item = entryOrg

    End Sub

    ''' <summary>
    ''' Fills component(4) with social history. All six grid columns appear in the table, and each
    ''' row becomes its own entry holding a single observation with typeCode DRIV. The placeholder
    ''' text for an empty list depends on bSmokingStatus.
    ''' </summary>
    Private Sub SummarySocialHistory(ByRef structureBody As POCD_MT000040StructuredBody)

        'Create Section 
        'Create Text
        Dim strElementDescription As New StrucDocTh
        strElementDescription.Text = New String(0) {"Element Description"}

        Dim strDescription As New StrucDocTh
        strDescription.Text = New String(0) {"Description"}

        Dim strStartDate As New StrucDocTh
        strStartDate.Text = New String(0) {"Start Date"}

        Dim strEndDate As New StrucDocTh
        strEndDate.Text = New String(0) {"End Date"}

        Dim strCode As New StrucDocTh
        strCode.Text = New String(0) {"Code"}

        Dim strCodeSystem As New StrucDocTh
        strCodeSystem.Text = New String(0) {"Code System"}

        'Create Table
        Dim strTable As New StrucDocTable
        strTable.border = "1"
        strTable.width = "600"
        strTable.thead = New StrucDocThead()
        strTable.thead.tr = New StrucDocTr(0) {}
        strTable.thead.tr(0) = New StrucDocTr()
        strTable.thead.tr(0).Items = New Object(6) {}

        strTable.thead.tr(0).Items(0) = strElementDescription
        strTable.thead.tr(0).Items(1) = strDescription
        strTable.thead.tr(0).Items(2) = strStartDate
        strTable.thead.tr(0).Items(3) = strEndDate
        strTable.thead.tr(0).Items(4) = strCode
        strTable.thead.tr(0).Items(5) = strCodeSystem

        'Populate Table
        Dim intCount As Integer = 0
        Dim intRowCount As Integer = 0
        Dim bNullFlavor As Boolean = False
        If aSocialHistory.Count > 0 Then intCount = aSocialHistory.Count - 1

        ' Grid columns are 0 element description, 1 description, 2 start date, 3 end date, 4 code
        ' and 5 code system, with one row minimum as for lab results.
        Dim aSocialData(,) As String = New String(intCount, 5) {}
        If aSocialHistory.Count > 0 Then

            'add coded values to the variables
            For Each objSocialStruct As SocialHistoryObjStruct In aSocialHistory
                aSocialData(intRowCount, 0) = objSocialStruct.ElementDescription
                aSocialData(intRowCount, 1) = objSocialStruct.Description
                aSocialData(intRowCount, 2) = objSocialStruct.StartDate
                aSocialData(intRowCount, 3) = objSocialStruct.EndDate
                aSocialData(intRowCount, 4) = objSocialStruct.Code
                aSocialData(intRowCount, 5) = objSocialStruct.CodeSystem
                intRowCount = intRowCount + 1

            Next
        Else
            ' The placeholder row reads "No Known Social History", or is blank when bSmokingStatus
            ' is off; the other columns stay Nothing.
            bNullFlavor = True
            aSocialData(intRowCount, 0) = ""
            aSocialData(intRowCount, 1) = "No Known Social History"
            If Not bSmokingStatus Then aSocialData(intRowCount, 1) = ""
            intRowCount = intRowCount + 1
        End If

        strTable.tbody = New StrucDocTbody(aSocialData.GetLength(0) - 1) {}
        For i As Integer = 0 To aSocialData.GetLength(0) - 1 Step 1
            strTable.tbody(i) = New StrucDocTbody()
            strTable.tbody(i).tr = New StrucDocTr(0) {}

            'Set Cell Values
            Dim cell(aSocialData.GetLength(1) - 1) As StrucDocTd
            strTable.tbody(i).tr(0) = New StrucDocTr()
            strTable.tbody(i).tr(0).Items = New Object(aSocialData.GetLength(1) - 1) {}
            For j As Integer = 0 To aSocialData.GetLength(1) - 1 Step 1

                cell(j) = New StrucDocTd()
                If j = 0 Then cell(j).ID = "elementDescription_" + i.ToString()
                If j = 1 Then cell(j).ID = "description_" + i.ToString()
                cell(j).Text = New String(0) {aSocialData(i, j)}
                strTable.tbody(i).tr(0).Items(j) = cell(j)
            Next
        Next

        'Add Table
        structureBody.component(4).section.text = New StrucDocText()
        structureBody.component(4).section.text.Items = New Object(0) {}
        structureBody.component(4).section.text.Items(0) = strTable

        'Add Enteries
        structureBody.component(4).section.entry = New POCD_MT000040Entry(aSocialData.GetLength(0) - 1) {}

        For i As Integer = 0 To aSocialData.GetLength(0) - 1 Step 1
            Dim effectiveTime As New IVL_TS()
            effectiveTime.Items = New QTY(0) {}
            Dim effectiveTimeHigh As New IVXB_TS
            If bNullFlavor Then
                effectiveTimeHigh.nullFlavor = "NI"
            Else
                ' The start date (column 2) goes into the interval's high bound as-is, without
                ' CDate parsing, so it must already be in the form the document expects. "UNK"
                ' becomes nullFlavor UNK, and blank or "-" leaves it empty; the end date in column
                ' 3 only appears in the table.
                If aSocialData(i, 2) = "UNK" Then
                    effectiveTimeHigh.nullFlavor = "UNK"
                Else
                    If aSocialData(i, 2).Trim <> "" And aSocialData(i, 2).Trim <> "-" Then
                        effectiveTimeHigh.value = aSocialData(i, 2)
                    End If
                End If
            End If
            effectiveTimeHigh.inclusive = True
            effectiveTime.Items(0) = effectiveTimeHigh
            effectiveTime.ItemsElementName = New ItemsChoiceType2(0) {}
            effectiveTime.ItemsElementName(0) = New ItemsChoiceType2()
            effectiveTime.ItemsElementName(0) = ItemsChoiceType2.high

            Dim obs As New POCD_MT000040Observation
            obs.classCode = "OBS"
            obs.moodCode = Nothing
            obs.moodCode = x_ActMoodDocumentObservation.EVN
            obs.templateId = New II(3) {}                            'template id
            obs.templateId(0) = New II()
            obs.templateId(0).root = "2.16.840.1.113883.10.20.22.4.78"
            obs.id = New II(0) {}
            obs.id(0) = New II()
            ' The id root and extension are constants, so every social-history observation carries
            ' the same id.
            obs.id(0).root = "2.16.840.1.113883.19"
            obs.id(0).extension = "123456789"
            obs.code = New CD()
            obs.code.code = "ASSERTION"
            obs.code.codeSystem = "2.16.840.1.113883.5.4"
            obs.statusCode = New CS()
            obs.statusCode.code = "completed"

            obs.effectiveTime = New IVL_TS()
            obs.effectiveTime = effectiveTime

            obs.value = New ANY(0) {}
            Dim cdValue As New CD
            If bNullFlavor Then
                cdValue.nullFlavor = "NI"
            Else
                ' A non-blank description is coded with column 4 under SNOMED CT, whatever column
                ' 5 holds. A blank description is replaced by the fixed "Unknown if ever smoked"
                ' code, and the empty-list case uses "NI" instead.
                If aSocialData(i, 1).Trim <> "" Then
                    cdValue.displayName = aSocialData(i, 1)
                    cdValue.code = aSocialData(i, 4)
                    cdValue.codeSystemName = "SNOMED CT"
                    cdValue.codeSystem = "2.16.840.1.113883.6.96"
                Else
                    cdValue.code = "266927001"
                    cdValue.codeSystem = "2.16.840.1.113883.6.96"
                    cdValue.codeSystemName = "SNOMED CT"
                    cdValue.displayName = "Unknown if ever smoked"
                End If
            End If
            obs.value(0) = New CD()
            obs.value(0) = cdValue

            ' Each entry wraps its observation directly, with no organizer around it.
            structureBody.component(4).section.entry(i) = New POCD_MT000040Entry()
            structureBody.component(4).section.entry(i).typeCode = Nothing
            structureBody.component(4).section.entry(i).typeCode = x_ActRelationshipEntry.DRIV
            structureBody.component(4).section.entry(i).Item = New Object()
            structureBody.component(4).section.entry(i).Item = obs
        Next


    End Sub

    ''' <summary>
    ''' Fills component(5) with vital signs. The table shows description, value with unit, and date,
    ''' and one CLUSTER organizer holds an observation per row. The placeholder text depends on
    ''' bVitalSigns. The body is passed ByVal, but it is an object, so its components are still
    ''' changed in place.
    ''' </summary>
    Private Sub SummaryVitalSigns(ByVal structureBody As POCD_MT000040StructuredBody)


        Dim bNullFlavor As Boolean = False
        Dim strDescription As New StrucDocTh
        strDescription.Text = New String(0) {"Description"}

        Dim strObservation As New StrucDocTh
        strObservation.Text = New String(0) {"Observation"}

        Dim strDate As New StrucDocTh
        strDate.Text = New String(0) {"Date"}

        'Create Table
        Dim strTable As New StrucDocTable
        strTable.border = "1"
        strTable.width = "600"
        strTable.thead = New StrucDocThead()
        strTable.thead.tr = New StrucDocTr(0) {}
        strTable.thead.tr(0) = New StrucDocTr()
        strTable.thead.tr(0).Items = New Object(3) {}

        strTable.thead.tr(0).Items(0) = strDescription
        strTable.thead.tr(0).Items(1) = strObservation
        strTable.thead.tr(0).Items(2) = strDate

        'Populate Table
        Dim intCount As Integer = 0
        Dim intRowCount As Integer = 0

        If aVitalSigns.Count > 0 Then intCount = aVitalSigns.Count - 1
        ' Grid columns are 0 description, 1 display value, 2 observation date, 3 raw value, 4
        ' unit, 5 code and 6 code system.
        Dim aVitalData(,) As String = New String(intCount, 6) {}

        If aVitalSigns.Count > 0 Then
            'add coded values to the variables
            For Each objVitalSignsStruct As VitalSignsObjStruct In aVitalSigns
                aVitalData(intRowCount, 0) = objVitalSignsStruct.Description
                ' The display value joins value and unit, so "120" and "mm[Hg]" give "120 mm[Hg]".
                ' Rows whose description contains "Body Mass Index Calculated" show the value
                ' alone.
                If objVitalSignsStruct.Description.Contains("Body Mass Index Calculated") Then
                    aVitalData(intRowCount, 1) = objVitalSignsStruct.Value
                Else
                    aVitalData(intRowCount, 1) = objVitalSignsStruct.Value + " " + objVitalSignsStruct.Unit
                End If

                aVitalData(intRowCount, 2) = objVitalSignsStruct.ObervationDate
                aVitalData(intRowCount, 3) = objVitalSignsStruct.Value
                aVitalData(intRowCount, 4) = objVitalSignsStruct.Unit
                aVitalData(intRowCount, 5) = objVitalSignsStruct.Code
                aVitalData(intRowCount, 6) = objVitalSignsStruct.CodeSystem

                intRowCount = intRowCount + 1

            Next
        Else
            bNullFlavor = True
            ' The placeholder row's column 0 reads "No Known Vital Signs", or is blank when
            ' bVitalSigns is off; the other columns stay Nothing.
            aVitalData(intRowCount, 0) = "No Known Vital Signs"
            If Not bVitalSigns Then aVitalData(intRowCount, 0) = ""
            intRowCount = intRowCount + 1
        End If

        strTable.tbody = New StrucDocTbody(aVitalData.GetLength(0) - 1) {}
        For i As Integer = 0 To aVitalData.GetLength(0) - 1 Step 1
            strTable.tbody(i) = New StrucDocTbody()
            strTable.tbody(i).tr = New StrucDocTr(0) {}

            'Set Cell Values
            Dim cell(aVitalData.GetLength(1) - 1) As StrucDocTd
            strTable.tbody(i).tr(0) = New StrucDocTr()
            strTable.tbody(i).tr(0).Items = New Object(aVitalData.GetLength(1) - 1) {}
            For j As Integer = 0 To aVitalData.GetLength(1) - 1 Step 1
                ' Unlike the lab table, a cell is created for every column, but only columns 0 to
                ' 2 are placed in Items.
                cell(j) = New StrucDocTd()
                Select Case j
                    Case 3, 4, 5, 6
                        'Do not add to display table
                    Case Else
                        ' vitalDescription_i is the anchor that each observation's text reference
                        ' points to below.
                        If j = 0 Then cell(j).ID = "vitalDescription_" + i.ToString()


                        cell(j).Text = New String(0) {aVitalData(i, j)}
                        strTable.tbody(i).tr(0).Items(j) = cell(j)
                End Select

            Next
        Next

        'Add Table
        structureBody.component(5).section.text = New StrucDocText()
        structureBody.component(5).section.text.Items = New Object(0) {}
        structureBody.component(5).section.text.Items(0) = strTable

        'Add Enteries
        structureBody.component(5).section.entry = New POCD_MT000040Entry(0) {}
        Dim entryOrg As New POCD_MT000040Organizer
        entryOrg.classCode = Nothing
        entryOrg.classCode = x_ActClassDocumentEntryOrganizer.CLUSTER
        entryOrg.moodCode = "EVN"                                            'EVN      
        entryOrg.templateId = New II(0) {}                            'template id
        entryOrg.templateId(0) = New II()
        entryOrg.templateId(0).root = "2.16.840.1.113883.10.20.22.4.26"
        entryOrg.id = New II(0) {}
        entryOrg.id(0) = New II()
        entryOrg.id(0).root = "2.16.840.1.113883.3.3208.101.10"
        entryOrg.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-VitalSignsOrganizer"

        entryOrg.code = New CE
        If bNullFlavor Then
            entryOrg.code.nullFlavor = "NI"
        Else
            entryOrg.code.code = "46680005"                             'Vital Signs SNOMED Code
            entryOrg.code.codeSystem = "2.16.840.1.113883.6.96"
            entryOrg.code.codeSystemName = "SNOMED CT "
            entryOrg.code.displayName = "Vital signs"                       'Vital Signs SNOMED Description
        End If

        entryOrg.statusCode = New CS()
        entryOrg.statusCode.code = "completed"
        entryOrg.effectiveTime = New IVL_TS()
        ' The organizer's effectiveTime is the build time, not any observation date. "zzz" yields
        ' an offset such as "-05:00", and removing the colon gives "-0500".
        entryOrg.effectiveTime.value = Now.ToString("yyyyMMddHHmmsszzz").Replace(":", "")

        entryOrg.component = New POCD_MT000040Component4(aVitalData.GetLength(0) - 1) {}
        For i As Integer = 0 To aVitalData.GetLength(0) - 1 Step 1
            Dim observationTime As New IVL_TS()
            observationTime.Items = New QTY(0) {}

            Dim effectiveTimeHigh As New IVXB_TS
            If bNullFlavor Then
                effectiveTimeHigh.nullFlavor = "NI"
            Else
                ' Only blank or "-" skip parsing; any other text, "UNK" included, goes through
                ' CDate and is written as yyyyMMdd. The null-flavor check comes first so Trim is
                ' never called on the placeholder row's unset date.
                If aVitalData(i, 2).Trim <> "" And aVitalData(i, 2).Trim <> "-" Then effectiveTimeHigh.value = CDate(aVitalData(i, 2)).ToString("yyyyMMdd")
            End If

            effectiveTimeHigh.inclusive = True
            observationTime.Items(0) = effectiveTimeHigh
            observationTime.ItemsElementName = New ItemsChoiceType2(0) {}
            observationTime.ItemsElementName(0) = New ItemsChoiceType2()
            observationTime.ItemsElementName(0) = ItemsChoiceType2.high

            Dim obs As New POCD_MT000040Observation
            obs.classCode = "OBS"
            obs.moodCode = Nothing
            obs.moodCode = x_ActMoodDocumentObservation.EVN
            obs.templateId = New II(3) {}                            'template id
            obs.templateId(0) = New II()
            obs.templateId(0).root = "2.16.840.1.113883.10.20.22.4.27"
            obs.id = New II(0) {}
            obs.id(0) = New II()
            obs.id(0).root = "2.16.840.1.113883.3.3208.101.10"
            obs.id(0).extension = Now.ToString("yyyyMMddHHmmsszz") & "-VitalSignsObservation" & i.ToString()
            obs.code = New CD()
            If bNullFlavor Then
                obs.code.nullFlavor = "NI"
            Else
                ' The code comes from column 5 and is always labeled LOINC; column 6 is not read
                ' here.
                obs.code.code = aVitalData(i, 5)
                obs.code.displayName = aVitalData(i, 0)
                obs.code.codeSystem = "2.16.840.1.113883.6.1"
                obs.code.codeSystemName = "LOINC"
            End If

            obs.text = New ED()
            obs.text.reference = New TEL()
            obs.text.reference.value = "#vitalDescription_" + i.ToString()

            obs.statusCode = New CS()
            obs.statusCode.code = "completed"

            obs.effectiveTime = New IVL_TS()
            obs.effectiveTime = observationTime
            obs.value = New ANY(0) {}
            Dim pqValue As New PQ
            If bNullFlavor Then
                pqValue.nullFlavor = "NI"
            Else
                ' Raw value and unit (columns 3 and 4) go into the PQ unchecked, so empty strings
                ' pass through as they are.
                pqValue.value = aVitalData(i, 3)
                pqValue.unit = aVitalData(i, 4)
            End If

            obs.value(0) = New PQ
            obs.value(0) = pqValue

            entryOrg.component(i) = New POCD_MT000040Component4()
            entryOrg.component(i).Item = New Object
            entryOrg.component(i).Item = obs
        Next

        ' The single entry wraps the whole organizer with typeCode DRIV.
        structureBody.component(5).section.entry(0) = New POCD_MT000040Entry()
        structureBody.component(5).section.entry(0).typeCode = Nothing
        structureBody.component(5).section.entry(0).typeCode = x_ActRelationshipEntry.DRIV
        structureBody.component(5).section.entry(0).Item = New Object()
        structureBody.component(5).section.entry(0).Item = entryOrg


    End Sub

End Class
