Imports Xunit

Public Class StartTests

    <Fact>
    Public Sub MainWindowIsAnMdiContainerWithTheScreensMenu()
        Using window As New OfficeActivities.MainWindow()
            Assert.True(window.IsMdiContainer)
            Assert.NotNull(window.Screens)
        End Using
    End Sub

End Class
