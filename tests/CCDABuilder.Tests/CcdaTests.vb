Imports System.Reflection
Imports System.Xml
Imports CCDABuilder

' The CCDA class used directly (GenerateCDA, OutputString, SaveCDA, LoadCDA).
Public Class CcdaTests

    ''' <summary>
    ''' HL7 v3 namespace of the generated ClinicalDocument. Every XPath below reaches it through the
    ''' "h" prefix that Ns binds, because XPath 1.0 has no default namespace.
    ''' </summary>
    Private Const V3 As String = "urn:hl7-org:v3"

    ' Flags the SetOptions handler hands back; every section is on unless a test turns it off.
    Private allergiesOn As Boolean = True

    ''' <summary>
    ''' Handler for CCDA.SetOptions. Each ByRef argument is written so the CCDA reads the choices
    ''' back after raising the event. Start and end are the same day, and every section flag is True
    ''' except bAllergies, which follows allergiesOn. xUnit builds a new class instance for each
    ''' test, so SectionFlagOff_LeavesItsDataOut turning allergiesOn off never leaks into other
    ''' tests.
    ''' </summary>
    Private Sub AnswerOptions(ByRef StartDt As String, ByRef EndDt As String, ByRef bPatientName As Boolean, ByRef bSex As Boolean, ByRef bDateOfBirth As Boolean, ByRef bRace As Boolean, ByRef bEthnicity As Boolean, ByRef bPrefferedLang As Boolean, ByRef bSmokingStatus As Boolean, ByRef bLabTests As Boolean, ByRef bLabResultValues As Boolean, ByRef bProblems As Boolean, ByRef bMedications As Boolean, ByRef bAllergies As Boolean, ByRef bVitalSigns As Boolean, ByRef bReferrals As Boolean, ByRef bCarePlans As Boolean, ByRef bEncounterDiagnosis As Boolean, ByRef bFunctionalStatus As Boolean, ByRef bImmunizations As Boolean, ByRef bProcedures As Boolean, ByRef bProviderInfo As Boolean, ByRef bVisitDateAndLoc As Boolean, ByRef bVisitReason As Boolean, ByRef bPatientSSN As Boolean, ByRef bInstructions As Boolean, ByRef bFutureAppointments As Boolean, ByRef bFutureScheduledTest As Boolean, ByRef bDiagnosticTestPending As Boolean, ByRef bRecommendedAids As Boolean, ByRef bMedicationsAdministered As Boolean)
        StartDt = "01/15/2024"
        EndDt = "01/15/2024"
        bPatientName = True : bSex = True : bDateOfBirth = True : bRace = True : bEthnicity = True
        bPrefferedLang = True : bSmokingStatus = True : bLabTests = True : bLabResultValues = True
        ' bAllergies is the only flag taken from the field; every other section is always
        ' requested.
        bProblems = True : bMedications = True : bAllergies = allergiesOn : bVitalSigns = True
        bReferrals = True : bCarePlans = True : bEncounterDiagnosis = True : bFunctionalStatus = True
        bImmunizations = True : bProcedures = True : bProviderInfo = True : bVisitDateAndLoc = True
        bVisitReason = True : bPatientSSN = True : bInstructions = True : bFutureAppointments = True
        bFutureScheduledTest = True : bDiagnosticTestPending = True : bRecommendedAids = True
        bMedicationsAdministered = True
    End Sub

    ''' <summary>
    ''' Calls make with 1 and then 2 and returns both results in order. Each builder in Build
    ''' therefore suffixes its values with 1 or 2: for example, "3827300" &amp; 1 gives the problem
    ''' code "38273001" that the PROBLEMS checks look for.
    ''' </summary>
    Private Shared Function Two(Of T)(make As Func(Of Integer, T)) As ArrayList
        Return New ArrayList From {make(1), make(2)}
    End Function

    ' MedObjStruct keeps StrengthValue/StrengthUnit Friend; the program's own screens fill them.
    Private Shared Function Med(n As Integer, name As String) As CCDA.MedObjStruct
        ' The Rxcui "31400" & n gives "314001" and "314002", which are expected in both
        ' MEDICATIONS and MEDICATIONS ADMINISTERED. The "01/0" & n date only forms a valid date
        ' while n is a single digit.
        Dim m As New CCDA.MedObjStruct With {.Rxcui = "31400" & n, .Product = name & n, .GenericName = name & n,
            .BrandName = "Brand" & n, .Strength = "10 mg", .Dose = "1", .Route = "Oral", .Frequency = "daily",
            .StartDate = "01/0" & n & "/2024", .Status = "Active", .RouteCode = "C38288",
            .RouteCodeSystem = "2.16.840.1.113883.3.26.1.1", .RouteCodeSystemName = "NCI Thesaurus"}
        ' MedObjStruct is a structure, so FieldInfo.SetValue on the plain variable would write
        ' into a boxed copy and the change would be lost. Boxing once into a ValueType gives
        ' SetValue one heap object to change, and the DirectCast below unboxes that changed copy.
        Dim boxed As ValueType = m
        For Each f In {"StrengthValue", "StrengthUnit"}
            ' The fields are looked up as non-public instance fields by name. If either is
            ' renamed, GetField returns Nothing and the call throws. StrengthValue gets "10" and
            ' StrengthUnit gets "mg".
            GetType(CCDA.MedObjStruct).GetField(f, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(boxed, If(f = "StrengthValue", "10", "mg"))
        Next
        Return DirectCast(boxed, CCDA.MedObjStruct)
    End Function

    ' times > 1 generates again on the same CCDA with the same lists.
    Private Function Build(Optional empty As Boolean = False, Optional times As Integer = 1) As CCDA
        ' The same address value is given to both the patient and the provider.
        Dim addr As New CCDA.AddressObjStruct With {.OrganizationName = "Main Clinic", .Street1 = "1 Main St", .City = "Springfield", .State = "IL", .PostalCode = "62701", .Country = "US"}
        Dim patient As New CCDA.PatientObjStruct With {.PatientID = "P100", .FirstName = "Ann", .LastName = "Smith", .Title = "Ms", .SSN = "123-45-6789",
            .Address = addr, .Phone1 = New CCDA.PhoneObjStruct With {.Telephone = "555-0100"}, .BirthTime = "03/04/1970",
            .Race = New CCDA.RaceObjStruct With {.Code = "2106-3", .DisplayName = "White"},
            .Ethnicity = New CCDA.RaceObjStruct With {.Code = "2186-5", .DisplayName = "Not Hispanic or Latino"},
            .Sex = New CCDA.GenderObjStruct With {.Code = "F", .DisplayName = "Female"}, .PreferedLanguageCode = "en"}
        Dim provider As New CCDA.ProviderObjStruct With {.ProviderID = "1234567893", .Name = "Dr. Bob Jones", .Address = addr,
            .Phone1 = New CCDA.PhoneObjStruct With {.Telephone = "555-0199"}}
        Dim admin As New CCDA.AdminPersonObjStruct With {.FirstName = "Bob", .LastName = "Jones", .Title = "Dr"}
        Dim encounter As New CCDA.EncounterInfoStruct With {.VisitId = "V77"}
        ' When empty is True, every clinical list is swapped for a new empty ArrayList, so each
        ' section takes its no-data path. Patient, provider, admin, encounter and the fifth,
        ' always-empty list are unaffected.
        Dim L = Function(list As ArrayList) If(empty, New ArrayList, list)

        ' A new CCDA for each Build call. The handler is attached before GenerateCDA runs, so the
        ' flags from AnswerOptions are what generation sees.
        Dim c As New CCDA
        AddHandler c.SetOptions, AddressOf AnswerOptions
        ' Positional arguments for GenerateCDA, whose parameter order they must follow.
        ' ReferralObjStruct fills both the referrals and the visit reasons, InstructionObjStruct
        ' both the instructions and the decision aids, and Med both medication lists. Procedure 2
        ' gets the start date "-" and vaccine 2 a refusal code;
        ' Entries_CarryTheirOwnIdsCodesAndTimes checks both.
        Dim args As Object() = {patient, provider, admin, encounter, New ArrayList,
            L(Two(Function(n) New CCDA.ProblemsObjStruct With {.SNOMEDCode = "3827300" & n, .Description = "Problem" & n, .StartDate = "01/0" & n & "/2020", .EndDate = "", .Status = "Active", .StatusCode = "55561003", .StatusCodeSystem = "2.16.840.1.113883.6.96", .StatusCodeSystemName = "SNOMED CT"})),
            L(Two(Function(n) Med(n, "Medication"))),
            L(Two(Function(n) New CCDA.AllergyObjStruct With {.MedicationCode = "7980" & n, .CodeSystem = "RxNorm", .Medication = "Allergen" & n, .Reaction = "Hives", .ReactionCode = "247472004", .Status = "Active", .StatusCode = "55561003", .SeverityCode = "6736007", .StartDate = "01/0" & n & "/2019"})),
            L(Two(Function(n) New CCDA.LabResultObjStruct With {.LOINCCode = "2345-" & n, .TestName = "LabTest" & n, .ResultValue = "9" & n, .Unit = "mg/dL", .AbnormalFlag = "N", .NormalRange = "70-99", .TestDate = "01/0" & n & "/2024"})),
            L(Two(Function(n) New CCDA.SocialHistoryObjStruct With {.ElementDescription = "Smoking Status", .Description = "SmokingStatus" & n, .StartDate = "01/0" & n & "/2010", .EndDate = "", .Code = "26647100" & n, .CodeSystem = "2.16.840.1.113883.6.96"})),
            L(Two(Function(n) New CCDA.VitalSignsObjStruct With {.Description = "VitalSign" & n, .Value = "12" & n, .Unit = "mm[Hg]", .ObervationDate = "01/0" & n & "/2024", .Code = "8480-" & n, .CodeSystem = "2.16.840.1.113883.6.1"})),
            L(Two(Function(n) New CCDA.ProcedureObjStruct With {.Description = "Procedure" & n, .StartDate = If(n = 1, "01/01/2023", "-"), .Code = "7366500" & n, .CodeSystem = "2.16.840.1.113883.6.96", .CodeSystemName = "SNOMED CT"})),
            L(Two(Function(n) New CCDA.ImmunizationObjStruct With {.VaccineName = "Vaccine" & n, .VaccineDate = "01/0" & n & "/2022", .VaccineStatus = "completed", .Code = "8" & n, .CodeSystem = "2.16.840.1.113883.12.292", .CodeSystemName = "CVX", .DoseValue = "0.5", .DoseUnit = "mL", .RefusalCode = If(n = 2, "PATOBJ", ""), .RefusalDescription = If(n = 2, "Patient objection", "")})),
            L(Two(Function(n) New CCDA.FunctionalStatusObjStruct With {.Description = "Functional" & n, .Code = "10583000" & n, .CodeSystem = "2.16.840.1.113883.6.96", .StartDate = "01/0" & n & "/2024", .Status = "Active", .IsCognitive = (n = 2)})),
            L(Two(Function(n) New CCDA.EncounterDiagnosisObjStruct With {.Description = "Diagnosis" & n, .Code = "4465400" & n, .CodeSystem = "2.16.840.1.113883.6.96", .CodeSystemName = "SNOMED CT", .StartDate = "01/15/2024", .Status = "Active"})),
            L(Two(Function(n) New CCDA.CarePlanObjStruct With {.DescriptionType = "Goal", .Description = "CarePlan" & n, .Code = "40938900" & n, .CodeSystem = "2.16.840.1.113883.6.96", .StartDate = "02/0" & n & "/2024", .Status = "active", .Instructions = "Walk"})),
            L(Two(Function(n) New CCDA.ReferralObjStruct With {.Description = "Referral" & n, .ProviderName = "Dr. Ref" & n, .Telephone = "555-010" & n, .Street1 = "2 Oak St", .City = "Springfield", .State = "IL", .Zip = "62701", .StartDate = "02/0" & n & "/2024"})),
            L(Two(Function(n) New CCDA.InstructionObjStruct With {.Description = "Instruction" & n, .StartDate = "01/15/2024", .Status = "active"})),
            L(Two(Function(n) New CCDA.FutureAppointmentObjStruct With {.Description = "Appointment" & n, .StartDate = "03/0" & n & "/2024", .Details = "Follow up"})),
            L(Two(Function(n) New CCDA.FutureTestObjStruct With {.Description = "FutureTest" & n, .StartDate = "03/0" & n & "/2024", .TestCode = "2093-" & n, .CodeSystem = "2.16.840.1.113883.6.1", .CodeSystemName = "LOINC"})),
            L(Two(Function(n) New CCDA.DiagnosticTestPendingObjStruct With {.Description = "PendingTest" & n, .StartDate = "01/15/2024", .TestCode = "4548-" & n, .CodeSystem = "2.16.840.1.113883.6.1", .CodeSystemName = "LOINC"})),
            L(Two(Function(n) New CCDA.InstructionObjStruct With {.Description = "DecisionAid" & n, .StartDate = "01/15/2024", .ExternalLink = "http://example.org/aid" & n})),
            L(Two(Function(n) New CCDA.ReferralObjStruct With {.Description = "VisitReason" & n})),
            L(Two(Function(n) Med(n, "Administered")))}
        ' Invoked by reflection with the same args array each time. With times = 2 the second pass
        ' sees the very same list objects the first pass used.
        For t = 1 To times
            GetType(CCDA).GetMethod("GenerateCDA").Invoke(c, args)
        Next
        Return c
    End Function

    ''' <summary>
    ''' Parses the string produced by OutputString; malformed XML raises XmlException and fails the
    ''' test.
    ''' </summary>
    Private Shared Function Load(xml As String) As XmlDocument
        Dim d As New XmlDocument
        d.LoadXml(xml)
        Return d
    End Function

    Private Shared Function Ns(d As XmlDocument) As XmlNamespaceManager
        Dim m As New XmlNamespaceManager(d.NameTable)
        m.AddNamespace("h", V3)
        m.AddNamespace("xsi", "http://www.w3.org/2001/XMLSchema-instance")
        Return m
    End Function

    ' The section whose title is given (several routines share one section).
    Private Shared Function Section(d As XmlDocument, title As String) As XmlNode
        ' Takes the first section whose title equals the text exactly. The title is spliced into
        ' the XPath inside single quotes, so it must not contain an apostrophe. The assertion
        ' turns a missing section into a readable failure instead of a later
        ' NullReferenceException.
        Dim s = d.SelectSingleNode("/h:ClinicalDocument/h:component/h:structuredBody/h:component/h:section[h:title='" & title & "']", Ns(d))
        Assert.True(s IsNot Nothing, "no section " & title)
        Return s
    End Function

    ''' <summary>
    ''' Each text only has to be a substring of some cell in the section's narrative table.
    ''' "Problem1" would also be satisfied by "Problem10", and cells from the coded entries are not
    ''' looked at.
    ''' </summary>
    Private Shared Sub AssertRows(d As XmlDocument, title As String, ParamArray texts() As String)
        Dim s = Section(d, title)
        For Each t In texts
            Assert.True(s.SelectSingleNode("h:text/h:table/h:tbody/h:tr/h:td[contains(., '" & t & "')]", Ns(d)) IsNot Nothing, title & " lacks row " & t)
        Next
    End Sub

    ''' <summary>
    ''' Looks at any descendant of any entry in the section whose code attribute equals the value
    ''' exactly, so only the coded part is checked, never the narrative.
    ''' </summary>
    Private Shared Sub AssertCoded(d As XmlDocument, title As String, ParamArray codes() As String)
        Dim s = Section(d, title)
        For Each c In codes
            Assert.True(s.SelectSingleNode("h:entry//*[@code='" & c & "']", Ns(d)) IsNot Nothing, title & " lacks entry code " & c)
        Next
    End Sub

    <Fact>
    Public Sub GenerateCDA_WritesEverySection_SaveAndLoadRoundTrip()
        ' Generates a document with two records in every list, checks the header, every section's
        ' rows and codes, and then a save and load through a temporary file.
        Dim c = Build()
        Dim d = Load(c.OutputString())
        Dim m = Ns(d)
        Assert.Equal("ClinicalDocument", d.DocumentElement.LocalName)
        Assert.Equal(V3, d.DocumentElement.NamespaceURI)
        ' The first id under patientRole carries PatientID as its extension.
        Assert.Equal("P100", d.SelectSingleNode("//h:recordTarget/h:patientRole/h:id[1]/@extension", m).Value)
        Assert.Equal("Smith", d.SelectSingleNode("//h:patient/h:name/h:family", m).InnerText)
        Assert.Equal("F", d.SelectSingleNode("//h:patient/h:administrativeGenderCode/@code", m).Value)
        ' The service event's low bound must carry a value attribute; its exact time is checked in
        ' OptionsTests.
        Assert.NotNull(d.SelectSingleNode("//h:serviceEvent/h:effectiveTime/h:low[@value]", m))
        Assert.Equal("1234567893", d.SelectSingleNode("//h:serviceEvent/h:performer/h:assignedEntity/h:id/@extension", m).Value)

        ' Every code is the builder's prefix with the record number appended; for example, the
        ' allergy code "7980" & 2 gives "79802".
        AssertRows(d, "PROBLEMS", "Problem1", "Problem2") : AssertCoded(d, "PROBLEMS", "38273001", "38273002")
        AssertRows(d, "ALLERGIES, ADVERSE REACTIONS, ALERTS", "Allergen1", "Allergen2") : AssertCoded(d, "ALLERGIES, ADVERSE REACTIONS, ALERTS", "79801", "79802")
        AssertRows(d, "MEDICATIONS", "Medication1", "Medication2") : AssertCoded(d, "MEDICATIONS", "314001", "314002")
        AssertRows(d, "LAB RESULTS", "LabTest1", "LabTest2") : AssertCoded(d, "LAB RESULTS", "2345-1", "2345-2")
        AssertRows(d, "SOCIAL HISTORY", "SmokingStatus1", "SmokingStatus2") : AssertCoded(d, "SOCIAL HISTORY", "266471001", "266471002")
        ' Vital sign values are "12" & n, which is why the PQ check below looks for 121.
        AssertRows(d, "VITAL SIGNS", "VitalSign1", "VitalSign2") : AssertCoded(d, "VITAL SIGNS", "8480-1", "8480-2")
        AssertRows(d, "PROCEDURES", "Procedure1", "Procedure2") : AssertCoded(d, "PROCEDURES", "73665001", "73665002")
        ' Vaccine codes are "8" & n, giving 81 and 82.
        AssertRows(d, "IMMUNIZATIONS", "Vaccine1", "Vaccine2") : AssertCoded(d, "IMMUNIZATIONS", "81", "82")
        AssertRows(d, "FUNCTIONAL AND COGNITIVE STATUS", "Functional1", "Functional2") : AssertCoded(d, "FUNCTIONAL AND COGNITIVE STATUS", "105830001", "105830002")
        ' PLAN OF CARE holds appointments, scheduled tests, pending tests and referrals.
        ' Appointments and referrals are checked only as narrative rows, and only the two test
        ' lists as coded entries.
        AssertRows(d, "PLAN OF CARE", "Appointment1", "Appointment2", "FutureTest1", "FutureTest2", "PendingTest1", "PendingTest2", "Referral1", "Referral2")
        AssertCoded(d, "PLAN OF CARE", "2093-1", "2093-2", "4548-1", "4548-2")
        ' Instructions and decision aids share the INSTRUCTIONS section and are checked as rows
        ' only.
        AssertRows(d, "INSTRUCTIONS", "Instruction1", "Instruction2", "DecisionAid1", "DecisionAid2")
        AssertRows(d, "REASON FOR VISIT", "VisitReason1", "VisitReason2")
        ' Administered medications reuse Med and so carry the same Rxcui codes as MEDICATIONS.
        ' Because AssertCoded is scoped to one section, neither section can satisfy the other's
        ' check.
        AssertRows(d, "MEDICATIONS ADMINISTERED", "Administered1", "Administered2") : AssertCoded(d, "MEDICATIONS ADMINISTERED", "314001", "314002")
        ' Observation values are typed by xsi:type (e.g. the vital sign PQ).
        Assert.NotNull(Section(d, "VITAL SIGNS").SelectSingleNode("h:entry//h:observation/h:value[@xsi:type='PQ' and @value='121']", m))

        ' A GUID in "N" format makes the temporary name unique, so parallel or repeated runs do
        ' not collide.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "ccda_" & Guid.NewGuid().ToString("N") & ".xml")
        Try
            ' SaveCDA reports success as a Boolean.
            Assert.True(c.SaveCDA(path))
            Dim saved As New XmlDocument
            saved.Load(path)
            ' The node just before the root element must be the stylesheet processing instruction,
            ' with exactly this pseudo-attribute text.
            Dim pi = TryCast(saved.DocumentElement.PreviousSibling, XmlProcessingInstruction)
            Assert.NotNull(pi)
            Assert.Equal("xml-stylesheet", pi.Name)
            Assert.Equal("type=""text/xsl"" href=""CDA.xsl""", pi.Data)

            ' A fresh CCDA with no SetOptions handler reads the saved file back. LoadCDA reports
            ' success as the string "True", not as a Boolean.
            Dim reader As New CCDA
            Assert.Equal("True", reader.LoadCDA(path))
            Dim back = Load(reader.OutputString())
            AssertRows(back, "PROBLEMS", "Problem1", "Problem2")
            AssertCoded(back, "MEDICATIONS", "314001", "314002")
            Assert.NotNull(Section(back, "VITAL SIGNS").SelectSingleNode("h:entry//h:observation/h:value[@xsi:type='PQ' and @value='121']", Ns(back)))
            ' Equal entry counts show the round trip neither dropped nor duplicated any entry
            ' across all sections.
            Assert.Equal(d.SelectNodes("//h:entry", m).Count, back.SelectNodes("//h:entry", Ns(back)).Count)
        Finally
            ' Runs even when an assertion above fails, so no temporary file is left behind.
            IO.File.Delete(path)
        End Try
    End Sub

    ''' <summary>
    ''' Returns XmlNode.Value for each match. That value is only text for attribute or text nodes,
    ''' so each xpath ends in an attribute. The node must belong to a document, because its
    ''' OwnerDocument supplies the namespace table.
    ''' </summary>
    Private Shared Function Values(node As XmlNode, xpath As String) As String()
        Return node.SelectNodes(xpath, Ns(node.OwnerDocument)).Cast(Of XmlNode).Select(Function(n) n.Value).ToArray()
    End Function

    <Fact>
    Public Sub Entries_CarryTheirOwnIdsCodesAndTimes()
        ' Checks per-entry ids, codes, times and flags on one generated document.
        Dim d = Load(Build().OutputString())
        Dim m = Ns(d)
        ' Coded problems are not flagged NI, have ids of their own and refer to their status.
        Dim problems = Section(d, "PROBLEMS").SelectNodes("h:entry/h:act/h:entryRelationship/h:observation", m).Cast(Of XmlNode).ToList()
        ' Two problems give two observations under the problem acts.
        Assert.Equal(2, problems.Count)
        ' Attributes returns Nothing when nullFlavor is absent, which is what the assertion
        ' requires.
        Assert.All(problems, Sub(o) Assert.Null(o.Attributes("nullFlavor")))
        ' Both observation id roots must differ, so the two problems do not share an id.
        Assert.Equal(2, problems.Select(Function(o) o.SelectSingleNode("h:id/@root", m).Value).Distinct().Count())
        ' SelectSingleNode takes the first nested entryRelationship of each observation, and that
        ' one must be REFR.
        Assert.All(problems, Sub(o) Assert.Equal("REFR", o.SelectSingleNode("h:entryRelationship/@typeCode", m).Value))
        ' Times end in a four-digit offset: the medications', the allergies' and the document's.
        Dim times = Values(Section(d, "MEDICATIONS"), "h:entry/h:substanceAdministration/h:effectiveTime/h:low/@value").
            Concat(Values(Section(d, "ALLERGIES, ADVERSE REACTIONS, ALERTS"), "h:entry/h:act/h:effectiveTime/h:low/@value")).
            Concat(Values(d.DocumentElement, "h:effectiveTime/@value")).ToList()
        ' Five timestamps: two medication start dates, two allergy start dates and the document's
        ' own effectiveTime.
        Assert.Equal(5, times.Count)
        ' Fourteen digits followed by a sign and four digits; any value missing the offset fails.
        Assert.All(times, Sub(t) Assert.Matches("^\d{14}[+-]\d{4}$", t))
        ' Vital sign observations have ids of their own; referrals' performers a real id root.
        Assert.Equal(2, Values(Section(d, "VITAL SIGNS"), "h:entry/h:organizer/h:component/h:observation/h:id/@extension").Distinct().Count())
        ' The search covers every id in the document, not only the referral performers, so an id
        ' whose root is the empty Guid anywhere fails.
        Assert.Empty(d.SelectNodes("//h:id[@root='" & Guid.Empty.ToString() & "']", m))
        ' A procedure dated "-" has no start time.
        Assert.Equal({"20230101"}, Values(Section(d, "PROCEDURES"), "h:entry/h:procedure/h:effectiveTime/h:low/@value"))
        ' Scheduled and pending tests name their code system.
        For Each code In {"2093-1", "4548-2"}
            ' One code from the scheduled tests and one from the pending tests; the descendant
            ' search finds the code element wherever it sits inside the entry.
            Assert.Equal("2.16.840.1.113883.6.1", Section(d, "PLAN OF CARE").SelectSingleNode("h:entry//h:code[@code='" & code & "']/@codeSystem", m).Value)
        Next
        ' The refused vaccine is negated.
        Assert.Equal({"false", "true"}, Values(Section(d, "IMMUNIZATIONS"), "h:entry/h:substanceAdministration/@negationInd"))
        ' Each document has an id of its own.
        Assert.NotEqual(Values(d.DocumentElement, "h:id/@extension").Single(), Values(Load(Build().OutputString()).DocumentElement, "h:id/@extension").Single())
    End Sub

    <Fact>
    Public Sub GeneratingAgainWithTheSameLists_KeepsTheirEntries()
        ' Generating twice on the same CCDA with the same lists must still produce both records,
        ' so the first pass must leave the lists usable.
        Dim d = Load(Build(times:=2).OutputString())
        AssertRows(d, "PROBLEMS", "Problem1", "Problem2")
        AssertCoded(d, "MEDICATIONS", "314001", "314002")
        AssertRows(d, "REASON FOR VISIT", "VisitReason1", "VisitReason2")
    End Sub

    <Fact>
    Public Sub EmptyLists_GiveNoKnownRows()
        ' With all lists empty, each section falls back to its "No Known" row.
        Dim d = Load(Build(empty:=True).OutputString())
        AssertRows(d, "PROBLEMS", "No Known Problems")
        AssertRows(d, "ALLERGIES, ADVERSE REACTIONS, ALERTS", "No Known Allergies")
        AssertRows(d, "IMMUNIZATIONS", "No Known Immunizations")
        ' PLAN OF CARE gets a separate fallback row for each list it merges, here appointments and
        ' referrals.
        AssertRows(d, "PLAN OF CARE", "No Known Future Appointments", "No Known Referrals")
    End Sub

    <Fact>
    Public Sub SectionFlagOff_LeavesItsDataOut()
        ' Only this test turns allergies off; the empty lists mean the fallback text would appear
        ' if the section were still on. The section element itself must still exist, because
        ' Section asserts it.
        allergiesOn = False
        Dim d = Load(Build(empty:=True).OutputString())
        Dim s = Section(d, "ALLERGIES, ADVERSE REACTIONS, ALERTS")
        Assert.DoesNotContain("No Known Allergies", s.OuterXml)
        ' The other flags stay on, so the problems fallback is still written.
        AssertRows(d, "PROBLEMS", "No Known Problems")
    End Sub

End Class
