' Gathers a patient's provider, office, visit reasons, vital signs, procedures, immunizations,
' functional status and encounter diagnoses from the database, and turns each row into a CCDA
' structure added to lists held on the form. Every method builds a SQL string, reads it through
' dbHelper.ExecuteReader on gDBConnection1, and closes the reader after each query and again in
' Finally. The visit-based methods walk aVisitIds from the last index down to index zero. They
' keep only the first entry found for each key, so values from higher indices win. Errors are
' shown in a message box and are not rethrown, so a failure leaves the lists partly filled. None
' of the methods clear the lists they add to.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Runtime.InteropServices

Imports Melralin.Solutions.swdbhelper
Imports Melralin.Solutions.globals.swglobals


#End Region

Partial Public Class Options
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "Global Variables"


    'Document Sections

    'C83

#End Region

#Region "Methods"

#Region "Get Methods"


    ''' <summary>
    ''' Fills providerObj and adminPersonObj from the provider's row, and sets the office address
    ''' from the visit's case. It then builds one extra provider object for each id in
    ''' aPatientProviderIds, and each extra object reuses that office address.
    ''' </summary>
    Private Sub GetProviderInfo()
        Dim dr As SqlDataReader = Nothing

        ' ProviderId is reset before GetAdditionalProviders runs, and the first query reads
        ' whatever value ProviderId holds after that call.
        ProviderId = 0
        Try
            Call GetAdditionalProviders()

            Dim sSql As String = _
                "select p.first_name,p.last_name, " & _
                "p.license_no,p.npi, " & _
                "p.phone1 from providers p " & _
                "where p.provider_id=" & ProviderId.ToString


            ' If several rows come back, each one overwrites the same providerObj and
            ' adminPersonObj fields, so the last row read wins.
            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
            Do While dr.Read
                providerObj.ProviderID = sNullToEmpty(dr("npi"))
                providerObj.Name = sNullToEmpty(dr("first_name")) & " " & sNullToEmpty(dr("last_name"))
                ' A phone is copied only when its trimmed text is neither empty nor the literal
                ' placeholder tested here. Otherwise Phone1.Telephone keeps its previous value.
                If sNullToEmpty(dr("phone1")).Trim <> "" And sNullToEmpty(dr("phone1")).Trim <> "__________@" Then
                    providerObj.Phone1.Telephone = sNullToEmpty(dr("phone1"))
                End If
                adminPersonObj.Title = "Provider"
                adminPersonObj.FirstName = sNullToEmpty(dr("first_name"))
                adminPersonObj.LastName = sNullToEmpty(dr("last_name"))
            Loop
            dr.Close()


            ' The office comes from the visit's case, not from the provider, so it depends on
            ' Me.VisitId. This query must run before the loop below, because the extra providers
            ' copy the address set here.
            sSql = "select o.name, o.address1, o.address2, o.city, o.state, o.zip, o.phone1 from offices o, visits v, cases c  where v.case_id=c.case_id and c.office_id=o.office_id and v.visit_id=" & Me.VisitId.ToString
            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
            Do While dr.Read
                providerObj.Address.OrganizationName = sNullToEmpty(dr("name"))
                providerObj.Address.Street1 = sNullToEmpty(dr("address1"))
                providerObj.Address.Street2 = sNullToEmpty(dr("address2"))
                providerObj.Address.City = sNullToEmpty(dr("city"))
                providerObj.Address.State = sNullToEmpty(dr("state"))
                providerObj.Address.PostalCode = sNullToEmpty(dr("zip"))
            Loop
            dr.Close()


            'optional additional provider ids
            For Each additionalProviderId As Integer In aPatientProviderIds

                ' This is the same column list as the main provider query, run once for each id
                ' gathered for the patient.
                sSql = "select p.first_name,p.last_name, " & _
                   "p.license_no, p.npi, " & _
                   "p.phone1 from providers p " & _
                   "where p.provider_id=" & additionalProviderId.ToString

                dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
                Do While dr.Read
                    ' A new structure is made for each row, so every row read for an id adds its
                    ' own entry to aAdditionalProviders.
                    Dim additionalProviderObj As New CCDA.ProviderObjStruct
                    additionalProviderObj.ProviderID = sNullToEmpty(dr("npi"))
                    additionalProviderObj.Name = sNullToEmpty(dr("first_name")) & " " & sNullToEmpty(dr("last_name"))
                    If sNullToEmpty(dr("phone1")).Trim <> "" And sNullToEmpty(dr("phone1")).Trim <> "__________@" Then
                        additionalProviderObj.Phone1.Telephone = sNullToEmpty(dr("phone1"))
                    End If

                    ' Extra providers have no office lookup of their own. They take the address
                    ' already stored on providerObj, which is empty if the office query returned
                    ' no row.
                    additionalProviderObj.Address.OrganizationName = providerObj.Address.OrganizationName
                    additionalProviderObj.Address.Street1 = providerObj.Address.Street1
                    additionalProviderObj.Address.Street2 = providerObj.Address.Street2
                    additionalProviderObj.Address.City = providerObj.Address.City
                    additionalProviderObj.Address.State = providerObj.Address.State
                    additionalProviderObj.Address.PostalCode = providerObj.Address.PostalCode

                    aAdditionalProviders.Add(additionalProviderObj)
                Loop

                ' The reader is closed before the next id's query reuses dr. The Finally block's
                ' Close on an already closed reader does nothing.
                dr.Close()
            Next

        Catch ex As Exception
            ' Any failure ends the remaining work without rethrowing. Objects filled before the
            ' failure stay in place.
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds one visit-reason entry for each distinct image area across all visits in aVisitIds.
    ''' aIADs holds the image area ids already used, and it is local, so the dedup applies only
    ''' within this call.
    ''' </summary>
    Private Sub GetVisitReason()
        Dim aIADs As New ArrayList
        Dim sSql As String
        Dim dr As SqlDataReader = Nothing

        Try
            If aVisitIds.Count > 0 Then
                Dim i As Integer
                ' Walking from the last index to the first means that when two visits share an
                ' image area, the visit at the higher index supplies the reason.
                For i = aVisitIds.Count - 1 To 0 Step -1

                    Dim curVisitId As Integer = CInt(aVisitIds.Item(i))

                    sSql = "select i.image_areas_id, pc.severity, " & _
                    "pc.overall_comments, i.description " & _
                    "from patient_complaints pc,image_areas i, " & _
                    "visits v where v.visit_id = pc.visit_id " & _
                    "and pc.image_areas_id= i.image_areas_id " & _
                    "and pc.visit_id=" & curVisitId.ToString & _
                    " order by v.visit_date DESC"


                    dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
                    Do While dr.Read
                        ' The id is compared as returned by intNullToEmpty. If a null id maps to a
                        ' single value, only the first such row is kept.
                        If Not aIADs.Contains(intNullToEmpty(dr("image_areas_id"))) Then
                            Dim rsnObj As New CCDA.ReferralObjStruct
                            ' The reason is severity and description joined by a space, with
                            ' comments appended after a comma. For example, "Moderate", "Left
                            ' knee" and "worse at night" give "Moderate Left knee, worse at
                            ' night".
                            Dim sReason As String = sNullToEmpty(dr("severity")) & " " & sNullToEmpty(dr("description"))

                            If sNullToEmpty(dr("overall_comments")).Trim <> "" Then
                                sReason &= ", " & sNullToEmpty(dr("overall_comments"))
                            End If

                            rsnObj.Description = sReason
                            Me.aVisitReasons.Add(rsnObj)
                            aIADs.Add(intNullToEmpty(dr("image_areas_id")))
                        End If
                    Loop
                    dr.Close()
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps at most one height, weight, systolic, diastolic and BMI entry across all visits, keyed
    ''' by the names added to aVitalsAdded.
    ''' </summary>
    Private Sub GetVitalSigns()
        ' Each vital sign is checked on its own. One row can supply height while another visit's
        ' row supplies blood pressure.
        Dim sSql As String
        Dim aVitalsAdded As New ArrayList
        Dim dr As SqlDataReader = Nothing

        Try
            If aVisitIds.Count > 0 Then
                Dim i As Integer
                For i = aVisitIds.Count - 1 To 0 Step -1

                    Dim curVisitId As Integer = CInt(aVisitIds.Item(i))

                    sSql = "select v.visit_date, pv.vital_height_feet, " & _
                    "pv.vital_height_inches, pv.vital_weight, " & _
                    "pv.vital_bp_part1, pv.vital_bp_part2, pv.vital_bmi_score from phy_exam_vital_men_post " & _
                    "pv, visits v where pv.visit_id=v.visit_id " & _
                    "and v.visit_id=" & curVisitId.ToString & _
                    " order by v.visit_date DESC"

                    dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
                    Do While dr.Read
                        Dim dHeightInches As Double = 0

                        ' Column 1 is vital_height_feet. Only a null feet value skips height;
                        ' inches go through Val, which yields 0 for empty text.
                        If Not dr.IsDBNull(1) Then
                            If Not aVitalsAdded.Contains("Height") Then
                                Dim vsObj As New CCDA.VitalSignsObjStruct
                                vsObj.Description = "Height"
                                ' Height is feet times 12 plus inches, for example 5 and 7 give
                                ' 67. The "###.##" format prints 67 as "67", but a total of 0
                                ' prints as an empty string.
                                dHeightInches = CInt(sNullToEmpty(dr("vital_height_feet"))) * 12 + CInt(Val(sNullToEmpty(dr("vital_height_inches"))))
                                ' Because the sum is made of CInt parts, the result is always a
                                ' whole number and the decimal part of the format never shows.
                                vsObj.Value = dHeightInches.ToString("###.##")
                                vsObj.Unit = "in"
                                vsObj.ObervationDate = dtNullToUNK(dr("visit_date"))
                                vsObj.Code = "8302-2"
                                vsObj.CodeSystem = "LOINC"
                                aVitalSigns.Add(vsObj)
                                aVitalsAdded.Add("Height")
                            End If
                        End If

                        ' Column 3 is vital_weight. Unlike the blood pressure and BMI checks, this
                        ' one uses the null test rather than an empty-string test.
                        If Not dr.IsDBNull(3) Then
                            If Not aVitalsAdded.Contains("Weight") Then
                                Dim vsObj As New CCDA.VitalSignsObjStruct
                                vsObj.Description = "Patient Body Weight - Measured"
                                vsObj.Value = smallintNullToEmpty(dr("vital_weight"))
                                vsObj.Unit = "lbs"
                                vsObj.ObervationDate = dtNullToUNK(dr("visit_date"))
                                vsObj.Code = "3141-9"
                                vsObj.CodeSystem = "LOINC"
                                aVitalSigns.Add(vsObj)
                                aVitalsAdded.Add("Weight")
                            End If
                        End If

                        ' Systolic and diastolic are stored as separate columns and tracked under
                        ' separate keys, so they can come from different visits.
                        If sNullToEmpty(dr("vital_bp_part1")) <> "" Then
                            If Not aVitalsAdded.Contains("BP Systolic") Then
                                Dim vsObj As New CCDA.VitalSignsObjStruct
                                vsObj.Description = "BP Systolic"
                                vsObj.Value = sNullToEmpty(dr("vital_bp_part1"))
                                vsObj.Unit = "mm[Hg]"
                                vsObj.ObervationDate = dtNullToUNK(dr("visit_date"))
                                vsObj.Code = "8480-6"
                                vsObj.CodeSystem = "LOINC"
                                aVitalSigns.Add(vsObj)
                                aVitalsAdded.Add("BP Systolic")
                            End If

                        End If

                        If sNullToEmpty(dr("vital_bp_part2")) <> "" Then
                            If Not aVitalsAdded.Contains("BP Diastolic") Then
                                Dim vsObj As New CCDA.VitalSignsObjStruct
                                vsObj.Description = "BP Diastolic"
                                vsObj.Value = sNullToEmpty(dr("vital_bp_part2"))
                                vsObj.Unit = "mm[Hg]"
                                vsObj.ObervationDate = dtNullToUNK(dr("visit_date"))
                                vsObj.Code = "8462-4"
                                vsObj.CodeSystem = "LOINC"
                                aVitalSigns.Add(vsObj)
                                aVitalsAdded.Add("BP Diastolic")
                            End If
                        End If

                        If sNullToEmpty(dr("vital_bmi_score")) <> "" Then
                            If Not aVitalsAdded.Contains("BMI") Then
                                Dim vsObj As New CCDA.VitalSignsObjStruct
                                vsObj.Description = "Body Mass Index Calculated"
                                vsObj.Value = sNullToEmpty(dr("vital_bmi_score"))
                                ' The unit "1" marks BMI as a unitless ratio in the output.
                                vsObj.Unit = "1"
                                vsObj.ObervationDate = dtNullToUNK(dr("visit_date"))
                                vsObj.Code = "39156-5"
                                vsObj.CodeSystem = "LOINC"
                                aVitalSigns.Add(vsObj)
                                aVitalsAdded.Add("BMI")
                            End If
                        End If

                    Loop
                    dr.Close()
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        Debug.WriteLine("Vital Signs Complete!")
        Debug.WriteLine("Vital Signs Count:  " & aVitalSigns.Count.ToString)
    End Sub

    ''' <summary>
    ''' Collects distinct procedure charges for the visits in aVisitIds, limited to a date range.
    ''' Duplicates are detected by description text, so two codes with the same description give
    ''' only one entry.
    ''' </summary>
    Private Sub GetProcedures()
        Dim aProcedureDescriptions As New ArrayList
        Dim sSql As String
        Dim dr As SqlDataReader = Nothing

        Try
            If aVisitIds.Count > 0 Then
                Dim i As Integer
                For i = aVisitIds.Count - 1 To 0 Step -1
                    Dim curVisitId As Integer = CInt(aVisitIds.Item(i))

                    sSql = "select v.patient_id, v.visit_date, " & _
                    "cc.description, cc.cpt_code " & _
                    "from visits v, phys_exam_charges pED, " & _
                    "cpt_codes cc " & _
                    "where pED.visit_id = v.visit_id " & _
                    "And pED.cpt_code_id = cc.cpt_code_id " & _
                    "and v.visit_id=" & curVisitId.ToString

                    ' In portability mode the range comes from PortabilityStartDt and
                    ' PortabilityEndDt; otherwise it comes from the text of the two date combo
                    ' boxes. Single quotes are doubled so the values stay inside the SQL string
                    ' literals.
                    If bDataPortability = True Then
                        sSql = sSql & " " & ("AND v.visit_date BETWEEN '") & Replace(PortabilityStartDt, "'", "''") & ("' AND '") & Replace(PortabilityEndDt, "'", "''") & ("'")
                    Else
                        sSql = sSql & " " & ("AND v.visit_date BETWEEN '") & Replace(cmbFromDt.Text, "'", "''") & ("' AND '") & Replace(cmbToDt.Text, "'", "''") & ("'")
                    End If
                    sSql = sSql & " order by v.visit_date DESC"

                    dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
                    Do While dr.Read
                        ' Columns 2 and 3 are the description and cpt_code. A row missing either
                        ' one is skipped and does not enter the dedup list.
                        If dr.IsDBNull(2) Or dr.IsDBNull(3) Then
                            'do nothing     
                        Else
                            If Not aProcedureDescriptions.Contains(sNullToEmpty(dr("description"))) Then
                                Dim pObj As New CCDA.ProcedureObjStruct
                                pObj.Description = sNullToEmpty(dr("description"))
                                pObj.StartDate = dtNullToUNK(dr("visit_date"))
                                pObj.Code = sNullToEmpty(dr("cpt_code"))
                                ' The code's length picks the code system. Codes of eight or more
                                ' characters are labelled SNOMED CT, while shorter ones such as
                                ' "99213" (five characters) are labelled CPT and also get
                                ' CodeSystemVersion "4".
                                If sNullToEmpty(dr("cpt_code")).Length >= 8 Then
                                    pObj.CodeSystemName = "SNOMED CT"
                                    pObj.CodeSystem = "2.16.840.1.113883.6.96"
                                Else
                                    pObj.CodeSystemName = "CPT"
                                    pObj.CodeSystem = "2.16.840.1.113883.6.12"
                                    pObj.CodeSystemVersion = "4"
                                End If

                                aProcedures.Add(pObj)
                                aProcedureDescriptions.Add(sNullToEmpty(dr("description")))
                            End If
                        End If
                    Loop
                    dr.Close()
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        Debug.WriteLine("Procedures Complete!")
        Debug.WriteLine("Procedures Count:  " & aProcedures.Count.ToString)

    End Sub

    ''' <summary>
    ''' Loads all vaccinations for Me.PatientId, regardless of visit or date range. It attaches
    ''' refusal text and code when a matching refusal row exists.
    ''' </summary>
    Private Sub GetImmunizations()
        Dim sSql As String
        Dim dr As SqlDataReader = Nothing
        Try
            ' The *= operator is the legacy SQL Server outer join. Vaccinations with no refusal
            ' match still return, with nulls in the refusal columns 3 and 6.
            sSql = "SELECT vc.full_name, vc.cvx_code, pv.start_dt, rc.description, pv.injection_amount, pv.injection_units_type, rc.code_value, pv.completion_status FROM patient_vaccinations pv, vaccine_codes vc, refusal_codeset_nip002 rc WHERE pv.vaccine_id=vc.vaccine_id and pv.refusal_codeset_id*=rc.refusal_codeset_nip002_id and pv.patient_id=" & Me.PatientId.ToString
            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
            Do While dr.Read
                ' Columns 0 and 1 are the vaccine name and CVX code. Both must be present for a
                ' row to be used.
                If dr.IsDBNull(0) Or dr.IsDBNull(1) Then
                    'do nothing    
                Else
                    Dim imObj As New CCDA.ImmunizationObjStruct
                    imObj.VaccineName = sNullToEmpty(dr("full_name"))
                    imObj.Code = sNullToEmpty(dr("cvx_code"))
                    ' One-character CVX codes get a leading zero, so "8" becomes "08". Longer
                    ' codes pass through unchanged.
                    If imObj.Code.Length = 1 Then
                        imObj.Code = "0" & imObj.Code
                    End If
                    imObj.CodeSystem = "2.16.840.1.113883.12.292"
                    imObj.CodeSystemName = "CVX"
                    imObj.VaccineDate = dtNullToUNK(dr("start_dt"))
                    imObj.VaccineStatus = sNullToEmpty(dr("completion_status"))
                    ' A missing amount or unit becomes the literal "UNK" rather than an empty
                    ' string, so the output always carries a dose value and unit.
                    If dr.IsDBNull(4) = False Then
                        imObj.DoseValue = sNullToEmpty(dr("injection_amount"))
                    Else
                        imObj.DoseValue = "UNK"
                    End If

                    If dr.IsDBNull(5) = False Then
                        imObj.DoseUnit = sNullToEmpty(dr("injection_units_type"))
                    Else
                        imObj.DoseUnit = "UNK"
                    End If

                    ' The refusal fields are left unset when the outer join found no refusal, so
                    ' they keep the structure's default value.
                    If dr.IsDBNull(3) = False Then
                        imObj.RefusalDescription = sNullToEmpty(dr("description"))
                    End If
                    If dr.IsDBNull(6) = False Then
                        imObj.RefusalCode = sNullToEmpty(dr("code_value"))
                    End If

                    aImmunizations.Add(imObj)

                End If
            Loop
            dr.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then dr.Close()

        End Try
        Debug.WriteLine("Immunizations Complete!")
        Debug.WriteLine("Immunizations Count:  " & aImmunizations.Count.ToString)

    End Sub

    ''' <summary>
    ''' Reads the patient's active FUNCTION care rows into aFunctionalCognitiveStatus. Every entry
    ''' is marked as not cognitive, so any cognitive entries in that list must come from other code.
    ''' </summary>
    Private Sub GetFunctionStatus()
        Dim sSql As String
        Dim dr As SqlDataReader = Nothing
        Try
            sSql = "select a.description, a.snomed_ct_id, a.status, a.care_type, a.start_dt from patient_care_additional a where " & _
                " a.care_type= 'FUNCTION' " & _
                " and a.status='Active'" & _
                " and a.patient_id=" & Me.PatientId.ToString


            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
            Do While dr.Read
                ' Column 0 is the description and column 1 the SNOMED id. Rows lacking either one
                ' are dropped.
                If dr.IsDBNull(0) Or dr.IsDBNull(1) Then
                    'do nothing    
                Else
                    Dim fObj As New CCDA.FunctionalStatusObjStruct
                    fObj.Description = sNullToEmpty(dr("description"))
                    fObj.StartDate = dtNullToUNK(dr("start_dt"))
                    ' The id is read with bigintNullToEmpty, since SNOMED ids can exceed the
                    ' Integer range.
                    fObj.Code = bigintNullToEmpty(dr("snomed_ct_id"))
                    ' The code system here is the text "SNOMED-CT", while the encounter and
                    ' procedure methods use an OID string, so the output may need to handle both
                    ' forms.
                    fObj.CodeSystem = "SNOMED-CT"
                    fObj.Status = sNullToEmpty(dr("status"))
                    fObj.IsCognitive = False
                    aFunctionalCognitiveStatus.Add(fObj)
                End If
            Loop
            dr.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then dr.Close()

        End Try
        Debug.WriteLine("Functional Status Complete!")
        Debug.WriteLine("Functional Status Count:  " & aFunctionalCognitiveStatus.Count.ToString)
    End Sub

    ''' <summary>
    ''' Loads diagnoses for the current VisitId and PatientId only, not the full aVisitIds list. The
    ''' join on v.visit_date=pED.onset_dt keeps only diagnoses whose onset date matches the visit
    ''' date.
    ''' </summary>
    Private Sub GetEncounterDiagnosis()
        Dim sSql As String
        Dim dr As SqlDataReader = Nothing
        Try
            sSql = "SELECT v.patient_id, pED.onset_dt, dc.description, dc.code, dc.is_icd10, pED.snomed_ct_id " & _
                "FROM visits v, phys_exam_diagnosis pED, diagnostic_codes dC " & _
                "WHERE pED.visit_id = v.visit_id And pED.diagnostic_id = dC.diagnostic_id " & _
              "And v.patient_id = " & Me.PatientId.ToString & " and v.visit_id=" & VisitId.ToString & " and v.visit_date=pED.onset_dt order by v.visit_date DESC"
            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
            Do While dr.Read
                ' The skip tests dc.description, dc.code and pED.snomed_ct_id, the code written
                ' out.
                If dr.IsDBNull(2) Or dr.IsDBNull(3) Or dr.IsDBNull(5) Then
                    'do nothing    
                Else
                    Dim eObj As New CCDA.EncounterDiagnosisObjStruct
                    eObj.Description = sNullToEmpty(dr("description"))
                    eObj.StartDate = dtNullToUNK(dr("onset_dt"))
                    ' The SNOMED id is turned into text for Code, and every entry is given the
                    ' fixed status "Active" whatever the source row holds.
                    eObj.Code = bigintNullToEmpty(dr("snomed_ct_id")).ToString
                    eObj.CodeSystem = "2.16.840.1.113883.6.96"
                    eObj.CodeSystemName = "SNOMED-CT"
                    eObj.Status = "Active"
                    aEncounterDiagnosis.Add(eObj)
                End If
            Loop
            dr.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try

        ' These debug lines run even after a caught exception, so the count shows how many entries
        ' were added before any failure.
        Debug.WriteLine("Encounter Diagnosis Complete!")
        Debug.WriteLine("Encounter Diagnosis Count:  " & aEncounterDiagnosis.Count.ToString)

    End Sub

#End Region


#End Region

End Class
