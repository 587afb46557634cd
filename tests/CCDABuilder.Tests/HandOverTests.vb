Imports System.Xml
Imports Melralin.Solutions.chirowrite.patientactivities
Imports Melralin.Solutions.Globals
Imports CCDABuilder

' The document handed to HealthVault and Direct, and the Data Portability export.
Public Class HandOverTests
    Implements IDisposable

    ''' <summary>
    ''' The whole prompt text is compared. The Clinical Summary prompt in OptionsTests starts
    ''' differently.
    ''' </summary>
    Private Const SectionsMissing As String = "The necessary sections needed for the CCDA document are not all selected. Would you like to continue anyway?"

    ''' <summary>
    ''' xUnit calls Dispose after each test in this class, so CloseAll runs between tests. The
    ''' OpenForms(...).Single() checks depend on no form remaining from an earlier test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ' Each section's title with the number of filled rows in its narrative tables (none when its box
    ' was not ticked).
    Private Shared Function Sections(document As String) As Dictionary(Of String, Integer)
        ' Loads the saved file by path and maps each section title to its count of non-blank tbody
        ' rows, so whitespace-only rows are not counted. ToDictionary throws on a repeated title,
        ' so titles must be unique. Keys are added in document order, which the Keys comparison in
        ' the portability test relies on.
        Dim d As New XmlDocument
        d.Load(document)
        Dim m As New XmlNamespaceManager(d.NameTable)
        m.AddNamespace("h", "urn:hl7-org:v3")
        Return d.SelectNodes("//h:section", m).Cast(Of XmlNode).ToDictionary(
            Function(s) s.SelectSingleNode("h:title", m).InnerText, Function(s) s.SelectNodes("h:text//h:tbody/h:tr[normalize-space(.) != '']", m).Count)
    End Function

    ' The narrative text of the section with the given title.
    Private Shared Function SectionText(document As String, title As String) As String
        ' A missing title makes SelectSingleNode return Nothing and InnerText throw. InnerText
        ' joins all the narrative text, tables included.
        Dim d As New XmlDocument
        d.Load(document)
        Dim m As New XmlNamespaceManager(d.NameTable)
        m.AddNamespace("h", "urn:hl7-org:v3")
        Return d.SelectSingleNode("//h:section[h:title = '" & title & "']/h:text", m).InnerText
    End Function

    <Fact>
    Public Sub HealthVaultGetsTheCreatedTimelyAccessDocument()
        Dim texts As List(Of String) = Nothing
        ' Patient 1, opened through the helper that also hands back the messages shown while
        ' opening.
        Dim f = OpenOptions(1, texts)
        Control(Of RadioButton)(f, "rbTimelyAccess").Checked = True
        ' Unticking a section brings up the missing-sections prompt when sending.
        Control(Of CheckBox)(f, "cbAllergies").Checked = False
        Dim before = Snapshot()
        ' Sending must ask exactly one question, the missing-sections prompt, answered Yes.
        Assert.Equal({SectionsMissing}, Answering(Sub() Click(f, "btnHv"), "Yes"))
        Dim hv = Application.OpenForms.OfType(Of HealthVaultConnect)().Single()
        ' Exactly one file is written, the one the HealthVaultConnect form was given; its path is
        ' compared with forward slashes.
        Assert.Equal({hv.FileName.Replace("\", "/")}, Written(before))
        ' The unticked section is still written, with no filled rows.
        Assert.Equal(0, Sections(hv.FileName)("ALLERGIES, ADVERSE REACTIONS, ALERTS"))
        ' VisitDate is the case's last visit, in the current culture's short date format.
        Assert.Equal(New Date(2024, 12, 16).ToShortDateString(), hv.VisitDate)
        Assert.False(hv.AllInfoProvided)
        ' HealthVault gets the string "Time", while Direct gets the numeric send type checked
        ' below.
        Assert.Equal("Time", hv.SendType)
    End Sub

    <Fact>
    Public Sub DirectGetsTheCreatedSummaryOfCareWithItsSendType()
        Dim texts As List(Of String) = Nothing
        Dim f = OpenOptions(1, texts)
        Control(Of RadioButton)(f, "rbSummaryOfCare").Checked = True
        Control(Of CheckBox)(f, "cbAllergies").Checked = False
        Dim before = Snapshot()
        Assert.Equal({SectionsMissing}, Answering(Sub() Click(f, "btnDirectSend"), "Yes"))
        Dim direct = Application.OpenForms.OfType(Of SendDirectEmail)().Single()
        ' FullFileName is Folder joined to FileName with no separator added, so Folder must end in
        ' one.
        Assert.Equal(Folder & direct.FileName, direct.FullFileName)
        Assert.Equal({direct.FullFileName.Replace("\", "/")}, Written(before))
        Assert.Equal(2, direct.SendType)
        Assert.Equal(1, direct.ProviderId)
    End Sub

    <Fact>
    Public Sub SendingWithoutAVisitAsksForTheDates()
        Dim noDates As String = "Please select the From and To dates before proceeding to create the CCDA Document."
        ' HealthVault on patient 1's case without visits; Direct for patient 3, who has no cases.
        Dim f = OpenOptions(1, Nothing)
        ' The second case has no visits, so there are no dates to send with.
        Control(Of ComboBox)(f, "cmbCases").SelectedIndex = 1
        Assert.Equal({noDates}, Answering(Sub() Click(f, "btnHv")))
        ' Patient 3 has no cases at all.
        f = OpenOptions(3, Nothing)
        Assert.Equal({noDates}, Answering(Sub() Click(f, "btnDirectSend")))
        ' Neither send form may open when the dates are missing.
        Assert.Empty(Application.OpenForms.OfType(Of HealthVaultConnect)())
        Assert.Empty(Application.OpenForms.OfType(Of SendDirectEmail)())
    End Sub

    <Fact>
    Public Sub DataPortabilityWritesAFullDocumentForEveryPatient()
        Open()
        Dim p As New DataPortability()
        p.Show()
        Control(Of DateTimePicker)(p, "dtpFromDate").Value = New Date(2024, 12, 1)
        Control(Of DateTimePicker)(p, "dtpToDate").Value = New Date(2024, 12, 31)
        Dim confirm As String = "CCDA Creation might take several minutes. Are you sure you would like to continue?"
        Dim before = Snapshot()
        Assert.Equal({confirm}, Answering(Sub() Click(p, "pbCreate"), "Yes"))
        ' Written files are sorted by path, so index 0 and index 2 are fixed by the patients'
        ' names, which start each file name before the first underscore.
        Dim docs = Written(before).OrderBy(Function(d) d).ToArray()
        Assert.Equal({"AliceWalker", "CarolDavis", "RobertBrown"}, docs.Select(Function(d) Path.GetFileName(d).Split("_"c)(0)))
        ' All fourteen sections, in this order, even though nothing was ticked on a form.
        Assert.Equal({"PROBLEMS", "ALLERGIES, ADVERSE REACTIONS, ALERTS", "MEDICATIONS", "LAB RESULTS", "SOCIAL HISTORY",
                      "VITAL SIGNS", "PROCEDURES", "IMMUNIZATIONS", "FUNCTIONAL AND COGNITIVE STATUS", "ENCOUNTERS DIAGNOSIS",
                      "PLAN OF CARE", "INSTRUCTIONS", "REASON FOR VISIT", "MEDICATIONS ADMINISTERED"}, Sections(docs(0)).Keys)
        ' No section is empty; the "No Known" fallback rows count as filled rows.
        Assert.DoesNotContain(0, Sections(docs(0)).Values)
        ' Alice's visit sections come from her last visit in the range.
        Assert.Contains("12/16/2024", SectionText(docs(0), "ENCOUNTERS DIAGNOSIS"))
        Assert.DoesNotContain("No Known", SectionText(docs(0), "REASON FOR VISIT"))
        ' Robert has no visit in the range: his own data, and "No Known" rows in the visit sections.
        Assert.Contains("Norvasc", SectionText(docs(2), "MEDICATIONS"))
        Assert.Contains("No Known Encounter Diagnoses", SectionText(docs(2), "ENCOUNTERS DIAGNOSIS"))
        Assert.Contains("No Known Visit Reasons", SectionText(docs(2), "REASON FOR VISIT"))
        ' The export must finish without leaving a status window open.
        Assert.Empty(Application.OpenForms.OfType(Of StatusMessage)())

        ' A provider without an NPI stops the export.
        Execute("INSERT INTO providers (provider_id, first_name, last_name) VALUES (99, 'Nora', 'Nonpi')")
        ' The Finally block deletes the inserted provider even if an assertion fails, so later
        ' tests see the usual providers.
        Try
            before = Snapshot()
            ' The NPI check comes after the confirmation, and then no file may be written.
            Assert.Equal({confirm, "Please configure all providers with a NPI number before proceeding to create CCDAs."},
                         Answering(Sub() Click(p, "pbCreate"), "Yes", "OK"))
            Assert.Empty(Written(before))
        Finally
            Execute("DELETE FROM providers WHERE provider_id = 99")
        End Try
    End Sub

End Class
