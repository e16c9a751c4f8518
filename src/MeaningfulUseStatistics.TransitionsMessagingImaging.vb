' Computes four reporting measures for the date range on the form: completed transitions of care,
' the same transitions sent electronically, patients who sent messages, and imaging orders that
' have images attached. Each measure method builds one T-SQL batch. The batch counts a denominator
' and a numerator, turns them into a percentage on the server, and returns the three values
' through ByRef arguments. The method also hands back two SELECT texts with the same filters,
' which list the rows behind each count; they are returned unrun. The three transition and
' messaging methods also filter on cmbProvider, while the imaging method filters only on date and
' order type.
Imports melralin.solutions.globals
Imports melralin.solutions
Imports melralin.solutions.swdbhelper
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports System.Xml.Serialization

Partial Public Class MeaningfulUseStatistics
	Inherits swfrmStandard.swfrmStandard

	''' <summary>
	''' Counts patients with a 'Transitioned or Referred' record for the selected provider in the
	''' range, then those whose transition is 'Performed' with all_info_present = 'Y'. Callers get
	''' every result through the ByRef arguments; the Boolean result carries no information.
	''' </summary>
	Private Function MEASURE_TransitionOut18A(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean

		Dim mySQL As String
		Dim tmpReader As System.Data.SqlClient.SqlDataReader

		' The two temporary decimals exist only for the division below. Dividing the int counts
		' directly would be integer division, so any rate under 100% would come out as 0.
		mySQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
		mySQL += " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
		' DENOMINATOR:
		' Number of patients TRANSITIONED/REFERRED TO.
		mySQL += " select @nEligible = count(distinct patient.patient_id) "
		mySQL += " from patient, patient_transition_of_care "
		mySQL += " where patient.patient_id = patient_transition_of_care.patient_id and transition_type = 'Transitioned or Referred' "
		' The end bound gets " 23:59", so a record stamped 23:59:30 on the last day still falls
		' after it and is not counted. The provider filter applies to the transition row, not to
		' the patient.
		mySQL += " and transition_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString
		mySQL += "  "
		mySQL += "  "
		' Same joins and filters as the denominator plus two extra conditions, so this count can
		' never exceed the denominator. count(distinct) counts a patient with several qualifying
		' transitions once.
		mySQL += " select @nPerformanceMet = count(distinct patient.patient_id) "
		mySQL += " from patient, patient_transition_of_care "
		mySQL += " where patient.patient_id = patient_transition_of_care.patient_id and transition_type = 'Transitioned or Referred' "
		mySQL += " and transition_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString
		mySQL += " and transition_status = 'Performed' and all_info_present = 'Y' "
		mySQL += "  "
		' The rate stays at the 0 set above when either count is zero; the Eligible check also
		' prevents division by zero.
		mySQL += " if @nEligible > 0 and @nPerformanceMet > 0 "
		mySQL += " begin"
		mySQL += "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
		' Example: 2 met out of 3 eligible gives 0.666..., rounded to 0.6667, times 100 = 66.67,
		' which fits decimal(7,2).
		mySQL += "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
		mySQL += " end "
		' The batch returns exactly one row: eligible, met and rate, read by position below.
		mySQL += " select @nEligible, @nPerformanceMet, @nPerformanceRate"

		Try

			' If the query fails, the error is shown and the ByRef counts keep whatever the caller
			' passed in. The SQL texts are still built and the method still returns True.
			tmpReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, mySQL)
			If tmpReader.Read() = True Then
				Eligible = intNullToEmpty(tmpReader(0))
				PerformanceMet = intNullToEmpty(tmpReader(1))
				' Column 2 is never NULL because the batch initializes the rate to 0, so
				' GetDecimal does not need a null check here.
				PerformanceRate = tmpReader.GetDecimal(2)
			End If

		Catch ex As Exception
			MessageBox.Show(ex.ToString())
		Finally
			' tmpReader is still Nothing when ExecuteReader throws, which is why the Close call is
			' guarded.
			If tmpReader IsNot Nothing Then tmpReader.Close()
		End Try

		' Because transition_status is in the distinct list, a patient with two transitions of
		' different status gives two rows here, even though the count above counts them once.
		DenominatorSQL = " select distinct first_name, last_name, patient.patient_id, transition_status "
		DenominatorSQL += " from patient, patient_transition_of_care "
		DenominatorSQL += " where patient.patient_id = patient_transition_of_care.patient_id and transition_type = 'Transitioned or Referred' "
		DenominatorSQL += " and transition_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString

		NumeratorSQL = " select distinct first_name, last_name, patient.patient_id, transition_status "
		NumeratorSQL += " from patient, patient_transition_of_care "
		NumeratorSQL += " where patient.patient_id = patient_transition_of_care.patient_id and transition_type = 'Transitioned or Referred' "
		NumeratorSQL += " and transition_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString
		NumeratorSQL += " and transition_status = 'Performed' and all_info_present = 'Y' "

		' The return value is True even after a caught database error.
		Return True

	End Function
	''' <summary>
	''' Identical to MEASURE_TransitionOut18A except that the numerator also requires
	''' sent_electronic = 'Y'. Its numerator is therefore a subset of that measure's numerator, over
	''' the same denominator.
	''' </summary>
	Private Function MEASURE_TransitionOut18B(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean

		Dim mySQL As String
		Dim tmpReader As System.Data.SqlClient.SqlDataReader

		mySQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
		mySQL += " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
		' DENOMINATOR:
		' Number of patients TRANSITIONED/REFERRED TO.
		mySQL += " select @nEligible = count(distinct patient.patient_id) "
		mySQL += " from patient, patient_transition_of_care "
		mySQL += " where patient.patient_id = patient_transition_of_care.patient_id and transition_type = 'Transitioned or Referred' "
		mySQL += " and transition_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString
		mySQL += "  "
		mySQL += "  "
		mySQL += " select @nPerformanceMet = count(distinct patient.patient_id) "
		mySQL += " from patient, patient_transition_of_care "
		mySQL += " where patient.patient_id = patient_transition_of_care.patient_id and transition_type = 'Transitioned or Referred' "
		mySQL += " and transition_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString
		' Adding sent_electronic keeps every other filter in step with the denominator above; any
		' change to the shared filters must be made in all four copies in this method.
		mySQL += " and transition_status = 'Performed' and all_info_present = 'Y' and sent_electronic = 'Y' "
		mySQL += "  "
		mySQL += " if @nEligible > 0 and @nPerformanceMet > 0 "
		mySQL += " begin"
		mySQL += "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
		mySQL += "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
		mySQL += " end "
		mySQL += " select @nEligible, @nPerformanceMet, @nPerformanceRate"

		Try

			tmpReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, mySQL)
			If tmpReader.Read() = True Then
				Eligible = intNullToEmpty(tmpReader(0))
				PerformanceMet = intNullToEmpty(tmpReader(1))
				PerformanceRate = tmpReader.GetDecimal(2)
			End If

		Catch ex As Exception
			MessageBox.Show(ex.ToString())
		Finally
			If tmpReader IsNot Nothing Then tmpReader.Close()
		End Try

		' This denominator list has the same text as in MEASURE_TransitionOut18A.
		DenominatorSQL = " select distinct first_name, last_name, patient.patient_id, transition_status "
		DenominatorSQL += " from patient, patient_transition_of_care "
		DenominatorSQL += " where patient.patient_id = patient_transition_of_care.patient_id and transition_type = 'Transitioned or Referred' "
		DenominatorSQL += " and transition_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString

		NumeratorSQL = " select distinct first_name, last_name, patient.patient_id, transition_status "
		NumeratorSQL += " from patient, patient_transition_of_care "
		NumeratorSQL += " where patient.patient_id = patient_transition_of_care.patient_id and transition_type = 'Transitioned or Referred' "
		NumeratorSQL += " and transition_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString
		' Row list matching the numerator count, including the sent_electronic condition.
		NumeratorSQL += " and transition_status = 'Performed' and all_info_present = 'Y' and sent_electronic = 'Y' "

		Return True

	End Function
	''' <summary>
	''' The denominator is distinct patients with a visit in the range that belongs to the selected
	''' provider. The numerator is those patients with at least one direct_email message in the
	''' range sent from their direct or representative address.
	''' </summary>
	Private Function MEASURE_SecureMessaging19(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean

		Dim mySQL As String
		Dim tmpReader As System.Data.SqlClient.SqlDataReader

		mySQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
		mySQL += " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
		' DENOMINATOR:
		' Number of patients seen during the reporting period.
		mySQL += " select @nEligible = count(distinct a.patient_id) "
		' Each visit is joined to its patient and to its case on both patient_id and case_id, so a
		' visit whose case row is missing is dropped.
		mySQL += " from visits a, patient b, cases c "
		' The end date gets " 23:59" so that visits later on the last day fall inside the
		' range, as in the message check below.
		mySQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
		mySQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
		' A visit belongs to the provider in three ways. First, any daily treatment on it names
		' the provider. Second, a treatment row has no treating provider and the case provider
		' matches. Third, the visit has no treatment rows and the case provider matches. Example:
		' the visit has treatments by provider 5 plus one null row, the case provider is 7, and 7
		' is selected, so the second branch includes it.
		mySQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
		mySQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
		mySQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
		mySQL += "  "
		mySQL += "  "
		' Repeats the denominator filter word for word and adds the message check, so met patients
		' are a subset of eligible ones.
		mySQL += " select @nPerformanceMet = count(distinct a.patient_id) "
		mySQL += " from visits a, patient b, cases c "
		mySQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
		mySQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
		mySQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
		mySQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
		mySQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
		' The message only has to fall in the reporting range, not near a particular visit. A
		' patient whose two address columns are both NULL never matches, because the equality
		' comparisons are not true for NULL.
		mySQL += " and exists (select * from direct_email where date_email between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and (from_email = b.direct_email or from_email = b.rep_email_address) )"
		mySQL += " "
		mySQL += " if @nEligible > 0 and @nPerformanceMet > 0 "
		mySQL += " begin"
		mySQL += "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
		mySQL += "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
		mySQL += " end "
		mySQL += " select @nEligible, @nPerformanceMet, @nPerformanceRate"

		Try

			tmpReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, mySQL)
			If tmpReader.Read() = True Then
				Eligible = intNullToEmpty(tmpReader(0))
				PerformanceMet = intNullToEmpty(tmpReader(1))
				PerformanceRate = tmpReader.GetDecimal(2)
			End If

		Catch ex As Exception
			MessageBox.Show(ex.ToString())
		Finally
			If tmpReader IsNot Nothing Then tmpReader.Close()
		End Try

		' Lists patients behind the denominator; distinct on name and id collapses a patient's
		' multiple visits into one row.
		DenominatorSQL = " select distinct first_name, last_name, a.patient_id "
		DenominatorSQL += " from visits a, patient b, cases c "
		DenominatorSQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
		DenominatorSQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
		DenominatorSQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
		DenominatorSQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
		DenominatorSQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

		' Same filter as the numerator count, returned for listing.
		NumeratorSQL = " select distinct first_name, last_name, a.patient_id "
		NumeratorSQL += " from visits a, patient b, cases c "
		NumeratorSQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
		NumeratorSQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
		NumeratorSQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
		NumeratorSQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
		NumeratorSQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
		NumeratorSQL += " and exists (select * from direct_email where date_email between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and (from_email = b.direct_email or from_email = b.rep_email_address) )"

		Return True

	End Function

	''' <summary>
	''' Counts order detail lines for 'xray' or 'mri' orders created in the range, and the image
	''' rows linked to them. Unlike the other three measures, cmbProvider is not used.
	''' </summary>
	Private Function MEASURE_Imaging20(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean

		Dim mySQL As String
		Dim tmpReader As System.Data.SqlClient.SqlDataReader

		mySQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
		mySQL += " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
		' DENOMINATOR:
		' Number of images ordered during the reporting period.
		mySQL += " select @nEligible = count(*) "
		' count(*) without distinct counts each detail line of a qualifying order, so an order
		' with three detail lines adds 3.
		mySQL += " from patient_orders a, patient_orders_detail b "
		mySQL += " where a.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
		mySQL += " and a.patient_id = b.patient_id and a.patient_order_id = b.patient_order_id "
		' Only these two order_type values count as imaging.
		mySQL += " and a.order_type in ('xray','mri') "
		mySQL += "  "
		mySQL += "  "
		' Counts patient_images rows, not orders: a detail line with two images adds 2 to the
		' numerator but only 1 to the denominator.
		mySQL += " select @nPerformanceMet = count(*) "
		mySQL += " from patient_images a, patient_orders b, patient_orders_detail c "
		mySQL += " where b.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
		mySQL += " and b.patient_id = c.patient_id and b.patient_order_id = c.patient_order_id "
		' An image matches a detail line only when patient, patient order and order id all agree.
		mySQL += " and c.patient_id = a.patient_id and c.patient_order_id = a.patient_order_id and c.order_id = a.order_id "
		mySQL += " and b.order_type in ('xray','mri') "
		mySQL += " "
		mySQL += " if @nEligible > 0 and @nPerformanceMet > 0 "
		mySQL += " begin"
		mySQL += "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
		' Example: 10 detail lines with 4 linked images gives round(0.4,4) * 100 = 40.00.
		mySQL += "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
		mySQL += " end "
		mySQL += " select @nEligible, @nPerformanceMet, @nPerformanceRate"

		Try

			tmpReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, mySQL)
			If tmpReader.Read() = True Then
				Eligible = intNullToEmpty(tmpReader(0))
				PerformanceMet = intNullToEmpty(tmpReader(1))
				PerformanceRate = tmpReader.GetDecimal(2)
			End If

		Catch ex As Exception
			MessageBox.Show(ex.ToString())
		Finally
			If tmpReader IsNot Nothing Then tmpReader.Close()
		End Try

		' One row per order detail line, as in the count, with the patient name and the order
		' description added. The inner joins to patient and orders drop lines whose patient or
		' order row is missing.
		DenominatorSQL = " select first_name, last_name, a.patient_id, a.order_type, d.description "
		DenominatorSQL += " from patient_orders a, patient_orders_detail b, patient c, orders d "
		DenominatorSQL += " where a.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
		DenominatorSQL += " and a.patient_id = b.patient_id and a.patient_order_id = b.patient_order_id and a.patient_id = c.patient_id "
		DenominatorSQL += " and b.order_id = d.order_id and a.order_type in ('xray','mri') "

		' One row per linked image, with its image_path; the joins mirror the numerator count,
		' with patient and orders added for display.
		NumeratorSQL = " select first_name, last_name, a.patient_id, b.order_type, d.description, a.image_path "
		NumeratorSQL += " from patient_images a, patient_orders b, patient c, orders d, patient_orders_detail e "
		NumeratorSQL += " where b.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
		NumeratorSQL += " and a.patient_id = b.patient_id and a.patient_order_id = b.patient_order_id and a.patient_id = c.patient_id "
		NumeratorSQL += " and e.patient_id = a.patient_id and e.patient_order_id = a.patient_order_id and e.order_id = a.order_id "
		NumeratorSQL += " and e.order_id = d.order_id and b.patient_id = e.patient_id and b.patient_order_id = e.patient_order_id and b.order_type in ('xray','mri') "

		' The return value is True even when the counting query fails.
		Return True

	End Function
End Class
