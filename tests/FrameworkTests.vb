Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports Xunit
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swdbhelper
Imports Melralin.Solutions.swWindowControls
Imports melralin.solutions.chirowrite.officeactivities

Public Class FrameworkTests

    <Fact>
    Public Sub TestEncryptionDecryptsBackTheTextTyped()
        Using screen As New TestEncryption()
            screen.Show()
            ' The same screen encrypts and then decrypts. The encrypted box must differ from the
            ' typed text, and the decrypted box must equal it.
            Find(Of TextBox)(screen, "txtData").Text = "Patient 42: Hello"
            Find(Of Button)(screen, "pbEncrypt").PerformClick()
            Find(Of Button)(screen, "pbDecrypt").PerformClick()
            Assert.NotEqual("Patient 42: Hello", Find(Of TextBox)(screen, "txtEncrypted").Text)
            Assert.Equal("Patient 42: Hello", Find(Of TextBox)(screen, "txtDecrypted").Text)
        End Using
    End Sub

    <Fact>
    Public Sub HashValidatorAsksForAnEmptyHashFile()
        Using screen As New HashValidator()
            screen.Show()
            Find(Of TextBox)(screen, "txtFile").Text = "/tmp/record.txt"
            ' With only the data file filled, validation stops at the missing hash file. The
            ' expected text includes its trailing space.
            Assert.Equal({"Hash file not selected. "}, MessagesOf(Sub() Find(Of Button)(screen, "pbValidate").PerformClick()))
        End Using
    End Sub

    ''' <summary>Points mu_setup.ccr_path at a fresh folder holding record.txt and its hash file record.hash.</summary>
    Private Shared Function HashedRecord() As String
        ' Connect must run before mu_setup is written. The update-then-insert points the existing
        ' or a new settings row at this folder.
        Connect()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        If dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text, "update mu_setup set ccr_path = @path", New SqlParameter("@path", folder)) = 0 Then
            dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text, "insert into mu_setup (ccr_path) values (@path)", New SqlParameter("@path", folder))
        End If
        File.WriteAllText(Path.Combine(folder, "record.txt"), "Visit 2014-03-01: lumbar adjustment")
        ' The hash is taken from the file as first written, so any later change to record.txt must
        ' make validation report a mismatch.
        swglobals.CreateHashFile(Path.Combine(folder, "record.txt"), Path.Combine(folder, "record.hash"), 2)
        Return folder
    End Function

    Private Shared Function Validate(ByVal folder As String) As List(Of String)
        Using screen As New HashValidator()
            screen.Show()
            Find(Of TextBox)(screen, "txtHash").Text = Path.Combine(folder, "record.hash")
            Find(Of TextBox)(screen, "txtFile").Text = Path.Combine(folder, "record.txt")
            ' Both paths are filled before the click, so the one returned text is the comparison
            ' result.
            Return MessagesOf(Sub() Find(Of Button)(screen, "pbValidate").PerformClick())
        End Using
    End Function

    <Fact>
    Public Sub HashValidatorMatchesTheFileItsHashWasMadeFrom()
        Assert.Equal({"The supplied hash file matches the original file."}, Validate(HashedRecord()))
    End Sub

    <Fact>
    Public Sub HashValidatorRejectsAnEditedFile()
        Dim folder As String = HashedRecord()
        ' Appending after hashing changes the file's content but not its hash file.
        File.AppendAllText(Path.Combine(folder, "record.txt"), " and massage")
        Assert.Equal({"The file does not match the hash that was supplied."}, Validate(folder))
    End Sub

    <Fact>
    Public Sub EncryptionAESRoundTripsForBothKeySizes()
        ' Each key size must round-trip. Mode 1 output hides the plain text, and mode 2 restores
        ' it, including the non-ASCII character.
        For Each keySize As Integer In {128, 256}
            Dim secret As String = swglobals.EncryptionAES("Jürgen's record", 1, keySize)
            Assert.DoesNotContain("record", secret)
            Assert.Equal("Jürgen's record", swglobals.EncryptionAES(secret, 2, keySize))
        Next
    End Sub

    <Fact>
    Public Sub GetKeyIsMaxPlusOneAndReservesNothing()
        Connect()
        ' A throwaway table keeps the results independent of real data. The Finally drops it even
        ' when an assert fails.
        dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text, "create table framework_keys (key_id int)")
        Try
            ' An empty table gives 1, so a missing maximum counts as 0.
            Assert.Equal(1, swglobals.GetKey("framework_keys", "key_id"))
            dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text, "insert into framework_keys (key_id) values (@id)", New SqlParameter("@id", 41))
            Assert.Equal(42, swglobals.GetKey("framework_keys", "key_id"))
            ' A second call with no insert returns the same 42, so GetKey reserves nothing between
            ' calls.
            Assert.Equal(42, swglobals.GetKey("framework_keys", "key_id"))
        Finally
            dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text, "drop table framework_keys")
        End Try
    End Sub

    <Fact>
    Public Sub LoadComboBoxRunsTheQueryOfAPositiveId()
        Connect()
        dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text,
            "insert into combo_box_definitions (combo_box_id, query_text) values (@id, @query)",
            New SqlParameter("@id", 9001), New SqlParameter("@query", "select 8, 'Eight'"))
        Using form As New Form(), combo As New swComboBox With {.ZComboBoxId = 9001}
            form.Controls.Add(combo)
            combo.LoadComboBox()
            Assert.Equal("Eight", combo.Text)
            ' SelectedValue holds the query's first column and is expected to join into the filter
            ' text as 8.
            Assert.Equal("p.id = '8'", "p.id = '" + combo.SelectedValue + "'")
            ' Setting -1 is expected to clear the selection.
            combo.SelectedValue = -1
            Assert.Equal(-1, combo.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub LoadComboBoxListsTheItemsOfANegativeIdInOrder()
        Connect()
        ' Rows are inserted out of sort order, so the assertion proves LoadComboBox orders by
        ' sort_order.
        For Each item In {({"B", "Between", "2"}), ({"E", "Equal to", "1"})}
            dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text,
                "insert into combo_box_items (combo_box_id, item_value, item_text, sort_order) values (@id, @value, @text, @order)",
                New SqlParameter("@id", -9001), New SqlParameter("@value", item(0)), New SqlParameter("@text", item(1)), New SqlParameter("@order", CInt(item(2))))
        Next
        Using form As New Form(), combo As New swComboBox With {.ZComboBoxId = -9001}
            form.Controls.Add(combo)
            ' The item added beforehand must be gone after loading, because the assertion lists
            ' only the two database items.
            combo.Items.Add("from the Designer")
            combo.LoadComboBox()
            Assert.Equal({"Equal to", "Between"}, combo.Items.Cast(Of Object)().Select(Function(item) item.ToString()))
            ' Selecting by item value is expected to show that item's text.
            combo.SelectedValue = "B"
            Assert.Equal("Between", combo.Text)
        End Using
    End Sub

End Class
