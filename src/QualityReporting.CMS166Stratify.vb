' Computes the low back pain imaging quality measure (CMS 166) for the date range on the form and
' records it as a QDACreator.QualityMeasureStats entry. CMS166_2014 first sorts patients into the
' session temp table #working_population, tagging each one as exception, imaging found or
' numerator. For each population it then rebuilds #population from that table and calls
' ExecuteAndStratify. ExecuteAndStratify counts the patients, writes them to cqm_qrda1_list, and
' tallies sex, ethnicity, race and payer. All temp tables live in the gDBConnection1 session, so
' each #population must be rebuilt just before the ExecuteAndStratify call that reads it.
Imports Melralin.Solutions.chirowrite.qrdabuilder
Imports Melralin.Solutions.swdbhelper
Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.ochelper
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Schema
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports Melralin.Solutions.chirowrite.interop
Imports System.Data.SqlClient

Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "QMR Reports"
    ''' <summary>
    ''' Builds the patient list, records the initial population, exception and numerator counts, and
    ''' derives the performance rate. Returns False only when the first classification batch throws.
    ''' Later steps are not wrapped in any handler.
    ''' </summary>
    Private Function CMS166_2014() As Boolean
        Dim reportdescription As String = "Use of Imaging Studies for Low Back Pain"
        Dim reportnumber As String = "166"
        Dim reportsubnumber As String = "0052"
        Dim initialpops As Integer
        Dim denominatorexcept As Integer
        ' denominatorexclude, outlierpayers and newperformance are never assigned here, so they
        ' reach the rate formula and InsertMetric as zero.
        Dim denominatorexclude As Integer
        Dim numeratoradmin As Integer
        Dim performancerate As Decimal
        Dim initialpopcount As Integer
        Dim outlierpayers As Integer
        Dim newperformance As Decimal

        Dim reader As SqlDataReader
        Dim insertid As Integer
        Dim MeasureStats As QDACreator.QualityMeasureStats


        Dim SQLData As String = ""
        Dim SQLDataInit As String

        Dim SQL As String = ""


        MeasureStats = New QDACreator.QualityMeasureStats

        MeasureStats.MeasureTitle = reportdescription
        MeasureStats.CMS_No = 166
        MeasureStats.NQF_No = 52
        MeasureStats.VersionNeutralIdentifier = "b6016b47-b65d-4be0-866f-1d397886ca89"
        MeasureStats.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-62790fe42ca1"

        ' These variables hold the per-patient state used by the cursor loop below: the first low
        ' back pain diagnosis, its visit date and its visit id.
        SQLData &= " declare @nPatientId int, @nDiagnosticId int, @dtVisitDate smalldatetime, @nVisitId int "
        ' first select the working population

        SQLData &= " IF object_id('tempdb..#working_population') is not null  BEGIN DROP TABLE #working_population End "

        ' Every patient starts as 'N'. SELECT INTO fails if the table already exists, which is why
        ' the table is dropped first.
        SQLData &= " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity, 'N' as poptype into #working_population"
        SQLData &= " from visits, patient, cases, ethnicity "
        ' The dates are spliced in as short-date text, so SQL Server must read them in the same
        ' day and month order as the client culture.
        SQLData &= " where visits.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString & "'"

        'The patient is in the Initial Population for the measure if they are between 18 and 49 years of age at the start of the measurement period
        'and have had a visit during the measurement period and a diagnosis of low back pain during the measurement period

        SQLData &= " and visits.patient_id = patient.patient_id "
        SQLData &= " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        ' Old-style outer join, so a patient with no matching ethnicity row is kept and gets a
        ' null ethnicity.
        SQLData &= " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        ' Age is measured on the day before the start date. With a start of 1 January, it is the
        ' age on the preceding 31 December.
        SQLData &= " and dbo.GetAge(patient.Date_Of_Birth, '" & Me.dtpFromDate.Value.AddDays(-1).ToShortDateString & "') between 18 and 49 "

        'The patient had a visit with a diagnosis of low back pain during the measurement period
        SQLData &= " and (exists (select * from visits v1, phys_exam_diagnosis, diagnostic_codes where v1.patient_id = patient.patient_id and v1.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString & "' and v1.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 166 and value_set_name in ('Low Back Pain')))"
        ' The SNOMED id is numeric, so str/ltrim turns it into text before it is compared with the
        ' value-set codes.
        SQLData &= " or exists (select * from visits v1, phys_exam_diagnosis where v1.patient_id = patient.patient_id and v1.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString & "' and v1.visit_id = phys_exam_diagnosis.visit_id and ltrim(str(phys_exam_diagnosis.snomed_ct_id, 20)) in (select code from codes..cqm_value_sets where cms_id = 166 and value_set_name in ('Low Back Pain'))))"


        ' Each patient ends as 'E' (exception) or 'P' (imaging found, kept out of the numerator),
        ' stays 'N', or is deleted. The cursor runs over the temp table itself so the loop can
        ' change the current row with WHERE CURRENT OF.
        SQLData &= " declare cms166 cursor for select patient_id from #working_population"
        ' Inside the loop, a kept patient becomes 'E' in three cases. The first is a low back pain
        ' diagnosis on a visit up to 180 days before the first one. The second is any 'All Cancer'
        ' diagnosis up to the end date. The third is any Trauma, IV Drug Abuse or Neurologic
        ' impairment diagnosis up to the end date. Otherwise the patient becomes 'P' if an imaging
        ' code is recorded on any visit from the first visit date through 28 days after it.
        SQLData &= " open cms166 "
        ' Each pass clears the variables, because a SELECT assignment that finds no row leaves
        ' them unchanged. Set rowcount 1 keeps a single row when several diagnoses share the
        ' earliest date. That first visit is matched by diagnostic code only, so a patient who
        ' qualified only through SNOMED gets null and is deleted. The patient is also deleted when
        ' the same diagnostic_id appears before the start date. Deletion also happens when the
        ' visit falls more than 337 days after the start (a 1 January start keeps 4 December in a
        ' non-leap year), or when it has no office-visit charge.
        SQLData &= " fetch next from cms166 into @nPatientId " & _
            " while @@FETCH_STATUS = 0 " & _
            " begin " & _
            "     select @nDiagnosticId = null, @dtVisitDate = null, @nVisitId = null " & _
            "     set rowcount 1 " & _
            "     select @nDiagnosticId = phys_exam_diagnosis.diagnostic_id, @dtVisitDate = visits.visit_date, @nVisitId = visits.visit_id from visits, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = @nPatientId " & _
            "     and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id " & _
            "     and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 166 and value_set_name in ('Low Back Pain')) " & _
            "     and visits.visit_date = (select min(visit_date) from visits v2 , phys_exam_diagnosis, diagnostic_codes where v2.patient_id = @nPatientId " & _
            "     and v2.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id " & _
            "     and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString & "'" & _
            "     and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 166 and value_set_name in ('Low Back Pain'))) " & _
            "    set rowcount 0 " & _
            "     if not @nDiagnosticId is null " & _
            "     begin " & _
            "         if not exists (select * from visits v3, phys_exam_diagnosis where v3.patient_id = @nPatientId and v3.visit_id = phys_exam_diagnosis.visit_id " & _
            "         and v3.visit_date < '" & Me.dtpFromDate.Value.ToShortDateString & "' and phys_exam_diagnosis.diagnostic_id = @nDiagnosticId) " & _
            "         begin " & _
            "             if datediff(day,'" & Me.dtpFromDate.Value.ToShortDateString & "',@dtVisitDate) <= 337 " & _
            "             and exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = @nVisitId and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in ('Office Visit','Face-to-Face Interaction'))) " & _
            "             begin " & _
            "                 if ( exists (select * from visits v4, phys_exam_diagnosis, diagnostic_codes where v4.patient_id = @nPatientId and v4.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 166 and value_set_name in ('Low Back Pain')) " & _
            "                     and visit_date < @dtVisitDate and visit_date between dateadd(day,-180,@dtVisitDate) and @dtVisitDate) " & _
            "                    or exists (select * from visits v4, phys_exam_diagnosis, diagnostic_codes where v4.patient_id = @nPatientId and v4.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 166 and value_set_name in ('All Cancer')) " & _
            "                     and visit_date <= '" & Me.dtpToDate.Value.ToShortDateString & "' ) " & _
            "                     or exists (select * from visits v4, phys_exam_diagnosis, diagnostic_codes where v4.patient_id = @nPatientId and v4.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 166 and value_set_name in ('Trauma','IV Drug Abuse','Neurologic impairment')) " & _
            "                     and visit_date <= '" & Me.dtpToDate.Value.ToShortDateString & "' )) " & _
            "                 begin " & _
            "                     update #working_population set poptype = 'E' where current of cms166 " & _
            "                 end " & _
            "                 else " & _
            "                 begin " & _
            "                     if exists (select * from visits v5, phys_exam_quality_measures where v5.patient_id = @nPatientId and v5.visit_id = phys_exam_quality_measures.visit_id and phys_exam_quality_measures.imaging_study_code in (select code from codes..cqm_value_sets where cms_id = 166 and value_set_name in ('X-Ray of Lower Spine','CT Scan of Lower Spine','MRI of Lower Spine')) " & _
            "                      and v5.visit_date between @dtVisitDate and dateadd(day, 28, @dtVisitDate)) " & _
            "                    begin " & _
            "                         /* remove from numerator */ " & _
            "                        update #working_population set poptype = 'P' where current of cms166 " & _
            "                     end " & _
            "                end " & _
            "             end " & _
            "             else " & _
            "             begin " & _
            "                 /* remove from population */ " & _
            "                 delete from #working_population where current of cms166 " & _
            "            end " & _
            "         end " & _
            "         else " & _
            "        begin " & _
            "             /* remove from population */ " & _
            "             delete from #working_population where current of cms166 " & _
            "        end " & _
            "     end " & _
            "     else " & _
            "     begin " & _
            "         /* remove from population */ " & _
            "         delete from #working_population where current of cms166 " & _
            "    end " & _
            "     fetch next from cms166 into @nPatientId " & _
            " end " & _
            "close cms166 " & _
            "deallocate cms166"

        ' #working_population exists only in this connection's session, so every later step must
        ' run on gDBConnection1 without it being closed in between. A failure here is shown
        ' in a message box, and the measure is not built.
        Try
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQLData)
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            Return False
        End Try


        ' then initial population
        SQL = "IF object_id('tempdb..#population') is not null  BEGIN DROP TABLE #population End"
        ' SELECT INTO below needs #population to be absent, so any copy left from an earlier step
        ' is dropped.
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
        SQL = "select * into #population from #working_population"

        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
        ' An empty SQLPopulation makes ExecuteAndStratify read #population exactly as built here.
        ' The count goes into initialpopcount, which nothing later reads.
        ExecuteAndStratify(QDACreator.ObservationPopulationInclusion.InitialPopulation, "", "", MeasureStats, "Initial Population", 1, Me.dtpFromDate.Value.ToShortDateString, Me.dtpToDate.Value.ToShortDateString, False, initialpopcount)


        ' then denominator exceptions

        SQL = "IF object_id('tempdb..#population') is not null  BEGIN DROP TABLE #population End"
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
        ' Exceptions are the rows the cursor tagged 'E'.
        SQL = "select * into #population from #working_population where poptype = 'E'"

        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
        ' The exception count is returned through denominatorexcept and subtracted in the rate
        ' below.
        ExecuteAndStratify(QDACreator.ObservationPopulationInclusion.DenominatorException, "", "", MeasureStats, "Denominator Exceptions", 1, Me.dtpFromDate.Value.ToShortDateString, Me.dtpToDate.Value.ToShortDateString, False, denominatorexcept)

        ' finally numerator
        ' populate numerator population
        ' make sure denominator is the correct initial pop - denominator - denominator exceptions

        CopyInitialPopToDenominator(MeasureStats, initialpops)

        ' initialpops is assigned nowhere else in this method, so the rate below depends on the
        ' value the CopyInitialPopToDenominator call just above leaves in it.
        SQL = "IF object_id('tempdb..#population') is not null  BEGIN DROP TABLE #population End"
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
        ' Only untagged rows form the numerator. 'P' patients remain in the initial population,
        ' but they are neither exceptions nor numerator.
        SQL = "select * into #population from #working_population where poptype = 'N'"

        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
        ExecuteAndStratify(QDACreator.ObservationPopulationInclusion.NumeratorPopulation, "", "", MeasureStats, "Numerator Population", 1, Me.dtpFromDate.Value.ToShortDateString, Me.dtpToDate.Value.ToShortDateString, False, numeratoradmin)

        ' When the denominator is zero or negative the rate stays 0. With 50 initial, 10
        ' exceptions and 30 numerator, the rate is 30 / 40 = 0.75.
        If (initialpops - denominatorexcept - denominatorexclude) > 0 Then
            performancerate = Math.Round(numeratoradmin / (initialpops - denominatorexcept - denominatorexclude), 2)
        End If

        ' The measure carries one rate, so the list holds a single entry.
        MeasureStats.PerformanceRate = New ArrayList
        MeasureStats.PerformanceRate.Add(performancerate)

        ' The stats are added to QualityMeasures after all PopulationCounts entries have been
        ' appended, in the order initial, exception, numerator.
        QualityMeasures.Add(MeasureStats)
        InsertMetric(reportdescription, reportnumber, reportsubnumber, initialpops, numeratoradmin, denominatorexcept, outlierpayers, newperformance, performancerate)
        Return True
    End Function

    ''' <summary>
    ''' Counts and stratifies the patients in #population for one population type, and appends the
    ''' result to MeasureStats.PopulationCounts. Label, Category, FromDt and ToDt are not read. The
    ''' payer query takes its range from the form's date pickers instead. The count is returned
    ''' through PopulationCount.
    ''' </summary>
    Private Sub ExecuteAndStratify(ByVal PopulationType As QDACreator.ObservationPopulationInclusion, _
                                   ByVal SQLPopulation As String, ByVal SQLBase As String, _
                                   ByRef MeasureStats As QDACreator.QualityMeasureStats, ByVal Label As String, _
                                   ByVal Category As Integer, ByVal FromDt As String, ByVal ToDt As String, ByVal PopulationByVisits As Boolean, ByRef PopulationCount As Integer)

        Dim popCode As String
        Dim reader, secondreader As SqlDataReader
        Dim raceflag As Integer
        Dim payer As QDACreator.PayerStruct
        Dim currentpopulation As QDACreator.PopulationCounts
        Dim SQL As String

        currentpopulation = New QDACreator.PopulationCounts
        payer = New QDACreator.PayerStruct

        ' popCode is the section_type written to cqm_qrda1_list for each patient. Types outside
        ' these six leave it unset.
        Select Case PopulationType
            Case QDACreator.ObservationPopulationInclusion.InitialPopulation
                popCode = "6"
            Case QDACreator.ObservationPopulationInclusion.DenominatorPopulation
                popCode = "5"
            Case QDACreator.ObservationPopulationInclusion.DenominatorExclusion
                popCode = "3"
            Case QDACreator.ObservationPopulationInclusion.DenominatorException
                popCode = "4"
            Case QDACreator.ObservationPopulationInclusion.NumeratorPopulation
                popCode = "1"
            Case QDACreator.ObservationPopulationInclusion.NumeratorExclusion
                popCode = "2"
        End Select
        currentpopulation.PayersList = New ArrayList
        currentpopulation.PopulationType = PopulationType

        ' Only when the caller passes population SQL is #population dropped here, so a caller
        ' passing "" must have created #population beforehand.
        If SQLPopulation <> "" Then
            SQL = "IF object_id('tempdb..#population') is not null  BEGIN DROP TABLE #population End"
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
        End If
        ' #visit_population is dropped before the caller's SQL runs, so that SQL can recreate it
        ' in the by-visits case.
        SQL = "IF object_id('tempdb..#visit_population') is not null  BEGIN DROP TABLE #visit_population End"
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
        SQL = "IF object_id('tempdb..#payer') is not null  BEGIN DROP TABLE #payer End"
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
        ' #payer is created empty on every call. Nothing below fills or reads it.
        SQL = "create table #payer(payer varchar(100))"
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
        '' Run the population SQL, then pull the population counts from #population
        If SQLPopulation <> "" Then
            ' The population SQL and the base SQL are joined into one batch and run on the same
            ' session as the temp tables.
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQLPopulation & SQLBase)
        End If


        ' In by-visits mode, the count is the number of visit rows, and #population is then built
        ' from the distinct patients behind them. A patient with three qualifying visits adds 3 to
        ' the count but appears once in the stratification.
        If PopulationByVisits Then
            SQL = "select count(*) from #visit_population"
            reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQL)

            ' count(*) returns a single row, so the loop assigns once.
            While reader.Read
                currentpopulation.PopulationCount = intNullToEmpty(reader(0))
                PopulationCount = currentpopulation.PopulationCount
            End While
            reader.Close()
            ' This SELECT INTO requires that #population does not already exist, which holds when
            ' the caller's SQL did not create it.
            SQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
            SQL &= " from visits, patient, cases, ethnicity,  #visit_population vp"
            SQL &= " where visits.patient_id = patient.patient_id "
            SQL &= " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
            SQL &= " and patient.ethnicity_id *= ethnicity.ethnicity_id and visits.visit_id = vp.visit_id "
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
            ' Each patient is listed under the measure number and section code. create_dt comes
            ' from dbo.offsetdate applied to gTimeOffset.
            SQL = "insert into cqm_qrda1_list (cms_id, patient_id, section_type, create_dt) " & _
                "select " & MeasureStats.CMS_No.ToString & ", patient_id, " & popCode & ",dbo.offsetdate(" & gTimeOffset.ToString & ") from #population "
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)
        Else
            SQL = "select count(*) from #population"
            reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQL)

            While reader.Read
                currentpopulation.PopulationCount = intNullToEmpty(reader(0))
                PopulationCount = currentpopulation.PopulationCount
            End While
            reader.Close()
            SQL = "insert into cqm_qrda1_list (cms_id, patient_id, section_type, create_dt) " & _
                "select " & MeasureStats.CMS_No.ToString & ", patient_id, " & popCode & ",dbo.offsetdate(" & gTimeOffset.ToString & ") from #population "
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, SQL)

        End If
        ' Rows other than exactly 'Female' or 'Male', including null sex, go to the
        ' undifferentiated count. That count uses += because several such groups can occur.
        SQL = "select sex, count(*) from #population group by sex"
        reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQL)

        While reader.Read
            If sNullToEmpty(reader(0)) = "Female" Then
                currentpopulation.GenderFemale = intNullToEmpty(reader(1))
            ElseIf sNullToEmpty(reader(0)) = "Male" Then
                currentpopulation.GenderMale = intNullToEmpty(reader(1))
            Else
                currentpopulation.GenderUndifferentiated += intNullToEmpty(reader(1))
            End If
        End While
        reader.Close()
        ' Ethnicities other than the two listed, including null, are not counted anywhere.
        SQL = "select ethnicity, count(*) from #population group by ethnicity"
        reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQL)

        While reader.Read
            If sNullToEmpty(reader(0)) = "Not Hispanic or Latino" Then
                currentpopulation.EthnicityNotHispanic = intNullToEmpty(reader(1))
            ElseIf sNullToEmpty(reader(0)) = "Hispanic or Latino" Then
                currentpopulation.EthnicityHispanic = intNullToEmpty(reader(1))

            End If
        End While
        reader.Close()
        ' Race is counted per patient, not grouped, because each patient needs the extra
        ' patient_races lookup.
        SQL = "select patient_id, race from #population"
        reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQL)

        While reader.Read
            raceflag = 0
            SQL = "select count(*) from patient_races where patient_id = " & intNullToEmpty(reader(0)).ToString
            ' The lookup uses gDBConnection2 while the reader on gDBConnection1 is still open. It
            ' only needs the patient id, since #population is not visible from that other session.
            secondreader = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, SQL)

            While secondreader.Read
                raceflag = intNullToEmpty(secondreader(0))

            End While
            secondreader.Close()
            ' Any patient with rows in patient_races counts as Other regardless of the race
            ' column. A patient with no such rows and an unlisted race is not counted.
            If raceflag > 0 Then
                currentpopulation.RaceOther += 1
            ElseIf sNullToEmpty(reader(1)) = "American Indian or Alaska Native" Then
                currentpopulation.RaceAmericanIndian += 1
            ElseIf sNullToEmpty(reader(1)) = "Asian" Then
                currentpopulation.RaceAsian += 1
            ElseIf sNullToEmpty(reader(1)) = "Black or African American" Then
                currentpopulation.RaceBlack += 1
            ElseIf sNullToEmpty(reader(1)) = "Native Hawaiian or Other Pacific Islander" Then
                currentpopulation.RaceHawaiian += 1
            ElseIf sNullToEmpty(reader(1)) = "White" Then
                currentpopulation.RaceWhite += 1
            ElseIf sNullToEmpty(reader(1)) = "Other Race" Then
                currentpopulation.RaceOther += 1
            End If
        End While
        reader.Close()
        ' Payer counts group each patient's chosen in-range visit by the source-of-payment code on
        ' that visit's case insurance. Patients whose case has no matching insurance or code row
        ' drop out of these counts.
        SQL = "select count(*), cqm_sop_codes.sop_id,cqm_sop_codes.description from #population, visits, cases, insurance, cqm_sop_codes "
        SQL &= " where #population.patient_id = visits.patient_id and visits.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString & "'"
        SQL &= " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        SQL &= " and cases.insurance_id = insurance.insurance_id and insurance.sop_id = cqm_sop_codes.sop_id "
        ' The chosen visit is the one with the highest visit_id in the range, which is not
        ' necessarily the latest date.
        SQL &= " and visits.visit_id = (select max(visit_id) from visits v2 where v2.patient_id = #population.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString & "')"
        SQL &= " group by cqm_sop_codes.sop_id,cqm_sop_codes.description "

        reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQL)

        While reader.Read
            payer = New QDACreator.PayerStruct
            payer.CountValue = intNullToEmpty(reader(0))
            payer.PayerCode = sNullToEmpty(reader(1))
            payer.PayerDescription = sNullToEmpty(reader(2))

            currentpopulation.PayersList.Add(payer)
        End While
        reader.Close()

        ' The list is created on first use, and each call appends one PopulationCounts entry.
        If MeasureStats.PopulationCounts Is Nothing Then MeasureStats.PopulationCounts = New ArrayList
        MeasureStats.PopulationCounts.Add(currentpopulation)

    End Sub

    ''' <summary>
    ''' Forwards to the three-argument overload with the denominator population type, passing
    ''' PopulationCount through by reference.
    ''' </summary>
    Private Sub CopyInitialPopToDenominator(ByRef MeasureStats As QDACreator.QualityMeasureStats, ByRef PopulationCount As Integer)
        CopyInitialPopToDenominator(MeasureStats, QDACreator.ObservationPopulationInclusion.DenominatorPopulation, PopulationCount)
    End Sub
#End Region

End Class
