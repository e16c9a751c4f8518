Imports System.Data.SqlClient
Imports System.Xml
Imports Melralin.Solutions.globals.swglobals

Namespace Melralin.Solutions.chirowrite.patient

    ''' <summary>
    ''' Shows the medications, problems and allergies of a CDA document and, on the user's word, adds the checked
    ''' ones to the patient's medications (patient_medications), problems (medicalhistory, on the patient's latest
    ''' case) and allergies (patient_medication_allergy).
    ''' </summary>
    Public Class IncorporateCDA
        Inherits Form

        ''' <summary>
        ''' The patient that every insert in Execute is written against.
        ''' </summary>
        Private ReadOnly iPatientId As Integer
        Friend WithEvents lvEntries As New ListView()
        Friend WithEvents btnIncorporate As New Button()

        Public Sub New(ByVal CdaXml As String, ByVal PatientId As Integer, ByVal Folder As String, ByVal FileName As String)
            iPatientId = PatientId
            Text = "Incorporate " & FileName
            ClientSize = New Size(520, 360)
            lvEntries.SetBounds(10, 10, 500, 300)
            lvEntries.View = View.Details
            lvEntries.CheckBoxes = True
            lvEntries.FullRowSelect = True
            lvEntries.Columns.Add("Type", 100)
            lvEntries.Columns.Add("Name", 300)
            lvEntries.Columns.Add("Code", 90)
            btnIncorporate.Text = "Incorporate"
            btnIncorporate.SetBounds(410, 320, 100, 28)
            lvEntries.Name = "lvEntries"
            btnIncorporate.Name = "btnIncorporate"
            Controls.AddRange(New Control() {lvEntries, btnIncorporate})
            ' The entries are read while the form is built. A document that is not well-formed XML
            ' therefore makes LoadXml throw out of the constructor.
            ShowEntries(CdaXml)
        End Sub

        ''' <summary>Lists each entry of the medication (10160-0), problem (11450-4) and allergy (48765-2) sections.</summary>
        Private Sub ShowEntries(ByVal CdaXml As String)
            Dim doc As New XmlDocument()
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            doc.LoadXml(CdaXml)
            ' The prefix h is bound to the HL7 v3 namespace. CDA elements live in that namespace,
            ' so every XPath step below needs the prefix in order to match.
            ns.AddNamespace("h", "urn:hl7-org:v3")
            AddEntries(doc, ns, "Medication", "10160-0", ".//h:manufacturedMaterial/h:code")
            AddEntries(doc, ns, "Problem", "11450-4", ".//h:observation/h:value")
            AddEntries(doc, ns, "Allergy", "48765-2", ".//h:playingEntity/h:code")
        End Sub

        Private Sub AddEntries(ByVal doc As XmlDocument, ByVal ns As XmlNamespaceManager, ByVal sType As String, ByVal sSectionCode As String, ByVal sCodePath As String)
            Dim li As ListViewItem
            Dim code As XmlElement
            ' Selects the entries of every section, anywhere in the document, whose own code child
            ' carries the given code. The section codes are the fixed values passed in by
            ' ShowEntries.
            For Each entry As XmlNode In doc.SelectNodes("//h:section[h:code/@code='" & sSectionCode & "']/h:entry", ns)
                ' The path is relative to the entry, so the first match in the entry's subtree is
                ' used. Entries with no match add no row.
                code = CType(entry.SelectSingleNode(sCodePath, ns), XmlElement)
                If code IsNot Nothing Then
                    li = New ListViewItem(sType)
                    ' The shown name is displayName when it is present, otherwise the element's
                    ' trimmed text. For example, displayName "Aspirin" shows Aspirin, whatever the
                    ' element's text is.
                    li.SubItems.Add(If(code.GetAttribute("displayName") <> "", code.GetAttribute("displayName"), code.InnerText.Trim))
                    li.SubItems.Add(code.GetAttribute("code"))
                    ' Every row starts checked, so the user unchecks the entries to leave out.
                    li.Checked = True
                    lvEntries.Items.Add(li)
                End If
            Next
        End Sub

        Private Sub btnIncorporate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnIncorporate.Click
            Dim iAdded As Integer
            Dim lSnomed As Long
            For Each li As ListViewItem In lvEntries.CheckedItems
                ' The branch follows the Type column text that AddEntries set.
                Select Case li.Text
                    Case "Medication"
                        ' Medications and allergies are stored by their shown name with status
                        ' Active, dated by dbo.offsetdate with gTimeOffset.
                        Execute("insert into patient_medications (patient_id, medication, status, effective_dt) values (@patient, @name, 'Active', dbo.offsetdate(" & gTimeOffset.ToString & "))", li.SubItems(1).Text)
                    Case "Allergy"
                        Execute("insert into patient_medication_allergy (patient_id, medication, status, effective_dt) values (@patient, @name, 'Active', dbo.offsetdate(" & gTimeOffset.ToString & "))", li.SubItems(1).Text)
                    Case "Problem"
                        ' Problems are stored by their numeric code, not by name. A code that is
                        ' not a whole number is skipped and is not counted in iAdded.
                        If Not Long.TryParse(li.SubItems(2).Text, lSnomed) Then Continue For
                        ' The insert selects from cases, which attaches the problem to the
                        ' patient's highest case_id.
                        Execute("insert into medicalhistory (patient_id, case_id, snomed_ct_id) select @patient, max(case_id), @name from cases where patient_id = @patient", lSnomed)
                End Select
                ' Counts each checked medication and allergy, and each problem whose code parsed.
                iAdded += 1
            Next
            MessageBox.Show(iAdded.ToString & " entries were added to the patient's chart.")
            Close()
        End Sub

        Private Sub Execute(ByVal sSql As String, ByVal value As Object)
            Using cmd As New SqlCommand(sSql, gDBConnection1)
                cmd.Parameters.AddWithValue("@patient", iPatientId)
                cmd.Parameters.AddWithValue("@name", value)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
