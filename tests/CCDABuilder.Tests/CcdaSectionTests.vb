Imports System.Xml

' The encounter diagnoses (component 9) and the care plans that open the plan of care (component 10),
' on the sample documents CcdaTests builds (two of each item, or every list empty).
Partial Public Class CcdaTests

    ' The text of the narrative cell an entry's text reference (#ID) points at.
    Private Shared Function Referenced(section As XmlNode, entryPart As XmlNode, m As XmlNamespaceManager) As String
        ' The reference value is a fragment pointer starting with '#', and Substring(1) drops that
        ' '#' to match a cell's ID. A part without a reference gives Nothing here, so .Value
        ' throws and the test fails.
        Dim ref = entryPart.SelectSingleNode("h:text/h:reference/@value", m).Value
        ' The double slash searches every table in the narrative, so a reference resolves
        ' whichever table holds the cell.
        Return section.SelectSingleNode("h:text//h:td[@ID='" & ref.Substring(1) & "']", m).InnerText
    End Function

    <Fact>
    Public Sub EncounterDiagnosesAndCarePlans_FillSections9And10()
        Dim d = Load(Build().OutputString())
        Dim m = Ns(d)

        Dim enc = Section(d, "ENCOUNTERS DIAGNOSIS")
        ' tbody[1] holds only the first diagnosis, so its four cells are compared in order, with
        ' the code shown alongside its system name in parentheses.
        Assert.Equal({"Diagnosis1", "44654001 (SNOMED CT)", "01/15/2024", "Active"},
                     enc.SelectNodes("h:text/h:table/h:tbody[1]/h:tr/h:td", m).Cast(Of XmlNode).Select(Function(td) td.InnerText).ToArray())
        ' Only acts with this templateId are counted, so observations under other kinds of entry
        ' cannot make up the two.
        Dim dx = enc.SelectNodes("h:entry/h:act[h:templateId/@root='2.16.840.1.113883.10.20.22.4.80']/h:entryRelationship/h:observation", m)
        Assert.Equal(2, enc.SelectNodes("h:entry", m).Count)
        Assert.Equal(2, dx.Count)
        For i = 0 To 1
            Dim value = dx(i).SelectSingleNode("h:value", m)
            ' With i at 0 and 1, the expected codes are 44654001 and 44654002 and the narrative
            ' texts are Diagnosis1 and Diagnosis2.
            Assert.Equal("4465400" & (i + 1), value.Attributes("code").Value)
            Assert.Equal("2.16.840.1.113883.6.96", value.Attributes("codeSystem").Value)
            ' The entry carries the date as yyyyMMdd while the narrative shows 01/15/2024.
            Assert.Equal("20240115", dx(i).SelectSingleNode("h:effectiveTime/h:low/@value", m).Value)
            Assert.Equal("Diagnosis" & (i + 1), Referenced(enc, dx(i), m))
        Next

        Dim plan = Section(d, "PLAN OF CARE")
        Assert.Equal({"Care Plans", "Future Appointments", "Future Scheduled Tests", "Diagnostic Tests Pending", "Referrals"},
                     plan.SelectNodes("h:text/h:table/h:caption", m).Cast(Of XmlNode).Select(Function(c) c.InnerText).ToArray())
        ' table[1]/tbody[2] is the second care plan's row: five cells, led by 'Goal'.
        Assert.Equal({"Goal", "CarePlan2", "02/02/2024", "active", "Walk"},
                     plan.SelectNodes("h:text/h:table[1]/h:tbody[2]/h:tr/h:td", m).Cast(Of XmlNode).Select(Function(td) td.InnerText).ToArray())
        ' The two care plan acts come first; the other writers' entries follow, two each.
        Dim entries = plan.SelectNodes("h:entry/*", m).Cast(Of XmlNode).ToList()
        ' The list is compared as a whole, so adding, dropping or reordering any entry fails it.
        Assert.Equal({"act", "act", "act", "act", "encounter", "encounter", "observation", "observation", "encounter", "encounter"},
                     entries.Select(Function(e) e.LocalName).ToArray())
        For i = 0 To 1
            Dim act = entries(i)
            Assert.Equal("2.16.840.1.113883.10.20.22.4.39", act.SelectSingleNode("h:templateId/@root", m).Value)
            Assert.Equal("40938900" & (i + 1), act.SelectSingleNode("h:code/@code", m).Value)
            Assert.Equal("2.16.840.1.113883.6.96", act.SelectSingleNode("h:code/@codeSystem", m).Value)
            ' Expected dates are 20240201 and 20240202 for i at 0 and 1.
            Assert.Equal("2024020" & (i + 1), act.SelectSingleNode("h:effectiveTime/h:low/@value", m).Value)
            Assert.Equal("CarePlan" & (i + 1), Referenced(plan, act, m))
        Next
        ' entries(2) is the first entry after the care plans, and its reference resolves in the
        ' same section's narrative.
        Assert.Equal("Appointment1", Referenced(plan, entries(2), m))
    End Sub

    <Fact>
    Public Sub NoEncounterDiagnosesOrCarePlans_GivePlaceholderRows()
        Dim d = Load(Build(empty:=True).OutputString())
        Dim m = Ns(d)

        Dim enc = Section(d, "ENCOUNTERS DIAGNOSIS")
        Assert.Equal("No Known Encounter Diagnoses", enc.SelectSingleNode("h:text/h:table/h:tbody/h:tr/h:td[1]", m).InnerText)
        Assert.Equal("NI", enc.SelectSingleNode("h:entry/h:act/h:entryRelationship/h:observation/h:value/@nullFlavor", m).Value)

        Dim plan = Section(d, "PLAN OF CARE")
        Assert.Equal("Care Plans", plan.SelectSingleNode("h:text/h:table[1]/h:caption", m).InnerText)
        ' Here the placeholder text sits in the second cell of the row, while for encounter
        ' diagnoses it is in the first.
        Assert.Equal("No Known Care Plans", plan.SelectSingleNode("h:text/h:table[1]/h:tbody/h:tr/h:td[2]", m).InnerText)
        Assert.Equal("NI", plan.SelectSingleNode("h:entry[1]/h:act/h:code/@nullFlavor", m).Value)
        ' Even with every list empty, the section keeps five entries; the first is the NI
        ' placeholder checked above.
        Assert.Equal(5, plan.SelectNodes("h:entry", m).Count)
    End Sub

End Class
