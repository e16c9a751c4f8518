''' <summary>The main MDI window: its Screens menu opens each top-level screen as an MDI child.</summary>
Public Class MainWindow
    Inherits Form

    ''' <summary>
    ''' The one Screens menu that every AddScreen call adds its entry to; no other menu is placed on
    ''' the strip.
    ''' </summary>
    Private ReadOnly screensMenu As New ToolStripMenuItem("&Screens")

    Public Sub New()
        Text = "Office Activities"
        IsMdiContainer = True
        Size = New Size(1200, 850)
        WindowState = FormWindowState.Maximized
        Dim menu As New MenuStrip()
        menu.Items.Add(screensMenu)
        ' MainMenuStrip names this strip as the window's main menu, the one that Windows Forms
        ' merges MDI child menus into.
        MainMenuStrip = menu
        Controls.Add(menu)
        ' Each call adds one entry in this order. The lambda is only stored here, so a screen's
        ' form is not built until its entry is clicked.
        AddScreen("Test Encryption", Function() New melralin.solutions.chirowrite.officeactivities.TestEncryption())
        AddScreen("Hash Validator", Function() New melralin.solutions.chirowrite.officeactivities.HashValidator())
        AddScreen("Check In/Out", Function() New melralin.solutions.chirowrite.officeactivities.CheckInOut())
        AddScreen("Intake Patients", Function() New melralin.solutions.chirowrite.officeactivities.ChiroIntakePatients())
        AddScreen("Check Mail", Function() New melralin.solutions.chirowrite.officeactivities.CheckMail())
        AddScreen("Direct E-Mail", Function() New melralin.solutions.chirowrite.officeactivities.DirectEmail())
        AddScreen("External Reporting", Function() New melralin.solutions.chirowrite.officeactivities.ExternalReporting())
        AddScreen("Orders List", Function() New melralin.solutions.chirowrite.officeactivities.GenerateOrdersList())
        AddScreen("Health Surveillance", Function() New melralin.solutions.chirowrite.officeactivities.HealthSurveillance())
        AddScreen("Vaccination Reports", Function() New melralin.solutions.chirowrite.officeactivities.VacReport())
        AddScreen("Meaningful Use Statistics", Function() New melralin.solutions.chirowrite.officeactivities.MeaningfulUseStatistics())
        AddScreen("Reminders", Function() New melralin.solutions.chirowrite.officeactivities.Reminders())
        AddScreen("Patient Lists", Function() New melralin.solutions.chirowrite.officeactivities.GeneratePatientLists())
        AddScreen("Quality Reporting", Function() New melralin.solutions.chirowrite.officeactivities.QualityReporting())
    End Sub

    ''' <summary>Adds a menu entry that opens the screen as an MDI child of this window.</summary>
    Private Sub AddScreen(ByVal caption As String, ByVal create As Func(Of Form))
        ' The handler calls create on every click, so clicking the same entry twice opens two
        ' separate instances of that screen.
        screensMenu.DropDownItems.Add(caption, Nothing,
            Sub()
                Dim screen As Form = create()
                ' Setting MdiParent before Show opens the screen inside this window. This needs
                ' IsMdiContainer to be set first, which the constructor does.
                screen.MdiParent = Me
                screen.Show()
            End Sub)
    End Sub

End Class
