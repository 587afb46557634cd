' Declares the designer half of a Windows form that inherits swfrmStandard and gathers options for
' building a CCDA clinical document. It holds one check box per document section, combo boxes for
' case and date-range selection, action buttons and three radio buttons. Behind these controls it
' keeps patient, provider and office ids, case and visit lists, per-section ArrayLists and CCDA
' structure fields. The only logic here is Dispose, which releases the designer component
' container before handing off to the base form.
Imports Melralin
Imports Melralin.Solutions
Imports DORVINIX.DBHelper
Imports DORVINIX.CCDA
Imports DORVINIX.Bridge
Imports SWGlobals
Imports swfrmBase
Imports swfrmStandard
Imports DORVINIX.Providers
Imports DORVINIX.Utility
Imports OfficeActivities
Imports PatientActivities
Imports CCDA.Vocabulary
Imports CDAR2

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Options
    Inherits swfrmStandard.swfrmStandard
    ''' <summary>
    ''' Container for non-visual designer components. It stays Nothing when the designer added none,
    ''' which is why Dispose tests it before use.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods elsewhere in the partial class attach to these controls
    ''' through Handles clauses. Each section check box maps to one part of the generated document.
    ''' </summary>
    Friend WithEvents cbSex As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbPatientName As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbRace As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbDOB As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbProblems As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbSmokingStatus As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbPrefLang As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbEthnicity As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents SwLabel1 As SWWINDOWCONTROLS.swLabel
    Friend WithEvents cbCarePlan As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbVitalSigns As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbLabValuesResults As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbLabTest As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbAllergies As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbMedications As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents pbCreate As SWWINDOWCONTROLS.swButtonGeneric
    Friend WithEvents cbRecommendedAids As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbFutureTests As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents SwLabel2 As SWWINDOWCONTROLS.swLabel
    Friend WithEvents cbReferrals As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbFutureAppointments As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbClinicalInstructions As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbPendingDiagnosticTest As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbImmunizations As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbVisitReason As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbDateAndLoc As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbProviderInfo As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbPatientSSN As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents cbSelectAll As SWWINDOWCONTROLS.swCheckBox
    Friend WithEvents lblCases As System.Windows.Forms.Label
    ''' <summary>
    ''' The case combo box and the two date combo boxes that follow are typed swComboBox. The case
    ''' and visit ids they relate to are held in the private fields below.
    ''' </summary>
    Friend WithEvents cmbCases As SwWindowControls.swComboBox
    Friend WithEvents cmbToDt As SWWINDOWCONTROLS.swComboBox
    Friend WithEvents SwLabel11 As SWWINDOWCONTROLS.swLabel
    Friend WithEvents cmbFromDt As SWWINDOWCONTROLS.swComboBox
    Friend WithEvents SwLabel12 As SWWINDOWCONTROLS.swLabel
    Friend WithEvents cbFunctionStatus As SwWindowControls.swCheckBox
    Friend WithEvents cbMedicationsAdministered As SwWindowControls.swCheckBox
    Friend WithEvents cbProcedures As SwWindowControls.swCheckBox
    Friend WithEvents cbEncounterDiagnosis As SwWindowControls.swCheckBox

    ''' <summary>
    ''' Integer ids start at 0 until something assigns them, so 0 cannot be told apart from an unset
    ''' id without other state.
    ''' </summary>
    Private PatientId As Integer
    Private ProviderId As Integer
    Private OfficeId As Integer
    ''' <summary>
    ''' Untyped ArrayLists store elements as Object, so callers must cast when reading. Each list is
    ''' Nothing until created, and must be instantiated before Add is called.
    ''' </summary>
    Private aPatientProviderIds As ArrayList
    Private aAdditionalProviders As ArrayList
    Private aProblems As ArrayList
    Private aMedications As ArrayList
    Private aAllergies As ArrayList
    Private aLabResults As ArrayList
    Private aSocialHistory As ArrayList
    Private aVitalSigns As ArrayList
    Private aProcedures As ArrayList
    Private aImmunizations As ArrayList
    Private aFunctionalCognitiveStatus As ArrayList
    Private aEncounterDiagnosis As ArrayList
    Private aInstructions As ArrayList
    Private patientObj As CCDA.PatientObjStruct
    Private providerObj As CCDA.ProviderObjStruct
    Private adminPersonObj As CCDA.AdminPersonObjStruct
    Private encounterObj As CCDA.EncounterInfoStruct
    Private aCarePlans As ArrayList
    Private aReferrals As ArrayList
    Private aFutureScheduledAppointments As ArrayList
    Private aFutureScheduledTests As ArrayList
    Private aDiagnosticTestsPending As ArrayList
    Private aRecommededAids As ArrayList
    Private aVisitReasons As ArrayList
    Private aAdministeredMedications As ArrayList
    ''' <summary>
    ''' Boolean fields default to False when the form is constructed.
    ''' </summary>
    Private bLoadComplete As Boolean
    Private CaseId As Integer
    Private VisitId As Integer
    Private CaseDescription As String
    Private aCaseIds As ArrayList
    Private aCaseProviderId As ArrayList
    Private aVisitIds As ArrayList
    Private FullFileName As String
    Private _created As Boolean

    Friend WithEvents btnHv As SWWINDOWCONTROLS.swButtonGeneric
    Friend WithEvents btnDecline As SWWINDOWCONTROLS.swButtonGeneric

    Friend WithEvents btnDirectSend As SWWINDOWCONTROLS.swButtonGeneric
    Friend WithEvents cbWithheldOnPurpose As SwWindowControls.swCheckBox
    Friend WithEvents rbClinicalSummary As SwWindowControls.swRadioButton
    Friend WithEvents rbTimelyAccess As SwWindowControls.swRadioButton
    Friend WithEvents rbSummaryOfCare As SwWindowControls.swRadioButton
    Friend WithEvents SwLabel3 As SwWindowControls.swLabel
    Private sending As Boolean

    ''' <summary>
    ''' The portability start and end dates are kept as strings rather than DateTime values. Any
    ''' comparison or range check needs parsing first.
    ''' </summary>
    Private bDataPortability As Boolean
    Private PortabilityStartDt As String
    Private PortabilityEndDt As String
    Private filename As String
    Private AllInfoProvided As Boolean
    Private HealthVaultClicked As Boolean

    ''' <summary>
    ''' The attribute makes the debugger step over this method by default.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally guarantees MyBase.Dispose runs even if disposing the components container
        ' throws. Without it, the base form's resources could be left unreleased.
        Try
            ' When disposing is False, the call comes from finalization, and managed objects such
            ' as the container must not be touched. Only the base call runs in that case.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
