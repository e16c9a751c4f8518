Imports System.Data.SqlClient
Imports Melralin.Solutions.globals

''' <summary>The program's start: reads the settings, opens the connections, sets the globals and shows the main window.</summary>
Public Module Program

    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        ' As on Windows, an error in a screen is shown and the program goes on (Mono would end it).
        AddHandler Application.ThreadException, Sub(sender, e) MessageBox.Show(e.Exception.Message, "Office Activities", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Connect()
        Application.Run(New MainWindow())
    End Sub

    ''' <summary>Opens the three connections the screens use and sets the globals from the settings.</summary>
    Public Sub Connect()
        Dim settings = My.Settings
        swglobals.gDBConnection1 = OpenConnection(settings.ConnectionString)
        swglobals.gDBConnection2 = OpenConnection(settings.ConnectionString)
        swglobals.gDBConnection4 = OpenConnection(settings.ConnectionString)
        swglobals.gnEmployeeId = settings.EmployeeId
        swglobals.gSystemOfficeId = settings.OfficeId
        swglobals.gTimeOffset = settings.TimeOffset
        swglobals.gNickNameRule = settings.NickNameRule
        swglobals.gEnableMultiOffice = settings.EnableMultiOffice
        swglobals.gLaunchCheckinAssignments = settings.LaunchCheckinAssignments
        swglobals.gApplicationExeDirectory = AppDomain.CurrentDomain.BaseDirectory
        If Not swglobals.gApplicationExeDirectory.EndsWith(IO.Path.DirectorySeparatorChar) Then
            swglobals.gApplicationExeDirectory &= IO.Path.DirectorySeparatorChar
        End If
        If settings.DirectMailboxFolder <> "" Then EMRDirect.phiMail.PhiMailConnector.MailboxFolder = settings.DirectMailboxFolder
        swglobals.gApplicationDirectory = swglobals.gApplicationExeDirectory
        swglobals.gGetChiroIntakePatientsURLDebug = settings.IntakeServiceURL
        swglobals.gEncryptionKey = settings.EncryptionKey
    End Sub

    Private Function OpenConnection(ByVal connectionString As String) As SqlConnection
        Dim connection As New SqlConnection(connectionString)
        connection.Open()
        Return connection
    End Function

End Module
