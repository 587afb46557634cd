#Region " Imports "

Imports System.Data.SqlClient
Imports Melralin.Solutions.Globals.swGlobals
Imports Melralin.Solutions.swdbHelper
Imports System.IO
Imports Melralin.Solutions.chirowrite.patientactivities
Imports Melralin.Solutions.chirowrite.OfficeActivities

#End Region

Partial Public Class Options
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard
    ''' <summary>
    ''' Reads every education item recorded for PatientId and appends one InstructionObjStruct per
    ''' row to aRecommededAids. Nothing is cleared here, so each call adds to rows already in the
    ''' list; ResetData is what empties it between builds. On an error the message is shown, the
    ''' rows read before the failure stay in the list, and the debug count below still runs.
    ''' </summary>
    Private Sub GetRecommendedAids()
        '*****************************************
        'This sub will get all recommended aids
        '*****************************************

        Dim dr As SqlDataReader = Nothing
        Dim aidsStruct As CCDA.InstructionObjStruct
        Dim sSQL As String
        Try
            'get instructions data 
            sSQL = "SELECT e.description, e.launch_path, pe.create_dt FROM patient_education pe, education e WHERE pe.education_id=e.education_id and pe.patient_id=" & PatientId.ToString
            ' Runs on the shared gDBConnection1; the reader must be closed before that connection
            ' can serve another reader, hence the Finally block.
            dr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            While dr.Read
                aidsStruct = New CCDA.InstructionObjStruct
                ' Null text columns become empty strings, while a null create_dt becomes the text
                ' UNK through dtNullToUNK instead of a date.
                aidsStruct.Description = sNullToEmpty(dr.Item("description"))
                aidsStruct.StartDate = dtNullToUNK(dr.Item("create_dt"))
                aidsStruct.ExternalLink = sNullToEmpty(dr.Item("launch_path"))
                aRecommededAids.Add(aidsStruct)
            End While
            dr.Close()
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller carries on with whatever was
            ' loaded.
            MessageBox.Show(ex.ToString())
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Debug.WriteLine("Recommended Aids Complete!")
        Debug.WriteLine("Recommended Aids Count:  " & aRecommededAids.Count.ToString())
    End Sub
    ''' <summary>
    ''' Empties each collected list and replaces the patient, provider, admin person and encounter
    ''' structures with new instances, so the next build does not add to rows left from an earlier
    ''' one.
    ''' </summary>
    Private Sub ResetData()
        aPatientProviderIds.Clear()
        aAdditionalProviders.Clear()
        aProblems.Clear()
        aSocialHistory.Clear()
        aMedications.Clear()
        aAllergies.Clear()
        aLabResults.Clear()
        aVitalSigns.Clear()
        aProcedures.Clear()
        aImmunizations.Clear()
        aFunctionalCognitiveStatus.Clear()
        aEncounterDiagnosis.Clear()
        aCarePlans.Clear()
        aReferrals.Clear()
        aInstructions.Clear()
        aFutureScheduledAppointments.Clear()
        aFutureScheduledTests.Clear()
        aDiagnosticTestsPending.Clear()
        aRecommededAids.Clear()
        aVisitReasons.Clear()
        aAdministeredMedications.Clear()
        patientObj = New CCDA.PatientObjStruct
        providerObj = New CCDA.ProviderObjStruct
        adminPersonObj = New CCDA.AdminPersonObjStruct
        encounterObj = New CCDA.EncounterInfoStruct
    End Sub
    ''' <summary>
    ''' Fills aCaseIds, aCaseProviderId and cmbCases in the same order, one entry per row, so combo
    ''' index i maps to aCaseIds(i) and aCaseProviderId(i). cmbCases_SelectedIndexChanged and
    ''' btnDirectSend_Click depend on that mapping. Then it selects the first case and loads its
    ''' visits.
    ''' </summary>
    Private Sub LoadCases()
        'Get all the patients's cases
        Dim sCaseTypeDescription As String = ""
        Dim sDescription As String = ""
        Dim dr As SqlDataReader
        Dim sOut As String = ""
        Dim sSQL As String
        ' With no cases CaseId stays 0, and LoadVisitDates then queries case_id = 0.
        CaseId = 0
        aCaseIds.Clear()

        aCaseProviderId.Clear()
        cmbCases.Items.Clear()
        ' A null status counts as active. The *= operators are SQL Server's older outer-join form,
        ' so a case with no case type or no visits can still return a row, with null text and
        ' dates. Ordering by column 1 descending puts the highest case_id first.
        sSQL = "select a.case_id, a.provider_id, b.description case_desc, case_description, " & _
                        "start_visit_count_at, min(d.visit_date) visit_date, max(d.visit_date) max_date, count(*) cnt  " & _
                    "from cases a, case_type b, visits d  " & _
                    "where a.patient_id = " & PatientId.ToString & "  and (a.status is null or a.status != 'InActive') " & _
                    "and a.case_type_id *= b.case_type_id " & _
                    "and a.patient_id *= d.patient_id and a.case_id *= d.case_id and d.visit_type_id != -5 " & _
                    " group by a.case_id, a.provider_id, b.description, case_description, start_visit_count_at order by 1 desc"

        dr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)

        While dr.Read
            aCaseIds.Add(dr.Item("case_id"))
            sCaseTypeDescription = sNullToEmpty(dr.Item("case_desc"))
            sDescription = sNullToEmpty(dr.Item("case_description"))
            aCaseProviderId.Add(intNullToEmpty(dr.Item("provider_id")))
            ' The case's own description wins over the case type description. The last visit date
            ' is appended before the first, each as a short date, so a label reads as the
            ' description, then Last, then First.
            If sDescription <> "" Then
                sOut = sDescription
            Else
                sOut = sCaseTypeDescription
            End If
            ' A date equal to Date.MinValue is treated as absent, so a case without visits shows
            ' only its description.
            If dtNullToEmpty(dr.Item("max_date")) <> Date.MinValue Then
                sOut = sOut & ",  Last: " & CDate(dr.Item("max_date")).ToShortDateString
            End If
            If dtNullToEmpty(dr.Item("visit_date")) <> Date.MinValue Then
                sOut = sOut & ",  First: " & CDate(dr.Item("visit_date")).ToShortDateString
            End If
            cmbCases.Items.Add(sOut)
        End While
        dr.Close()

        ' Setting SelectedIndex raises SelectedIndexChanged, but that handler acts only once
        ' bLoadComplete is True. LoadVisitDates is therefore called explicitly below, and it runs
        ' even when there are no cases.
        If aCaseIds.Count > 0 Then
            cmbCases.SelectedIndex = 0
            CaseId = CInt(aCaseIds(cmbCases.SelectedIndex))
        End If
        LoadVisitDates()
    End Sub
    ''' <summary>
    ''' Runs only after loading is complete, so selections made while the form fills do not trigger
    ''' it. It maps the chosen index to CaseId through the parallel aCaseIds list, reloads the
    ''' visits, then copies the To date text into From so both name the same visit.
    ''' </summary>
    Private Sub cmbCases_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCases.SelectedIndexChanged
        If bLoadComplete = True Then
            CaseId = CInt(aCaseIds(cmbCases.SelectedIndex))
            LoadVisitDates()
            cmbFromDt.Text = cmbToDt.Text
        End If
    End Sub
    ''' <summary>
    ''' Fills cmbFromDt, cmbToDt and aVisitIds in parallel, in ascending visit_date order. Index i
    ''' in either combo maps to aVisitIds(i), which DiagnosisHasSnomed relies on. In data
    ''' portability mode the visits come from a date range across all cases instead of the selected
    ''' case.
    ''' </summary>
    Private Sub LoadVisitDates()
        'Populates Visit dates

        Dim dr As SqlDataReader
        Dim sSQL As String

        ' The visit selection is reset because the lists below are rebuilt.
        VisitId = 0
        cmbFromDt.Items.Clear()
        cmbToDt.Items.Clear()
        aVisitIds.Clear()

        'Get the visits for the selected case
        If bDataPortability = True Then
            ' The portability bounds are inserted as quoted text, so SQL Server parses them as
            ' dates with BETWEEN, which includes both ends.
            sSQL = "select visit_date, visit_id from visits where patient_id = " & PatientId.ToString & " AND visit_date BETWEEN '" & PortabilityStartDt & "' AND '" & PortabilityEndDt & "' order by visit_date"
        Else
            sSQL = "select visit_date, visit_id from visits where patient_id = " & PatientId.ToString & " and case_id = " & CaseId.ToString & " order by visit_date"
        End If
        dr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)

        While dr.Read
            cmbFromDt.Items.Add(dr.GetDateTime(0).ToShortDateString)
            cmbToDt.Items.Add(dr.GetDateTime(0).ToShortDateString)
            aVisitIds.Add(intNullToEmpty(dr.Item("visit_id")))
        End While
        dr.Close()

        ' When no visits were found, stepping cmbCases forward raises its handler. If
        ' bLoadComplete is True, that handler calls this method again, so the selection advances
        ' one case per call until it reaches the last case.
        If bDataPortability = True Then
            If aVisitIds.Count = 0 Then
                If cmbCases.SelectedIndex < cmbCases.Items.Count - 1 Then
                    cmbCases.SelectedIndex = cmbCases.SelectedIndex + 1
                End If
            End If
        End If

        ' Starts with From on the first visit and To on the last.
        If cmbFromDt.Items.Count > 0 Then
            cmbFromDt.SelectedIndex = 0
            cmbToDt.SelectedIndex = cmbToDt.Items.Count - 1
        End If

        ' Then both are placed on the latest visit, whatever happened above. With three visits
        ' both end at index 2; with none, an index of -1 clears the selection.
        cmbToDt.SelectedIndex = cmbToDt.Items.Count - 1
        cmbFromDt.SelectedIndex = cmbFromDt.Items.Count - 1

    End Sub
    ''' <summary>
    ''' Blocks the send if the To visit has a diagnosis without a SNOMED code. It then checks the
    ''' ticked sections against the set for the chosen document type: the full clinical summary set
    ''' with send type Summ, otherwise the transmit set with Time. If sections are missing and the
    ''' user goes on, AllInfoProvided becomes False unless cbWithheldOnPurpose is ticked. The
    ''' document is then built through pbCreate, and the HealthVault window is opened.
    ''' </summary>
    Private Sub btnHv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHv.Click
        Dim bAllDataIsPresent As Boolean
        Dim sSendType As String
        AllInfoProvided = True
        HealthVaultClicked = True

        If Not DiagnosisHasSnomed() Then
            MessageBox.Show("The date you have selected does NOT have SNOMED codes for each diagnosis.  Please update the diagnosis to include SNOMED codes.", "Validation")
            Return
        End If

        If rbClinicalSummary.Checked = True Then
            bAllDataIsPresent = IsClinicalSummaryValid()
            sSendType = "Summ"
        Else
            bAllDataIsPresent = IsTransmitValid()
            sSendType = "Time"
        End If

        If Not bAllDataIsPresent Then
            If MessageBox.Show("The necessary sections needed for the CCDA document are not all selected. Would you like to continue anyway?", "Validation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                If Not cbWithheldOnPurpose.Checked Then
                    AllInfoProvided = False
                End If
            Else
                Return
            End If
        End If

        ' sending is True only while the create click runs.
        sending = True
        ' pbCreate_Click resets AllInfoProvided, so the answer above is kept across the click.
        Dim bAllInfoProvided As Boolean = AllInfoProvided

        ' Under Timely Access pbCreate is disabled, and PerformClick raises no Click on a disabled
        ' button, so it is enabled first.
        If pbCreate.Enabled = False Then pbCreate.Enabled = True
        pbCreate.PerformClick()

        sending = False
        AllInfoProvided = bAllInfoProvided

        ' Either date being non-empty is enough here, unlike btnDecline_Click, which needs both.
        If cmbFromDt.Text <> "" Or cmbToDt.Text <> "" Then
            Dim hv As HealthVaultConnect = New HealthVaultConnect(FullFileName, True, cmbToDt.Text, AllInfoProvided, sSendType)
            CenterWindowInTab(hv)
            hv.Show()
        End If
    End Sub
    ''' <summary>
    ''' Makes sure CDA.xsl sits in the target folder, copying it from the application's templates
    ''' folder only when it is absent. It then opens path &amp; filename with the shell, so filename
    ''' must carry any separator it needs.
    ''' </summary>
    Private Sub OpenCCDA(ByVal path As String, ByVal filename As String)
        If Not My.Computer.FileSystem.FileExists(path & "\CDA.xsl") Then
            My.Computer.FileSystem.CopyFile(gApplicationExeDirectory & "templates\CDA.xsl", path & "\CDA.xsl")
        End If
        Dim oProcess As New Process()
        Dim oStartInfo As New ProcessStartInfo(path & filename)
        ' On Unix the start info is replaced: xdg-open receives the quoted path with backslashes
        ' turned into forward slashes.
        oStartInfo.UseShellExecute = True
        ' Mono cannot shell-open a document, so on Unix xdg-open opens it.
        If Environment.OSVersion.Platform = PlatformID.Unix Then oStartInfo = New ProcessStartInfo("xdg-open", ControlChars.Quote & (path & filename).Replace("\", "/") & ControlChars.Quote)
        oStartInfo.WindowStyle = ProcessWindowStyle.Normal
        oProcess.StartInfo = oStartInfo
        oProcess.Start()
    End Sub
    ''' <summary>
    ''' Only after a document was created does closing the form open RecordCommunication, passing
    ''' the To date and the final AllInfoProvided.
    ''' </summary>
    Private Sub Options_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If _created Then
            Dim recCom As RecordCommunication = New RecordCommunication(2, cmbToDt.Text, AllInfoProvided)
            CenterWindowInTab(recCom)
            recCom.Show()
        End If
    End Sub
    ''' <summary>
    ''' Records that the patient declined the summary. It needs both dates, counts business days
    ''' from the To date to today, inserts a patient_communication row of type SUMM marked
    ''' successful, writes an audit entry and closes the form.
    ''' </summary>
    Private Sub btnDecline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDecline.Click
        Dim sSQL As String
        If cmbFromDt.Text <> "" And cmbToDt.Text <> "" Then
            ' For example, a To date on a Friday and today a Monday gives 1: only the Friday is
            ' counted.
            Dim days As Integer = CInt(WorkingDays(CDate(cmbToDt.Text), Now.Date))
            sSQL = "INSERT INTO patient_communication (patient_id, communication_id, communication_type, create_dt, request_dt, success, business_days) values "
            ' Format u gives yyyy-MM-dd HH:mm:ssZ, and the first ten characters keep only the
            ' date. The key comes from GetKey, and the patient is gnCurrentPatientId rather than
            ' PatientId.
            sSQL = sSQL & " (" & gnCurrentPatientId.ToString & ", " & GetKey("patient_communication", "communication_id").ToString & ", 'SUMM', '" & Today.ToString("u").Substring(0, 10) & "', '" & cmbToDt.Text & "', 'Y'," & days.ToString() & ")"
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            AuditInsert(ZScreenId, gnCurrentPatientId, 0, 0, "Patient declined clinical summary", "", "patient", "Create File", "C")
            Me.Close()
        Else
            MessageBox.Show("Please select the From and To dates before proceeding to create the CCDA Document.", "Validation")
        End If
    End Sub
    ''' <summary>
    ''' Counts weekdays from StartDate up to, but not including, EndDate. If StartDate is not before
    ''' EndDate, the result is 0.
    ''' </summary>
    Public Function WorkingDays( _
        ByVal StartDate As Date, _
        ByVal EndDate As Date) As Long

        Dim AdjustedDays As Long = 0
        While StartDate < EndDate
            ' Weekday returns 1 for Sunday through 7 for Saturday by default, so after subtracting
            ' 1 the values 0 and 6 are the weekend and add nothing. Friday to the next Monday
            ' counts Friday only, giving 1.
            Select Case Weekday(StartDate) - 1
                Case 0, 6
                Case 1, 2, 3, 4, 5
                    AdjustedDays += 1
            End Select
            StartDate = StartDate.AddDays(1)

        End While

        Return AdjustedDays
    End Function
    ''' <summary>
    ''' Matches the description case-insensitively. Both oral spellings give the same code; any
    ''' other text returns an empty string.
    ''' </summary>
    Private Function GetRouteCode(ByVal description As String) As String
        Dim sRouteCode As String = ""

        If description.ToLower() = "by mouth" Or description.ToLower = "oral" Then
            sRouteCode = "C38288"
        ElseIf description.ToLower = "respiratory (inhalation)" Then
            sRouteCode = "C38216"
        End If

        Return sRouteCode
    End Function
    ''' <summary>
    ''' Only the visit id is copied into the encounter, as text.
    ''' </summary>
    Private Sub GetEncounterInformation()
        encounterObj.VisitId = VisitId.ToString
    End Sub
    ''' <summary>
    ''' Returns the text UNK for a database null; any other value is converted to a date and
    ''' formatted as a culture-dependent short date string.
    ''' </summary>
    Private Function dtNullToUNK(ByVal Value As Object) As String
        If Value Is DBNull.Value Then
            Return "UNK"
        Else
            Return CDate(Value).ToShortDateString()
        End If
    End Function
    ''' <summary>
    ''' Checks all providers, not only this patient's: any provider with a null or empty npi makes
    ''' the result False and shows a prompt. On an exception the message is shown, and the result
    ''' stays True unless a row had already been read.
    ''' </summary>
    Private Function ProvidersHaveNpiNumbers() As Boolean
        Dim dr As SqlDataReader = Nothing
        ProvidersHaveNpiNumbers = True
        Dim sSQL As String

        Try
            sSQL = "SELECT p.provider_id FROM providers p WHERE p.npi is null or p.npi='' "
            dr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            While dr.Read
                ProvidersHaveNpiNumbers = False
            End While
            dr.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString())
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        If ProvidersHaveNpiNumbers = False Then
            MessageBox.Show("Please configure all providers with a NPI number before proceeding to create CCDAs.")
        End If

    End Function
    ''' <summary>
    ''' Takes the provider of the selected case from the parallel aCaseProviderId list, or 0 when no
    ''' case is selected. Summary of Care is checked against the three-section set. Because this
    ''' button is disabled under Timely Access, the Else branch covers Clinical Summary.
    ''' </summary>
    Private Sub btnDirectSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDirectSend.Click
        AllInfoProvided = True
        Dim bAllDataIsPresent As Boolean = True
        Dim bSectionsValid As Boolean
        Dim caseProviderId As Integer = If(cmbCases.SelectedIndex < 0, 0, CInt(aCaseProviderId(cmbCases.SelectedIndex)))

        If rbSummaryOfCare.Checked = True Then
            bSectionsValid = IsSummaryOfCareValid()
        Else
            bSectionsValid = IsClinicalSummaryValid()
        End If

        ' If the user continues with missing sections, a Summary of Care is always marked
        ' incomplete, while a clinical summary is marked incomplete only when cbWithheldOnPurpose
        ' is unticked. The result goes into the local flag; AllInfoProvided is not changed here.
        If Not bSectionsValid Then
            If MessageBox.Show("The necessary sections needed for the CCDA document are not all selected. Would you like to continue anyway?", "Validation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                If rbSummaryOfCare.Checked Then
                    bAllDataIsPresent = False
                ElseIf Not cbWithheldOnPurpose.Checked Then
                    bAllDataIsPresent = False
                End If
            Else
                Return
            End If
        End If

        sending = True

        pbCreate.PerformClick()

        sending = False

        ' Send type 0 means a clinical summary, 1 a complete Summary of Care and 2 an incomplete
        ' one.
        Dim sendType As Integer
        If rbClinicalSummary.Checked Then
            sendType = 0
        ElseIf bAllDataIsPresent Then
            sendType = 1
        Else
            sendType = 2
        End If

        If cmbFromDt.Text <> "" Or cmbToDt.Text <> "" Then
            Dim sendDirect As SendDirectEmail = New SendDirectEmail(FullFileName, filename, True, sendType, caseProviderId)
            CenterWindowInTab(sendDirect)
            sendDirect.Show()
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when all 23 section boxes below are ticked. Every box is tested, with no
    ''' early exit.
    ''' </summary>
    Private Function IsClinicalSummaryValid() As Boolean
        Dim bRet As Boolean = True

        If Not cbPatientName.Checked Then
            bRet = False
        End If
        If Not cbVisitReason.Checked Then
            bRet = False
        End If
        If Not cbProblems.Checked Then
            bRet = False
        End If
        If Not cbMedications.Checked Then
            bRet = False
        End If
        If Not cbAllergies.Checked Then
            bRet = False
        End If
        If Not cbProcedures.Checked Then
            bRet = False
        End If
        If Not cbImmunizations.Checked Then
            bRet = False
        End If
        If Not cbMedicationsAdministered.Checked Then
            bRet = False
        End If
        If Not cbVitalSigns.Checked Then
            bRet = False
        End If
        If Not cbLabTest.Checked Then
            bRet = False
        End If
        If Not cbSmokingStatus.Checked Then
            bRet = False
        End If
        If Not cbSex.Checked Then
            bRet = False
        End If
        If Not cbDOB.Checked Then
            bRet = False
        End If
        If Not cbEthnicity.Checked Then
            bRet = False
        End If
        If Not cbRace.Checked Then
            bRet = False
        End If
        If Not cbPrefLang.Checked Then
            bRet = False
        End If
        If Not cbCarePlan.Checked Then
            bRet = False
        End If
        If Not cbClinicalInstructions.Checked Then
            bRet = False
        End If
        If Not cbPendingDiagnosticTest.Checked Then
            bRet = False
        End If
        If Not cbFutureAppointments.Checked Then
            bRet = False
        End If
        If Not cbFutureTests.Checked Then
            bRet = False
        End If
        If Not cbRecommendedAids.Checked Then
            bRet = False
        End If
        If Not cbReferrals.Checked Then
            bRet = False
        End If

        Return bRet
    End Function
    ''' <summary>
    ''' Returns True only when problems, medications and allergies are all ticked.
    ''' </summary>
    Private Function IsSummaryOfCareValid() As Boolean
        Dim bRet As Boolean = True

        If Not cbProblems.Checked Then
            bRet = False
        End If
        If Not cbMedications.Checked Then
            bRet = False
        End If
        If Not cbAllergies.Checked Then
            bRet = False
        End If

        Return bRet
    End Function
    ''' <summary>
    ''' Returns True only when all 14 boxes below are ticked. They are a subset of the clinical
    ''' summary set, without visit reason, immunizations, administered medications, instructions,
    ''' tests, appointments, aids or referrals.
    ''' </summary>
    Private Function IsTransmitValid() As Boolean
        Dim bRet As Boolean = True

        If Not cbPatientName.Checked Then
            bRet = False
        End If
        If Not cbProblems.Checked Then
            bRet = False
        End If
        If Not cbMedications.Checked Then
            bRet = False
        End If
        If Not cbAllergies.Checked Then
            bRet = False
        End If
        If Not cbProcedures.Checked Then
            bRet = False
        End If
        If Not cbVitalSigns.Checked Then
            bRet = False
        End If
        If Not cbLabTest.Checked Then
            bRet = False
        End If
        If Not cbSmokingStatus.Checked Then
            bRet = False
        End If
        If Not cbSex.Checked Then
            bRet = False
        End If
        If Not cbDOB.Checked Then
            bRet = False
        End If
        If Not cbEthnicity.Checked Then
            bRet = False
        End If
        If Not cbRace.Checked Then
            bRet = False
        End If
        If Not cbPrefLang.Checked Then
            bRet = False
        End If
        If Not cbCarePlan.Checked Then
            bRet = False
        End If

        Return bRet
    End Function
    ''' <summary>
    ''' Clinical Summary enables create, decline, direct send and HealthVault.
    ''' </summary>
    Private Sub rbClinicalSummary_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbClinicalSummary.CheckedChanged
        pbCreate.Enabled = True
        btnDecline.Enabled = True
        btnDirectSend.Enabled = True
        btnHv.Enabled = True
    End Sub
    ''' <summary>
    ''' Timely Access leaves only HealthVault enabled; btnHv_Click turns pbCreate back on itself
    ''' when it needs it.
    ''' </summary>
    Private Sub rbTimelyAccess_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbTimelyAccess.CheckedChanged
        pbCreate.Enabled = False
        btnDecline.Enabled = False
        btnDirectSend.Enabled = False
        btnHv.Enabled = True
    End Sub
    ''' <summary>
    ''' Summary of Care allows create and direct send only.
    ''' </summary>
    Private Sub rbSummaryOfCare_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSummaryOfCare.CheckedChanged
        pbCreate.Enabled = True
        btnDecline.Enabled = False
        btnDirectSend.Enabled = True
        btnHv.Enabled = False
    End Sub
    ''' <summary>
    ''' Inserts one transition record with a new key from GetKey, the form's ProviderId, status
    ''' Performed and sent_electronic N. all_info_present is Y or N from AllPresent, and both dates
    ''' come from dbo.offsetdate applied to gTimeOffset on the server.
    ''' </summary>
    Private Sub InsertTransitionOfCare(ByVal AllPresent As Boolean)
        Dim sSQL As String = ""
        Dim sAllPresent As String = "Y"

        If Not AllPresent Then
            sAllPresent = "N"
        End If
        sSQL = "insert into patient_transition_of_care (patient_id, transition_id, transition_type, " & _
            "provider_id, transition_status, sent_electronic, all_info_present, transition_dt, create_dt) values "

        sSQL += " (" & gnCurrentPatientId.ToString & ", " & GetKey("patient_transition_of_care", "transition_id").ToString & ", " & _
            "'Transitioned or Referred', " & ProviderId.ToString & ", 'Performed','N','" & sAllPresent & "', dbo.offsetdate(" & gTimeOffset.ToString & "), " & _
            "dbo.offsetdate(" & gTimeOffset.ToString & "))"

        ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
    End Sub
    ''' <summary>
    ''' Checks the visit chosen in cmbToDt, mapped through the parallel aVisitIds list. With no
    ''' selection, or a visit id of 0, it returns True without querying. Any diagnosis row with a
    ''' null snomed_ct_id returns False, and so does any exception, so btnHv_Click stops in both
    ''' cases.
    ''' </summary>
    Private Function DiagnosisHasSnomed() As Boolean
        'determines if diagnosis have snomed codes
        Dim dr As SqlDataReader = Nothing
        DiagnosisHasSnomed = True
        Dim sSQL As String

        Dim selectedVisitId As Integer = If(cmbToDt.SelectedIndex < 0, 0, CInt(aVisitIds(cmbToDt.SelectedIndex)))
        If selectedVisitId > 0 Then
            Try
                ' The visit id is compared as quoted text, which SQL Server converts to match the
                ' column.
                sSQL = "SELECT snomed_ct_id FROM visits a, phys_exam_diagnosis b WHERE a.patient_id = " & gnCurrentPatientId.ToString & " and a.visit_id = '" & selectedVisitId.ToString & "' and a.visit_id = b.visit_id and snomed_ct_id is null "
                dr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
                While dr.Read
                    DiagnosisHasSnomed = False
                End While
                dr.Close()
            Catch ex As Exception
                MessageBox.Show(ex.ToString())
                DiagnosisHasSnomed = False
            Finally
                If Not dr Is Nothing Then
                    dr.Close()
                End If
            End Try
        End If
    End Function
End Class
