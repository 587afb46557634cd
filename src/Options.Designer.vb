Partial Class Options
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cbSex = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbPatientName = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbRace = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbDOB = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbProblems = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbSmokingStatus = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbPrefLang = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbEthnicity = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel
        Me.cbCarePlan = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbVitalSigns = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbLabValuesResults = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbLabTest = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbAllergies = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbMedications = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.pbCreate = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.cbRecommendedAids = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbFutureTests = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.SwLabel2 = New Melralin.Solutions.swWindowControls.swLabel
        Me.cbReferrals = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbFutureAppointments = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbClinicalInstructions = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbPendingDiagnosticTest = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbImmunizations = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbVisitReason = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbDateAndLoc = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbProviderInfo = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbPatientSSN = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbSelectAll = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.lblCases = New System.Windows.Forms.Label
        Me.cmbCases = New Melralin.Solutions.swWindowControls.swComboBox
        Me.cmbToDt = New Melralin.Solutions.swWindowControls.swComboBox
        Me.SwLabel11 = New Melralin.Solutions.swWindowControls.swLabel
        Me.cmbFromDt = New Melralin.Solutions.swWindowControls.swComboBox
        Me.SwLabel12 = New Melralin.Solutions.swWindowControls.swLabel
        Me.cbFunctionStatus = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbMedicationsAdministered = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbProcedures = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbEncounterDiagnosis = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.btnHv = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.btnDecline = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.btnDirectSend = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.cbWithheldOnPurpose = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.rbClinicalSummary = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbTimelyAccess = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbSummaryOfCare = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.SwLabel3 = New Melralin.Solutions.swWindowControls.swLabel
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.btnDirectSend)
        Me.pnlStandard.Controls.Add(Me.btnDecline)
        Me.pnlStandard.Controls.Add(Me.btnHv)
        Me.pnlStandard.Controls.Add(Me.pbCreate)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 569)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbCreate, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btnHv, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btnDecline, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btnDirectSend, 0)
        '
        'cbSex
        '
        Me.cbSex.BackColor = System.Drawing.Color.Transparent
        Me.cbSex.Checked = True
        Me.cbSex.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSex.Location = New System.Drawing.Point(103, 194)
        Me.cbSex.Name = "cbSex"
        Me.cbSex.Size = New System.Drawing.Size(188, 24)
        Me.cbSex.TabIndex = 12
        Me.cbSex.Text = "Sex"
        Me.cbSex.UseVisualStyleBackColor = False
        Me.cbSex.ZCheckedColor = CType(0, Short)
        Me.cbSex.ZColumnName = ""
        Me.cbSex.ZControlId = CType(0, Short)
        Me.cbSex.ZDatabaseValue = ""
        Me.cbSex.ZIsKey = False
        Me.cbSex.ZSaveValue = ""
        Me.cbSex.ZTableName = Nothing
        '
        'cbPatientName
        '
        Me.cbPatientName.BackColor = System.Drawing.Color.Transparent
        Me.cbPatientName.Checked = True
        Me.cbPatientName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPatientName.Location = New System.Drawing.Point(103, 169)
        Me.cbPatientName.Name = "cbPatientName"
        Me.cbPatientName.Size = New System.Drawing.Size(241, 24)
        Me.cbPatientName.TabIndex = 11
        Me.cbPatientName.Text = "Patient Name"
        Me.cbPatientName.UseVisualStyleBackColor = False
        Me.cbPatientName.ZCheckedColor = CType(0, Short)
        Me.cbPatientName.ZColumnName = ""
        Me.cbPatientName.ZControlId = CType(0, Short)
        Me.cbPatientName.ZDatabaseValue = ""
        Me.cbPatientName.ZIsKey = False
        Me.cbPatientName.ZSaveValue = ""
        Me.cbPatientName.ZTableName = Nothing
        '
        'cbRace
        '
        Me.cbRace.BackColor = System.Drawing.Color.Transparent
        Me.cbRace.Checked = True
        Me.cbRace.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbRace.Location = New System.Drawing.Point(102, 244)
        Me.cbRace.Name = "cbRace"
        Me.cbRace.Size = New System.Drawing.Size(162, 24)
        Me.cbRace.TabIndex = 14
        Me.cbRace.Text = "Race"
        Me.cbRace.UseVisualStyleBackColor = False
        Me.cbRace.ZCheckedColor = CType(0, Short)
        Me.cbRace.ZColumnName = ""
        Me.cbRace.ZControlId = CType(0, Short)
        Me.cbRace.ZDatabaseValue = ""
        Me.cbRace.ZIsKey = False
        Me.cbRace.ZSaveValue = ""
        Me.cbRace.ZTableName = Nothing
        '
        'cbDOB
        '
        Me.cbDOB.BackColor = System.Drawing.Color.Transparent
        Me.cbDOB.Checked = True
        Me.cbDOB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbDOB.Location = New System.Drawing.Point(103, 219)
        Me.cbDOB.Name = "cbDOB"
        Me.cbDOB.Size = New System.Drawing.Size(188, 24)
        Me.cbDOB.TabIndex = 13
        Me.cbDOB.Text = "Date of Birth"
        Me.cbDOB.UseVisualStyleBackColor = False
        Me.cbDOB.ZCheckedColor = CType(0, Short)
        Me.cbDOB.ZColumnName = ""
        Me.cbDOB.ZControlId = CType(0, Short)
        Me.cbDOB.ZDatabaseValue = ""
        Me.cbDOB.ZIsKey = False
        Me.cbDOB.ZSaveValue = ""
        Me.cbDOB.ZTableName = Nothing
        '
        'cbProblems
        '
        Me.cbProblems.BackColor = System.Drawing.Color.Transparent
        Me.cbProblems.Checked = True
        Me.cbProblems.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbProblems.Location = New System.Drawing.Point(414, 169)
        Me.cbProblems.Name = "cbProblems"
        Me.cbProblems.Size = New System.Drawing.Size(269, 24)
        Me.cbProblems.TabIndex = 18
        Me.cbProblems.Text = "Problems"
        Me.cbProblems.UseVisualStyleBackColor = False
        Me.cbProblems.ZCheckedColor = CType(0, Short)
        Me.cbProblems.ZColumnName = ""
        Me.cbProblems.ZControlId = CType(0, Short)
        Me.cbProblems.ZDatabaseValue = ""
        Me.cbProblems.ZIsKey = False
        Me.cbProblems.ZSaveValue = ""
        Me.cbProblems.ZTableName = Nothing
        '
        'cbSmokingStatus
        '
        Me.cbSmokingStatus.BackColor = System.Drawing.Color.Transparent
        Me.cbSmokingStatus.Checked = True
        Me.cbSmokingStatus.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSmokingStatus.Location = New System.Drawing.Point(103, 319)
        Me.cbSmokingStatus.Name = "cbSmokingStatus"
        Me.cbSmokingStatus.Size = New System.Drawing.Size(188, 24)
        Me.cbSmokingStatus.TabIndex = 17
        Me.cbSmokingStatus.Text = "Smoking Status"
        Me.cbSmokingStatus.UseVisualStyleBackColor = False
        Me.cbSmokingStatus.ZCheckedColor = CType(0, Short)
        Me.cbSmokingStatus.ZColumnName = ""
        Me.cbSmokingStatus.ZControlId = CType(0, Short)
        Me.cbSmokingStatus.ZDatabaseValue = ""
        Me.cbSmokingStatus.ZIsKey = False
        Me.cbSmokingStatus.ZSaveValue = ""
        Me.cbSmokingStatus.ZTableName = Nothing
        '
        'cbPrefLang
        '
        Me.cbPrefLang.BackColor = System.Drawing.Color.Transparent
        Me.cbPrefLang.Checked = True
        Me.cbPrefLang.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPrefLang.Location = New System.Drawing.Point(102, 294)
        Me.cbPrefLang.Name = "cbPrefLang"
        Me.cbPrefLang.Size = New System.Drawing.Size(188, 24)
        Me.cbPrefLang.TabIndex = 16
        Me.cbPrefLang.Text = "Preferred Language"
        Me.cbPrefLang.UseVisualStyleBackColor = False
        Me.cbPrefLang.ZCheckedColor = CType(0, Short)
        Me.cbPrefLang.ZColumnName = ""
        Me.cbPrefLang.ZControlId = CType(0, Short)
        Me.cbPrefLang.ZDatabaseValue = ""
        Me.cbPrefLang.ZIsKey = False
        Me.cbPrefLang.ZSaveValue = ""
        Me.cbPrefLang.ZTableName = Nothing
        '
        'cbEthnicity
        '
        Me.cbEthnicity.BackColor = System.Drawing.Color.Transparent
        Me.cbEthnicity.Checked = True
        Me.cbEthnicity.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbEthnicity.Location = New System.Drawing.Point(102, 269)
        Me.cbEthnicity.Name = "cbEthnicity"
        Me.cbEthnicity.Size = New System.Drawing.Size(162, 24)
        Me.cbEthnicity.TabIndex = 15
        Me.cbEthnicity.Text = "Ethnicity"
        Me.cbEthnicity.UseVisualStyleBackColor = False
        Me.cbEthnicity.ZCheckedColor = CType(0, Short)
        Me.cbEthnicity.ZColumnName = ""
        Me.cbEthnicity.ZControlId = CType(0, Short)
        Me.cbEthnicity.ZDatabaseValue = ""
        Me.cbEthnicity.ZIsKey = False
        Me.cbEthnicity.ZSaveValue = ""
        Me.cbEthnicity.ZTableName = Nothing
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(86, 142)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(180, 24)
        Me.SwLabel1.TabIndex = 19
        Me.SwLabel1.Text = "Core MU Elements:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel1.ZControlId = CType(0, Short)
        '
        'cbCarePlan
        '
        Me.cbCarePlan.BackColor = System.Drawing.Color.Transparent
        Me.cbCarePlan.Checked = True
        Me.cbCarePlan.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbCarePlan.Location = New System.Drawing.Point(414, 319)
        Me.cbCarePlan.Name = "cbCarePlan"
        Me.cbCarePlan.Size = New System.Drawing.Size(269, 24)
        Me.cbCarePlan.TabIndex = 25
        Me.cbCarePlan.Text = "Care Plan - Goals and Instructions"
        Me.cbCarePlan.UseVisualStyleBackColor = False
        Me.cbCarePlan.ZCheckedColor = CType(0, Short)
        Me.cbCarePlan.ZColumnName = ""
        Me.cbCarePlan.ZControlId = CType(0, Short)
        Me.cbCarePlan.ZDatabaseValue = ""
        Me.cbCarePlan.ZIsKey = False
        Me.cbCarePlan.ZSaveValue = ""
        Me.cbCarePlan.ZTableName = Nothing
        '
        'cbVitalSigns
        '
        Me.cbVitalSigns.BackColor = System.Drawing.Color.Transparent
        Me.cbVitalSigns.Checked = True
        Me.cbVitalSigns.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbVitalSigns.Location = New System.Drawing.Point(414, 294)
        Me.cbVitalSigns.Name = "cbVitalSigns"
        Me.cbVitalSigns.Size = New System.Drawing.Size(346, 24)
        Me.cbVitalSigns.TabIndex = 24
        Me.cbVitalSigns.Text = "Vitals - height, weight, blood pressure, BMI"
        Me.cbVitalSigns.UseVisualStyleBackColor = False
        Me.cbVitalSigns.ZCheckedColor = CType(0, Short)
        Me.cbVitalSigns.ZColumnName = ""
        Me.cbVitalSigns.ZControlId = CType(0, Short)
        Me.cbVitalSigns.ZDatabaseValue = ""
        Me.cbVitalSigns.ZIsKey = False
        Me.cbVitalSigns.ZSaveValue = ""
        Me.cbVitalSigns.ZTableName = Nothing
        '
        'cbLabValuesResults
        '
        Me.cbLabValuesResults.BackColor = System.Drawing.Color.Transparent
        Me.cbLabValuesResults.Checked = True
        Me.cbLabValuesResults.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbLabValuesResults.Location = New System.Drawing.Point(413, 269)
        Me.cbLabValuesResults.Name = "cbLabValuesResults"
        Me.cbLabValuesResults.Size = New System.Drawing.Size(269, 24)
        Me.cbLabValuesResults.TabIndex = 23
        Me.cbLabValuesResults.Text = "Laboratory Value(s) / Result(s)"
        Me.cbLabValuesResults.UseVisualStyleBackColor = False
        Me.cbLabValuesResults.ZCheckedColor = CType(0, Short)
        Me.cbLabValuesResults.ZColumnName = ""
        Me.cbLabValuesResults.ZControlId = CType(0, Short)
        Me.cbLabValuesResults.ZDatabaseValue = ""
        Me.cbLabValuesResults.ZIsKey = False
        Me.cbLabValuesResults.ZSaveValue = ""
        Me.cbLabValuesResults.ZTableName = Nothing
        '
        'cbLabTest
        '
        Me.cbLabTest.BackColor = System.Drawing.Color.Transparent
        Me.cbLabTest.Checked = True
        Me.cbLabTest.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbLabTest.Location = New System.Drawing.Point(413, 244)
        Me.cbLabTest.Name = "cbLabTest"
        Me.cbLabTest.Size = New System.Drawing.Size(333, 24)
        Me.cbLabTest.TabIndex = 22
        Me.cbLabTest.Text = "Laboratory Test(s)"
        Me.cbLabTest.UseVisualStyleBackColor = False
        Me.cbLabTest.ZCheckedColor = CType(0, Short)
        Me.cbLabTest.ZColumnName = ""
        Me.cbLabTest.ZControlId = CType(0, Short)
        Me.cbLabTest.ZDatabaseValue = ""
        Me.cbLabTest.ZIsKey = False
        Me.cbLabTest.ZSaveValue = ""
        Me.cbLabTest.ZTableName = Nothing
        '
        'cbAllergies
        '
        Me.cbAllergies.BackColor = System.Drawing.Color.Transparent
        Me.cbAllergies.Checked = True
        Me.cbAllergies.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbAllergies.Location = New System.Drawing.Point(414, 219)
        Me.cbAllergies.Name = "cbAllergies"
        Me.cbAllergies.Size = New System.Drawing.Size(269, 24)
        Me.cbAllergies.TabIndex = 21
        Me.cbAllergies.Text = "Medication Allergies"
        Me.cbAllergies.UseVisualStyleBackColor = False
        Me.cbAllergies.ZCheckedColor = CType(0, Short)
        Me.cbAllergies.ZColumnName = ""
        Me.cbAllergies.ZControlId = CType(0, Short)
        Me.cbAllergies.ZDatabaseValue = ""
        Me.cbAllergies.ZIsKey = False
        Me.cbAllergies.ZSaveValue = ""
        Me.cbAllergies.ZTableName = Nothing
        '
        'cbMedications
        '
        Me.cbMedications.BackColor = System.Drawing.Color.Transparent
        Me.cbMedications.Checked = True
        Me.cbMedications.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMedications.Location = New System.Drawing.Point(414, 194)
        Me.cbMedications.Name = "cbMedications"
        Me.cbMedications.Size = New System.Drawing.Size(333, 24)
        Me.cbMedications.TabIndex = 20
        Me.cbMedications.Text = "Medications"
        Me.cbMedications.UseVisualStyleBackColor = False
        Me.cbMedications.ZCheckedColor = CType(0, Short)
        Me.cbMedications.ZColumnName = ""
        Me.cbMedications.ZControlId = CType(0, Short)
        Me.cbMedications.ZDatabaseValue = ""
        Me.cbMedications.ZIsKey = False
        Me.cbMedications.ZSaveValue = ""
        Me.cbMedications.ZTableName = Nothing
        '
        'pbCreate
        '
        Me.pbCreate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbCreate.Location = New System.Drawing.Point(8, 118)
        Me.pbCreate.Name = "pbCreate"
        Me.pbCreate.Size = New System.Drawing.Size(64, 64)
        Me.pbCreate.TabIndex = 4
        Me.pbCreate.Text = "Create"
        Me.pbCreate.ZControlId = CType(0, Short)
        '
        'cbRecommendedAids
        '
        Me.cbRecommendedAids.BackColor = System.Drawing.Color.Transparent
        Me.cbRecommendedAids.Checked = True
        Me.cbRecommendedAids.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbRecommendedAids.Location = New System.Drawing.Point(414, 452)
        Me.cbRecommendedAids.Name = "cbRecommendedAids"
        Me.cbRecommendedAids.Size = New System.Drawing.Size(320, 24)
        Me.cbRecommendedAids.TabIndex = 36
        Me.cbRecommendedAids.Text = "Recommended Patient Decision Aids"
        Me.cbRecommendedAids.UseVisualStyleBackColor = False
        Me.cbRecommendedAids.ZCheckedColor = CType(0, Short)
        Me.cbRecommendedAids.ZColumnName = ""
        Me.cbRecommendedAids.ZControlId = CType(0, Short)
        Me.cbRecommendedAids.ZDatabaseValue = ""
        Me.cbRecommendedAids.ZIsKey = False
        Me.cbRecommendedAids.ZSaveValue = ""
        Me.cbRecommendedAids.ZTableName = Nothing
        '
        'cbFutureTests
        '
        Me.cbFutureTests.BackColor = System.Drawing.Color.Transparent
        Me.cbFutureTests.Checked = True
        Me.cbFutureTests.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbFutureTests.Location = New System.Drawing.Point(414, 502)
        Me.cbFutureTests.Name = "cbFutureTests"
        Me.cbFutureTests.Size = New System.Drawing.Size(333, 24)
        Me.cbFutureTests.TabIndex = 35
        Me.cbFutureTests.Text = "Care Plan - Future Scheduled Tests"
        Me.cbFutureTests.UseVisualStyleBackColor = False
        Me.cbFutureTests.ZCheckedColor = CType(0, Short)
        Me.cbFutureTests.ZColumnName = ""
        Me.cbFutureTests.ZControlId = CType(0, Short)
        Me.cbFutureTests.ZDatabaseValue = ""
        Me.cbFutureTests.ZIsKey = False
        Me.cbFutureTests.ZSaveValue = ""
        Me.cbFutureTests.ZTableName = Nothing
        '
        'SwLabel2
        '
        Me.SwLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel2.Location = New System.Drawing.Point(86, 375)
        Me.SwLabel2.Name = "SwLabel2"
        Me.SwLabel2.Size = New System.Drawing.Size(319, 24)
        Me.SwLabel2.TabIndex = 34
        Me.SwLabel2.Text = "Additional Elements:"
        Me.SwLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel2.ZControlId = CType(0, Short)
        '
        'cbReferrals
        '
        Me.cbReferrals.BackColor = System.Drawing.Color.Transparent
        Me.cbReferrals.Checked = True
        Me.cbReferrals.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbReferrals.Location = New System.Drawing.Point(103, 502)
        Me.cbReferrals.Name = "cbReferrals"
        Me.cbReferrals.Size = New System.Drawing.Size(269, 24)
        Me.cbReferrals.TabIndex = 33
        Me.cbReferrals.Text = "Referrals"
        Me.cbReferrals.UseVisualStyleBackColor = False
        Me.cbReferrals.ZCheckedColor = CType(0, Short)
        Me.cbReferrals.ZColumnName = ""
        Me.cbReferrals.ZControlId = CType(0, Short)
        Me.cbReferrals.ZDatabaseValue = ""
        Me.cbReferrals.ZIsKey = False
        Me.cbReferrals.ZSaveValue = ""
        Me.cbReferrals.ZTableName = Nothing
        '
        'cbFutureAppointments
        '
        Me.cbFutureAppointments.BackColor = System.Drawing.Color.Transparent
        Me.cbFutureAppointments.Checked = True
        Me.cbFutureAppointments.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbFutureAppointments.Location = New System.Drawing.Point(414, 527)
        Me.cbFutureAppointments.Name = "cbFutureAppointments"
        Me.cbFutureAppointments.Size = New System.Drawing.Size(302, 24)
        Me.cbFutureAppointments.TabIndex = 32
        Me.cbFutureAppointments.Text = "Care Plan - Future Appointments"
        Me.cbFutureAppointments.UseVisualStyleBackColor = False
        Me.cbFutureAppointments.ZCheckedColor = CType(0, Short)
        Me.cbFutureAppointments.ZColumnName = ""
        Me.cbFutureAppointments.ZControlId = CType(0, Short)
        Me.cbFutureAppointments.ZDatabaseValue = ""
        Me.cbFutureAppointments.ZIsKey = False
        Me.cbFutureAppointments.ZSaveValue = ""
        Me.cbFutureAppointments.ZTableName = Nothing
        '
        'cbClinicalInstructions
        '
        Me.cbClinicalInstructions.BackColor = System.Drawing.Color.Transparent
        Me.cbClinicalInstructions.Checked = True
        Me.cbClinicalInstructions.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbClinicalInstructions.Location = New System.Drawing.Point(414, 427)
        Me.cbClinicalInstructions.Name = "cbClinicalInstructions"
        Me.cbClinicalInstructions.Size = New System.Drawing.Size(241, 24)
        Me.cbClinicalInstructions.TabIndex = 31
        Me.cbClinicalInstructions.Text = "Clinical Instructions"
        Me.cbClinicalInstructions.UseVisualStyleBackColor = False
        Me.cbClinicalInstructions.ZCheckedColor = CType(0, Short)
        Me.cbClinicalInstructions.ZColumnName = ""
        Me.cbClinicalInstructions.ZControlId = CType(0, Short)
        Me.cbClinicalInstructions.ZDatabaseValue = ""
        Me.cbClinicalInstructions.ZIsKey = False
        Me.cbClinicalInstructions.ZSaveValue = ""
        Me.cbClinicalInstructions.ZTableName = Nothing
        '
        'cbPendingDiagnosticTest
        '
        Me.cbPendingDiagnosticTest.BackColor = System.Drawing.Color.Transparent
        Me.cbPendingDiagnosticTest.Checked = True
        Me.cbPendingDiagnosticTest.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPendingDiagnosticTest.Location = New System.Drawing.Point(414, 477)
        Me.cbPendingDiagnosticTest.Name = "cbPendingDiagnosticTest"
        Me.cbPendingDiagnosticTest.Size = New System.Drawing.Size(302, 24)
        Me.cbPendingDiagnosticTest.TabIndex = 30
        Me.cbPendingDiagnosticTest.Text = "Care Plan - Diagnostic Tests Pending"
        Me.cbPendingDiagnosticTest.UseVisualStyleBackColor = False
        Me.cbPendingDiagnosticTest.ZCheckedColor = CType(0, Short)
        Me.cbPendingDiagnosticTest.ZColumnName = ""
        Me.cbPendingDiagnosticTest.ZControlId = CType(0, Short)
        Me.cbPendingDiagnosticTest.ZDatabaseValue = ""
        Me.cbPendingDiagnosticTest.ZIsKey = False
        Me.cbPendingDiagnosticTest.ZSaveValue = ""
        Me.cbPendingDiagnosticTest.ZTableName = Nothing
        '
        'cbImmunizations
        '
        Me.cbImmunizations.BackColor = System.Drawing.Color.Transparent
        Me.cbImmunizations.Checked = True
        Me.cbImmunizations.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbImmunizations.Location = New System.Drawing.Point(103, 452)
        Me.cbImmunizations.Name = "cbImmunizations"
        Me.cbImmunizations.Size = New System.Drawing.Size(269, 24)
        Me.cbImmunizations.TabIndex = 29
        Me.cbImmunizations.Text = "Immunizations"
        Me.cbImmunizations.UseVisualStyleBackColor = False
        Me.cbImmunizations.ZCheckedColor = CType(0, Short)
        Me.cbImmunizations.ZColumnName = ""
        Me.cbImmunizations.ZControlId = CType(0, Short)
        Me.cbImmunizations.ZDatabaseValue = ""
        Me.cbImmunizations.ZIsKey = False
        Me.cbImmunizations.ZSaveValue = ""
        Me.cbImmunizations.ZTableName = Nothing
        '
        'cbVisitReason
        '
        Me.cbVisitReason.BackColor = System.Drawing.Color.Transparent
        Me.cbVisitReason.Checked = True
        Me.cbVisitReason.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbVisitReason.Location = New System.Drawing.Point(103, 427)
        Me.cbVisitReason.Name = "cbVisitReason"
        Me.cbVisitReason.Size = New System.Drawing.Size(269, 24)
        Me.cbVisitReason.TabIndex = 28
        Me.cbVisitReason.Text = "Reason for Visit"
        Me.cbVisitReason.UseVisualStyleBackColor = False
        Me.cbVisitReason.ZCheckedColor = CType(0, Short)
        Me.cbVisitReason.ZColumnName = ""
        Me.cbVisitReason.ZControlId = CType(0, Short)
        Me.cbVisitReason.ZDatabaseValue = ""
        Me.cbVisitReason.ZIsKey = False
        Me.cbVisitReason.ZSaveValue = ""
        Me.cbVisitReason.ZTableName = Nothing
        '
        'cbDateAndLoc
        '
        Me.cbDateAndLoc.BackColor = System.Drawing.Color.Transparent
        Me.cbDateAndLoc.Checked = True
        Me.cbDateAndLoc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbDateAndLoc.Location = New System.Drawing.Point(103, 556)
        Me.cbDateAndLoc.Name = "cbDateAndLoc"
        Me.cbDateAndLoc.Size = New System.Drawing.Size(269, 24)
        Me.cbDateAndLoc.TabIndex = 27
        Me.cbDateAndLoc.Text = "Date and Location of Visit"
        Me.cbDateAndLoc.UseVisualStyleBackColor = False
        Me.cbDateAndLoc.Visible = False
        Me.cbDateAndLoc.ZCheckedColor = CType(0, Short)
        Me.cbDateAndLoc.ZColumnName = ""
        Me.cbDateAndLoc.ZControlId = CType(0, Short)
        Me.cbDateAndLoc.ZDatabaseValue = ""
        Me.cbDateAndLoc.ZIsKey = False
        Me.cbDateAndLoc.ZSaveValue = ""
        Me.cbDateAndLoc.ZTableName = Nothing
        '
        'cbProviderInfo
        '
        Me.cbProviderInfo.BackColor = System.Drawing.Color.Transparent
        Me.cbProviderInfo.Checked = True
        Me.cbProviderInfo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbProviderInfo.Location = New System.Drawing.Point(392, 556)
        Me.cbProviderInfo.Name = "cbProviderInfo"
        Me.cbProviderInfo.Size = New System.Drawing.Size(302, 24)
        Me.cbProviderInfo.TabIndex = 26
        Me.cbProviderInfo.Text = "Provider And Office Contact Information"
        Me.cbProviderInfo.UseVisualStyleBackColor = False
        Me.cbProviderInfo.Visible = False
        Me.cbProviderInfo.ZCheckedColor = CType(0, Short)
        Me.cbProviderInfo.ZColumnName = ""
        Me.cbProviderInfo.ZControlId = CType(0, Short)
        Me.cbProviderInfo.ZDatabaseValue = ""
        Me.cbProviderInfo.ZIsKey = False
        Me.cbProviderInfo.ZSaveValue = ""
        Me.cbProviderInfo.ZTableName = Nothing
        '
        'cbPatientSSN
        '
        Me.cbPatientSSN.BackColor = System.Drawing.Color.Transparent
        Me.cbPatientSSN.Checked = True
        Me.cbPatientSSN.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPatientSSN.Location = New System.Drawing.Point(103, 402)
        Me.cbPatientSSN.Name = "cbPatientSSN"
        Me.cbPatientSSN.Size = New System.Drawing.Size(290, 24)
        Me.cbPatientSSN.TabIndex = 37
        Me.cbPatientSSN.Text = "Patient Social Security"
        Me.cbPatientSSN.UseVisualStyleBackColor = False
        Me.cbPatientSSN.ZCheckedColor = CType(0, Short)
        Me.cbPatientSSN.ZColumnName = ""
        Me.cbPatientSSN.ZControlId = CType(0, Short)
        Me.cbPatientSSN.ZDatabaseValue = ""
        Me.cbPatientSSN.ZIsKey = False
        Me.cbPatientSSN.ZSaveValue = ""
        Me.cbPatientSSN.ZTableName = Nothing
        '
        'cbSelectAll
        '
        Me.cbSelectAll.BackColor = System.Drawing.Color.Transparent
        Me.cbSelectAll.Location = New System.Drawing.Point(241, 143)
        Me.cbSelectAll.Name = "cbSelectAll"
        Me.cbSelectAll.Size = New System.Drawing.Size(94, 24)
        Me.cbSelectAll.TabIndex = 38
        Me.cbSelectAll.Text = "Select All"
        Me.cbSelectAll.UseVisualStyleBackColor = False
        Me.cbSelectAll.ZCheckedColor = CType(0, Short)
        Me.cbSelectAll.ZColumnName = ""
        Me.cbSelectAll.ZControlId = CType(0, Short)
        Me.cbSelectAll.ZDatabaseValue = Nothing
        Me.cbSelectAll.ZIsKey = False
        Me.cbSelectAll.ZSaveValue = ""
        Me.cbSelectAll.ZTableName = Nothing
        '
        'lblCases
        '
        Me.lblCases.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCases.BackColor = System.Drawing.Color.Transparent
        Me.lblCases.Location = New System.Drawing.Point(162, 8)
        Me.lblCases.Name = "lblCases"
        Me.lblCases.Size = New System.Drawing.Size(56, 23)
        Me.lblCases.TabIndex = 41
        Me.lblCases.Text = "Cases:"
        Me.lblCases.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbCases
        '
        Me.cmbCases.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCases.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCases.Location = New System.Drawing.Point(218, 8)
        Me.cmbCases.Name = "cmbCases"
        Me.cmbCases.Size = New System.Drawing.Size(400, 26)
        Me.cmbCases.TabIndex = 40
        Me.cmbCases.ZColumnName = "case_type_id"
        Me.cmbCases.ZComboBoxId = CType(4, Short)
        Me.cmbCases.ZControlId = CType(0, Short)
        Me.cmbCases.ZDataType = "Number"
        Me.cmbCases.ZIsKey = False
        Me.cmbCases.ZTableName = Nothing
        '
        'cmbToDt
        '
        Me.cmbToDt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbToDt.Location = New System.Drawing.Point(441, 46)
        Me.cmbToDt.Name = "cmbToDt"
        Me.cmbToDt.Size = New System.Drawing.Size(168, 26)
        Me.cmbToDt.TabIndex = 45
        Me.cmbToDt.ZColumnName = Nothing
        Me.cmbToDt.ZComboBoxId = CType(0, Short)
        Me.cmbToDt.ZControlId = CType(0, Short)
        Me.cmbToDt.ZDataType = Nothing
        Me.cmbToDt.ZIsKey = False
        Me.cmbToDt.ZTableName = Nothing
        '
        'SwLabel11
        '
        Me.SwLabel11.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel11.Location = New System.Drawing.Point(409, 46)
        Me.SwLabel11.Name = "SwLabel11"
        Me.SwLabel11.Size = New System.Drawing.Size(32, 23)
        Me.SwLabel11.TabIndex = 44
        Me.SwLabel11.Text = "To:"
        Me.SwLabel11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel11.ZControlId = CType(0, Short)
        '
        'cmbFromDt
        '
        Me.cmbFromDt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFromDt.Location = New System.Drawing.Point(233, 46)
        Me.cmbFromDt.Name = "cmbFromDt"
        Me.cmbFromDt.Size = New System.Drawing.Size(168, 26)
        Me.cmbFromDt.TabIndex = 43
        Me.cmbFromDt.ZColumnName = Nothing
        Me.cmbFromDt.ZComboBoxId = CType(0, Short)
        Me.cmbFromDt.ZControlId = CType(0, Short)
        Me.cmbFromDt.ZDataType = Nothing
        Me.cmbFromDt.ZIsKey = False
        Me.cmbFromDt.ZTableName = Nothing
        '
        'SwLabel12
        '
        Me.SwLabel12.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel12.Location = New System.Drawing.Point(185, 46)
        Me.SwLabel12.Name = "SwLabel12"
        Me.SwLabel12.Size = New System.Drawing.Size(56, 23)
        Me.SwLabel12.TabIndex = 42
        Me.SwLabel12.Text = "From:"
        Me.SwLabel12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel12.ZControlId = CType(0, Short)
        '
        'cbFunctionStatus
        '
        Me.cbFunctionStatus.BackColor = System.Drawing.Color.Transparent
        Me.cbFunctionStatus.Location = New System.Drawing.Point(103, 527)
        Me.cbFunctionStatus.Name = "cbFunctionStatus"
        Me.cbFunctionStatus.Size = New System.Drawing.Size(302, 24)
        Me.cbFunctionStatus.TabIndex = 46
        Me.cbFunctionStatus.Text = "Functional and Cognitive Status"
        Me.cbFunctionStatus.UseVisualStyleBackColor = False
        Me.cbFunctionStatus.ZCheckedColor = CType(0, Short)
        Me.cbFunctionStatus.ZColumnName = ""
        Me.cbFunctionStatus.ZControlId = CType(0, Short)
        Me.cbFunctionStatus.ZDatabaseValue = Nothing
        Me.cbFunctionStatus.ZIsKey = False
        Me.cbFunctionStatus.ZSaveValue = ""
        Me.cbFunctionStatus.ZTableName = Nothing
        '
        'cbMedicationsAdministered
        '
        Me.cbMedicationsAdministered.BackColor = System.Drawing.Color.Transparent
        Me.cbMedicationsAdministered.Checked = True
        Me.cbMedicationsAdministered.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMedicationsAdministered.Location = New System.Drawing.Point(414, 402)
        Me.cbMedicationsAdministered.Name = "cbMedicationsAdministered"
        Me.cbMedicationsAdministered.Size = New System.Drawing.Size(320, 24)
        Me.cbMedicationsAdministered.TabIndex = 47
        Me.cbMedicationsAdministered.Text = "Medications Administered During Visit"
        Me.cbMedicationsAdministered.UseVisualStyleBackColor = False
        Me.cbMedicationsAdministered.ZCheckedColor = CType(0, Short)
        Me.cbMedicationsAdministered.ZColumnName = ""
        Me.cbMedicationsAdministered.ZControlId = CType(0, Short)
        Me.cbMedicationsAdministered.ZDatabaseValue = ""
        Me.cbMedicationsAdministered.ZIsKey = False
        Me.cbMedicationsAdministered.ZSaveValue = ""
        Me.cbMedicationsAdministered.ZTableName = Nothing
        '
        'cbProcedures
        '
        Me.cbProcedures.BackColor = System.Drawing.Color.Transparent
        Me.cbProcedures.Checked = True
        Me.cbProcedures.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbProcedures.Location = New System.Drawing.Point(414, 344)
        Me.cbProcedures.Name = "cbProcedures"
        Me.cbProcedures.Size = New System.Drawing.Size(241, 24)
        Me.cbProcedures.TabIndex = 48
        Me.cbProcedures.Text = "Procedures"
        Me.cbProcedures.UseVisualStyleBackColor = False
        Me.cbProcedures.ZCheckedColor = CType(0, Short)
        Me.cbProcedures.ZColumnName = ""
        Me.cbProcedures.ZControlId = CType(0, Short)
        Me.cbProcedures.ZDatabaseValue = ""
        Me.cbProcedures.ZIsKey = False
        Me.cbProcedures.ZSaveValue = ""
        Me.cbProcedures.ZTableName = Nothing
        '
        'cbEncounterDiagnosis
        '
        Me.cbEncounterDiagnosis.BackColor = System.Drawing.Color.Transparent
        Me.cbEncounterDiagnosis.Location = New System.Drawing.Point(103, 477)
        Me.cbEncounterDiagnosis.Name = "cbEncounterDiagnosis"
        Me.cbEncounterDiagnosis.Size = New System.Drawing.Size(241, 24)
        Me.cbEncounterDiagnosis.TabIndex = 49
        Me.cbEncounterDiagnosis.Text = "Encounter Diagnosis"
        Me.cbEncounterDiagnosis.UseVisualStyleBackColor = False
        Me.cbEncounterDiagnosis.ZCheckedColor = CType(0, Short)
        Me.cbEncounterDiagnosis.ZColumnName = ""
        Me.cbEncounterDiagnosis.ZControlId = CType(0, Short)
        Me.cbEncounterDiagnosis.ZDatabaseValue = Nothing
        Me.cbEncounterDiagnosis.ZIsKey = False
        Me.cbEncounterDiagnosis.ZSaveValue = ""
        Me.cbEncounterDiagnosis.ZTableName = Nothing
        '
        'btnHv
        '
        Me.btnHv.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHv.Location = New System.Drawing.Point(8, 190)
        Me.btnHv.Name = "btnHv"
        Me.btnHv.Size = New System.Drawing.Size(64, 64)
        Me.btnHv.TabIndex = 5
        Me.btnHv.Text = "Send to Patient"
        Me.btnHv.ZControlId = CType(0, Short)
        '
        'btnDecline
        '
        Me.btnDecline.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDecline.Location = New System.Drawing.Point(8, 262)
        Me.btnDecline.Name = "btnDecline"
        Me.btnDecline.Size = New System.Drawing.Size(64, 64)
        Me.btnDecline.TabIndex = 6
        Me.btnDecline.Text = "Patient Decline"
        Me.btnDecline.ZControlId = CType(0, Short)
        '
        'btnDirectSend
        '
        Me.btnDirectSend.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDirectSend.Location = New System.Drawing.Point(8, 334)
        Me.btnDirectSend.Name = "btnDirectSend"
        Me.btnDirectSend.Size = New System.Drawing.Size(64, 64)
        Me.btnDirectSend.TabIndex = 7
        Me.btnDirectSend.Text = "Send Direct"
        Me.btnDirectSend.ZControlId = CType(0, Short)
        '
        'cbWithheldOnPurpose
        '
        Me.cbWithheldOnPurpose.BackColor = System.Drawing.Color.Transparent
        Me.cbWithheldOnPurpose.Location = New System.Drawing.Point(414, 142)
        Me.cbWithheldOnPurpose.Name = "cbWithheldOnPurpose"
        Me.cbWithheldOnPurpose.Size = New System.Drawing.Size(320, 24)
        Me.cbWithheldOnPurpose.TabIndex = 51
        Me.cbWithheldOnPurpose.Text = "Information Withheld on purpose"
        Me.cbWithheldOnPurpose.UseVisualStyleBackColor = False
        Me.cbWithheldOnPurpose.ZCheckedColor = CType(0, Short)
        Me.cbWithheldOnPurpose.ZColumnName = ""
        Me.cbWithheldOnPurpose.ZControlId = CType(0, Short)
        Me.cbWithheldOnPurpose.ZDatabaseValue = Nothing
        Me.cbWithheldOnPurpose.ZIsKey = False
        Me.cbWithheldOnPurpose.ZSaveValue = ""
        Me.cbWithheldOnPurpose.ZTableName = Nothing
        '
        'rbClinicalSummary
        '
        Me.rbClinicalSummary.BackColor = System.Drawing.Color.Transparent
        Me.rbClinicalSummary.Location = New System.Drawing.Point(102, 104)
        Me.rbClinicalSummary.Name = "rbClinicalSummary"
        Me.rbClinicalSummary.Size = New System.Drawing.Size(164, 24)
        Me.rbClinicalSummary.TabIndex = 52
        Me.rbClinicalSummary.Text = "Clinical Summary"
        Me.rbClinicalSummary.UseVisualStyleBackColor = False
        Me.rbClinicalSummary.ZCheckedColor = CType(0, Short)
        Me.rbClinicalSummary.ZColumnName = ""
        Me.rbClinicalSummary.ZControlId = CType(0, Short)
        Me.rbClinicalSummary.ZDatabaseValue = Nothing
        Me.rbClinicalSummary.ZFamily = CType(0, Integer)
        Me.rbClinicalSummary.ZIsKey = False
        Me.rbClinicalSummary.ZSaveValue = ""
        Me.rbClinicalSummary.ZTableName = Nothing
        '
        'rbTimelyAccess
        '
        Me.rbTimelyAccess.BackColor = System.Drawing.Color.Transparent
        Me.rbTimelyAccess.Location = New System.Drawing.Point(280, 104)
        Me.rbTimelyAccess.Name = "rbTimelyAccess"
        Me.rbTimelyAccess.Size = New System.Drawing.Size(233, 24)
        Me.rbTimelyAccess.TabIndex = 53
        Me.rbTimelyAccess.Text = "Timely Access/Patient Portal"
        Me.rbTimelyAccess.UseVisualStyleBackColor = False
        Me.rbTimelyAccess.ZCheckedColor = CType(0, Short)
        Me.rbTimelyAccess.ZColumnName = ""
        Me.rbTimelyAccess.ZControlId = CType(0, Short)
        Me.rbTimelyAccess.ZDatabaseValue = Nothing
        Me.rbTimelyAccess.ZFamily = CType(0, Integer)
        Me.rbTimelyAccess.ZIsKey = False
        Me.rbTimelyAccess.ZSaveValue = ""
        Me.rbTimelyAccess.ZTableName = Nothing
        '
        'rbSummaryOfCare
        '
        Me.rbSummaryOfCare.BackColor = System.Drawing.Color.Transparent
        Me.rbSummaryOfCare.Location = New System.Drawing.Point(518, 104)
        Me.rbSummaryOfCare.Name = "rbSummaryOfCare"
        Me.rbSummaryOfCare.Size = New System.Drawing.Size(164, 24)
        Me.rbSummaryOfCare.TabIndex = 54
        Me.rbSummaryOfCare.Text = "Summary of Care"
        Me.rbSummaryOfCare.UseVisualStyleBackColor = False
        Me.rbSummaryOfCare.ZCheckedColor = CType(0, Short)
        Me.rbSummaryOfCare.ZColumnName = ""
        Me.rbSummaryOfCare.ZControlId = CType(0, Short)
        Me.rbSummaryOfCare.ZDatabaseValue = Nothing
        Me.rbSummaryOfCare.ZFamily = CType(0, Integer)
        Me.rbSummaryOfCare.ZIsKey = False
        Me.rbSummaryOfCare.ZSaveValue = ""
        Me.rbSummaryOfCare.ZTableName = Nothing
        '
        'SwLabel3
        '
        Me.SwLabel3.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwLabel3.ForeColor = System.Drawing.Color.Red
        Me.SwLabel3.Location = New System.Drawing.Point(100, 76)
        Me.SwLabel3.Name = "SwLabel3"
        Me.SwLabel3.Size = New System.Drawing.Size(646, 24)
        Me.SwLabel3.TabIndex = 55
        Me.SwLabel3.Text = "Only 1 action may be performed and count towards Meaningful Use statistics"
        Me.SwLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel3.ZControlId = CType(0, Short)
        '
        'Options
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(758, 569)
        Me.Controls.Add(Me.SwLabel3)
        Me.Controls.Add(Me.rbSummaryOfCare)
        Me.Controls.Add(Me.rbClinicalSummary)
        Me.Controls.Add(Me.rbTimelyAccess)
        Me.Controls.Add(Me.cbWithheldOnPurpose)
        Me.Controls.Add(Me.cbEncounterDiagnosis)
        Me.Controls.Add(Me.cbProcedures)
        Me.Controls.Add(Me.cbMedicationsAdministered)
        Me.Controls.Add(Me.cbFunctionStatus)
        Me.Controls.Add(Me.cmbToDt)
        Me.Controls.Add(Me.SwLabel11)
        Me.Controls.Add(Me.cmbFromDt)
        Me.Controls.Add(Me.SwLabel12)
        Me.Controls.Add(Me.lblCases)
        Me.Controls.Add(Me.cmbCases)
        Me.Controls.Add(Me.cbSelectAll)
        Me.Controls.Add(Me.cbPatientSSN)
        Me.Controls.Add(Me.cbRecommendedAids)
        Me.Controls.Add(Me.cbFutureTests)
        Me.Controls.Add(Me.SwLabel2)
        Me.Controls.Add(Me.cbReferrals)
        Me.Controls.Add(Me.cbFutureAppointments)
        Me.Controls.Add(Me.cbClinicalInstructions)
        Me.Controls.Add(Me.cbPendingDiagnosticTest)
        Me.Controls.Add(Me.cbImmunizations)
        Me.Controls.Add(Me.cbVisitReason)
        Me.Controls.Add(Me.cbDateAndLoc)
        Me.Controls.Add(Me.cbProviderInfo)
        Me.Controls.Add(Me.cbCarePlan)
        Me.Controls.Add(Me.cbVitalSigns)
        Me.Controls.Add(Me.cbLabValuesResults)
        Me.Controls.Add(Me.cbLabTest)
        Me.Controls.Add(Me.cbAllergies)
        Me.Controls.Add(Me.cbMedications)
        Me.Controls.Add(Me.SwLabel1)
        Me.Controls.Add(Me.cbProblems)
        Me.Controls.Add(Me.cbSmokingStatus)
        Me.Controls.Add(Me.cbPrefLang)
        Me.Controls.Add(Me.cbEthnicity)
        Me.Controls.Add(Me.cbRace)
        Me.Controls.Add(Me.cbDOB)
        Me.Controls.Add(Me.cbSex)
        Me.Controls.Add(Me.cbPatientName)
        Me.Name = "Options"
        Me.Text = "Patient Report Summary"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.cbPatientName, 0)
        Me.Controls.SetChildIndex(Me.cbSex, 0)
        Me.Controls.SetChildIndex(Me.cbDOB, 0)
        Me.Controls.SetChildIndex(Me.cbRace, 0)
        Me.Controls.SetChildIndex(Me.cbEthnicity, 0)
        Me.Controls.SetChildIndex(Me.cbPrefLang, 0)
        Me.Controls.SetChildIndex(Me.cbSmokingStatus, 0)
        Me.Controls.SetChildIndex(Me.cbProblems, 0)
        Me.Controls.SetChildIndex(Me.SwLabel1, 0)
        Me.Controls.SetChildIndex(Me.cbMedications, 0)
        Me.Controls.SetChildIndex(Me.cbAllergies, 0)
        Me.Controls.SetChildIndex(Me.cbLabTest, 0)
        Me.Controls.SetChildIndex(Me.cbLabValuesResults, 0)
        Me.Controls.SetChildIndex(Me.cbVitalSigns, 0)
        Me.Controls.SetChildIndex(Me.cbCarePlan, 0)
        Me.Controls.SetChildIndex(Me.cbProviderInfo, 0)
        Me.Controls.SetChildIndex(Me.cbDateAndLoc, 0)
        Me.Controls.SetChildIndex(Me.cbVisitReason, 0)
        Me.Controls.SetChildIndex(Me.cbImmunizations, 0)
        Me.Controls.SetChildIndex(Me.cbPendingDiagnosticTest, 0)
        Me.Controls.SetChildIndex(Me.cbClinicalInstructions, 0)
        Me.Controls.SetChildIndex(Me.cbFutureAppointments, 0)
        Me.Controls.SetChildIndex(Me.cbReferrals, 0)
        Me.Controls.SetChildIndex(Me.SwLabel2, 0)
        Me.Controls.SetChildIndex(Me.cbFutureTests, 0)
        Me.Controls.SetChildIndex(Me.cbRecommendedAids, 0)
        Me.Controls.SetChildIndex(Me.cbPatientSSN, 0)
        Me.Controls.SetChildIndex(Me.cbSelectAll, 0)
        Me.Controls.SetChildIndex(Me.cmbCases, 0)
        Me.Controls.SetChildIndex(Me.lblCases, 0)
        Me.Controls.SetChildIndex(Me.SwLabel12, 0)
        Me.Controls.SetChildIndex(Me.cmbFromDt, 0)
        Me.Controls.SetChildIndex(Me.SwLabel11, 0)
        Me.Controls.SetChildIndex(Me.cmbToDt, 0)
        Me.Controls.SetChildIndex(Me.cbFunctionStatus, 0)
        Me.Controls.SetChildIndex(Me.cbMedicationsAdministered, 0)
        Me.Controls.SetChildIndex(Me.cbProcedures, 0)
        Me.Controls.SetChildIndex(Me.cbEncounterDiagnosis, 0)
        Me.Controls.SetChildIndex(Me.cbWithheldOnPurpose, 0)
        Me.Controls.SetChildIndex(Me.rbTimelyAccess, 0)
        Me.Controls.SetChildIndex(Me.rbClinicalSummary, 0)
        Me.Controls.SetChildIndex(Me.rbSummaryOfCare, 0)
        Me.Controls.SetChildIndex(Me.SwLabel3, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
