' Builds the plan-of-care sections of a CCDA export by querying the database and appending one
' CCDA struct per qualifying row to the form's shared lists (aCarePlans, aReferrals,
' aInstructions, aFutureScheduledAppointments, aFutureScheduledTests, aDiagnosticTestsPending,
' aPatientProviderIds). GetAdditionalProviders also resolves ProviderId and OfficeId from the
' visit and case. Every date-filtered query takes its window from
' PortabilityStartDt/PortabilityEndDt when bDataPortability is set, and from the text of
' cmbFromDt/cmbToDt otherwise, passed as SQL parameters. Patient, visit and case ids are
' concatenated into the SQL text instead. None of the methods clears its list first, and any
' exception is shown in a message box, keeping the rows already added.
Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.globals
Imports System.Data.SqlClient
Imports Melralin.Solutions.swdbhelper

Partial Public Class Options
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "Global Variables"

    ' CCDA Data portability.
#End Region

#Region "Data Access"
    ''' <summary>
    ''' Runs three queries in a fixed order: visit treatments, then the case, then the care team.
    ''' The case query relies on the first one having already run, because it only supplies
    ''' ProviderId when the visit gave none.
    ''' </summary>
    Private Sub GetAdditionalProviders()

        ' Initialised to Nothing so the Finally block can tell whether any reader was ever opened.
        Dim sReader As SqlDataReader = Nothing
        Dim sSQL As String
        Dim sFromDt As String
        Dim sToDt As String
        Try

            sSQL = "select treating_provider_id from phys_exam_daily_treatments where visit_id=" + VisitId.ToString
            sReader = dbHelper.ExecuteReader(swGlobals.gDBConnection1, CommandType.Text, sSQL)
            While sReader.Read
                If Not sReader.IsDBNull(0) Then
                    ' Overwritten on every non-null row, so the last treating provider returned
                    ' wins. For example, rows 12 then 15 leave ProviderId = 15.
                    ProviderId = intNullToEmpty(sReader("treating_provider_id"))
                End If ' if not sReader.IsDBNull(0) then 
            End While

            ' The reader is closed before sReader is reassigned, so only one reader is open on the
            ' shared connection at a time.
            sReader.Close()

            sSQL = "select c.provider_id, c.office_id from cases c where c.case_id=" + CaseId.ToString
            sReader = dbHelper.ExecuteReader(swGlobals.gDBConnection1, CommandType.Text, sSQL)
            While sReader.Read
                ' The case's provider is a fallback only. If the visit query left ProviderId at 15
                ' it stays 15; if it is still 0 the case's provider_id is used. A nonzero value
                ' set before this method was called also blocks the fallback.
                If ProviderId = 0 Then
                    If Not sReader.IsDBNull(0) Then
                        ProviderId = intNullToEmpty(sReader("provider_id"))
                    End If
                End If
                ' OfficeId is taken from the case row whether or not the provider fallback
                ' applied.
                OfficeId = intNullToEmpty(sReader("office_id"))
            End While

            sReader.Close()

            ' Both branches build the same SQL text. They differ only in where the date bounds
            ' come from: the portability range or the two combo boxes.
            If bDataPortability Then
                sSQL = "select a.provider_id, a.care_type from patient_care_additional a where  " & _
                    "a.start_dt BETWEEN @FromDt AND @ToDt" & _
                 " and a.care_type='CARETEAM' and a.patient_id=" + PatientId.ToString
                sFromDt = PortabilityStartDt
                sToDt = PortabilityEndDt
            Else
                sSQL = "select a.provider_id, a.care_type from patient_care_additional a where  " & _
                    "a.start_dt BETWEEN @FromDt AND @ToDt" & _
                " and a.care_type='CARETEAM' and a.patient_id=" + PatientId.ToString
                sFromDt = cmbFromDt.Text
                sToDt = cmbToDt.Text
            End If
            sReader = dbHelper.ExecuteReader(swGlobals.gDBConnection1, CommandType.Text, sSQL, _
                New SqlParameter("@FromDt", If(sFromDt, "")), New SqlParameter("@ToDt", If(sToDt, "")))
            While sReader.Read
                ' Provider ids are appended as read, so a provider listed twice on the care team
                ' appears twice in the list.
                aPatientProviderIds.Add(intNullToEmpty(sReader("provider_id")))
            End While
            sReader.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            ' Reached on both success and failure. Closing a SqlDataReader that is already closed
            ' is harmless, so the earlier Close calls do not conflict with this one.
            If Not sReader Is Nothing Then
                sReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Collects active CAREPLAN rows whose start_dt lies inside the date window into aCarePlans,
    ''' each coded as SNOMED CT.
    ''' </summary>
    Private Sub GetCarePlans()
        Dim objCarePlan As CCDA.CarePlanObjStruct

        Dim sReader As SqlDataReader = Nothing
        Dim sSQL As String
        Dim sFromDt As String
        Dim sToDt As String
        Try
            If bDataPortability Then
                sSQL = "select a.goal, a.description, a.snomed_ct_id, a.status, a.care_type, a.start_dt from patient_care_additional a where  " & _
                    "a.start_dt BETWEEN @FromDt AND @ToDt" & _
                    " and a.care_type= 'CAREPLAN' and a.status='Active' and a.patient_id=" + PatientId.ToString
                sFromDt = PortabilityStartDt
                sToDt = PortabilityEndDt
            Else
                sSQL = "select a.goal, a.description, a.snomed_ct_id, a.status, a.care_type, a.start_dt from patient_care_additional a where  " & _
                   "a.start_dt BETWEEN @FromDt AND @ToDt" & _
                   " and a.care_type= 'CAREPLAN' and a.status='Active' and a.patient_id=" + PatientId.ToString
                sFromDt = cmbFromDt.Text
                sToDt = cmbToDt.Text

            End If
            sReader = dbHelper.ExecuteReader(swGlobals.gDBConnection1, CommandType.Text, sSQL, _
                New SqlParameter("@FromDt", If(sFromDt, "")), New SqlParameter("@ToDt", If(sToDt, "")))
            While sReader.Read
                ' Column 0 is goal and column 2 is snomed_ct_id. A row missing either is skipped
                ' because it has nothing to describe or no code to emit.
                If sReader.IsDBNull(0) Or sReader.IsDBNull(2) Then
                    'No description or no code systems
                Else
                    objCarePlan = New CCDA.CarePlanObjStruct
                    ' The goal column becomes the plan's Description, while the description column
                    ' becomes its Instructions.
                    objCarePlan.Description = sNullToEmpty(sReader("goal"))
                    objCarePlan.StartDate = dtNullToUNK(sReader("start_dt"))
                    ' snomed_ct_id is read as a big integer and converted to text, since Code
                    ' holds a string.
                    objCarePlan.Code = CStr(bigintNullToEmpty(sReader("snomed_ct_id")))
                    objCarePlan.CodeSystem = "SNOMED CT"
                    objCarePlan.Instructions = sNullToEmpty(sReader("description"))
                    aCarePlans.Add(objCarePlan)
                End If
            End While
            sReader.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not sReader Is Nothing Then
                sReader.Close()
            End If
        End Try
        Debug.WriteLine("Care Plans Complete!")
        Debug.WriteLine("Care Plans Count:  " & aCarePlans.Count.ToString)
    End Sub

    ''' <summary>
    ''' Collects REFERRAL rows into aReferrals. Each referral's target is joined from the patient
    ''' table through referral_patient_id, and its name, address and phone are copied into the
    ''' struct.
    ''' </summary>
    Private Sub GetReferrals()
        Dim objReferral As CCDA.ReferralObjStruct

        Dim sReader As SqlDataReader = Nothing
        Dim sSQL As String
        Dim sFromDt As String
        Try
            If bDataPortability Then
                ' Only a lower date bound applies here (start_dt >= from date), so referrals after
                ' the window's end are still included. Rows with a null status count as active.
                sSQL = "select a.goal, a.description, a.start_dt, p.first_name, p.last_name, p.address_1, p.address_2, p.city, p.state, p.phone_1, " & _
                "p.title, p.zip  from patient_care_additional a, patient p where  " & _
                "a.start_dt >= @FromDt" & _
                " and a.care_type= 'REFERRAL' and a.patient_id=" + PatientId.ToString & _
                "  and (a.status='Active' or a.status is null) " & _
                "and a.referral_patient_id=p.patient_id"
                sFromDt = PortabilityStartDt
            Else
                sSQL = "select a.goal, a.description, a.start_dt, p.first_name, p.last_name, p.address_1, p.address_2, p.city, p.state, p.phone_1, " & _
                "p.title, p.zip  from patient_care_additional a, patient p where  " & _
                "a.start_dt >= @FromDt" & _
                " and a.care_type= 'REFERRAL' and a.patient_id=" + PatientId.ToString & _
                "  and (a.status='Active' or a.status is null) " & _
                "and a.referral_patient_id=p.patient_id"
                sFromDt = cmbFromDt.Text

            End If

            sReader = dbHelper.ExecuteReader(swGlobals.gDBConnection1, CommandType.Text, sSQL, _
                New SqlParameter("@FromDt", If(sFromDt, "")))
            While sReader.Read
                Dim DescriptionString As String = ""
                Dim ProviderNameString As String = ""
                ' The title is prefixed only when present, so a missing title yields "First Last"
                ' without a leading space.
                If sNullToEmpty(sReader("title")) <> "" Then
                    ProviderNameString = sNullToEmpty(sReader("title")) & " " & sNullToEmpty(sReader("first_name")) & " " & sNullToEmpty(sReader("last_name"))
                Else
                    ProviderNameString = sNullToEmpty(sReader("first_name")) & " " & sNullToEmpty(sReader("last_name"))
                End If


                ' address_1 is added without a separator, so it must stay the first part. If
                ' address_1 is empty but city is set, the description starts with ", ".
                If sNullToEmpty(sReader("address_1")) <> "" Then
                    DescriptionString = DescriptionString & sNullToEmpty(sReader("address_1"))
                End If
                If sNullToEmpty(sReader("address_2")) <> "" Then
                    DescriptionString = DescriptionString & ", " & sNullToEmpty(sReader("address_2"))
                End If
                If sNullToEmpty(sReader("city")) <> "" Then
                    DescriptionString = DescriptionString & ", " & sNullToEmpty(sReader("city"))
                End If
                If sNullToEmpty(sReader("state")) <> "" Then
                    DescriptionString = DescriptionString & ", " & sNullToEmpty(sReader("state"))
                End If
                ' The zip is joined with a space, not a comma, so it follows the state. For
                ' example, address_1 "10 Elm St", city "Springfield", state "IL", zip "62701"
                ' gives "10 Elm St, Springfield, IL 62701".
                If sNullToEmpty(sReader("zip")) <> "" Then
                    DescriptionString = DescriptionString & " " & sNullToEmpty(sReader("zip"))
                End If
                ' A phone that is blank or equals the literal "__________@" after trimming is
                ' treated as absent. The untrimmed value is the one appended.
                If sNullToEmpty(sReader("phone_1")).Trim <> "" And sNullToEmpty(sReader("phone_1")).Trim <> "__________@" Then
                    DescriptionString = DescriptionString & ", " & sNullToEmpty(sReader("phone_1"))
                End If
                If sNullToEmpty(sReader("description")) <> "" Then
                    DescriptionString = DescriptionString & ", " & sNullToEmpty(sReader("description"))
                End If

                objReferral = New CCDA.ReferralObjStruct
                objReferral.ProviderName = ProviderNameString
                ' The date is converted to a string here, unlike the other sections, which store
                ' dtNullToUNK results.
                objReferral.StartDate = CStr(dtNullToEmpty(sReader("start_dt")))
                objReferral.Street1 = sNullToEmpty(sReader("address_1"))
                objReferral.Street2 = sNullToEmpty(sReader("address_2"))
                objReferral.City = sNullToEmpty(sReader("city"))
                objReferral.State = sNullToEmpty(sReader("state"))
                objReferral.Zip = sNullToEmpty(sReader("zip"))
                objReferral.Telephone = sNullToEmpty(sReader("phone_1"))
                ' The combined string repeats the separate address fields above, plus the
                ' referral's description at the end.
                objReferral.Description = DescriptionString

                aReferrals.Add(objReferral)
            End While
            sReader.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not sReader Is Nothing Then
                sReader.Close()
            End If
        End Try
        Debug.WriteLine("Referrals Complete!")
        Debug.WriteLine("Referrals Count:  " & aReferrals.Count.ToString)
    End Sub
    ''' <summary>
    ''' Collects every active INSTRUCT row for the patient into aInstructions, with no date filter.
    ''' </summary>
    Private Sub GetInstructions()
        Dim objInstruction As CCDA.InstructionObjStruct

        Dim sReader As SqlDataReader = Nothing
        Dim sSQL As String
        Try
            sSQL = "select a.goal, a.description, a.start_dt from patient_care_additional a where  " & _
                "a.care_type= 'INSTRUCT' and a.status='Active' and a.patient_id=" + PatientId.ToString
            sReader = dbHelper.ExecuteReader(swGlobals.gDBConnection1, CommandType.Text, sSQL)
            ' Each row becomes an entry even when its description is null. Only the description
            ' column is used, although goal and start_dt are also selected.
            While sReader.Read
                objInstruction = New CCDA.InstructionObjStruct
                objInstruction.Description = sNullToEmpty(sReader("description"))
                aInstructions.Add(objInstruction)
            End While
            sReader.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not sReader Is Nothing Then
                sReader.Close()
            End If
        End Try
        Debug.WriteLine("Instructions Complete!")
        Debug.WriteLine("Instructions Count:  " & aInstructions.Count.ToString)
    End Sub

    ''' <summary>
    ''' Collects FUTURE rows dated strictly after the from date into aFutureScheduledAppointments.
    ''' Each entry carries the provider's name and the office's contact details.
    ''' </summary>
    Private Sub GetFutureScheduledAppointments()
        Dim objFutureAppointment As CCDA.FutureAppointmentObjStruct
        Dim DetailsString As String = ""
        Dim sReader As SqlDataReader = Nothing
        Dim sSQL As String
        Dim sFromDt As String
        Try

            If bDataPortability Then
                ' These are inner joins to providers and offices, so an appointment without a
                ' matching provider_id or office_id is not returned.
                sSQL = "select a.description, a.start_dt, p.first_name, p.last_name, o.name, o.address1, " & _
                    "o.address2, o.city, o.state, o.zip, o.phone1 from patient_care_additional a, " & _
                    "providers p, offices o where  a.start_dt > @FromDt" & _
                    " and a.care_type= 'FUTURE' and p.provider_id=a.provider_id and a.office_id=o.office_id" & _
                     " and a.patient_id=" + PatientId.ToString
                sFromDt = PortabilityStartDt
            Else
                sSQL = "select a.description, a.start_dt, p.first_name, p.last_name, o.name, o.address1, " & _
                    "o.address2, o.city, o.state, o.zip, o.phone1 from patient_care_additional a, " & _
                    "providers p, offices o where  a.start_dt > @FromDt" & _
                    " and a.care_type= 'FUTURE' and p.provider_id=a.provider_id and a.office_id=o.office_id" & _
                     " and a.patient_id=" + PatientId.ToString
                sFromDt = cmbFromDt.Text

            End If
            sReader = dbHelper.ExecuteReader(swGlobals.gDBConnection1, CommandType.Text, sSQL, _
                New SqlParameter("@FromDt", If(sFromDt, "")))
            While sReader.Read
                objFutureAppointment = New CCDA.FutureAppointmentObjStruct
                ' Reassigned at the start of every row, so details never carry over from the
                ' previous appointment even though the variable is declared outside the loop.
                DetailsString = sNullToEmpty(sReader("first_name")) & " " & sNullToEmpty(sReader("last_name"))
                ' The office phone uses the same blank and "__________@" exclusion as referrals.
                ' It is placed right after the provider name, ahead of the address.
                If sNullToEmpty(sReader("phone1")).Trim <> "" And sNullToEmpty(sReader("phone1")).Trim <> "__________@" Then
                    DetailsString = DetailsString & ", " & sNullToEmpty(sReader("phone1"))
                End If
                If sNullToEmpty(sReader("address1")) <> "" Then
                    DetailsString = DetailsString & ", " & sNullToEmpty(sReader("address1"))
                End If
                If sNullToEmpty(sReader("address2")) <> "" Then
                    DetailsString = DetailsString & ", " & sNullToEmpty(sReader("address2"))
                End If
                If sNullToEmpty(sReader("city")) <> "" Then
                    DetailsString = DetailsString & ", " & sNullToEmpty(sReader("city"))
                End If
                If sNullToEmpty(sReader("state")) <> "" Then
                    DetailsString = DetailsString & ", " & sNullToEmpty(sReader("state"))
                End If
                If sNullToEmpty(sReader("zip")) <> "" Then
                    DetailsString = DetailsString & " " & sNullToEmpty(sReader("zip"))
                End If
                If sNullToEmpty(sReader("description")) <> "" Then
                    objFutureAppointment.Description = sNullToEmpty(sReader("description"))
                Else
                    ' A fixed label stands in when the appointment has no description, so
                    ' Description is never empty.
                    objFutureAppointment.Description = "Future Appointment"
                End If
                objFutureAppointment.Details = DetailsString
                objFutureAppointment.StartDate = dtNullToUNK(sReader("start_dt"))
                aFutureScheduledAppointments.Add(objFutureAppointment)
            End While
            sReader.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not sReader Is Nothing Then
                sReader.Close()
            End If
        End Try
        Debug.WriteLine("Future Scheduled Appointments Complete!")
        Debug.WriteLine("Future Scheduled Appointments Count:  " & aFutureScheduledAppointments.Count.ToString)

    End Sub

    ''' <summary>
    ''' Collects pending orders whose test_dt falls after the window's end date into
    ''' aFutureScheduledTests, with one entry per order-detail line joined through
    ''' patient_orders_detail.
    ''' </summary>
    Private Sub GetFutureScheduledTests()
        Dim sReader As SqlDataReader = Nothing
        Dim sSQL As String
        Dim sToDt As String
        ' patient_orders_detail
        Try


            sSQL = "select o.description, po.order_type, po.test_dt, o.coding_system, o.code from patient_orders po, " & _
                   "patient_orders_detail pd, orders o "
            If bDataPortability Then
                ' The strict ">" is the exact complement of the "<=" used by
                ' GetDiagnosticTestsPending. A pending order with a non-null test_dt therefore
                ' lands in exactly one of the two lists, while a null test_dt matches neither
                ' comparison.
                sSQL = sSQL & "where po.test_dt>@ToDt" & _
                   " and po.patient_order_id=pd.patient_order_id and pd.order_id=o.order_id" & _
                   " and po.status='Pending' and po.patient_id=" + PatientId.ToString
                sToDt = PortabilityEndDt
            Else
                sSQL = sSQL & "where po.test_dt>@ToDt" & _
                   " and po.patient_order_id=pd.patient_order_id and pd.order_id=o.order_id" & _
                   " and po.status='Pending' and po.patient_id=" + PatientId.ToString
                sToDt = cmbToDt.Text

            End If
            sReader = dbHelper.ExecuteReader(swGlobals.gDBConnection1, CommandType.Text, sSQL, _
                New SqlParameter("@ToDt", If(sToDt, "")))
            While sReader.Read
                ' Columns 0, 3 and 4 are description, coding_system and code. A test missing any
                ' of them is skipped.
                If sReader.IsDBNull(0) Or sReader.IsDBNull(3) Or sReader.IsDBNull(4) Then
                    'No description and or no code system and or no code
                Else
                    Dim oneTest As New CCDA.FutureTestObjStruct
                    oneTest.Description = sNullToEmpty(sReader("description"))
                    oneTest.CodeSystemName = sNullToEmpty(sReader("coding_system"))
                    ' Maps the coding system name to its HL7 OID: CPT, SNOMED CT or LOINC. Any
                    ' other name leaves CodeSystem unassigned here, while CodeSystemName keeps the
                    ' raw name.
                    If sNullToEmpty(sReader("coding_system")) = "CPT" Then
                        oneTest.CodeSystem = "2.16.840.1.113883.6.12"
                    ElseIf sNullToEmpty(sReader("coding_system")) = "SNOMED" Then
                        oneTest.CodeSystem = "2.16.840.1.113883.6.96"
                    ElseIf sNullToEmpty(sReader("coding_system")) = "LOINC" Then
                        oneTest.CodeSystem = "2.16.840.1.113883.6.1"
                    End If
                    oneTest.TestCode = sNullToEmpty(sReader("code"))
                    oneTest.StartDate = dtNullToUNK(sReader("test_dt"))
                    aFutureScheduledTests.Add(oneTest)
                End If
            End While
            sReader.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not sReader Is Nothing Then
                sReader.Close()
            End If
        End Try
        Debug.WriteLine("Future Scheduled Test Complete!")
        Debug.WriteLine("Future Scheduled Test Count:  " & aFutureScheduledTests.Count.ToString)
    End Sub

    ''' <summary>
    ''' Collects pending orders with test_dt on or before the window's end into
    ''' aDiagnosticTestsPending. There is no lower bound, so older pending orders are included too.
    ''' </summary>
    Private Sub GetDiagnosticTestsPending()
        Dim sReader As SqlDataReader = Nothing
        Dim sSQL As String
        Dim sToDt As String
        Try


            sSQL = "select o.description, po.order_type, po.test_dt, o.coding_system, o.code from patient_orders po, " & _
                   "patient_orders_detail pd, orders o "
            If bDataPortability Then
                sSQL = sSQL & "where po.test_dt <=@ToDt" & _
                 " and po.patient_order_id=pd.patient_order_id and pd.order_id=o.order_id" & _
                 " and po.status='Pending' and po.patient_id=" + PatientId.ToString
                sToDt = PortabilityEndDt
            Else
                sSQL = sSQL & "where po.test_dt <=@ToDt" & _
                 " and po.patient_order_id=pd.patient_order_id and pd.order_id=o.order_id" & _
                 " and po.status='Pending' and po.patient_id=" + PatientId.ToString
                sToDt = cmbToDt.Text

            End If
            sReader = dbHelper.ExecuteReader(swGlobals.gDBConnection1, CommandType.Text, sSQL, _
                New SqlParameter("@ToDt", If(sToDt, "")))
            While sReader.Read
                ' Uses the same null rule as future tests: description, coding system and code
                ' must all be present.
                If sReader.IsDBNull(0) Or sReader.IsDBNull(3) Or sReader.IsDBNull(4) Then
                    'No description and or no code system and or no code
                Else
                    Dim oneTest As New CCDA.DiagnosticTestPendingObjStruct
                    oneTest.Description = sNullToEmpty(sReader("description"))
                    oneTest.CodeSystemName = sNullToEmpty(sReader("coding_system"))
                    ' Uses the same OID mapping as future tests, except that an unrecognised
                    ' coding system is stored as "UNK" instead of being left unassigned.
                    If sNullToEmpty(sReader("coding_system")) = "CPT" Then
                        oneTest.CodeSystem = "2.16.840.1.113883.6.12"
                    ElseIf sNullToEmpty(sReader("coding_system")) = "SNOMED" Then
                        oneTest.CodeSystem = "2.16.840.1.113883.6.96"
                    ElseIf sNullToEmpty(sReader("coding_system")) = "LOINC" Then
                        oneTest.CodeSystem = "2.16.840.1.113883.6.1"
                    Else
                        oneTest.CodeSystem = "UNK"
                    End If
                    oneTest.TestCode = sNullToEmpty(sReader("code"))
                    ' The order's test date becomes the entry's start date and is passed through
                    ' dtNullToUNK.
                    oneTest.StartDate = dtNullToUNK(sReader("test_dt"))
                    aDiagnosticTestsPending.Add(oneTest)
                End If
            End While
            sReader.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not sReader Is Nothing Then
                sReader.Close()
            End If
        End Try
        Debug.WriteLine("Diagnostic Tests Pending Complete!")
        Debug.WriteLine("Diagnostic Tests Pending Count:  " & aDiagnosticTestsPending.Count.ToString)
    End Sub
#End Region

End Class
