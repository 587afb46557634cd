' Loads one patient's clinical and demographic records from SQL Server tables into the collections
' and patient object this class shares: aMedications, aAllergies, aLabResults, aSocialHistory and
' patientObj. Each method builds a SQL string around PatientId (VisitId for social history), opens
' a reader on gDBConnection1 through dbHelper, skips rows missing key columns, and maps each
' remaining row into a struct, writing "UNK" where dates, doses or strengths are missing.
' PatientId, VisitId and the date range must be set before these run, and the target collections
' must already exist. The methods only add to the collections; nothing here clears them, so a
' repeat call adds the same rows again. A failure shows the full exception in a message box and
' keeps whatever rows were added before it.
Imports System.Data.SqlTypes
Imports System.Xml.Xsl
Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.swdbhelper

Imports CCDA
Partial Public Class Options
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Adds one MedObjStruct per active medication of the patient, leaving out the 'No Known
    ''' Medications' row.
    ''' </summary>
    Private Sub GetMedications()
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            Dim strSQL As String

            strSQL = "SELECT p_meds.medication, p_meds.dose, p_meds.route, p_meds.frequency, p_meds.form, p_meds.rxnorm_id," + _
                                " p_meds.generic_name, p_meds.effective_dt, p_meds.closed_dt, p_meds.status," + _
                                " p_meds.strength_value, p_meds.strength_unit, p_meds.dose_unit, p_meds.quantity, p_meds.quantity_unit, p_meds.ndc_code, p_meds.patient_notes" + _
                                " FROM patient_medications p_meds" + _
                                " WHERE p_meds.patient_id =  " & PatientId.ToString() & " and p_meds.medication<>'No Known Medications' and p_meds.status='Active' "

            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

            Do While dr.Read()
                ' Ordinal 5 is rxnorm_id and 6 is generic_name, so a medication without an RxNorm
                ' id or a generic name is never added.
                If dr.IsDBNull(5) Or dr.IsDBNull(6) Then
                    Continue Do
                End If
                Dim bDoseFlag As Boolean = False
                Dim bStrengthFlag As Boolean = False
                Dim medObj As New MedObjStruct
                medObj.Rxcui = sNullToEmpty(dr("rxnorm_id"))
                medObj.Product = "Medication"
                medObj.GenericName = sNullToEmpty(dr("generic_name"))
                medObj.BrandName = sNullToEmpty(dr("medication"))

                ' Strength is combined only when both parts exist, for example value "10" and unit
                ' "mg" give "10 mg". Value "10" with an empty unit leaves StrengthValue "10" but
                ' sets StrengthUnit and Strength to "UNK".
                If sNullToEmpty(dr("strength_value")) <> "" Then
                    medObj.StrengthValue = sNullToEmpty(dr("strength_value"))
                Else
                    medObj.StrengthValue = "UNK"
                    bStrengthFlag = True
                End If

                If sNullToEmpty(dr("strength_unit")) <> "" Then
                    medObj.StrengthUnit = sNullToEmpty(dr("strength_unit"))
                Else
                    medObj.StrengthUnit = "UNK"
                    bStrengthFlag = True
                End If

                If bStrengthFlag Then
                    medObj.Strength = "UNK"
                Else
                    medObj.Strength = sNullToEmpty(dr("strength_value")) & " " & sNullToEmpty(dr("strength_unit"))
                End If

                ' Quantity and QuantityUnit come from the dose and dose_unit columns, not the
                ' quantity columns. Dose "2" with dose_unit "tablet" gives Dose "2 tablet", and if
                ' either part is empty Dose becomes "UNK".
                If sNullToEmpty(dr("dose")) <> "" Then
                    medObj.Quantity = sNullToEmpty(dr("dose"))
                Else
                    medObj.Quantity = "UNK"
                    bDoseFlag = True
                End If

                If sNullToEmpty(dr("dose_unit")) <> "" Then
                    medObj.QuantityUnit = sNullToEmpty(dr("dose_unit"))
                Else
                    medObj.QuantityUnit = "UNK"
                    bDoseFlag = True
                End If

                If bDoseFlag Then
                    medObj.Dose = "UNK"
                Else
                    medObj.Dose = medObj.Quantity & " " & medObj.QuantityUnit
                End If

                ' The route text is mapped through GetRouteCode, and the code system id and its
                ' name are fixed values paired with that code.
                medObj.RouteCode = GetRouteCode(sNullToEmpty(dr("route")))
                medObj.RouteCodeSystem = "2.16.840.1.113883.3.26.1.1"
                medObj.RouteCodeSystemName = "NCI Thesaurus"
                medObj.Route = sNullToEmpty(dr("route"))
                medObj.Frequency = sNullToEmpty(dr("frequency"))

                ' Ordinal 7 is effective_dt, so a null start date becomes "UNK" instead of going
                ' through dtNullToEmpty.
                If dr.IsDBNull(7) Then
                    medObj.StartDate = "UNK"
                Else
                    medObj.StartDate = dtNullToEmpty(dr("effective_dt"))
                End If
                medObj.Status = sNullToEmpty(dr("status"))
                medObj.NDCCode = sNullToEmpty(dr("ndc_code"))
                medObj.PatientNotes = sNullToEmpty(dr("patient_notes"))
                aMedications.Add(medObj)

            Loop
            ' The Finally block closes the reader again, which also covers the exception path,
            ' where this line is not reached.
            dr.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Debug.WriteLine("Medications Complete!")
        Debug.WriteLine("Medications Count:  " & aMedications.Count.ToString)
    End Sub

    ''' <summary>
    ''' Adds one AllergyObjStruct per medication allergy row, leaving out rows whose medication is
    ''' 'nkda', whatever their status.
    ''' </summary>
    Private Sub GetAllergies()
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            Dim strSQL As String

            strSQL = "SELECT pa.medication, pa.reaction, pa.effective_dt, pa.status," + _
                            " pa.closed_dt, pa.snomed_code, pa.rxcui, pa.ndc_code" + _
                            " FROM patient_medication_allergy pa" + _
                            " WHERE pa.patient_id =  " & PatientId.ToString() & " and pa.medication<>'nkda' "
            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

            Do While dr.Read()
                ' Rows with no medication name (ordinal 0) or no rxcui (ordinal 6) are skipped, so
                ' each added allergy carries an RxNorm code.
                If dr.IsDBNull(0) Or dr.IsDBNull(6) Then
                    Continue Do
                End If

                Dim allergyObj As New AllergyObjStruct

                allergyObj.MedicationCode = sNullToEmpty(dr("rxcui"))
                allergyObj.CodeSystem = "RxNorm"
                allergyObj.Medication = sNullToEmpty(dr("medication"))
                allergyObj.Reaction = sNullToEmpty(dr("reaction"))
                allergyObj.ReactionCode = intNullToEmpty(dr("snomed_code"))
                allergyObj.Status = sNullToEmpty(dr("status"))
                ' The comparison is exact and case-sensitive: only "Active" gets the first code,
                ' while any other status, including empty, gets the second.
                If sNullToEmpty(dr("status")) = "Active" Then
                    allergyObj.StatusCode = "55561003"
                Else
                    allergyObj.StatusCode = "73425007"
                End If
                allergyObj.StartDate = dtNullToUNK(dr("effective_dt"))

                aAllergies.Add(allergyObj)
            Loop
            dr.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Debug.WriteLine("Allergy Complete!")
        Debug.WriteLine("Allergy Count:  " & aAllergies.Count.ToString)
    End Sub

    ''' <summary>
    ''' Fills aLabResults in two passes over the same date range: first from patient_lab_results
    ''' rows with no message_created_dt, then from the observation rows joined to
    ''' patient_lab_results.
    ''' </summary>
    Private Sub GetLabResults()
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            Dim strSQL As String
            strSQL = "SELECT a.test_date, a.test_type, a.test_name," + _
                            " a.abnormal_flag, a.normal_value, a.test_result_value," + _
                            " a.test_unit_measure, a.loinc_code" + _
                            " FROM patient_lab_results a" + _
                            " WHERE a.message_created_dt is null and a.patient_id =  " & PatientId.ToString() & " "


            ' The range comes from the portability dates when bDataPortability is set, and from
            ' the two combo boxes otherwise. Single quotes are doubled so each value stays inside
            ' its SQL literal.
            If bDataPortability Then
                strSQL = strSQL & " AND a.test_date BETWEEN '" & Replace(PortabilityStartDt, "'", "''") & "' AND '" & Replace(PortabilityEndDt, "'", "''") & "'"
            Else
                strSQL = strSQL & " AND a.test_date BETWEEN '" & Replace(cmbFromDt.Text, "'", "''") & "' AND '" & Replace(cmbToDt.Text, "'", "''") & "'"
            End If

            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSQL)


            Do While dr.Read()
                ' Ordinal 7 is loinc_code and 2 is test_name, so first-pass results missing either
                ' are not added.
                If dr.IsDBNull(7) Or dr.IsDBNull(2) Then
                    Continue Do
                End If
                Dim labResultObj As New LabResultObjStruct
                labResultObj.LOINCCode = sNullToEmpty(dr("loinc_code"))
                labResultObj.TestName = sNullToEmpty(dr("test_name"))
                labResultObj.Unit = sNullToEmpty(dr("test_unit_measure"))
                labResultObj.ResultValue = sNullToEmpty(dr("test_result_value"))
                labResultObj.AbnormalFlag = sNullToEmpty(dr("abnormal_flag"))
                labResultObj.TestDate = dtNullToUNK(dr("test_date"))
                labResultObj.NormalRange = sNullToEmpty(dr("normal_value"))
                aLabResults.Add(labResultObj)
            Loop

            ' The reader is closed before dr is reassigned, because the next query runs on the
            ' same connection.
            dr.Close()

            'Lab Results (Messaged Lab Results)
            strSQL = "SELECT b.obs_identifier, b.obs_text, b.unit_identifier," + _
                            " b.obs_result,  b.abnormal_flags, b.obs_dt, b.reference_range" + _
                            " FROM patient_lab_results a, patient_lab_results_observ b WHERE a.lab_result_id = b.lab_result_id and " + _
                            "a.patient_id =  " & PatientId.ToString() & " "


            If bDataPortability Then
                ' obs_dt is compared as text of at most ten characters after CONVERT, not as a
                ' date, so the match depends on how the dates are formatted.
                strSQL = strSQL & " AND CONVERT(VARCHAR(10), b.obs_dt) BETWEEN '" & Replace(PortabilityStartDt, "'", "''") & "' AND '" & Replace(PortabilityEndDt, "'", "''") & "'"
            Else
                strSQL = strSQL & " AND CONVERT(VARCHAR(10), b.obs_dt) BETWEEN '" & Replace(cmbFromDt.Text, "'", "''") & "' AND '" & Replace(cmbToDt.Text, "'", "''") & "'"
            End If

            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSQL)
            ' The second pass has no null check, so every observation row in range is added, even
            ' with an empty code or name.
            Do While dr.Read()
                Dim labResultObj As New LabResultObjStruct
                labResultObj.LOINCCode = sNullToEmpty(dr("obs_identifier"))
                labResultObj.TestName = sNullToEmpty(dr("obs_text"))
                labResultObj.Unit = sNullToEmpty(dr("unit_identifier"))
                labResultObj.ResultValue = sNullToEmpty(dr("obs_result"))
                labResultObj.AbnormalFlag = sNullToEmpty(dr("abnormal_flags"))
                If Not dr.IsDBNull(5) Then
                    Dim dtObsDate As Date
                    ' The first ten characters of obs_dt are converted to a Date. For example
                    ' "2021-03-04 08:15" becomes "2021-03-04", and then a short date in the
                    ' current culture. A value shorter than ten characters throws, which ends both
                    ' passes through the Catch block.
                    dtObsDate = sNullToEmpty(dr("obs_dt")).Substring(0, 10)
                    labResultObj.TestDate = dtObsDate.ToShortDateString
                Else
                    labResultObj.TestDate = "UNK"
                End If
                labResultObj.NormalRange = sNullToEmpty(dr("reference_range"))
                aLabResults.Add(labResultObj)
            Loop
            dr.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Debug.WriteLine("Lab Result Complete!")
        Debug.WriteLine("Lab Result Count:  " & aLabResults.Count.ToString)
    End Sub

    ''' <summary>
    ''' Adds smoking status entries taken from the medical history of the case linked to VisitId,
    ''' not from PatientId.
    ''' </summary>
    Private Sub GetSocialHistory()
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            Dim strSQL As String
            strSQL = "SELECT m.smoker, m.snomed_ct_id, m.smoke_start_year, m.smoke_end_year" + _
                " FROM medicalhistory m, visits v WHERE v.case_id=m.case_id and v.visit_id=" & VisitId.ToString() & " "
            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

            Do While dr.Read()
                ' Rows without a smoker value (ordinal 0) or a SNOMED id (ordinal 1) are skipped,
                ' so each entry has both a description and a code.
                If dr.IsDBNull(0) Or dr.IsDBNull(1) Then
                    Continue Do
                End If
                Dim socialHistoryObj As New SocialHistoryObjStruct
                socialHistoryObj.ElementDescription = "Smoking Status"

                socialHistoryObj.Description = sNullToEmpty(dr("smoker"))

                ' A null start or end year becomes "UNK", while a year that is present is kept as
                ' text.
                If Not dr.IsDBNull(2) Then
                    socialHistoryObj.StartDate = sNullToEmpty(dr("smoke_start_year"))
                Else
                    socialHistoryObj.StartDate = "UNK"
                End If

                If Not dr.IsDBNull(3) Then
                    socialHistoryObj.EndDate = sNullToEmpty(dr("smoke_end_year"))
                Else
                    socialHistoryObj.EndDate = "UNK"
                End If
                socialHistoryObj.Code = bigintNullToEmpty(dr("snomed_ct_id")).ToString
                socialHistoryObj.CodeSystem = "SNOMED CT"
                aSocialHistory.Add(socialHistoryObj)
            Loop

            dr.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Debug.WriteLine("Social History Complete!")
        Debug.WriteLine("Social History Count:  " & aSocialHistory.Count.ToString)
    End Sub

    ''' <summary>
    ''' Fills the shared patientObj from the patient row, joined to ethnicity and language.
    ''' </summary>
    Private Sub GetPatientInfo()
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            Dim strSQL As String

            ' *= is the older T-SQL outer join, so the patient row comes back even without an
            ' ethnicity or language match, with ethDesc, iso2_code and lang_description null.
            strSQL = "SELECT p.last_name, p.first_name, p.sex, p.date_of_birth, p.race, p.address_1," + _
                    " p.address_2, p.city, p.state, p.phone_1, p.title, p.SSN, p.zip, p.race, e.description ethDesc, l.iso2_code, l.description lang_description" + _
                    " from patient p, ethnicity e, language l" + _
                    " where p.patient_id=" & PatientId.ToString() & " and p.ethnicity_id*=e.ethnicity_id" + _
                    " and p.language_id*=l.language_id "

            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

            ' Each row overwrites the same patientObj fields, so with several rows the last one
            ' wins. With no row, patientObj is left as it was.
            Do While dr.Read()
                patientObj.PatientID = PatientId.ToString()
                patientObj.Title = sNullToEmpty(dr("title"))
                patientObj.FirstName = sNullToEmpty(dr("first_name"))
                patientObj.LastName = sNullToEmpty(dr("last_name"))
                patientObj.SSN = sNullToEmpty(dr("ssn"))
                patientObj.BirthTime = dtNullToUNK(dr("date_of_birth"))
                patientObj.Address.Street1 = sNullToEmpty(dr("address_1"))
                patientObj.Address.Street2 = sNullToEmpty(dr("address_2"))
                patientObj.Address.City = sNullToEmpty(dr("city"))
                patientObj.Address.State = sNullToEmpty(dr("state"))
                patientObj.Address.PostalCode = sNullToEmpty(dr("zip"))
                patientObj.Address.Country = "USA"

                ' A phone number is stored only when it is not blank and not exactly that literal.
                ' Otherwise Phone1 keeps its earlier value.
                If sNullToEmpty(dr("phone_1")).Trim() <> "" And sNullToEmpty(dr("phone_1")).Trim() <> "__________@" Then
                    patientObj.Phone1.Telephone = sNullToEmpty(dr("phone_1"))
                End If

                patientObj.Race.Code = getRaceCode(sNullToEmpty(dr("race")))
                patientObj.Race.DisplayName = sNullToEmpty(dr("race"))
                patientObj.Ethnicity.Code = getEthnicCode(sNullToEmpty(dr("ethDesc")))
                patientObj.Ethnicity.DisplayName = sNullToEmpty(dr("ethDesc"))

                ' Only "Male" and "Female" set Sex. Any other value, including empty, leaves
                ' Sex.Code and Sex.DisplayName unchanged.
                If sNullToEmpty(dr("sex")) = "Male" Then
                    patientObj.Sex.Code = "M"
                    patientObj.Sex.DisplayName = sNullToEmpty(dr("sex"))
                ElseIf sNullToEmpty(dr("sex")) = "Female" Then
                    patientObj.Sex.Code = "F"
                    patientObj.Sex.DisplayName = sNullToEmpty(dr("sex"))
                End If

                ' The language code and description are set together, and only when iso2_code is
                ' not blank, so a missing language match leaves both unchanged.
                If sNullToEmpty(dr("iso2_code")).Trim() <> "" Then
                    patientObj.PreferedLanguageCode = sNullToEmpty(dr("iso2_code"))
                    patientObj.PreferedLanguageDesciption = sNullToEmpty(dr("lang_description"))
                End If
            Loop
            dr.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

End Class
