Imports CCDABuilder

' The Options window for a patient, as the start opens it.
Public Class OptionsTests
    Implements IDisposable

    ''' <summary>
    ''' Short-date text of a day in the test data's year, in the current culture, as the form's
    ''' lists show it.
    ''' </summary>
    Private Shared Function D(m As Integer, day As Integer) As String
        Return New Date(2024, m, day).ToShortDateString()
    End Function

    ''' <summary>
    ''' Runs CloseAll after each test so forms opened here do not reach the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Fact>
    Public Sub OpeningAPatientListsCasesAndTheFirstCasesVisitDates()
        Dim texts As List(Of String) = Nothing
        Dim f = OpenOptions(1, texts)
        ' Opening patient 1 shows no message.
        Assert.Empty(texts)
        Dim cases = Control(Of ComboBox)(f, "cmbCases")
        ' A case with visits is labelled "description,  Last: date,  First: date", with two spaces
        ' after each comma; the case without visits shows its description alone.
        Assert.Equal({"Low back pain after lifting,  Last: " & D(12, 16) & ",  First: " & D(12, 2), "Annual Exam"}, cases.Items.Cast(Of String)())
        Assert.Equal(0, cases.SelectedIndex)
        ' Both date lists hold the first case's visits in ascending order.
        Assert.Equal({D(12, 2), D(12, 9), D(12, 16)}, Control(Of ComboBox)(f, "cmbToDt").Items.Cast(Of String)())
        Assert.Equal({D(12, 2), D(12, 9), D(12, 16)}, Control(Of ComboBox)(f, "cmbFromDt").Items.Cast(Of String)())
        Assert.True(Control(Of RadioButton)(f, "rbClinicalSummary").Checked)
        Assert.True(Control(Of Button)(f, "pbCreate").Enabled)
    End Sub

    <Fact>
    Public Sub PickingAnotherCaseReplacesTheVisitDates()
        Dim f = OpenOptions(1, Nothing)
        Dim cases = Control(Of ComboBox)(f, "cmbCases")
        ' Choosing the case without visits empties both date lists; choosing the first case again
        ' refills them.
        cases.SelectedIndex = 1
        Assert.Empty(Control(Of ComboBox)(f, "cmbToDt").Items)
        Assert.Empty(Control(Of ComboBox)(f, "cmbFromDt").Items)
        cases.SelectedIndex = 0
        Assert.Equal({D(12, 2), D(12, 9), D(12, 16)}, Control(Of ComboBox)(f, "cmbToDt").Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub SelectAllTicksAndClearsEverySectionBox()
        Dim f = OpenOptions(1, Nothing)
        Dim all = Control(Of CheckBox)(f, "cbSelectAll")
        ' Form.Controls only holds the form's direct children, so only top-level checkboxes other
        ' than Select All are checked.
        Dim boxes = f.Controls.OfType(Of CheckBox)().Where(Function(c) c IsNot all).ToList()
        all.Checked = True
        Assert.Equal("Unselect All", all.Text)
        Assert.All(boxes, Sub(c) Assert.True(c.Checked, c.Name))
        all.Checked = False
        Assert.Equal("Select All", all.Text)
        Assert.All(boxes, Sub(c) Assert.False(c.Checked, c.Name))
    End Sub

    <Fact>
    Public Sub DocumentTypeEnablesItsButtons()
        Dim f = OpenOptions(1, Nothing)
        ' Enabled state as "1" or "0" for Create, Decline, Direct and HealthVault, in that order.
        ' Timely Access gives "0,0,0,1", Summary of Care "1,0,1,0" and Clinical Summary all four.
        Dim state = Function() String.Join(",", {"pbCreate", "btnDecline", "btnDirectSend", "btnHv"}.Select(Function(n) If(Control(Of Button)(f, n).Enabled, "1", "0")))
        Control(Of RadioButton)(f, "rbTimelyAccess").Checked = True
        Assert.Equal("0,0,0,1", state())
        Control(Of RadioButton)(f, "rbSummaryOfCare").Checked = True
        Assert.Equal("1,0,1,0", state())
        Control(Of RadioButton)(f, "rbClinicalSummary").Checked = True
        Assert.Equal("1,1,1,1", state())
    End Sub

    <Fact>
    Public Sub CreatingAClinicalSummarySavesTheVisitsDocumentAndAnAuditRow()
        Dim f = OpenOptions(1, Nothing)
        ' From is the first visit; the serviceEvent check below expects the range to end at the
        ' last visit.
        Control(Of ComboBox)(f, "cmbFromDt").SelectedIndex = 0
        Dim before = Snapshot()
        ' Baseline audit count; creating must add exactly one row.
        Dim audits = CInt(Scalar("SELECT count(*) FROM audit_log WHERE action = 'Create File'"))
        Dim texts = Answering(Sub() Click(f, "pbCreate"), "Yes")
        Assert.Equal({"Are you sure you would like to create a CCDA Document?"}, texts)
        Dim saved = Written(before).Single()
        ' The file name is the patient's name followed by underscore-separated date and time parts
        ' and AM or PM.
        Assert.Matches("AliceWalker_\d{4}_\d{2}_\d{2}_\d{2}_\d{2}_\d{2}_(AM|PM)\.xml$", saved)
        ' The stylesheet is placed in the output folder, since the processing instruction names it
        ' relatively.
        Assert.True(File.Exists(Path.Combine(Folder, "CDA.xsl")))
        Dim xml = File.ReadAllText(saved)
        Assert.Contains("<?xml-stylesheet type=""text/xsl"" href=""CDA.xsl""?>", xml)
        For Each expected In {"Alice", "Walker", "Zestril", "Penicillin", "Hemoglobin A1c", "Motrin", "279039007", "Pain when bending", "Follow-up visit", "Lumbar spine X-ray"}
            Assert.Contains(expected, xml)
        Next
        ' Outside the visit's dates: given before it, an appointment before it, a finished order.
        For Each outside In {"Toradol", "Earlier follow-up", "Complete blood count"}
            Assert.DoesNotContain(outside, xml)
        Next
        ' The chosen range, and the last visit's height of 5 feet with no inches.
        Assert.Matches("<serviceEvent [^>]*>\s*<effectiveTime [^>]*>\s*<low value=""20241202000000[+-]\d{4}"" [^>]*/>\s*<high value=""20241216000000[+-]\d{4}""", xml)
        ' Five feet and zero inches give 5 × 12 + 0 = 60 inches.
        Assert.Contains("value=""60"" unit=""in""", xml)
        Assert.Equal(audits + 1, CInt(Scalar("SELECT count(*) FROM audit_log WHERE action = 'Create File'")))
        ' Closing the options form is expected to leave a RecordCommunication form carrying the
        ' last visit's date and a full-information flag.
        f.Close()
        Dim rc = Application.OpenForms.OfType(Of Melralin.Solutions.chirowrite.patientactivities.RecordCommunication)().Single()
        Assert.Equal(D(12, 16), rc.VisitDate)
        Assert.True(rc.AllInfoProvided)
    End Sub

    <Fact>
    Public Sub CreatingASummaryOfCareWithMissingSectionsRecordsTheTransition()
        Dim f = OpenOptions(1, Nothing)
        Dim before = Snapshot()
        Dim transitions = CInt(Scalar("SELECT count(*) FROM patient_transition_of_care WHERE all_info_present = 'N'"))
        Control(Of RadioButton)(f, "rbSummaryOfCare").Checked = True
        Control(Of CheckBox)(f, "cbAllergies").Checked = False
        ' Two answers: Yes to create, then Yes to continue without the unticked section.
        Dim texts = Answering(Sub() Click(f, "pbCreate"), "Yes", "Yes")
        Assert.Equal(2, texts.Count)
        Assert.Single(Written(before))
        Assert.Equal(transitions + 1, CInt(Scalar("SELECT count(*) FROM patient_transition_of_care WHERE all_info_present = 'N'")))
    End Sub

    <Fact>
    Public Sub TheChecksStopCreate()
        Dim f = OpenOptions(1, Nothing)
        Dim before = Snapshot()
        ' No dates: the case without visits.
        Control(Of ComboBox)(f, "cmbCases").SelectedIndex = 1
        Assert.Equal({"Please select the From and To dates before proceeding to create the CCDA Document."}, Answering(Sub() Click(f, "pbCreate")))
        ' A diagnosis without a SNOMED code on the chosen visit.
        Control(Of ComboBox)(f, "cmbCases").SelectedIndex = 0
        ' The first visit has a diagnosis without a SNOMED code, so Create shows only that
        ' message.
        Control(Of ComboBox)(f, "cmbToDt").SelectedIndex = 0
        Assert.Contains("does NOT have SNOMED codes", Answering(Sub() Click(f, "pbCreate")).Single())
        ' Sections missing, answered No.
        Control(Of ComboBox)(f, "cmbToDt").SelectedIndex = 2
        Control(Of CheckBox)(f, "cbPatientName").Checked = False
        Dim texts = Answering(Sub() Click(f, "pbCreate"), "Yes", "No")
        Assert.StartsWith("The necessary sections needed for the Clinical Summary", texts(1))
        Assert.Empty(Written(before))
    End Sub

    <Fact>
    Public Sub ContinuingWithMissingSectionsCountsAsAllInfoOnlyWhenWithheldOnPurpose()
        ' Runs once with the withheld box ticked and once without; AllInfoProvided must follow the
        ' box.
        For Each withheld In {True, False}
            Dim f = OpenOptions(1, Nothing)
            Control(Of CheckBox)(f, "cbPatientName").Checked = False
            Control(Of CheckBox)(f, "cbWithheldOnPurpose").Checked = withheld
            Answering(Sub() Click(f, "pbCreate"), "Yes", "Yes")
            f.Close()
            Assert.Equal(withheld, Application.OpenForms.OfType(Of Melralin.Solutions.chirowrite.patientactivities.RecordCommunication)().Last().AllInfoProvided)
            CloseAll()
        Next
    End Sub

    <Fact>
    Public Sub DecliningRecordsTheCommunicationAndCloses()
        Dim f = OpenOptions(1, Nothing)
        Dim rows = CInt(Scalar("SELECT count(*) FROM patient_communication WHERE communication_type = 'SUMM' AND patient_id = 1"))
        Click(f, "btnDecline")
        ' The form counts as closed whether it was disposed or only hidden.
        Assert.True(f.IsDisposed OrElse Not f.Visible)
        Assert.Equal(rows + 1, CInt(Scalar("SELECT count(*) FROM patient_communication WHERE communication_type = 'SUMM' AND patient_id = 1")))
        ' The newest communication row's business days must equal WorkingDays from the last visit
        ' to today. CLng matches WorkingDays' Long result.
        Dim days = CInt(Scalar("SELECT business_days FROM patient_communication WHERE communication_id = (SELECT max(communication_id) FROM patient_communication)"))
        Assert.Equal(f.WorkingDays(New Date(2024, 12, 16), Today), CLng(days))
        Assert.Equal("Patient declined clinical summary", CStr(Scalar("SELECT description FROM audit_log WHERE audit_id = (SELECT max(audit_id) FROM audit_log)")))
    End Sub

    <Fact>
    Public Sub WorkingDaysSkipTheWeekend()
        Dim f = OpenOptions(1, Nothing)
        ' Friday 12/13/2024 to Monday 12/16/2024, and a whole week.
        Assert.Equal(1L, f.WorkingDays(New Date(2024, 12, 13), New Date(2024, 12, 16)))
        Assert.Equal(5L, f.WorkingDays(New Date(2024, 12, 14), New Date(2024, 12, 21)))
    End Sub

    <Fact>
    Public Sub AProviderWithoutAnNpiDisablesCreateDeclineAndHealthVault()
        Open()
        ' A provider whose NPI is an empty string counts as missing. The Finally block removes the
        ' row even when an assertion fails.
        Execute("INSERT INTO providers (provider_id, first_name, last_name, npi) VALUES (99, 'No', 'Npi', '')")
        Try
            Dim texts As List(Of String) = Nothing
            Dim f = OpenOptions(1, texts)
            ' The NPI message appears while the form opens, before any button is pressed.
            Assert.Equal({"Please configure all providers with a NPI number before proceeding to create CCDAs."}, texts)
            Assert.False(Control(Of Button)(f, "pbCreate").Enabled)
            Assert.False(Control(Of Button)(f, "btnDecline").Enabled)
            Assert.False(Control(Of Button)(f, "btnHv").Enabled)
        Finally
            Execute("DELETE FROM providers WHERE provider_id = 99")
        End Try
    End Sub

End Class
