' Builds a CCDA XML document for the current patient from the choices on this options form. The
' Create button checks the date range, SNOMED coverage and, unless sending, the required sections
' for the chosen document type, then calls CreateCDAFile. CreateCDAFile calls ResetData and then
' fills shared form-level lists through Get* methods, one for each checked section. It hands those
' lists to a CCDA object, saves the result under the path read from mu_setup and writes an audit
' entry. While generating, the CCDA object calls back into SetOptions through its SetOptions event
' to read the form's dates and checkbox states.
Imports Melralin.Solutions.swdbhelper.dbHelper
Imports Melralin.Solutions.Globals
Imports Melralin.Solutions.Globals.swglobals
Imports Melralin.Solutions.swWindowControls
Imports System.Data.SqlClient
Partial Public Class Options
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard


    ' Control for select All that will select or unselect all checkboxes on the form
    Private Sub cbSelectAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSelectAll.CheckedChanged
        ' Only controls placed directly on the form are visited, so checkboxes nested inside
        ' panels or group boxes are not changed. The caption flips so the same box reads as the
        ' opposite action next time.
        If cbSelectAll.Checked Then
            cbSelectAll.Text = "Unselect All"
            For Each ctl As Control In Me.Controls
                If TypeOf (ctl) Is swCheckBox Then
                    ' The select-all box is skipped by name so that setting Checked does not write
                    ' to the box whose event is currently running.
                    If ctl.Name <> "cbSelectAll" Then
                        CType(ctl, swCheckBox).Checked = True
                    End If
                End If
            Next
        Else
            cbSelectAll.Text = "Select All"
            For Each ctl As Control In Me.Controls
                If TypeOf (ctl) Is swCheckBox Then
                    If ctl.Name <> "cbSelectAll" Then
                        CType(ctl, swCheckBox).Checked = False
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Handler for the CCDA object's SetOptions event, attached in CreateCDAFile. Because every
    ''' parameter is ByRef, the generator gets back the current From/To date texts and one flag per
    ''' section checkbox when it raises the event.
    ''' </summary>
    Private Sub SetOptions(ByRef StartDt As String, ByRef EndDt As String, ByRef bPatientName As Boolean, _
                           ByRef bSex As Boolean, ByRef bDateOfBirth As Boolean, ByRef bRace As Boolean, _
                           ByRef bEthnicity As Boolean, ByRef bPrefferedLang As Boolean, ByRef bSmokingStatus As Boolean, _
                           ByRef bLabTests As Boolean, ByRef bLabResultValues As Boolean, ByRef bProblems As Boolean, _
                           ByRef bMedications As Boolean, ByRef bAllergies As Boolean, ByRef bVitalSigns As Boolean, _
                           ByRef bReferrals As Boolean, ByRef bCarePlans As Boolean, ByRef bEncounterDiagnosis As Boolean, _
                           ByRef bFunctionalStatus As Boolean, ByRef bImmunizations As Boolean, ByRef bProcedures As Boolean, _
                           ByRef bProviderInfo As Boolean, ByRef bVisitDateAndLoc As Boolean, ByRef bVisitReason As Boolean, _
                           ByRef bPatientSSN As Boolean, ByRef bInstructions As Boolean, ByRef bFutureAppointments As Boolean, _
                           ByRef bFutureScheduledTest As Boolean, ByRef bDiagnosticTestPending As Boolean, _
                           ByRef bRecommendedAids As Boolean, ByRef bMedicationsAdministered As Boolean)
        ' The dates go back as the raw combo text, not as parsed dates.
        StartDt = cmbFromDt.Text
        EndDt = cmbToDt.Text

        bPatientName = cbPatientName.Checked
        bSex = cbSex.Checked
        bDateOfBirth = cbDOB.Checked
        bRace = cbRace.Checked
        bEthnicity = cbEthnicity.Checked
        bPrefferedLang = cbPrefLang.Checked
        bSmokingStatus = cbSmokingStatus.Checked
        bLabTests = cbLabTest.Checked
        bLabResultValues = cbLabValuesResults.Checked
        bProblems = cbProblems.Checked
        bMedications = cbMedications.Checked
        bAllergies = cbAllergies.Checked
        bVitalSigns = cbVitalSigns.Checked
        bReferrals = cbReferrals.Checked
        bCarePlans = cbCarePlan.Checked
        bEncounterDiagnosis = cbEncounterDiagnosis.Checked
        bFunctionalStatus = cbFunctionStatus.Checked
        bImmunizations = cbImmunizations.Checked
        bProcedures = cbProcedures.Checked
        bProviderInfo = cbProviderInfo.Checked
        bVisitDateAndLoc = cbDateAndLoc.Checked
        bVisitReason = cbVisitReason.Checked
        bPatientSSN = cbPatientSSN.Checked
        bInstructions = cbClinicalInstructions.Checked
        bFutureAppointments = cbFutureAppointments.Checked
        bFutureScheduledTest = cbFutureTests.Checked
        bDiagnosticTestPending = cbPendingDiagnosticTest.Checked
        bRecommendedAids = cbRecommendedAids.Checked
        bMedicationsAdministered = cbMedicationsAdministered.Checked
    End Sub

    Private Sub pbCreate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbCreate.Click
        ' Reset on every click, so a flag cleared by an earlier "continue anyway" answer does not
        ' carry into this attempt.
        AllInfoProvided = True
        Dim ret As MsgBoxResult

        If (cmbFromDt.Text = "") Or (cmbToDt.Text = "") Then
            MessageBox.Show("Please select the From and To dates before proceeding to create the CCDA Document.", "Validation")
        Else
            ' The visit is looked up by the To combo's position, so aVisitIds must hold visit ids
            ' in the same order as that combo's items.
            VisitId = aVisitIds.Item(cmbToDt.SelectedIndex)
            ' The SNOMED check runs for both the sending and interactive paths, before any
            ' document is built.
            If DiagnosisHasSnomed() = False Then
                MessageBox.Show("The date you have selected does NOT have SNOMED codes for each diagnosis.  Please update the diagnosis to include SNOMED codes.", "Validation")
            Else

                ' When sending, the confirmation, the section checks and the transition-of-care
                ' insert are all skipped, and AllInfoProvided stays True.
                If sending = True Then
                    CreateCDAFile()
                Else
                    Dim bSectionsValid As Boolean
                    ret = MessageBox.Show("Are you sure you would like to create a CCDA Document?", "Validation", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If ret = vbYes Then

                        ' If user does not have the necessary sections selected then the AllInfoProvided is false, otherwise it is true

                        If rbSummaryOfCare.Checked = True Then
                            bSectionsValid = IsSummaryOfCareValid()
                            If bSectionsValid = False Then
                                ret = MessageBox.Show("The necessary sections needed for the Summary of Care document are not all selected. Would you like to continue anyway?", "Validation", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                If ret = vbYes Then
                                    ' Choosing to continue with missing Summary of Care sections
                                    ' always marks the data as incomplete.
                                    AllInfoProvided = False
                                Else
                                    Exit Sub
                                End If
                            End If
                        Else
                            bSectionsValid = IsClinicalSummaryValid()
                            If bSectionsValid = False Then
                                ret = MessageBox.Show("The necessary sections needed for the Clinical Summary document are not all selected. Would you like to continue anyway?", "Validation", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                If ret = vbYes Then
                                    ' For a Clinical Summary, missing sections only count as
                                    ' incomplete if the user has not ticked that they were
                                    ' withheld on purpose.
                                    If cbWithheldOnPurpose.Checked = False Then
                                        AllInfoProvided = False
                                    End If
                                Else
                                    Exit Sub
                                End If
                            End If

                        End If

                        ' By this point the user has either confirmed or the sections were valid.
                        ' Only an answer of No to a prompt returns before the file is built.
                        CreateCDAFile()

                        ' A transition-of-care record is written only for Summary of Care
                        ' documents. It receives the completeness flag worked out above.
                        If rbSummaryOfCare.Checked = True Then
                            InsertTransitionOfCare(AllInfoProvided)
                        End If
                    Else
                        Exit Sub
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub CreateCDAFile()
        ' ResetData is called before any Get* method appends to the shared lists that are passed
        ' to GenerateCDA below.
        ResetData()
        ' Patient, provider and encounter details are always gathered. Every later section is
        ' gathered only when its checkbox is ticked.
        GetPatientInfo()
        GetProviderInfo()
        GetEncounterInformation()


        If cbVisitReason.Checked = True Then
            GetVisitReason()
        End If
        If cbProblems.Checked = True Then
            GetProblems()
        End If
        If cbMedicationsAdministered.Checked Then
            GetAdministeredMedications()
        End If
        If cbMedications.Checked = True Then
            GetMedications()
        End If
        If cbAllergies.Checked = True Then
            GetAllergies()
        End If
        If cbLabTest.Checked = True Then
            GetLabResults()
        End If
        If cbSmokingStatus.Checked = True Then
            GetSocialHistory()
        End If
        If cbVitalSigns.Checked = True Then
            GetVitalSigns()
        End If
        If cbProcedures.Checked = True Then
            GetProcedures()
        End If
        If cbImmunizations.Checked = True Then
            GetImmunizations()
        End If
        If cbFunctionStatus.Checked Then
            GetFunctionStatus()
        End If
        If cbEncounterDiagnosis.Checked Then
            GetEncounterDiagnosis()
        End If
        If cbCarePlan.Checked = True Then
            GetCarePlans()
        End If
        If cbReferrals.Checked = True Then
            GetReferrals()
        End If
        If cbClinicalInstructions.Checked = True Then
            GetInstructions()
        End If
        If cbRecommendedAids.Checked = True Then
            GetRecommendedAids()
        End If
        If cbFutureAppointments.Checked Then
            GetFutureScheduledAppointments()
        End If
        If cbFutureTests.Checked Then
            GetFutureScheduledTests()
        End If
        If cbPendingDiagnosticTest.Checked Then
            GetDiagnosticTestsPending()
        End If


        Dim folderpath As String = ""
        filename = ""
        Dim oCCDA As New CCDA
        ' The handler must be attached before GenerateCDA so the generator can pull the form's
        ' selections through SetOptions.
        AddHandler oCCDA.SetOptions, AddressOf SetOptions
        oCCDA.GenerateCDA(patientObj, providerObj, adminPersonObj, encounterObj, aAdditionalProviders, aProblems, _
                          aMedications, aAllergies, aLabResults, aSocialHistory, aVitalSigns, aProcedures, _
                          aImmunizations, aFunctionalCognitiveStatus, aEncounterDiagnosis, aCarePlans, aReferrals, aInstructions, aFutureScheduledAppointments, aFutureScheduledTests, aDiagnosticTestsPending, aRecommededAids, aVisitReasons, aAdministeredMedications)

        Dim rdr As Data.SqlClient.SqlDataReader = Nothing
        Dim strSQL As String
        Dim fullPath As String = ""
        Dim firstName As String = patientObj.FirstName
        Dim lastName As String = patientObj.LastName

        Try
            strSQL = "select ccr_path from mu_setup"

            rdr = ExecuteReader(swGlobals.gDBConnection1, System.Data.CommandType.Text, strSQL)
            ' Each row read overwrites fullPath, folderpath and filename, so when mu_setup has
            ' several rows the last one wins.
            While rdr.Read


                ' The file name joins first and last name with no separator, followed by a
                ' timestamp. The "hh_mm_ss_tt" part is 12-hour time with an AM/PM marker, for
                ' example 02_05_09_PM, so morning and afternoon saves do not collide.
                fullPath = sNullToEmpty(rdr("ccr_path")) & "\" & firstName & lastName & "_" & Format(Now, "yyyy_MM_dd_hh_mm_ss_tt") & ".xml"

                folderpath = sNullToEmpty(rdr("ccr_path"))
                Me.filename = "\" & firstName & lastName & "_" & Format(Now, "yyyy_MM_dd_hh_mm_ss_tt") & ".xml"

            End While

            rdr.Close()

        Catch ex As Exception
            ' On failure the method returns before saving, and the Finally block still closes the
            ' reader. Closing an already-closed SqlDataReader, as on the success path, has no
            ' effect.
            MessageBox.Show("Failed to retrieve cda save path. Error 6997")
            Exit Sub

        Finally
            If Not rdr Is Nothing Then
                rdr.Close()
            End If
        End Try
        oCCDA.SaveCDA(fullPath)
        FullFileName = fullPath
        btnHv.Enabled = True


        ' _created is set only for Clinical Summary documents, not for Summary of Care.
        If rbClinicalSummary.Checked = True Then
            _created = True
        End If

        ' The saved file is opened for viewing only in the interactive case, not when sending or
        ' exporting for data portability.
        If sending = False And bDataPortability = False Then

            OpenCCDA(folderpath, Me.filename)


        End If


        ' Now.Date has a zero time, and ToString("u") yields "yyyy-MM-dd 00:00:00Z". Taking 19
        ' characters drops the trailing Z.
        AuditInsert(ZScreenId, gnCurrentPatientId, 0, 0, Me.Name & " - " & Now.Date.ToString("u").Substring(0, 19), "", "patient", "Create File", "C")

    End Sub

    ''' <summary>
    ''' Fills aProblems from the diagnoses of the patient's highest-numbered visit, not from the
    ''' chosen date range. Diagnoses are de-duplicated by description text.
    ''' </summary>
    Private Sub GetProblems()
        Dim aProblemDescriptions As New ArrayList
        Dim rdr As Data.SqlClient.SqlDataReader = Nothing

        Try
            ' Column positions follow this select list: index 2 is description and index 5 is
            ' snomed_ct_id. The null checks below depend on that order.
            Dim strSQL As String = "SELECT v.patient_id, v.visit_date, dc.description, dc.code, dc.is_icd10, pED.snomed_ct_id, pED.onset_dt FROM visits v, phys_exam_diagnosis pED, diagnostic_codes dC WHERE pED.visit_id = v.visit_id And pED.diagnostic_id = dC.diagnostic_id " & _
                " And v.visit_id = (select max(visit_id) from visits where patient_id= " & PatientId.ToString & ")  " & _
                " order by v.visit_date DESC"
            rdr = ExecuteReader(swGlobals.gDBConnection1, System.Data.CommandType.Text, strSQL)
            While rdr.Read
                ' The duplicate test runs first, so only the first row seen for each description
                ' is considered. Later rows with the same text are dropped even if they carry
                ' different codes.
                If Not aProblemDescriptions.Contains(sNullToEmpty(rdr("description"))) Then

                    ' Rows without a SNOMED id or a description are skipped and never added to the
                    ' duplicate list, so a later row with the same description can still be used.
                    If (rdr.IsDBNull(5) Or rdr.IsDBNull(2)) Then
                        GoTo SkipNext
                    End If

                    Dim problemObj As New CCDA.ProblemsObjStruct
                    ' The code goes into ICD9Code whatever the row's is_icd10 value is.
                    problemObj.ICD9Code = sNullToEmpty(rdr("code"))
                    problemObj.SNOMEDCode = bigintNullToEmpty(rdr("snomed_ct_id")).ToString
                    problemObj.Description = sNullToEmpty(rdr("description"))
                    problemObj.StartDate = dtNullToUNK(rdr("onset_dt"))
                    ' Each problem is emitted as open-ended and active with a fixed status coding.
                    ' Only the codes, description and onset date come from the row.
                    problemObj.EndDate = " - "
                    problemObj.Status = "Active"
                    problemObj.StatusCode = "55561003"
                    problemObj.StatusCodeSystem = "2.16.840.1.113883.6.96"
                    problemObj.StatusCodeSystemName = "SNOMED CT"
                    aProblems.Add(problemObj)
                    aProblemDescriptions.Add(sNullToEmpty(rdr("description")))
                End If

SkipNext:

            End While
            rdr.Close()



        Catch ex As Exception
            ' The full exception text is shown. Problems added before the error stay in aProblems
            ' and still reach the document.
            MessageBox.Show(ex.ToString)

        Finally
            If Not rdr Is Nothing Then
                rdr.Close()
            End If
        End Try
        Debug.WriteLine("Problems complete!")
        Debug.WriteLine("Problem Count:  " & aProblems.Count.ToString)
    End Sub

    ''' <summary>
    ''' Fills aAdministeredMedications with the patient's administered medications whose effective
    ''' date falls within a range. Placeholder rows reading 'No Known Medications' are left out.
    ''' </summary>
    Private Sub GetAdministeredMedications()
        Dim rdr As Data.SqlClient.SqlDataReader = Nothing
        Dim strSQL As String
        Dim bStrengthFlag As Boolean
        Dim bDoseFlag As Boolean

        Try
            strSQL = "SELECT pma.medication, pma.dose, pma.route, pma.frequency, pma.form, pma.rxnorm_id, pma.generic_name, pma.effective_dt, pma.closed_dt, pma.status, pma.strength_value, pma.strength_unit, pma.dose_unit, pma.quantity, pma.quantity_unit, pma.ndc_code, pma.patient_notes " & _
                     "FROM patient_meds_administered pma " & _
                     "WHERE pma.patient_id =  " & PatientId.ToString & " and pma.medication<>'No Known Medications' "

            ' Data portability exports use their own date range, and the interactive path uses the
            ' combo texts. Either way, single quotes are doubled before the values are placed in
            ' the SQL literal, and BETWEEN includes both end dates.
            If bDataPortability Then
                strSQL = strSQL & " AND pma.effective_dt BETWEEN '" & Replace(PortabilityStartDt, "'", "''") & "' AND '" & Replace(PortabilityEndDt, "'", "''") & "'"
            Else
                strSQL = strSQL & " AND pma.effective_dt BETWEEN '" & Replace(cmbFromDt.Text, "'", "''") & "' AND '" & Replace(cmbToDt.Text, "'", "''") & "'"
            End If
            rdr = ExecuteReader(swGlobals.gDBConnection1, System.Data.CommandType.Text, strSQL)

            While rdr.Read

                ' Index 5 is rxnorm_id and index 6 is generic_name. Rows missing either are
                ' skipped entirely.
                If rdr.IsDBNull(5) Or rdr.IsDBNull(6) Then
                    GoTo SkipNext
                End If

                Dim Medication As New CCDA.MedObjStruct
                ' Both flags are reset for each row so that one medication's missing data does not
                ' mark the next one as unknown.
                bDoseFlag = False
                bStrengthFlag = False
                Medication.Rxcui = sNullToEmpty(rdr("rxnorm_id"))
                Medication.Product = "Medication"
                Medication.GenericName = sNullToEmpty(rdr("generic_name"))
                Medication.BrandName = sNullToEmpty(rdr("medication"))

                ' A missing strength part becomes "UNK" on its own, and the combined Strength
                ' becomes "UNK" if either part is missing. For example, value "500" with no unit
                ' gives StrengthValue "500", StrengthUnit "UNK" and Strength "UNK".
                If sNullToEmpty(rdr("strength_value")) <> "" Then
                    Medication.StrengthValue = sNullToEmpty(rdr("strength_value"))
                Else
                    Medication.StrengthValue = "UNK"
                    bStrengthFlag = True
                End If
                If sNullToEmpty(rdr("strength_unit")) <> "" Then
                    Medication.StrengthUnit = sNullToEmpty(rdr("strength_unit"))
                Else
                    Medication.StrengthUnit = "UNK"
                    bStrengthFlag = True
                End If
                If bStrengthFlag Then
                    Medication.Strength = "UNK"
                Else
                    Medication.Strength = sNullToEmpty(rdr("strength_value")) + " " + sNullToEmpty(rdr("strength_unit"))
                End If
                ' Dose follows the same rule using the dose and dose_unit columns. The combined
                ' Dose is built from the already-filled Quantity fields, so "2" and "tablet" give
                ' "2 tablet".
                If sNullToEmpty(rdr("dose")) <> "" Then
                    Medication.Quantity = sNullToEmpty(rdr("dose"))
                Else
                    Medication.Quantity = "UNK"
                    bDoseFlag = True
                End If
                If sNullToEmpty(rdr("dose_unit")) <> "" Then
                    Medication.QuantityUnit = sNullToEmpty(rdr("dose_unit"))
                Else
                    Medication.QuantityUnit = "UNK"
                    bDoseFlag = True
                End If
                If bDoseFlag Then
                    Medication.Dose = "UNK"
                Else
                    Medication.Dose = Medication.Quantity + " " + Medication.QuantityUnit
                End If
                ' The route code is looked up from the free-text route, and the text itself is
                ' kept alongside it.
                Medication.RouteCode = GetRouteCode(sNullToEmpty(rdr("route")))
                Medication.RouteCodeSystem = "2.16.840.1.113883.3.26.1.1"
                Medication.RouteCodeSystemName = "NCI Thesaurus"
                Medication.Route = sNullToEmpty(rdr("route"))
                Medication.Frequency = sNullToEmpty(rdr("frequency"))
                Medication.StartDate = dtNullToUNK(rdr("effective_dt"))
                Medication.Status = sNullToEmpty(rdr("status"))
                Medication.NDCCode = sNullToEmpty(rdr("ndc_code"))
                Medication.PatientNotes = sNullToEmpty(rdr("patient_notes"))
                aAdministeredMedications.Add(Medication)
SkipNext:
            End While
            rdr.Close()
        Catch ex As Exception
            ' As in GetProblems, the error text is shown, and any medications read before the
            ' failure remain in the list.
            MessageBox.Show(ex.ToString)
        Finally
            If Not rdr Is Nothing Then
                rdr.Close()
            End If
        End Try
        Debug.WriteLine("Medications Administered Complete!")
        Debug.WriteLine("Medications Administered Count:  " & aAdministeredMedications.Count.ToString)
    End Sub

End Class
