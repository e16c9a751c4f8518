Imports System.Xml
Imports System.Globalization

Namespace Melralin.Solutions.chirowrite.qrdabuilder

    ' The CDA pieces both QRDA documents share: the element helpers and the header.
    Partial Public Class QDACreator

        ''' <summary>
        ''' Every element is created in this namespace. The xsi and sdtc namespaces are used only
        ''' for prefixed attribute names passed to Add.
        ''' </summary>
        Private Const NsHL7 As String = "urn:hl7-org:v3"
        Private Const NsXsi As String = "http://www.w3.org/2001/XMLSchema-instance"
        Private Const NsSdtc As String = "urn:hl7-org:sdtc"

        Private Const OidLoinc As String = "2.16.840.1.113883.6.1"
        Private Const OidSnomed As String = "2.16.840.1.113883.6.96"
        Private Const OidActCode As String = "2.16.840.1.113883.5.4"
        Private Const OidGender As String = "2.16.840.1.113883.5.1"
        Private Const OidRaceEthnicity As String = "2.16.840.1.113883.6.238"
        Private Const OidSop As String = "2.16.840.1.113883.3.221.5"
        Private Const OidNpi As String = "2.16.840.1.113883.4.6"

        ''' <summary>
        ''' Adds element Name to Parent. Attributes come as name, value pairs; a pair with an empty
        ''' value is left out, and xsi: and sdtc: names get their namespaces.
        ''' </summary>
        Private Function Add(ByVal Parent As XmlNode, ByVal Name As String, ByVal ParamArray Attributes() As String) As XmlElement
            ' Doc must already be set by NewDocument. Children are created in the HL7 namespace as
            ' well, so they inherit the root's default namespace.
            Dim el As XmlElement = Doc.CreateElement(Name, NsHL7)
            Dim i As Integer
            ' Attributes are read in name, value pairs. With an odd count, the last name is
            ' ignored, and with no attributes the loop does not run.
            For i = 0 To Attributes.Length - 2 Step 2
                ' In VB, Nothing compares equal to "", so both empty and Nothing values drop their
                ' pair. For example, "extension", "" gives an id with only its root.
                If Attributes(i + 1) <> "" Then
                    ' Attribute names starting with "xsi:" are split after the prefix and created
                    ' in the XSI namespace, so xsi:type binds to the prefix declared on the root.
                    If Attributes(i).StartsWith("xsi:") Then
                        el.SetAttributeNode(Doc.CreateAttribute("xsi", Attributes(i).Substring(4), NsXsi)).Value = Attributes(i + 1)
                    ElseIf Attributes(i).StartsWith("sdtc:") Then
                        el.SetAttributeNode(Doc.CreateAttribute("sdtc", Attributes(i).Substring(5), NsSdtc)).Value = Attributes(i + 1)
                    Else
                        el.SetAttribute(Attributes(i), Attributes(i + 1))
                    End If
                End If
            Next
            Parent.AppendChild(el)
            Return el
        End Function

        ''' <summary>Adds an element holding Text, or nullFlavor="UNK" when Text is empty.</summary>
        Private Function AddText(ByVal Parent As XmlNode, ByVal Name As String, ByVal Text As String) As XmlElement
            Dim el As XmlElement = Add(Parent, Name)
            ' Whitespace-only text counts as empty, so "  " gives nullFlavor="UNK" rather than an
            ' empty element.
            If Text Is Nothing OrElse Text.Trim = "" Then
                el.SetAttribute("nullFlavor", "UNK")
            Else
                el.InnerText = Text.Trim
            End If
            Return el
        End Function

        Private Sub AddTemplates(ByVal Parent As XmlElement, ByVal ParamArray Roots() As String)
            For Each root As String In Roots
                Add(Parent, "templateId", "root", root)
            Next
        End Sub

        Private Sub AddNewId(ByVal Parent As XmlElement)
            Add(Parent, "id", "root", Guid.NewGuid.ToString)
        End Sub

        ''' <summary>A short date string (current culture) as an HL7 date, "" when it is no date.</summary>
        Private Shared Function HL7Date(ByVal Text As String) As String
            Dim d As Date
            ' TryParse uses the current culture. Nothing, an empty string or unparseable text
            ' gives "", which the callers turn into nullFlavor.
            If Text Is Nothing OrElse Not Date.TryParse(Text, d) Then Return ""
            ' Only the date part is written, as four year digits, two month digits and two day
            ' digits. Any time of day is dropped.
            Return d.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Adds a time element: value from a short date string, or nullFlavor="UNK".</summary>
        Private Function AddTime(ByVal Parent As XmlNode, ByVal Name As String, ByVal DateText As String) As XmlElement
            Dim el As XmlElement = Add(Parent, Name)
            ' A date that cannot be parsed produces nullFlavor="UNK" instead of a value, so low
            ' and high fall back independently of each other.
            If HL7Date(DateText) = "" Then
                el.SetAttribute("nullFlavor", "UNK")
            Else
                el.SetAttribute("value", HL7Date(DateText))
            End If
            Return el
        End Function

        ''' <summary>Adds an effectiveTime with low and high.</summary>
        Private Sub AddPeriod(ByVal Parent As XmlNode, ByVal FromDate As String, ByVal ToDate As String)
            Dim el As XmlElement = Add(Parent, "effectiveTime")
            AddTime(el, "low", FromDate)
            AddTime(el, "high", ToDate)
        End Sub

        Private Sub AddAddress(ByVal Parent As XmlNode, ByVal Address As AddressStruct, ByVal Use As String)
            Dim el As XmlElement = Add(Parent, "addr", "use", Use)
            AddText(el, "streetAddressLine", Address.Street1)
            ' The second street line is written only when it is non-blank. The first line, city,
            ' state and postal code are always written, with nullFlavor when they are blank.
            If Address.Street2 IsNot Nothing AndAlso Address.Street2.Trim <> "" Then AddText(el, "streetAddressLine", Address.Street2)
            AddText(el, "city", Address.City)
            AddText(el, "state", Address.State)
            AddText(el, "postalCode", Address.PostalCode)
            AddText(el, "country", "US")
        End Sub

        Private Sub AddPhone(ByVal Parent As XmlNode, ByVal Phone As PhoneStruct, ByVal Use As String)
            ' A blank or missing phone still writes a telecom element, carrying nullFlavor="UNK"
            ' instead of a use and value.
            If Phone.Telephone Is Nothing OrElse Phone.Telephone.Trim = "" Then
                Add(Parent, "telecom", "nullFlavor", "UNK")
            Else
                ' The number is trimmed and prefixed with "tel:" to form the telecom value.
                Add(Parent, "telecom", "use", Use, "value", "tel:" & Phone.Telephone.Trim)
            End If
        End Sub

        ''' <summary>Adds a name element: prefix (when given), given and family.</summary>
        Private Sub AddName(ByVal Parent As XmlNode, ByVal Title As String, ByVal FirstName As String, ByVal LastName As String)
            Dim el As XmlElement = Add(Parent, "name")
            If Title IsNot Nothing AndAlso Title.Trim <> "" Then AddText(el, "prefix", Title)
            AddText(el, "given", FirstName)
            AddText(el, "family", LastName)
        End Sub

        ''' <summary>The provider as an assigned entity (author, performer): NPI, office address and phone.</summary>
        Private Sub AddProviderEntity(ByVal Parent As XmlElement, ByVal Provider As ProviderObjStruct)
            ' Without an NPI the id keeps its root and carries nullFlavor="UNK" instead of an
            ' extension.
            If Provider.ProviderID Is Nothing OrElse Provider.ProviderID.Trim = "" Then
                Add(Parent, "id", "root", OidNpi, "nullFlavor", "UNK")
            Else
                Add(Parent, "id", "root", OidNpi, "extension", Provider.ProviderID.Trim)
            End If
            AddAddress(Parent, Provider.Address, "WP")
            AddPhone(Parent, Provider.Phone1, "WP")
        End Sub

        ''' <summary>
        ''' Starts a new document with its first header elements (templates, id, code, title, time,
        ''' confidentiality and language) and returns the root element.
        ''' </summary>
        Private Function NewDocument(ByVal Templates() As String, ByVal LoincCode As String, ByVal CodeName As String, ByVal Title As String) As XmlElement
            Dim root As XmlElement
            ' Creating a new XmlDocument here discards the previous document. Add always works on
            ' this Doc, so NewDocument must run before any other helper.
            Doc = New XmlDocument
            Doc.AppendChild(Doc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
            root = Doc.CreateElement("ClinicalDocument", NsHL7)
            ' The xsi and sdtc prefixes are declared once on the root element. The prefixed
            ' attributes that Add creates further down the tree are in their scope.
            root.SetAttribute("xmlns:xsi", NsXsi)
            root.SetAttribute("xmlns:sdtc", NsSdtc)
            Doc.AppendChild(root)
            ' The elements are appended in the CDA header's required order, and the callers add
            ' recordTarget and the later header elements after this function returns.
            Add(root, "realmCode", "code", "US")
            Add(root, "typeId", "root", "2.16.840.1.113883.1.3", "extension", "POCD_HD000040")
            AddTemplates(root, Templates)
            AddNewId(root)
            Add(root, "code", "code", LoincCode, "codeSystem", OidLoinc, "codeSystemName", "LOINC", "displayName", CodeName)
            AddText(root, "title", Title)
            ' This is the local time to the second, written without a time zone offset.
            Add(root, "effectiveTime", "value", Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture))
            Add(root, "confidentialityCode", "code", "N", "codeSystem", "2.16.840.1.113883.5.25")
            Add(root, "languageCode", "code", "en-US")
            Return root
        End Function

        ''' <summary>
        ''' The header after recordTarget: the provider as author, the office as custodian, the
        ''' admin person as legal authenticator, and the reporting period with the provider as
        ''' performer.
        ''' </summary>
        Private Sub AddParticipants(ByVal Root As XmlElement, ByVal FromDate As String, ByVal ToDate As String, ByVal Provider As ProviderObjStruct, ByVal AdminPerson As AdminPersonObjStruct)
            Dim el, entity As XmlElement
            ' The timestamp is taken once, so the author time and the legalAuthenticator time are
            ' identical.
            Dim nowValue As String = Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)

            el = Add(Root, "author")
            Add(el, "time", "value", nowValue)
            entity = Add(el, "assignedAuthor")
            AddProviderEntity(entity, Provider)
            AddText(Add(entity, "assignedPerson"), "name", Provider.Name)

            el = Add(Add(Add(Root, "custodian"), "assignedCustodian"), "representedCustodianOrganization")
            ' A Nothing ProviderID becomes "", which Add drops, leaving the custodian id with only
            ' its root. No nullFlavor is added here.
            Add(el, "id", "root", OidNpi, "extension", If(Provider.ProviderID Is Nothing, "", Provider.ProviderID.Trim))
            ' The office name is used when it is non-empty. Otherwise the provider's name is used,
            ' and a Nothing OrganizationName also falls back because VB compares Nothing equal to
            ' "".
            AddText(el, "name", If(Provider.Address.OrganizationName <> "", Provider.Address.OrganizationName, Provider.Name))
            AddPhone(el, Provider.Phone1, "WP")
            AddAddress(el, Provider.Address, "WP")

            el = Add(Root, "legalAuthenticator")
            Add(el, "time", "value", nowValue)
            Add(el, "signatureCode", "code", "S")
            entity = Add(el, "assignedEntity")
            AddNewId(entity)
            AddName(Add(entity, "assignedPerson"), AdminPerson.Title, AdminPerson.FirstName, AdminPerson.LastName)

            el = Add(Add(Root, "documentationOf", "typeCode", "DOC"), "serviceEvent", "classCode", "PCPR")
            AddPeriod(el, FromDate, ToDate)
            el = Add(el, "performer", "typeCode", "PRF")
            ' el moves down to the performer's time element so that low and high go inside it.
            el = Add(el, "time")
            AddTime(el, "low", FromDate)
            AddTime(el, "high", ToDate)
            ' el steps back up to the performer so that assignedEntity becomes a sibling of time
            ' rather than a child of it.
            el = CType(el.ParentNode, XmlElement)
            entity = Add(el, "assignedEntity")
            AddProviderEntity(entity, Provider)
            AddText(Add(entity, "assignedPerson"), "name", Provider.Name)
        End Sub

        ''' <summary>Adds a section with its templates, code, title and an empty narrative, returned as Text.</summary>
        Private Function AddSection(ByVal Body As XmlElement, ByVal Templates() As String, ByVal LoincCode As String, ByVal Title As String, ByRef Text As XmlElement) As XmlElement
            Dim section As XmlElement = Add(Add(Body, "component"), "section")
            AddTemplates(section, Templates)
            Add(section, "code", "code", LoincCode, "codeSystem", OidLoinc, "codeSystemName", "LOINC", "displayName", Title)
            AddText(section, "title", Title)
            ' The narrative element is handed back through the ByRef Text parameter while the
            ' section itself is the return value. Callers need both.
            Text = Add(section, "text")
            Return section
        End Function

        ''' <summary>Adds a narrative table with the given header cells; rows are added by AddRow.</summary>
        Private Function AddTable(ByVal Text As XmlElement, ByVal ParamArray Headers() As String) As XmlElement
            Dim table As XmlElement = Add(Text, "table", "border", "1")
            Dim row As XmlElement = Add(Add(table, "thead"), "tr")
            For Each h As String In Headers
                Add(row, "th").InnerText = h
            Next
            ' The tbody is returned so that AddRow can append rows after the header row.
            Return Add(table, "tbody")
        End Function

        Private Sub AddRow(ByVal TableBody As XmlElement, ByVal ParamArray Cells() As String)
            Dim row As XmlElement = Add(TableBody, "tr")
            For Each c As String In Cells
                ' Nothing cells become empty td elements, so every row keeps one cell per
                ' argument.
                Add(row, "td").InnerText = If(c, "")
            Next
        End Sub

        ''' <summary>
        ''' The Reporting Parameters section: the reporting period as an observation parameters act.
        ''' </summary>
        Private Sub AddReportingParameters(ByVal Body As XmlElement, ByVal FromDate As String, ByVal ToDate As String)
            Dim text As XmlElement = Nothing
            Dim section As XmlElement = AddSection(Body, New String() {"2.16.840.1.113883.10.20.17.2.1"}, "55187-9", "Reporting Parameters", text)
            Dim act As XmlElement
            ' The narrative shows FromDate and ToDate exactly as given, while the entry's
            ' effectiveTime below reformats them through HL7Date.
            Add(Add(text, "list"), "item").InnerText = "Reporting period: " & FromDate & " - " & ToDate
            act = Add(Add(section, "entry", "typeCode", "DRIV"), "act", "classCode", "ACT", "moodCode", "EVN")
            AddTemplates(act, "2.16.840.1.113883.10.20.17.3.8")
            AddNewId(act)
            Add(act, "code", "code", "252116004", "codeSystem", OidSnomed, "displayName", "Observation Parameters")
            AddPeriod(act, FromDate, ToDate)
        End Sub

        ''' <summary>
        ''' The measure reference of an organizer: the measure's version specific id, its title,
        ''' its version neutral id as setId and, when it has one, its NQF number.
        ''' </summary>
        Private Sub AddMeasureReference(ByVal Organizer As XmlElement, ByVal Title As String, ByVal NQF_No As Integer, ByVal VersionNeutral As String, ByVal VersionSpecific As String)
            Dim doc As XmlElement = Add(Add(Organizer, "reference", "typeCode", "REFR"), "externalDocument", "classCode", "DOC", "moodCode", "EVN")
            Add(doc, "id", "root", "2.16.840.1.113883.4.738", "extension", VersionSpecific)
            ' The NQF id is added only for a positive number, padded to four digits. For example,
            ' 18 gives extension "0018".
            If NQF_No > 0 Then Add(doc, "id", "root", "2.16.840.1.113883.3.560.1", "extension", NQF_No.ToString("0000"))
            Add(doc, "code", "code", "57024-2", "codeSystem", OidLoinc, "codeSystemName", "LOINC", "displayName", "Health Quality Measure Document")
            AddText(doc, "text", Title)
            ' An empty VersionNeutral is dropped by Add, leaving a setId element with no root.
            Add(doc, "setId", "root", VersionNeutral)
        End Sub

    End Class

End Namespace
