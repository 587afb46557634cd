' Declares the value types that carry patient, provider and clinical data for the CCDA class, plus
' a delegate whose by-reference parameters carry a date range and per-section inclusion flags. It
' also holds the routine that renders recommended decision aids. That routine reads
' InstructionObjStruct items from the aRecommendedAids collection and builds a narrative table
' from them. It appends the table to the text of component 12 of the structured body. It then
' appends one entry per table row, whose text reference points back to that row's ID. The body
' must already hold a section at component index 12, since the routine reads it without checking
' for Nothing.
Imports System.Data.SqlClient
Imports Melralin.Solutions.chirowrite.patientactivities


Partial Public Class CCDA

#Region "Structures"
    ''' <summary>
    ''' Value type: assigning a PatientObjStruct copies its nested address, phone, race and gender
    ''' structures, but RaceGroups is an ArrayList, so every copy shares the same list instance.
    ''' </summary>
    Structure PatientObjStruct
        Public PatientID As String
        Public FirstName As String
        Public LastName As String
        Public Title As String
        Public SSN As String
        Public Address As AddressObjStruct
        Public Phone1 As PhoneObjStruct
        Public Mobile As PhoneObjStruct
        Public BirthTime As String
        Public Race As RaceObjStruct
        Public RaceGroups As ArrayList
        Public Ethnicity As RaceObjStruct
        Public Sex As GenderObjStruct
        Public PreferedLanguageCode As String
        Public PreferedLanguageDesciption As String
    End Structure

    Structure AdminPersonObjStruct
        Public FirstName As String
        Public LastName As String
        Public Title As String
    End Structure

    ' Structure to hold address information
    Structure AddressObjStruct
        Public OrganizationName As String
        Public Street1 As String
        Public Street2 As String
        Public City As String
        Public State As String
        Public PostalCode As String
        Public Country As String
    End Structure

    ' Structure to hold phone numbers
    Structure PhoneObjStruct
        Public Telephone As String
        Public Use As String
    End Structure

    ' Structure to hold race/ethnicity info
    Structure RaceObjStruct
        Public Code As String
        Public DisplayName As String
    End Structure

    ' Structure to hold gender info
    Structure GenderObjStruct
        Public Code As String
        Public DisplayName As String
    End Structure

    Structure ReferralObjStruct
        Public Description As String
        Public ProviderName As String
        Public Telephone As String
        Public Street1 As String
        Public Street2 As String
        Public City As String
        Public State As String
        Public Zip As String
        Public StartDate As String
    End Structure

    Structure DiagnosticTestPendingObjStruct
        Public StartDate As String
        Public Description As String
        Public TestCode As String
        Public CodeSystem As String
        Public CodeSystemName As String
    End Structure

    Structure FutureAppointmentObjStruct
        Public Details As String
        Public StartDate As String
        Public Description As String
    End Structure

    Structure FutureTestObjStruct
        Public StartDate As String
        Public Description As String
        Public TestCode As String
        Public CodeSystem As String
        Public CodeSystemName As String
    End Structure

    ''' <summary>
    ''' Element type of aRecommendedAids; SummaryRecommendedAids reads Description, StartDate and
    ''' ExternalLink from it and does not read Status.
    ''' </summary>
    Structure InstructionObjStruct
        Public Description As String
        Public StartDate As String
        ''' <summary>
        ''' A non-empty value makes SummaryRecommendedAids attach an external-document reference to
        ''' that row's entry; an empty string or Nothing attaches none.
        ''' </summary>
        Public ExternalLink As String
        Public Status As String 'inactive or active
    End Structure

    ' Structure to hold provider info
    Structure ProviderObjStruct
        Public ProviderID As String
        Public Name As String
        Public Address As AddressObjStruct
        Public Phone1 As PhoneObjStruct
        Public JobTitle As String
    End Structure

    ' Structure to hold encounter info
    Structure EncounterInfoStruct
        Public Code As String
        Public CodeSystemName As String
        Public CodeSystem As String
        Public Description As String
        Public VisitId As String
    End Structure

    ' Structure to hold problem info
    Structure ProblemsObjStruct
        Public ICD9Code As String
        Public SNOMEDCode As String
        Public Description As String
        Public StartDate As String
        Public EndDate As String
        Public Status As String
        Public StatusCode As String
        Public StatusCodeSystem As String
        Public StatusCodeSystemName As String
    End Structure

    ' Structure to hold encounter diagnosis
    Structure EncounterDiagnosisObjStruct
        Public Description As String
        Public Code As String
        Public CodeSystem As String
        Public CodeSystemName As String
        Public StartDate As String
        Public Status As String
    End Structure

    ' Structure to hold functional status
    Structure FunctionalStatusObjStruct
        Public Description As String
        Public Code As String
        Public CodeSystem As String
        Public StartDate As String
        Public Status As String
        Public IsCognitive As Boolean
    End Structure

    ' Structure to hold vital signs
    Structure VitalSignsObjStruct
        Public Description As String
        Public Value As String
        Public Unit As String
        Public Value2 As String
        Public Unit2 As String
        Public ObervationDate As String
        Public Code As String
        Public CodeSystem As String
    End Structure

    ' Structure to hold allergy info
    Structure AllergyObjStruct
        Public Medication As String
        Public MedicationCode As String
        Public CodeSystem As String
        Public Status As String
        Public Reaction As String
        Public ReactionCode As String
        Public Rxcui As String
        Public StartDate As String
        Public EndDate As String
        Public SNOMEDCode As String
        Public NDCCode As String
        Public Severity As String
        Public StatusCode As String
        Public SeverityCode As String
    End Structure

    ' Structure to hold medication info
    Structure MedObjStruct
        Public BrandName As String
        Public GenericName As String
        Public Rxcui As String
        Public StartDate As String
        Public EndDate As String
        Public Dose As String
        Public Form As String
        Public Route As String
        Public Frequency As String
        Public Status As String
        Public NDCCode As String
        Public Strength As String
        ''' <summary>
        ''' Friend rather than Public like the neighboring fields, so these two are reachable only
        ''' from code in the same assembly.
        ''' </summary>
        Friend StrengthValue As String
        Friend StrengthUnit As String
        Public Quantity As String
        Public QuantityUnit As String
        Public FillInstructions As String
        Public Product As String
        Public PatientNotes As String
        Public RouteCodeSystemName As String
        Public RouteCodeSystem As String
        Public RouteCode As String
    End Structure

    ' Structure to hold immunization information
    Structure ImmunizationObjStruct
        Public Description As String
        Public VaccineName As String
        Public VaccineDate As String
        Public VaccineStatus As String
        Public DoseValue As String
        Public DoseUnit As String
        Public Code As String
        Public CodeSystem As String
        Public CodeSystemName As String
        ''' <summary>
        ''' Embedded by value, so each immunization carries its own copy of the medication fields
        ''' rather than a shared reference.
        ''' </summary>
        Public Medication As MedObjStruct
        Public RefusalCode As String
        Public RefusalDescription As String
    End Structure

    Structure ProcedureObjStruct
        Public Description As String
        Public StartDate As String
        Public EndDate As String
        ''' <summary>
        ''' Held as a TimeSpan, while the start and end dates in this structure stay strings.
        ''' </summary>
        Public Duration As TimeSpan
        Public Code As String
        Public CodeSystem As String
        Public CodeSystemName As String
        Public CodeSystemVersion As String
    End Structure

    ' Structure to hold lab results
    Structure LabResultObjStruct
        Public LOINCCode As String
        Public SNOMEDCode As String
        Public SNOMEDDescription As String
        Public TestName As String
        Public TestType As String
        Public ResultValue As String
        Public Unit As String
        Public AbnormalFlag As String
        Public NormalRange As String
        Public TestDate As String
        Public FacilityName As String
        Public FacilityStreet As String
        Public FacilityZip As String
        Public FacilityState As String
        Public FacilityTelephone As String
    End Structure

    ' Structure to hold social history settings
    Structure SocialHistoryObjStruct
        Public ElementDescription As String
        Public Description As String
        Public StartDate As String
        Public EndDate As String
        Public Code As String
        Public CodeSystem As String
    End Structure

    Structure CarePlanObjStruct
        Public DescriptionType As String
        Public Description As String
        Public Code As String
        Public CodeSystem As String
        Public StartDate As String
        Public Status As String
        Public Instructions As String
    End Structure

    ''' <summary>
    ''' Every parameter is ByRef, so a handler can write the date range and each section's inclusion
    ''' flag back into the variables the caller passed in.
    ''' </summary>
    Public Delegate Sub SetOptionsEventHandler(ByRef StartDt As String, ByRef EndDt As String, ByRef bPatientName As Boolean, ByRef bSex As Boolean, ByRef bDateOfBirth As Boolean, ByRef bRace As Boolean, ByRef bEthnicity As Boolean, ByRef bPrefferedLang As Boolean, ByRef bSmokingStatus As Boolean, ByRef bLabTests As Boolean, ByRef bLabResultValues As Boolean, ByRef bProblems As Boolean, ByRef bMedications As Boolean, ByRef bAllergies As Boolean, ByRef bVitalSigns As Boolean, ByRef bReferrals As Boolean, ByRef bCarePlans As Boolean, ByRef bEncounterDiagnosis As Boolean, ByRef bFunctionalStatus As Boolean, ByRef bImmunizations As Boolean, ByRef bProcedures As Boolean, ByRef bProviderInfo As Boolean, ByRef bVisitDateAndLoc As Boolean, ByRef bVisitReason As Boolean, ByRef bPatientSSN As Boolean, ByRef bInstructions As Boolean, ByRef bFutureAppointments As Boolean, ByRef bFutureScheduledTest As Boolean, ByRef bDiagnosticTestPending As Boolean, ByRef bRecommendedAids As Boolean, ByRef bMedicationsAdministered As Boolean)

#End Region

    ''' <summary>
    ''' Builds a cell grid from aRecommendedAids, turns it into a narrative table appended to
    ''' component 12's text, then appends one entry per grid row; each entry's text reference
    ''' "#recommendedAids_N" matches the ID on row N's first cell, so table and entries must keep
    ''' the same row numbering.
    ''' </summary>
    Private Sub SummaryRecommendedAids(ByRef structureBody As POCD_MT000040StructuredBody, ByRef adminPersonName As PN, ByRef providerName As [ON], ByRef providerAddress As AD, ByRef providerTelephone As TEL)

        Dim aItem As InstructionObjStruct

        Dim thDescription As New StrucDocTh
        ' Each header cell's Text is a one-element string array, the same pattern used for every
        ' body cell and the caption below.
        thDescription.Text = New String(0) {}
        thDescription.Text(0) = "Description"
        Dim thDate As New StrucDocTh
        thDate.Text = New String(0) {}
        thDate.Text(0) = "Date"

        Dim aTable As New StrucDocTable
        aTable.border = "1"
        aTable.width = "600"
        aTable.thead = New StrucDocThead
        aTable.thead.tr = New StrucDocTr(0) {}
        aTable.thead.tr(0) = New StrucDocTr
        ' The header gets three slots to line up with the three cell columns; only Description and
        ' Date are set, so the third slot stays Nothing.
        aTable.thead.tr(0).Items = New Object(2) {}
        aTable.thead.tr(0).Items(0) = thDescription
        aTable.thead.tr(0).Items(1) = thDate

        Dim iRow As Integer
        Dim iCol As Integer
        Dim iLastRow As Integer = 0
        Dim iItemRow As Integer = 0
        ' Set only when the collection is empty; it later decides which code each entry carries.
        Dim bNoKnownData As Boolean = False

        ' The cell array always has at least one row. An empty collection leaves iLastRow at 0,
        ' and that row becomes the placeholder. Three aids give aCell(2, 2): three rows of
        ' description, date and link.
        If aRecommendedAids.Count > 0 Then
            iLastRow = aRecommendedAids.Count - 1
        End If
        Dim aCell(iLastRow, 2) As String

        'Get all the recommended aids from the collection
        If aRecommendedAids.Count > 0 Then
            ' iItemRow is the row index here. Every item must be an InstructionObjStruct, or the
            ' loop's conversion throws.
            For Each aItem In aRecommendedAids
                ' Rows follow the collection's enumeration order, which also fixes the order of
                ' the narrative rows and of the entries.
                aCell(iItemRow, 0) = aItem.Description
                aCell(iItemRow, 1) = aItem.StartDate
                aCell(iItemRow, 2) = aItem.ExternalLink
                iItemRow = iItemRow + 1
            Next aItem
        Else
            bNoKnownData = True
            aCell(iItemRow, 0) = "No Known Recommended Decision Aids"
            ' When bRecommendedAids is False the placeholder row stays but its text is blanked, so
            ' the table still gets one empty row and one entry is still written for it.
            If bRecommendedAids = False Then
                aCell(iItemRow, 0) = ""
            End If
            iItemRow = iItemRow + 1
        End If

        ' One tbody per grid row, each holding a single tr; three aids give tbody(0) to tbody(2),
        ' and an empty collection gives just tbody(0).
        ReDim aTable.tbody(aCell.GetLength(0) - 1)

        'Loops through the recommended aids in the array and make a table for the structure piece
        For iRow = 0 To aCell.GetLength(0) - 1
            aTable.tbody(iRow) = New StrucDocTbody
            aTable.tbody(iRow).tr = New StrucDocTr(0) {}
            Dim aColArray(aCell.GetLength(1) - 1) As StrucDocTd
            aTable.tbody(iRow).tr(0) = New StrucDocTr()
            aTable.tbody(iRow).tr(0).Items = New Object(aCell.GetLength(1) - 1) {}
            For iCol = 0 To aCell.GetLength(1) - 1
                aColArray(iCol) = New StrucDocTd
                ' Column 2 holds the link; its Items slot is left Nothing, so the link never
                ' appears in the narrative and only reaches the entries.
                If iCol = 2 Or iCol = 3 Then
                    'Dont display these columns in the narrative
                Else
                    If iCol = 0 Then
                        ' This ID is the anchor the entries reference as "#recommendedAids_" plus
                        ' the same row number, for example recommendedAids_0 for the first aid.
                        aColArray(iCol).ID = "recommendedAids_" & iRow.ToString
                    End If
                    aColArray(iCol).Text = New String(0) {}
                    ' Cells never assigned stay Nothing, so an aid without a start date yields a
                    ' date cell whose text is Nothing.
                    aColArray(iCol).Text(0) = aCell(iRow, iCol)
                    aTable.tbody(iRow).tr(0).Items(iCol) = aColArray(iCol)
                End If
            Next iCol
        Next iRow

        Dim iTextItemCount As Integer = 0

        ' figure how many items exist in text
        If structureBody.component(12).section.text Is Nothing Then
            ' need to create first item
            structureBody.component(12).section.text = New StrucDocText
            ' A newly created text gets one item slot, so the table lands at index 0.
            structureBody.component(12).section.text.Items = New Object(0) {}
        Else
            If Not structureBody.component(12).section.text.Items Is Nothing Then
                iTextItemCount = structureBody.component(12).section.text.Items.Length
            End If
            ' Grows Items by one slot and keeps earlier content; with two existing items the array
            ' becomes three long and the table goes into Items(2). If text existed but Items was
            ' Nothing, the count stays 0 and ReDim creates a one-slot array.
            ReDim Preserve structureBody.component(12).section.text.Items(iTextItemCount)
        End If

        aTable.caption = New StrucDocCaption
        aTable.caption.Text = New String(0) {}
        aTable.caption.Text(0) = "Recommended Patient Decision Aids"
        structureBody.component(12).section.text.Items(iTextItemCount) = aTable

        Dim iEntryItemCount As Integer = 0

        ' figure how many items exist in entry
        If Not structureBody.component(12).section.entry Is Nothing Then
            iEntryItemCount = structureBody.component(12).section.entry.Length
        End If
        ' Extends the entry array by one slot per grid row and keeps earlier entries; with 4
        ' existing entries and 3 aids the upper bound becomes 6, and the new entries fill indexes
        ' 4 to 6.
        ReDim Preserve structureBody.component(12).section.entry(iEntryItemCount + aCell.GetLength(0) - 1)

        For iRow = 0 To aCell.GetLength(0) - 1
            Dim aAct As New POCD_MT000040Act
            aAct.classCode = x_ActClassDocumentEntryAct.ACT
            aAct.moodCode = x_DocumentActMood.INT
            ' Only templateId(0) is set; the other three slots stay Nothing.
            aAct.templateId = New II(3) {}
            aAct.templateId(0) = New II
            aAct.templateId(0).root = "2.16.840.1.113883.10.20.22.4.20"
            aAct.id = New II(0) {}
            aAct.id(0) = New II
            ' Every row's act receives this same fixed id root.
            aAct.id(0).root = "61a12a38-2016-4405-850f-243cef9802b2"
            aAct.code = New CD
            ' When the collection had items, the code carries only nullFlavor NI; only the
            ' placeholder row from an empty collection gets the fixed code, code system and
            ' display name.
            If bNoKnownData = False Then
                aAct.code.nullFlavor = "NI"
            Else
                aAct.code.code = "225967005"
                aAct.code.codeSystem = "2.16.840.1.113883.11.20.9.34"
                aAct.code.displayName = "Self-carePatientEducation"
            End If
            aAct.text = New ED
            aAct.text.reference = New TEL
            ' Points at the first-cell ID set in the table loop for the same iRow, which ties this
            ' entry to its narrative row.
            aAct.text.reference.value = "#recommendedAids_" & iRow.ToString
            aAct.statusCode = New CS
            aAct.statusCode.code = "completed"
            ' Only rows with a link get a REFR relationship; in VB an empty or Nothing cell
            ' compares equal to "", so the placeholder row never gets one.
            If aCell(iRow, 2) <> "" Then
                aAct.entryRelationship = New POCD_MT000040EntryRelationship(0) {}
                aAct.entryRelationship(0) = New POCD_MT000040EntryRelationship
                aAct.entryRelationship(0).typeCode = x_ActRelationshipEntryRelationship.REFR
                ' The nested act is in EVN mood and wraps an external document whose text
                ' reference holds the link taken from column 2.
                Dim aRefAct As New POCD_MT000040Act
                aRefAct.classCode = x_ActClassDocumentEntryAct.ACT
                aRefAct.moodCode = x_DocumentActMood.EVN
                aRefAct.templateId = New II(0) {}
                aRefAct.templateId(0) = New II
                aRefAct.templateId(0).root = "1.3.6.1.4.1.19376.1.5.3.1.4.4"
                aRefAct.id = New II(0) {}
                aRefAct.id(0) = New II
                aRefAct.id(0).nullFlavor = "UNK"
                aRefAct.code = New CD()
                aRefAct.code.code = "NA"
                aRefAct.text = New ED
                aRefAct.text.reference = New TEL
                aRefAct.text.reference.value = "#recommendedAids_" & iRow.ToString
                aRefAct.reference = New POCD_MT000040Reference(0) {}
                aRefAct.reference(0) = New POCD_MT000040Reference
                aRefAct.reference(0).typeCode = x_ActRelationshipExternalReference.REFR
                Dim aRef As New POCD_MT000040ExternalDocument
                aRef.classCode = "DOC"
                aRef.moodCode = "EVN"
                aRef.id = New II(0) {}
                aRef.id(0) = New II
                aRef.id(0).nullFlavor = "NA"
                aRef.text = New ED
                aRef.text.reference = New TEL
                If aCell(iRow, 2) <> "" Then
                    aRef.text.reference.value = aCell(iRow, 2)
                Else
                    aRef.text.reference.nullFlavor = "NI"
                End If
                aRefAct.reference(0).Item = New POCD_MT000040ExternalDocument
                aRefAct.reference(0).Item = aRef
                aAct.entryRelationship(0).Item = New POCD_MT000040Observation
                aAct.entryRelationship(0).Item = aRefAct
            End If
            ' Entries are written at iEntryItemCount + iRow, directly after those present before
            ' this call, each with type code DRIV.
            structureBody.component(12).section.entry(iEntryItemCount + iRow) = New POCD_MT000040Entry
            structureBody.component(12).section.entry(iEntryItemCount + iRow).typeCode = x_ActRelationshipEntry.DRIV
            structureBody.component(12).section.entry(iEntryItemCount + iRow).Item = New Object
            structureBody.component(12).section.entry(iEntryItemCount + iRow).Item = aAct
        Next iRow

    End Sub
End Class
