Imports Xunit

Public Class StartTests

    <Fact>
    Public Sub AMenuEntryOpensItsScreenAsAnMdiChild()
        Using window As New OfficeActivities.MainWindow()
            window.Show()
            ' Clicks the "Test Encryption" entry under the first top-level menu; First throws if
            ' no drop-down entry has exactly that text.
            CType(window.MainMenuStrip.Items(0), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().First(Function(item) item.Text = "Test Encryption").PerformClick()
            ' Single fails the test unless the click left exactly one MDI child open.
            Dim child As Form = window.MdiChildren.Single()
            Assert.IsType(Of melralin.solutions.chirowrite.officeactivities.TestEncryption)(child)
            Assert.True(child.Visible)
        End Using
    End Sub

End Class
