' Lets the user view a clinical XML document stored in a folder, either whole or as a chosen
' subset of its sections. The constructor normalises and loads the file, then lists each body
' section in the grid. The View button reloads the file from disk and builds a temporary XML file
' that points at a CDA.xsl stylesheet copied beside it. That temporary file is opened through the
' shell. Closing the form deletes the stylesheet copies and the temporary file. GetHeader must run
' before ViewBySection because ViewBySection pastes in the header text that GetHeader builds.
Imports System.ComponentModel
Imports System.Xml
Imports Melralin.Solutions.swfrmStandard
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.dbhelper
Imports Melralin.Solutions.swWindowControls

Public Class ViewCCDA
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Shared by every method. ViewBySection overwrites it with the reduced document, which is why
    ''' btnView_Click reloads it from disk first.
    ''' </summary>
    Dim xmlDoc As New XmlDocument
    ''' <summary>
    ''' Folder that holds the source file, the stylesheet copy and the temporary view file.
    ''' </summary>
    Dim path As String = ""
    Dim _name As String = ""
    ''' <summary>
    ''' Temporary output file. Both view modes write to it in append mode, so btnView_Click deletes
    ''' it before each write.
    ''' </summary>
    Dim viewingTmp As String = ""
    ''' <summary>
    ''' Header elements serialised by GetHeader and inserted verbatim by ViewBySection.
    ''' </summary>
    Dim header As String = ""

    ''' <summary>
    ''' Rewrites the source file in place before loading it, so the file on disk is permanently
    ''' changed once the form has been opened.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal fname As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.path = path
        _name = fname
        Dim fpath = path & "\" & _name
        ' Removes every occurrence of one fixed two-character sequence from the raw text.
        Dim x As String = My.Computer.FileSystem.ReadAllText(fpath).Replace(ChrW(&HA0D) & ChrW(&HD00), "")
        ' The case-insensitive replace turns any UTF-16 declaration into a plain version-only one,
        ' so the rewritten file no longer claims that encoding.
        Dim u As String = Replace(x, "<?xml version=""1.0"" encoding=""UTF-16""?>", "<?xml version=""1.0""?>", 1, -1, CompareMethod.Text)
        My.Computer.FileSystem.WriteAllText(fpath, u, False)

        ' With no resolver, external resources referenced by the file are not fetched during Load.
        xmlDoc.XmlResolver = Nothing
        Try
            xmlDoc.Load(fpath)
        Catch ex As Exception
            MsgBox(ex.ToString)
            MsgBox(u)
        End Try

        viewingTmp = path & "\viewingTmp.xml"

        ' Selects whole-document mode. The CheckedChanged handler disables the section grid
        ' whenever this option is checked.
        rbViewAll.Checked = True

        ' Fills the grid from whatever xmlDoc holds at this point.
        GetSections()
    End Sub

  
    ''' <summary>
    ''' Each radio handler acts only when its own option becomes checked, so the two handlers
    ''' together toggle the grid.
    ''' </summary>
    Private Sub rbViewAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbViewAll.CheckedChanged
        If rbViewAll.Checked Then
            fgSelections.Enabled = False
        End If

    End Sub

    Private Sub rbViewSections_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbViewSections.CheckedChanged
        If rbViewSections.Checked Then
            fgSelections.Enabled = True
        End If
    End Sub

    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click

        ' Reloads the document because a previous section view replaced xmlDoc's contents.
        xmlDoc.Load(path & "\" & _name)

        If My.Computer.FileSystem.FileExists(viewingTmp) Then
            My.Computer.FileSystem.DeleteFile(viewingTmp)
        End If

        ' The stylesheet is copied only when it is missing. The temporary file refers to it by a
        ' relative href, so it must sit in the same folder.
        If Not My.Computer.FileSystem.FileExists(path & "\" & "CDA.xsl") Then
            My.Computer.FileSystem.CopyFile(gApplicationExeDirectory & "templates\" & "CDA.xsl", path & "\" & "CDA.xsl")
        End If

        If rbViewSections.Checked Then
            GetHeader()
            ViewBySection()
        End If

        If rbViewAll.Checked Then
            ' Each assignment to InnerXml reparses the whole document. Any existing declaration is
            ' removed before a single declaration and the stylesheet instruction are placed in
            ' front.
            xmlDoc.InnerXml = Replace(xmlDoc.InnerXml, "<?xml version=""1.0""?>", "", 1, -1, CompareMethod.Text)
            xmlDoc.InnerXml = Replace(xmlDoc.InnerXml, "<?xml version=""1.0"" encoding=""UTF-8""?>", "", 1, -1, CompareMethod.Text)
            xmlDoc.InnerXml = Replace(xmlDoc.InnerXml, "<?xml version=""1.0"" encoding=""UTF-16""?>", "", 1, -1, CompareMethod.Text)
            xmlDoc.InnerXml = "<?xml version=""1.0""?><?xml-stylesheet type=""text/xsl"" href=""CDA.xsl""?> " & xmlDoc.InnerXml
            My.Computer.FileSystem.WriteAllText(viewingTmp, xmlDoc.InnerXml, True)
            ' Opens the file with the shell's default handler for .xml. Dispose releases only the
            ' Process object, not the program that was launched.
            Dim myProc As Process = New Process()
            Dim myPro As ProcessStartInfo = New ProcessStartInfo(viewingTmp)
            myPro.UseShellExecute = True
            myPro.WindowStyle = ProcessWindowStyle.Normal
            myProc.StartInfo = myPro
            myProc.Start()
            myProc.Dispose()
        End If

        ' The logged text is the file name plus the date. Now.Date has a midnight time, and
        ' Substring(0, 19) drops the trailing "Z" of the "u" format, leaving "yyyy-MM-dd
        ' 00:00:00".
        AuditInsert(ZScreenId, gnCurrentPatientId, 0, 0, _name & " - " & Now.Date.ToString("u").Substring(0, 19), "", "patient", "View File", "A")

    End Sub

    
    ''' <summary>
    ''' Copies selected top-level children of ClinicalDocument into header. Only each element's
    ''' inner XML is kept, so attributes on those elements are lost. Output follows the fixed loop
    ''' order below, not document order, and repeated elements each get their own wrapper.
    ''' </summary>
    Private Sub GetHeader()
        header = ""
        Dim xmlnodeName As String = "a:ClinicalDocument"
        Dim xmlNodeCount As Integer = 0
        Dim nsmgr As XmlNamespaceManager

        nsmgr = New XmlNamespaceManager(xmlDoc.NameTable)
        ' XPath cannot match a default namespace without a prefix, so "a" is mapped to the HL7
        ' namespace.
        nsmgr.AddNamespace("a", "urn:hl7-org:v3")
        Dim xmlNodeList As XmlNodeList = xmlDoc.SelectNodes(xmlnodeName, nsmgr)
        Dim xmlNewNode As XmlNode

        For Each xmlNewNode In xmlNodeList
            For Each xmlchild As XmlNode In xmlNewNode.SelectNodes("a:recordTarget", nsmgr)
                header = header & "<recordTarget>" & xmlchild.InnerXml & vbCrLf & "</recordTarget>"
            Next

            For Each xmlchild As XmlNode In xmlNewNode.SelectNodes("a:author", nsmgr)
                header = header & "<author>" & xmlchild.InnerXml & vbCrLf & "</author>"
            Next

            For Each xmlchild As XmlNode In xmlNewNode.SelectNodes("a:dataEnterer", nsmgr)
                header = header & "<dataEnterer>" & xmlchild.InnerXml & vbCrLf & "</dataEnterer>"
            Next

            For Each xmlchild As XmlNode In xmlNewNode.SelectNodes("a:informant", nsmgr)
                header = header & "<informant>" & xmlchild.InnerXml & vbCrLf & "</informant>"
            Next

            For Each xmlchild As XmlNode In xmlNewNode.SelectNodes("a:custodian", nsmgr)
                header = header & "<custodian>" & xmlchild.InnerXml & vbCrLf & "</custodian>"
            Next

            For Each xmlchild As XmlNode In xmlNewNode.SelectNodes("a:informationRecipient", nsmgr)
                header = header & "<informationRecipient>" & xmlchild.InnerXml & vbCrLf & "</informationRecipient>"
            Next

            For Each xmlchild As XmlNode In xmlNewNode.SelectNodes("a:legalAuthenticator", nsmgr)
                header = header & "<legalAuthenticator>" & xmlchild.InnerXml & vbCrLf & "</legalAuthenticator>"
            Next

            For Each xmlchild As XmlNode In xmlNewNode.SelectNodes("a:authenticator", nsmgr)
                header = header & "<authenticator>" & xmlchild.InnerXml & vbCrLf & "</authenticator>"
            Next

            For Each xmlchild As XmlNode In xmlNewNode.SelectNodes("a:participant", nsmgr)
                header = header & "<participant>" & xmlchild.InnerXml & vbCrLf & "</participant>"
            Next

            For Each xmlchild As XmlNode In xmlNewNode.SelectNodes("a:documentationOf", nsmgr)
                header = header & "<documentationOf>" & xmlchild.InnerXml & vbCrLf & "</documentationOf>"
            Next

        Next

    End Sub

    ''' <summary>
    ''' The root element declares urn:hl7-org:v3 as the default namespace, so the unprefixed header
    ''' tags and pasted section markup are parsed in that namespace.
    ''' </summary>
    Private Sub ViewBySection()

        Dim myString As String = "<?xml version=""1.0""?><?xml-stylesheet type=""text/xsl"" href=""CDA.xsl""?>" & vbCrLf & _
       "<ClinicalDocument xmlns=""urn:hl7-org:v3"" xmlns:cda=""urn:hl7-org:v3""" & vbCrLf & "xmlns:gsd=""http://aurora.regenstrief.org/GenericXMLSchema""" & vbCrLf & "xmlns:sch=""http://www.ascc.net/xml/schematron"" xmlns:xlink=""http://www.w3.org/TR/WD-xlink""" & vbCrLf & _
       "xmlns:sdtc=""urn:hl7-org:sdtc"" xmlns:mif=""urn:hl7-org:v3/mif""" & vbCrLf & "xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""" & vbCrLf & "xsi:schemaLocation=""urn:hl7-org:v3" & vbCrLf & _
       "CDA.xsd"">"

        myString = myString & header

        myString = myString & "<component><structuredBody>"

        For Each ftrow As C1.Win.C1FlexGrid.Row In fgSelections.Rows
            ' Row 0 is the grid's header row, so only data rows are read.
            If ftrow.Index > 0 Then
                If ftrow("check") = True Then
                    'print field
                    myString = myString & "<component><section>"
                    ' The xmlns attributes that InnerXml repeats on each child are stripped
                    ' because the root already supplies that namespace. The stripped text is also
                    ' written back into the grid cell.
                    ftrow("innerxml") = Replace(ftrow("innerxml").ToString(), "xmlns=""urn:hl7-org:v3""", "") & vbCrLf
                    myString = myString & ftrow("innerxml").ToString
                    myString = myString & "</section></component>"
                End If
            End If
        Next

        myString = myString & "</structuredBody></component></ClinicalDocument>"

        ' Parsing the assembled string before it is written means malformed section markup throws
        ' here and no file is written.
        xmlDoc.LoadXml(myString)
        My.Computer.FileSystem.WriteAllText(viewingTmp, myString, True)
        Dim myProc As Process = New Process()
        Dim myPro As ProcessStartInfo = New ProcessStartInfo(viewingTmp)
        myPro.UseShellExecute = True
        myPro.WindowStyle = ProcessWindowStyle.Normal
        myProc.StartInfo = myPro
        myProc.Start()
        myProc.Dispose()

    End Sub

    ''' <summary>
    ''' Rebuilds the grid with one row per section inside structuredBody/component. Each row holds
    ''' the section's title text and its inner XML for ViewBySection to reassemble.
    ''' </summary>
    Private Sub GetSections()
        Dim xmlnodeName As String = "a:ClinicalDocument/a:component/a:structuredBody/a:component"
        Dim xmlNodeCount As Integer = 0
        ' Setting the count to 1 keeps only the header row and clears rows from any earlier fill.
        fgSelections.Rows.Count = 1
        Dim nsmgr As XmlNamespaceManager

        nsmgr = New XmlNamespaceManager(xmlDoc.NameTable)
        nsmgr.AddNamespace("a", "urn:hl7-org:v3")
        Dim xmlNodeList As XmlNodeList = xmlDoc.SelectNodes(xmlnodeName, nsmgr)
        Dim xmlNewNode As XmlNode

        For Each xmlNewNode In xmlNodeList
            For Each xmlchild As XmlNode In xmlNewNode.SelectNodes("a:section", nsmgr)
                Dim rw As C1.Win.C1FlexGrid.Row = fgSelections.Rows.Add()
                ' When a section has a title with at least one child node, the value of its last
                ' child is shown.
                Dim titleNode As XmlNode = xmlchild.SelectSingleNode("a:title", nsmgr)
                If titleNode IsNot Nothing AndAlso titleNode.LastChild IsNot Nothing Then
                    fgSelections(rw.Index, "section") = titleNode.LastChild.Value
                End If
                fgSelections(rw.Index, "innerxml") = xmlchild.InnerXml
                xmlNodeCount += 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Removes stylesheet copies under three names, plus the temporary view file, from the working
    ''' folder. Each file is deleted only if it exists.
    ''' </summary>
    Private Sub ViewCCDA_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'delete xsl and temp files
        If My.Computer.FileSystem.FileExists(path & "\" & "CCD.xsl") Then
            My.Computer.FileSystem.DeleteFile(path & "\" & "CCD.xsl")
        End If

        If My.Computer.FileSystem.FileExists(path & "\" & "CCR.xsl") Then
            My.Computer.FileSystem.DeleteFile(path & "\" & "CCR.xsl")
        End If

        If My.Computer.FileSystem.FileExists(path & "\" & "CDA.xsl") Then
            My.Computer.FileSystem.DeleteFile(path & "\" & "CDA.xsl")
        End If

        If My.Computer.FileSystem.FileExists(viewingTmp) Then
            My.Computer.FileSystem.DeleteFile(viewingTmp)
        End If

    End Sub
End Class
