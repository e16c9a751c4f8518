Imports System.Data.SqlClient
Imports System.Reflection
Imports Xunit

''' <summary>What the tests share: the program's connections, its SQL, finding controls, message boxes.</summary>
Public Module TestSupport

    Private bConnected As Boolean

    ''' <summary>Opens the program's connections the way the start does, once.</summary>
    Public Sub Connect()
        If bConnected Then Return
        OfficeActivities.Program.Connect()
        bConnected = True
    End Sub

    ''' <summary>Runs SQL on the program's first connection, values as @p0, @p1, ...; returns the first column of the first row.</summary>
    Public Function Sql(ByVal text As String, ByVal ParamArray values() As Object) As Object
        Connect()
        Using cmd As New SqlCommand(text, Melralin.Solutions.globals.swglobals.gDBConnection1)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i.ToString, If(values(i), DBNull.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function Find(Of T As Control)(ByVal screen As Form, ByVal name As String) As T
        Return CType(screen.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Runs the action and returns the texts of the message boxes it showed, closing each one (with pressYes, pressing Yes where there is one).</summary>
    Public Function MessagesOf(ByVal action As Action, Optional ByVal pressYes As Boolean = False) As List(Of String)
        Dim shown As New List(Of String)
        Using timer As New Timer() With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                        shown.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                        Dim yes As Button = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) pressYes AndAlso b.Text.Replace("&", "") = "Yes")
                        If yes IsNot Nothing Then yes.PerformClick() Else box.Close()
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return shown
    End Function

End Module
