Imports System.Data.SqlClient
Imports Xunit
Imports Melralin.Solutions.globals
Imports melralin.solutions.chirowrite.officeactivities

''' <summary>The orders list: the range's orders with their details, narrowed by each filter; printing.</summary>
Public Class OrdersListTests

    ''' <summary>Adds an order (with one detail line) for a new patient and returns the order's id.</summary>
    Private Shared Function AddOrder(ByVal sLast As String, ByVal sType As String, ByVal testDate As Object, ByVal sStatus As String,
                                     ByVal iProvider As Integer, ByVal iOffice As Integer, ByVal sDetail As String) As Integer
        ' Each order gets its own patient; scope_identity returns the new id as a decimal, which
        ' CInt converts.
        Dim iPatient As Integer = CInt(Sql("insert into patient (last_name, first_name) values (@p0, 'Ann'); select scope_identity()", sLast))
        ' These tables take explicit ids, so the next one is max + 1, or 1 for an empty table.
        Dim iOrder As Integer = CInt(Sql("select isnull(max(patient_order_id), 0) + 1 from patient_orders"))
        Dim iDetail As Integer = CInt(Sql("select isnull(max(order_id), 0) + 1 from orders"))
        ' A Nothing status goes to the database as null; provider or office 0 match none of the
        ' new ones.
        Sql("insert into patient_orders (patient_order_id, patient_id, order_type, status, test_dt, provider_id, office_id) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
               iOrder, iPatient, sType, sStatus, testDate, iProvider, iOffice)
        Sql("insert into orders (order_id, description) values (@p0, @p1)", iDetail, sDetail)
        ' Every order gets the same option and indication, which the list appends as ", Two views,
        ' Indication: Pain".
        Sql("insert into patient_orders_detail (patient_id, patient_order_id, order_id, option_description, indication) values (@p0, @p1, @p2, 'Two views', 'Pain')",
               iPatient, iOrder, iDetail)
        Return iOrder
    End Function

    ''' <summary>The listed orders among the given ones, as id: order text, by id.</summary>
    Private Shared Function Listed(ByVal screen As GenerateOrdersList, ByVal ids() As Integer) As String()
        ' Column 0 holds the order id.
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = screen.fgOrders
        ' Only the given ids are kept, so orders left by other tests do not change the result.
        Return Enumerable.Range(1, grid.Rows.Count - 1).Where(Function(r) ids.Contains(CInt(grid(r, 0)))).
            Select(Function(r) CStr(grid(r, 0)) & ": " & CStr(grid(r, "order"))).OrderBy(Function(s) s).ToArray()
    End Function

    Private Shared Function Search(ByVal screen As GenerateOrdersList, ByVal ids() As Integer) As Integer()
        screen.pbSearch.PerformClick()
        ' Reads back the id in front of each colon, keeping Listed's sort.
        Return Listed(screen, ids).Select(Function(s) CInt(s.Split(":"c)(0))).ToArray()
    End Function

    <Fact>
    Public Sub ListsTheRangesOrdersWithDetailsNarrowedByEachFilter()
        Connect()
        Dim iProvider As Integer = CInt(Sql("select isnull(max(provider_id), 0) + 1 from providers"))
        Sql("insert into providers (provider_id, last_name, first_name) values (@p0, 'Orderly', 'Pat')", iProvider)
        Dim iOffice As Integer = CInt(Sql("select isnull(max(office_id), 0) + 1 from offices"))
        Sql("insert into offices (office_id, name) values (@p0, 'Orders Office')", iOffice)
        ' The range below runs through this day plus 2, so the "outside" order, 30 days later,
        ' falls beyond it.
        Dim day As New Date(2031, 3, 10)
        Dim xray As Integer = AddOrder("Xray", "XRay", day, "Completed", iProvider, iOffice, "Lumbar spine")
        ' This order has no status and provider 0; only its office matches the new office.
        Dim mri As Integer = AddOrder("Mri", "MRI", day.AddDays(1), Nothing, 0, iOffice, "Knee")
        ' Office 0: this order matches only the provider filter.
        Dim lab As Integer = AddOrder("Lab", "Lab", day, "Active", iProvider, 0, "Blood count")
        Dim outside As Integer = AddOrder("Outside", "XRay", day.AddDays(30), "Completed", iProvider, iOffice, "Neck")
        Dim all() As Integer = {xray, mri, lab, outside}

        Using screen As New GenerateOrdersList()
            screen.Show()
            screen.dtpFromDate.Value = day
            screen.dtpToDate.Value = day.AddDays(2)
            ' The outside order is excluded by date alone, as every filter is still empty.
            Assert.Equal({xray, mri, lab}, Search(screen, all))
            ' Each order text is the detail description, the option, then "Indication:" and the
            ' indication.
            Assert.Equal({xray & ": Lumbar spine, Two views, Indication: Pain", mri & ": Knee, Two views, Indication: Pain", lab & ": Blood count, Two views, Indication: Pain"},
                         Listed(screen, all))

            ' Checking XRay keeps only the XRay order in range; the outside order would match but
            ' lies beyond the dates.
            screen.rbXRAY.Checked = True
            Assert.Equal({xray}, Search(screen, all))
            screen.rbMRI.Checked = True
            Assert.Equal({mri}, Search(screen, all))
            ' With MRI unchecked as well, the following searches expect no type filter.
            screen.rbMRI.Checked = False

            screen.cmbProvider.SelectedValue = iProvider
            ' The MRI order's provider is 0, so it drops out.
            Assert.Equal({xray, lab}, Search(screen, all))
            ' The following searches expect index 0 to leave the provider unfiltered.
            screen.cmbProvider.SelectedIndex = 0
            screen.cmbOffice.SelectedValue = iOffice
            ' The lab order has office 0, so it drops out.
            Assert.Equal({xray, mri}, Search(screen, all))
            screen.cmbOffice.SelectedIndex = 0
            ' Pending takes in the orders with no status and the active ones.
            screen.cmbStatus.Text = "Pending"
            ' The MRI order has no status and the lab order is Active; the Completed XRay order is
            ' left out.
            Assert.Equal({mri, lab}, Search(screen, all))
            screen.cmbStatus.Text = "Completed"
            Assert.Equal({xray}, Search(screen, all))
        End Using
    End Sub

    ''' <summary>Print opens the print preview of the grid, every column shown, each time it is pressed (under Mono it needs an installed printer: tests/run adds one).</summary>
    <Fact>
    Public Sub PrintOpensThePreviewOfTheGrid()
        Connect()
        Using screen As New GenerateOrdersList()
            screen.Show()
            Dim preview As PrintPreviewDialog = Nothing
            ' The pages the preview shows (Mono's preview control keeps them in page_infos).
            Dim pagesField As Reflection.FieldInfo = GetType(PrintPreviewControl).GetField("page_infos", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' Set by the timer's handler and read after the modal preview closes.
            Dim pages As Integer = 0
            ' Run twice to show that a second press opens the preview again.
            For Each time As Integer In {1, 2}
                preview = Nothing
                pages = 0
                ' The preview is modal, so PerformClick does not return until it closes; this
                ' timer ticks inside the dialog's message loop, finds it, counts its pages and
                ' closes it.
                Using timer As New Timer() With {.Interval = 100}
                    AddHandler timer.Tick, Sub()
                                               preview = Application.OpenForms.OfType(Of PrintPreviewDialog)().FirstOrDefault()
                                               If preview Is Nothing Then Return
                                               timer.Stop()
                                               ' Refresh makes the control lay out its pages before
                                               ' page_infos is read.
                                               preview.PrintPreviewControl.Refresh()
                                               pages = DirectCast(pagesField.GetValue(preview.PrintPreviewControl), Drawing.Printing.PreviewPageInfo()).Length
                                               preview.Close()
                                           End Sub
                    timer.Start()
                    ' Printing must raise no message box.
                    Assert.Empty(MessagesOf(Sub() screen.pbPrintOrder.PerformClick()))
                End Using
                ' If the timer never found a dialog, preview is still Nothing here and the test
                ' fails.
                Assert.Same(screen.fgOrders.PrintParameters.PrintDocument, preview.Document)
                ' At actual size the grid's columns (850 pixels) don't fit the page's 650: the last ones print on a second page.
                Assert.Equal(2, pages)
            Next
        End Using
    End Sub

End Class

''' <summary>The patient list: each kind of criterion, Clear and the screen's messages (its phone list: ReportTests).</summary>
Public Class PatientListsTests

    ''' <summary>Adds a patient of the given sex and age (in whole years) and returns its id.</summary>
    Private Shared Function AddPatient(ByVal sSex As String, ByVal iAge As Integer) As Integer
        ' The first name is the sex and age, for example "Female40"; the birth date is iAge years
        ' and 10 more days back, so this year's birthday has passed and the whole-year age is
        ' iAge.
        Return CInt(Sql("insert into patient (last_name, first_name, sex, date_of_birth, address_1, city, state, zip, phone_1) " &
                           "values ('List', @p0, @p1, @p2, '1 Main St', 'Springfield', 'IL', '62701', '555-0100'); select scope_identity()",
                           sSex & iAge.ToString, sSex, Date.Today.AddYears(-iAge).AddDays(-10)))
    End Function

    Private Shared Function NextId(ByVal sTable As String, ByVal sColumn As String) As Integer
        ' Table and column names are joined into the SQL text; the callers pass only fixed names.
        Return CInt(Sql("select isnull(max(" & sColumn & "), 0) + 1 from " & sTable))
    End Function

    ''' <summary>Presses Search and returns which of the given patients the result list shows.</summary>
    Private Shared Function Search(ByVal screen As GeneratePatientLists, ByVal ParamArray ids() As Integer) As Integer()
        screen.pbSearch.PerformClick()
        ' Each list item's Text holds the patient id; the result keeps only the given ids, in
        ' ascending order.
        Return screen.lvPatientList.Items.Cast(Of ListViewItem)().Select(Function(item) CInt(item.Text)).Where(Function(id) ids.Contains(id)).OrderBy(Function(id) id).ToArray()
    End Function

    Private Shared Function RowOf(ByVal screen As GeneratePatientLists, ByVal id As Integer) As String()
        ' Single throws unless exactly one item has the id; the row's first entry is the item's
        ' own text.
        Return screen.lvPatientList.Items.Cast(Of ListViewItem)().Single(Function(item) item.Text = id.ToString).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(subItem) subItem.Text).ToArray()
    End Function

    ''' <summary>
    ''' sEnd defaults to empty for the types that take one bound.
    ''' </summary>
    Private Shared Sub SetAge(ByVal screen As GeneratePatientLists, ByVal sType As String, ByVal sBegin As String, Optional ByVal sEnd As String = "")
        screen.cmbAgeSearchType.SelectedValue = sType
        screen.txtAgeBegin.Text = sBegin
        screen.txtAgeEnd.Text = sEnd
    End Sub

    <Fact>
    Public Sub FindsThePatientsOfASexAndAge()
        Connect()
        Dim woman40 As Integer = AddPatient("Female", 40), man40 As Integer = AddPatient("Male", 40)
        Dim woman20 As Integer = AddPatient("Female", 20), woman60 As Integer = AddPatient("Female", 60)
        Using screen As New GeneratePatientLists()
            screen.Show()
            screen.rbFemale.Checked = True
            SetAge(screen, "Between", "35", "45")
            ' Between 35 and 45 keeps only the 40-year-old woman; the man is excluded by the
            ' Female filter.
            Assert.Equal({woman40}, Search(screen, woman40, man40, woman20, woman60))
            ' The row holds the id, last name, first name, birth date as yyyy-MM-dd, sex, two
            ' empty columns, the address on two lines and the phone.
            Assert.Equal({woman40.ToString, "List", "Female40", Date.Today.AddYears(-40).AddDays(-10).ToString("yyyy-MM-dd"), "Female", "", "",
                          "1 Main St" & vbCrLf & "Springfield, IL 62701", "555-0100"}, RowOf(screen, woman40))
        End Using
    End Sub

    <Fact>
    Public Sub EachAgeSearchType()
        Connect()
        ' Ages 30, 40 and 50: the bounds are inclusive, so "Greater than or equal to 40" gives the
        ' last two and "Less than or equal to 40" the first two.
        Dim ids() As Integer = {AddPatient("Male", 30), AddPatient("Male", 40), AddPatient("Male", 50)}
        Using screen As New GeneratePatientLists()
            screen.Show()
            SetAge(screen, "Between", "35", "45")
            Assert.Equal({ids(1)}, Search(screen, ids))
            SetAge(screen, "Greater than or equal to", "40")
            Assert.Equal({ids(1), ids(2)}, Search(screen, ids))
            SetAge(screen, "Less than or equal to", "40")
            Assert.Equal({ids(0), ids(1)}, Search(screen, ids))
            SetAge(screen, "Equal to", "50")
            Assert.Equal({ids(2)}, Search(screen, ids))
        End Using
    End Sub

    <Fact>
    Public Sub FindsThePatientsWithAChosenDiagnosis()
        Connect()
        Dim sick As Integer = AddPatient("Male", 33), other As Integer = AddPatient("Male", 33)
        ' Both ids are read before inserting; the codes use iCode and iCode + 1.
        Dim iCategory As Integer = NextId("categories", "category_id"), iCode As Integer = NextId("diagnostic_codes", "diagnostic_id")
        Dim sDescription As String = "Sprain " & iCode.ToString
        Sql("insert into categories (category_id, description, cat_type, sequence_no) values (@p0, @p1, 'Diagnosis', 1)", iCategory, "Spine " & iCategory.ToString)
        Sql("insert into diagnostic_codes (diagnostic_id, code, description, status) values (@p0, 'S33.5', @p1, 'Active'), (@p2, 'M54.5', 'Low back pain', 'Active')",
               iCode, sDescription, iCode + 1)
        ' The category maps both codes, in sequence order, as the available codes then list them.
        Sql("insert into categories_mapping (category_id, mapped_id, cat_type, sequence_no) values (@p0, @p1, 'Diagnosis', 1), (@p0, @p2, 'Diagnosis', 2)", iCategory, iCode, iCode + 1)
        For Each pair In {({sick, iCode}), ({other, iCode + 1})}
            ' Each patient gets one visit today with one diagnosis, S33.5 for the first and M54.5
            ' for the second.
            Dim iVisit As Integer = CInt(Sql("insert into visits (patient_id, visit_date) values (@p0, getdate()); select scope_identity()", pair(0)))
            Sql("insert into phys_exam_diagnosis (visit_id, diagnostic_id) values (@p0, @p1)", iVisit, pair(1))
        Next
        Using screen As New GeneratePatientLists()
            screen.Show()
            ' Index 2 selects the tab holding the category and code controls used next.
            screen.tbGeneratePatientList.SelectedIndex = 2
            screen.cmbCategories.SelectedIndex = screen.cmbCategories.FindStringExact("Spine " & iCategory.ToString)
            Assert.Equal({"S33.5", "M54.5"}, Enumerable.Range(1, screen.fgAvailableCodes.Rows.Count - 1).Select(Function(r) CStr(screen.fgAvailableCodes(r, 1))))
            ' RowSel 1 picks S33.5, the first available code.
            screen.fgAvailableCodes.RowSel = 1
            screen.btnAdd.PerformClick()
            Assert.Equal(sDescription, screen.fgQueryCodes(1, 2))
            Assert.Equal({sick}, Search(screen, sick, other))
            ' Column 9 holds the matched diagnosis, labelled with its code in the form "(ICD9:
            ' code)".
            Assert.Equal("(ICD9: S33.5) " & sDescription, RowOf(screen, sick)(9))
        End Using
    End Sub

    <Fact>
    Public Sub FindsThePatientsWhoHadAMedicationOrNot()
        Connect()
        Dim taking As Integer = AddPatient("Female", 50), notTaking As Integer = AddPatient("Female", 50)
        Dim sMedication As String = "Testamol " & taking.ToString
        Sql("insert into patient_medications (patient_id, medication, strength_value, strength_unit) values (@p0, @p1, '500', 'mg')", taking, sMedication)
        Using screen As New GeneratePatientLists()
            screen.Show()
            screen.cmbMedications.SelectedValue = sMedication
            screen.rbHas.Checked = True
            Assert.Equal({taking}, Search(screen, taking, notTaking))
            ' Columns 9 and 10 hold the medication and its strength, value and unit joined by a
            ' space.
            Assert.Equal({sMedication, "500 mg"}, RowOf(screen, taking).Skip(9))
            screen.rbHasNot.Checked = True
            ' Has Not returns the patient with no row for that medication.
            Assert.Equal({notTaking}, Search(screen, taking, notTaking))
        End Using
    End Sub

    <Fact>
    Public Sub FindsThePatientsByLabValuesWithAndAndWithOr()
        Connect()
        Dim both As Integer = AddPatient("Male", 60), sugarOnly As Integer = AddPatient("Male", 60)
        Dim a1cOnly As Integer = AddPatient("Male", 60), neither As Integer = AddPatient("Male", 60)
        Dim sSugar As String = "Glucose " & both.ToString, sA1c As String = "A1c " & both.ToString
        ' Each entry holds a patient, a glucose value and an A1c value; against > 100 and > 7 only
        ' the first passes both, and every one but the last passes one or more.
        For Each result In {({both, 150, 8}), ({sugarOnly, 150, 5}), ({a1cOnly, 90, 8}), ({neither, 90, 5})}
            Dim iResult As Integer = NextId("patient_lab_results", "lab_result_id")
            ' Each pass inserts two rows using iResult and iResult + 1, so the next pass's NextId
            ' starts after them.
            Sql("insert into patient_lab_results (lab_result_id, patient_id, test_name, test_result_value, test_unit_measure, numeric_result) values (@p0, @p1, @p2, @p3, 'mg/dL', 'Y'), (@p4, @p1, @p5, @p6, '%', 'Y')",
                   iResult, result(0), sSugar, result(1).ToString, iResult + 1, sA1c, result(2).ToString)
        Next
        Using screen As New GeneratePatientLists()
            screen.Show()
            screen.tbGeneratePatientList.SelectedIndex = 3
            For Each criterion In {({sSugar, "100"}), ({sA1c, "7"})}
                screen.cmbTestName.SelectedValue = criterion(0)
                screen.cmbLogicalValueExpression.SelectedItem = ">"
                screen.txtResultValue.Text = criterion(1)
                screen.pbAdd.PerformClick()
            Next
            ' One list item per added criterion.
            Assert.Equal(2, screen.lvLabResultSearch.Items.Count)
            Dim patients() As Integer = {both, sugarOnly, a1cOnly, neither}
            ' With the default And, only the patient over both thresholds is found.
            Assert.Equal({both}, Search(screen, patients))
            Assert.Equal({sSugar, "150 mg/dL", sA1c, "8 %"}, RowOf(screen, both).Skip(9))
            screen.tbGeneratePatientList.SelectedIndex = 3
            screen.rbOr.Checked = True
            ' With Or, any patient over one threshold is found.
            Assert.Equal({both, sugarOnly, a1cOnly}, Search(screen, patients))
        End Using
    End Sub

    <Fact>
    Public Sub ClearEmptiesEveryCriterion()
        Connect()
        Dim iCode As Integer = NextId("diagnostic_codes", "diagnostic_id")
        Sql("insert into diagnostic_codes (diagnostic_id, code, description, status) values (@p0, '000', @p1, 'Active')", iCode, "Cleared " & iCode.ToString)
        Using screen As New GeneratePatientLists()
            screen.Show()
            screen.rbMale.Checked = True
            SetAge(screen, "Between", "1", "99")
            ' The last ethnicity item, so Clear must empty it.
            screen.cmbEthnicity.SelectedIndex = screen.cmbEthnicity.Items.Count - 1
            screen.tbGeneratePatientList.SelectedIndex = 2
            screen.txtContains.Text = "Cleared"
            screen.txtIcdCode.Text = "000"
            screen.fgAvailableCodes.RowSel = 1
            screen.btnAdd.PerformClick()
            screen.tbGeneratePatientList.SelectedIndex = 3
            ' The lab criterion is added straight to the list, not through pbAdd.
            screen.lvLabResultSearch.Items.Add("Glucose").SubItems.AddRange({">", "100"})
            screen.rbOr.Checked = True
            screen.rbHas.Checked = True
            screen.txtResultValue.Text = "5"
            ' Header plus the one added code.
            Assert.Equal(2, screen.fgQueryCodes.Rows.Count)
            screen.pbClearSearch.PerformClick()
            ' After Clear only And is checked.
            Assert.Equal({False, False, False, False, False, False, True},
                         {screen.rbMale.Checked, screen.rbFemale.Checked, screen.rbAll.Checked, screen.rbHas.Checked, screen.rbHasNot.Checked, screen.rbOr.Checked, screen.rbAnd.Checked})
            Assert.Equal({"", "", "", "", "", "", "", "", "", "", ""},
                         {screen.cmbAgeSearchType.Text, screen.txtAgeBegin.Text, screen.txtAgeEnd.Text, screen.cmbRace.Text, screen.cmbEthnicity.Text, screen.cmbLanguage.Text,
                          screen.cmbMedications.Text, screen.cmbTestName.Text, screen.txtContains.Text, screen.txtIcdCode.Text, screen.txtResultValue.Text})
            Assert.Equal(0, screen.lvLabResultSearch.Items.Count)
            ' Only the header row is left.
            Assert.Equal(1, screen.fgQueryCodes.Rows.Count)
            ' The available codes still include the added one after Clear.
            Assert.Contains("Cleared " & iCode.ToString, Enumerable.Range(1, screen.fgAvailableCodes.Rows.Count - 1).Select(Function(r) CStr(screen.fgAvailableCodes(r, 2))))
        End Using
    End Sub

    <Fact>
    Public Sub AnAgeRangeEndingBelowItsStartIsRefused()
        Connect()
        Using screen As New GeneratePatientLists()
            screen.Show()
            SetAge(screen, "Between", "50", "30")
            ' Each invalid range gives exactly one message: end below start, a missing end, then a
            ' non-number.
            Assert.Equal({"The ending age range can not be less than the beginning age range."}, MessagesOf(Sub() screen.pbSearch.PerformClick()))
            SetAge(screen, "Between", "50")
            Assert.Equal({"Please enter an ending age for the age range."}, MessagesOf(Sub() screen.pbSearch.PerformClick()))
            SetAge(screen, "Between", "50", "x")
            Assert.Equal({"Please enter whole numbers for the age range."}, MessagesOf(Sub() screen.pbSearch.PerformClick()))
        End Using
    End Sub

    <Fact>
    Public Sub ASearchThatFindsNobodySaysSo()
        Connect()
        Using screen As New GeneratePatientLists()
            screen.Show()
            ' No patient is 150, so the search finds nobody; Print on that empty list then gives
            ' its own message.
            SetAge(screen, "Equal to", "150")
            Assert.Equal({"Zero records found! No patients meet this criteria."}, MessagesOf(Sub() screen.pbSearch.PerformClick()))
            Assert.Equal({"Search result field has no entries!"}, MessagesOf(Sub() screen.pbPrint.PerformClick()))
        End Using
    End Sub

End Class
