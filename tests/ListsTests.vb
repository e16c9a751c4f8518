Imports System.Data.SqlClient
Imports Xunit
Imports Melralin.Solutions.globals
Imports melralin.solutions.chirowrite.officeactivities

''' <summary>The orders list: the range's orders with their details, narrowed by each filter; printing.</summary>
Public Class OrdersListTests

    Private Shared Function Scalar(ByVal sSql As String, ByVal ParamArray values() As Object) As Object
        Connect()
        Using cmd As New SqlCommand(sSql, swglobals.gDBConnection1)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i.ToString, If(values(i), DBNull.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Adds an order (with one detail line) for a new patient and returns the order's id.</summary>
    Private Shared Function AddOrder(ByVal sLast As String, ByVal sType As String, ByVal testDate As Object, ByVal sStatus As String,
                                     ByVal iProvider As Integer, ByVal iOffice As Integer, ByVal sDetail As String) As Integer
        Dim iPatient As Integer = CInt(Scalar("insert into patient (last_name, first_name) values (@p0, 'Ann'); select scope_identity()", sLast))
        Dim iOrder As Integer = CInt(Scalar("select isnull(max(patient_order_id), 0) + 1 from patient_orders"))
        Dim iDetail As Integer = CInt(Scalar("select isnull(max(order_id), 0) + 1 from orders"))
        Scalar("insert into patient_orders (patient_order_id, patient_id, order_type, status, test_dt, provider_id, office_id) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
               iOrder, iPatient, sType, sStatus, testDate, iProvider, iOffice)
        Scalar("insert into orders (order_id, description) values (@p0, @p1)", iDetail, sDetail)
        Scalar("insert into patient_orders_detail (patient_id, patient_order_id, order_id, option_description, indication) values (@p0, @p1, @p2, 'Two views', 'Pain')",
               iPatient, iOrder, iDetail)
        Return iOrder
    End Function

    ''' <summary>The listed orders among the given ones, as id: order text, by id.</summary>
    Private Shared Function Listed(ByVal screen As GenerateOrdersList, ByVal ids() As Integer) As String()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = screen.fgOrders
        Return Enumerable.Range(1, grid.Rows.Count - 1).Where(Function(r) ids.Contains(CInt(grid(r, 0)))).
            Select(Function(r) CStr(grid(r, 0)) & ": " & CStr(grid(r, "order"))).OrderBy(Function(s) s).ToArray()
    End Function

    Private Shared Function Search(ByVal screen As GenerateOrdersList, ByVal ids() As Integer) As Integer()
        screen.pbSearch.PerformClick()
        Return Listed(screen, ids).Select(Function(s) CInt(s.Split(":"c)(0))).ToArray()
    End Function

    <DatabaseFact>
    Public Sub ListsTheRangesOrdersWithDetailsNarrowedByEachFilter()
        Connect()
        Dim iProvider As Integer = CInt(Scalar("select isnull(max(provider_id), 0) + 1 from providers"))
        Scalar("insert into providers (provider_id, last_name, first_name) values (@p0, 'Orderly', 'Pat')", iProvider)
        Dim iOffice As Integer = CInt(Scalar("select isnull(max(office_id), 0) + 1 from offices"))
        Scalar("insert into offices (office_id, name) values (@p0, 'Orders Office')", iOffice)
        Dim day As New Date(2031, 3, 10)
        Dim xray As Integer = AddOrder("Xray", "XRay", day, "Completed", iProvider, iOffice, "Lumbar spine")
        Dim mri As Integer = AddOrder("Mri", "MRI", day.AddDays(1), Nothing, 0, iOffice, "Knee")
        Dim lab As Integer = AddOrder("Lab", "Lab", day, "Active", iProvider, 0, "Blood count")
        Dim outside As Integer = AddOrder("Outside", "XRay", day.AddDays(30), "Completed", iProvider, iOffice, "Neck")
        Dim all() As Integer = {xray, mri, lab, outside}

        Using screen As New GenerateOrdersList()
            screen.Show()
            screen.dtpFromDate.Value = day
            screen.dtpToDate.Value = day.AddDays(2)
            Assert.Equal({xray, mri, lab}, Search(screen, all))
            Assert.Equal({xray & ": Lumbar spine, Two views, Indication: Pain", mri & ": Knee, Two views, Indication: Pain", lab & ": Blood count, Two views, Indication: Pain"},
                         Listed(screen, all))

            screen.rbXRAY.Checked = True
            Assert.Equal({xray}, Search(screen, all))
            screen.rbMRI.Checked = True
            Assert.Equal({mri}, Search(screen, all))
            screen.rbMRI.Checked = False

            screen.cmbProvider.SelectedValue = iProvider
            Assert.Equal({xray, lab}, Search(screen, all))
            screen.cmbProvider.SelectedIndex = 0
            screen.cmbOffice.SelectedValue = iOffice
            Assert.Equal({xray, mri}, Search(screen, all))
            screen.cmbOffice.SelectedIndex = 0
            ' Pending takes in the orders with no status and the active ones.
            screen.cmbStatus.Text = "Pending"
            Assert.Equal({mri, lab}, Search(screen, all))
            screen.cmbStatus.Text = "Completed"
            Assert.Equal({xray}, Search(screen, all))
        End Using
    End Sub

    ''' <summary>Print opens the print preview of the grid (under Mono it needs an installed printer: tests/run adds one).</summary>
    <DatabaseFact>
    Public Sub PrintOpensThePreviewOfTheGrid()
        Connect()
        Using screen As New GenerateOrdersList()
            screen.Show()
            Dim preview As PrintPreviewDialog = Nothing
            Dim pages As Integer = 0
            AddHandler screen.fgOrders.PrintParameters.PrintDocument.PrintPage, Sub() pages += 1
            Using timer As New Timer() With {.Interval = 100}
                AddHandler timer.Tick, Sub()
                                           preview = Application.OpenForms.OfType(Of PrintPreviewDialog)().FirstOrDefault()
                                           If preview Is Nothing Then Return
                                           timer.Stop()
                                           preview.PrintPreviewControl.Refresh()
                                           preview.Close()
                                       End Sub
                timer.Start()
                Assert.Empty(MessagesOf(Sub() screen.pbPrintOrder.PerformClick()))
            End Using
            Assert.Same(screen.fgOrders.PrintParameters.PrintDocument, preview.Document)
            Assert.Equal(1, pages)
        End Using
    End Sub

End Class
