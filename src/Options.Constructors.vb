' Sets up the options form that builds clinical document files, either for one patient chosen
' interactively or for a batch of patients exported unattended. Both constructors first reset the
' form's result lists and document objects, then run the designer setup. The single-patient path
' loads cases and leaves the user to choose and create. The batch path sets portability mode and
' its date range, ticks the section checkboxes, then loads cases and creates a file for each
' patient in turn.
Imports Melralin.Solutions.swWindowControls
Imports Melralin.Solutions.Globals.swglobals
Imports Melralin.Solutions.swdbhelper.dbhelper

Partial Public Class Options
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "Windows Form Designer generated code"
#End Region

    ''' <summary>
    ''' Interactive constructor for one patient: the document lists and objects start empty, the
    ''' patient's cases are loaded, and creation waits for the user.
    ''' </summary>
    Public Sub New(ByVal pnPatientId As Integer)
        ' Each section list gets a fresh ArrayList per form instance, so data gathered for one
        ' document never carries into another form.
        aPatientProviderIds = New System.Collections.ArrayList()
        aAdditionalProviders = New System.Collections.ArrayList()
        aProblems = New System.Collections.ArrayList()
        aMedications = New System.Collections.ArrayList()
        aAllergies = New System.Collections.ArrayList()
        aLabResults = New System.Collections.ArrayList()
        aSocialHistory = New System.Collections.ArrayList()
        aVitalSigns = New System.Collections.ArrayList()
        aProcedures = New System.Collections.ArrayList()
        aImmunizations = New System.Collections.ArrayList()
        aFunctionalCognitiveStatus = New System.Collections.ArrayList()
        aEncounterDiagnosis = New System.Collections.ArrayList()
        aInstructions = New System.Collections.ArrayList()
        patientObj = New CCDA.PatientObjStruct()
        providerObj = New CCDA.ProviderObjStruct()
        adminPersonObj = New CCDA.AdminPersonObjStruct()
        encounterObj = New CCDA.EncounterInfoStruct()
        aCarePlans = New System.Collections.ArrayList()
        aReferrals = New System.Collections.ArrayList()
        aFutureScheduledAppointments = New System.Collections.ArrayList()
        aFutureScheduledTests = New System.Collections.ArrayList()
        aDiagnosticTestsPending = New System.Collections.ArrayList()
        aRecommededAids = New System.Collections.ArrayList()
        aVisitReasons = New System.Collections.ArrayList()
        aAdministeredMedications = New System.Collections.ArrayList()
        aCaseIds = New System.Collections.ArrayList()
        aCaseProviderId = New System.Collections.ArrayList()
        aVisitIds = New System.Collections.ArrayList()
        _created = False
        sending = False
        filename = ""

        InitializeComponent()

        ' PatientId must be set before LoadCases, which runs against the current patient.
        PatientId = pnPatientId
        LoadCases()
        ' bLoadComplete is set only after the cases load. Checking the radio button afterwards
        ' means its change event sees the form as ready; the NPI check follows it, since the
        ' change event enables every button.
        bLoadComplete = True
        rbClinicalSummary.Checked = True
        ' When the NPI check fails, the form still opens, but creating, declining and the btnHv
        ' action stay unavailable.
        If Not ProvidersHaveNpiNumbers() Then
            btnDecline.Enabled = False
            pbCreate.Enabled = False
            btnHv.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Batch constructor for data portability: the IDs in aPatientIds are converted to Integer in
    ''' turn, and one file is created per patient within the StartDt to EndDt range, with no user
    ''' choices.
    ''' </summary>
    Public Sub New(ByVal aPatientIds As System.Collections.ArrayList, ByVal StartDt As String, ByVal EndDt As String)
        aPatientProviderIds = New System.Collections.ArrayList()
        aAdditionalProviders = New System.Collections.ArrayList()
        aProblems = New System.Collections.ArrayList()
        aMedications = New System.Collections.ArrayList()
        aAllergies = New System.Collections.ArrayList()
        aLabResults = New System.Collections.ArrayList()
        aSocialHistory = New System.Collections.ArrayList()
        aVitalSigns = New System.Collections.ArrayList()
        aProcedures = New System.Collections.ArrayList()
        aImmunizations = New System.Collections.ArrayList()
        aFunctionalCognitiveStatus = New System.Collections.ArrayList()
        aEncounterDiagnosis = New System.Collections.ArrayList()
        aInstructions = New System.Collections.ArrayList()
        patientObj = New CCDA.PatientObjStruct()
        providerObj = New CCDA.ProviderObjStruct()
        adminPersonObj = New CCDA.AdminPersonObjStruct()
        encounterObj = New CCDA.EncounterInfoStruct()
        aCarePlans = New System.Collections.ArrayList()
        aReferrals = New System.Collections.ArrayList()
        aFutureScheduledAppointments = New System.Collections.ArrayList()
        aFutureScheduledTests = New System.Collections.ArrayList()
        aDiagnosticTestsPending = New System.Collections.ArrayList()
        aRecommededAids = New System.Collections.ArrayList()
        aVisitReasons = New System.Collections.ArrayList()
        aAdministeredMedications = New System.Collections.ArrayList()
        aCaseIds = New System.Collections.ArrayList()
        aCaseProviderId = New System.Collections.ArrayList()
        aVisitIds = New System.Collections.ArrayList()
        _created = False
        sending = False
        filename = ""

        InitializeComponent()

        ' Portability mode and its date range are set before the checkboxes and the export loop,
        ' so the steps below run with them already in place.
        bDataPortability = True
        PortabilityStartDt = StartDt
        PortabilityEndDt = EndDt

        ' Ticks twenty-nine section checkboxes, so each batch file includes each of those sections
        ' without any user input.
        cbPatientName.Checked = True
        cbSex.Checked = True
        cbDOB.Checked = True
        cbRace.Checked = True
        cbEthnicity.Checked = True
        cbPrefLang.Checked = True
        cbSmokingStatus.Checked = True
        cbLabTest.Checked = True
        cbLabValuesResults.Checked = True
        cbProblems.Checked = True
        cbMedications.Checked = True
        cbAllergies.Checked = True
        cbVitalSigns.Checked = True
        cbReferrals.Checked = True
        cbCarePlan.Checked = True
        cbEncounterDiagnosis.Checked = True
        cbFunctionStatus.Checked = True
        cbImmunizations.Checked = True
        cbProcedures.Checked = True
        cbProviderInfo.Checked = True
        cbDateAndLoc.Checked = True
        cbVisitReason.Checked = True
        cbPatientSSN.Checked = True
        cbClinicalInstructions.Checked = True
        cbFutureAppointments.Checked = True
        cbFutureTests.Checked = True
        cbPendingDiagnosticTest.Checked = True
        cbRecommendedAids.Checked = True
        cbMedicationsAdministered.Checked = True

        Dim nPatientId As Integer
        ' If the NPI check fails, the loop is skipped and the constructor creates no file for any
        ' patient.
        If ProvidersHaveNpiNumbers() Then
            ' Unlike the single-patient constructor, bLoadComplete is set before LoadCases runs
            ' here.
            bLoadComplete = True
            For Each nPatientId In aPatientIds
                ' PatientId and VisitId are form-level state that is overwritten on each pass;
                ' they carry the current patient and visit from LoadCases into CreateCDAFile.
                PatientId = nPatientId
                LoadCases()
                ' The count check avoids indexing an empty visit list when a patient has no
                ' visits.
                If aVisitIds.Count > 0 Then
                    ' The selected index of cmbToDt is used as a position in aVisitIds, so the
                    ' combo entries and the list must stay in the same order; for example, index 2
                    ' picks the third visit ID.
                    VisitId = CInt(aVisitIds(cmbToDt.SelectedIndex))
                End If
                CreateCDAFile()
            Next
        End If
    End Sub

End Class
