' Stands in for the maker's standard screen (Melralin.Solutions.swfrmStandard.swfrmStandard): the base
' form of every screen, with the command panel down its left side and a Close button on it.
Imports Melralin.Solutions.swWindowControls

Namespace Melralin.Solutions.swfrmStandard

    Public Class swfrmStandard
        Inherits Form

        Public WithEvents pnlStandard As swPanel
        Public WithEvents swButtonClose As swButtonGeneric
        Public myDataset As DataSet

        ''' <summary>The screen's number, written with its audit rows.</summary>
        Public Property ZScreenId As Integer
        Public Property ZTableName As String

        Private bLoadCompleteCalled As Boolean

        Public Sub New()
            pnlStandard = New swPanel()
            swButtonClose = New swButtonGeneric()
            myDataset = New DataSet()
            pnlStandard.SuspendLayout()
            SuspendLayout()

            ' The font the screens' Designer sizes (AutoScaleBaseSize 7 x 17) were made with.
            Font = New Font("Microsoft Sans Serif", 11.25!)

            swButtonClose.Location = New Point(8, 8)
            swButtonClose.Name = "swButtonClose"
            swButtonClose.Text = "Close"
            swButtonClose.TabIndex = 0
            pnlStandard.Controls.Add(swButtonClose)
            pnlStandard.Dock = DockStyle.Left
            pnlStandard.Name = "pnlStandard"
            pnlStandard.Size = New Size(80, 300)
            Controls.Add(pnlStandard)

            pnlStandard.ResumeLayout(False)
            ResumeLayout(False)
        End Sub

        ''' <summary>Called once, after the form's Load handlers have run; screens fill their lists here.</summary>
        Public Overridable Function LoadComplete(ByVal bnew As Boolean) As Boolean
            Return True
        End Function

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If Not bLoadCompleteCalled Then
                bLoadCompleteCalled = True
                LoadComplete(True)
            End If
        End Sub

        Private Sub swButtonClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles swButtonClose.Click
            Close()
        End Sub

    End Class

End Namespace
