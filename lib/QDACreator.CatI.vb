Imports System.Xml
Imports System.Globalization
Imports System.Data.SqlClient

Namespace Melralin.Solutions.chirowrite.qrdabuilder

    ' The QRDA Category I documents: one file per patient with the patient's data.
    Partial Public Class QDACreator

        ''' <summary>The root of the patients' ids: the program's chart numbers.</summary>
        Private Const PatientIdRoot As String = "a96b5157-16c1-46e7-8e8a-a650e2fb693f"

        ''' <summary>
        ''' Writes the Category I file of each patient (CatIPatient items) for the period FromDate
        ''' to ToDate into the folder of the Category III summary (mu_setup.ccr_path). Each holds
        ''' the patient's demographics, a reference to each measure in QMList and one entry per data
        ''' element of those measures, the same element found under several measures written once.
        ''' </summary>
        Public Sub GenerateCatI(ByVal FromDate As String, ByVal ToDate As String, ByVal Provider As ProviderObjStruct, ByVal AdminPerson As AdminPersonObjStruct, ByVal Patients As ArrayList)
            ' The folder is read once for the whole run, so every patient's file lands in the same
            ' place. With no ccr_path, folder is "" and each path starts with a lone backslash.
            Dim folder As String = ReportFolder()
            ' Patients is untyped, and For Each casts each item to CatIPatient. An item of another
            ' type ends the loop with a cast error.
            For Each patient As CatIPatient In Patients
                ' A list read from an empty cqm_qrda1_list holds one patient that was never started.
                If patient.QMList Is Nothing Then Continue For
                ' BuildCatI returns nothing and SaveCDA receives only a path, so the two calls
                ' must stay paired: each patient's document is saved before the next patient's
                ' build begins.
                BuildCatI(FromDate, ToDate, Provider, AdminPerson, patient)
                SaveCDA(folder & "\" & CatIFileName(patient.PatientObj))
            Next
        End Sub

        ''' <summary>The folder the screen saves qrda3.xml in: the last ccr_path of mu_setup.</summary>
        Private Shared Function ReportFolder() As String
            ' Stays "" when mu_setup has no rows.
            Dim folder As String = ""
            Using command As New SqlCommand("select ccr_path from mu_setup", Melralin.Solutions.globals.swglobals.gDBConnection1)
                Using reader As SqlDataReader = command.ExecuteReader()
                    ' Every row is read and each one overwrites folder, so with several rows the
                    ' last row returned wins. A NULL ccr_path gives "".
                    While reader.Read
                        folder = If(reader.IsDBNull(0), "", reader.GetValue(0).ToString)
                    End While
                End Using
            End Using
            Return folder
        End Function

        ''' <summary>The file name of a patient's report: qrda1_ID_Last_First.xml, with no character a file name can't hold.</summary>
        Private Shared Function CatIFileName(ByVal Patient As PatientObjStruct) As String
            ' For example, PatientID 12, LastName "Van Dyke" and FirstName "Ann" give
            ' "qrda1_12_Van Dyke_Ann" here and qrda1_12_Van_Dyke_Ann.xml on return.
            Dim name As String = "qrda1_" & Patient.PatientID & "_" & Patient.LastName & "_" & Patient.FirstName
            ' The invalid set depends on the platform. On Windows it includes the backslash and
            ' the other reserved characters; elsewhere it can be as small as the slash and the
            ' null character.
            For Each c As Char In IO.Path.GetInvalidFileNameChars
                name = name.Replace(c, "_"c)
            Next
            ' Spaces and backslashes are replaced on every platform, which the platform's invalid
            ' set alone does not guarantee.
            Return name.Replace(" ", "_").Replace("\", "_") & ".xml"
        End Function

        Private Sub BuildCatI(ByVal FromDate As String, ByVal ToDate As String, ByVal Provider As ProviderObjStruct, ByVal AdminPerson As AdminPersonObjStruct, ByVal Patient As CatIPatient)
            Dim root, body, section, text, tbody, organizer As XmlElement
            ' Holds the keys of data entries already written for this patient. It spans all
            ' measures, so a duplicate listed under a later measure is skipped.
            Dim written As New List(Of String)

            ' The three template ids and document code 55182-0 go to NewDocument. Its result is
            ' the root that the header parts and the body are added to.
            root = NewDocument(New String() {"2.16.840.1.113883.10.20.22.1.1", "2.16.840.1.113883.10.20.24.1.1", "2.16.840.1.113883.10.20.24.1.2"}, _
                               "55182-0", "Quality Measure Report", "QRDA Incidence Report")
            AddRecordTarget(root, Patient.PatientObj)
            AddParticipants(root, FromDate, ToDate, Provider, AdminPerson)
            ' Both sections go inside this one component/structuredBody.
            body = Add(Add(root, "component"), "structuredBody")

            ' text is cleared and then handed to AddSection, and AddTable uses it as the table's
            ' parent. AddSection therefore supplies the section's text element through this
            ' variable.
            text = Nothing
            section = AddSection(body, New String() {"2.16.840.1.113883.10.20.24.2.2", "2.16.840.1.113883.10.20.24.2.3"}, "55186-1", "Measure Section", text)
            tbody = AddTable(text, "Measure", "CMS", "NQF", "Version neutral id", "Version specific id")
            ' Each measure of the patient yields one organizer entry that references the measure
            ' and one row of the narrative table, both in QMList order.
            For Each measure As CatIQualityMeasureStats In Patient.QMList
                ' The organizer's children are added as templates, a fresh id, statusCode and then
                ' the measure reference, which is the sequence the organizer needs.
                organizer = Add(Add(section, "entry"), "organizer", "classCode", "CLUSTER", "moodCode", "EVN")
                AddTemplates(organizer, "2.16.840.1.113883.10.20.24.3.98", "2.16.840.1.113883.10.20.24.3.97")
                AddNewId(organizer)
                Add(organizer, "statusCode", "code", "completed")
                AddMeasureReference(organizer, measure.MeasureTitle, measure.NQF_No, measure.VersionNeutralIdentifier, measure.VersionSpecificIdentifier)
                ' The CMS number is written through ToString and the NQF number through NqfText.
                ' The two identifiers are written as given.
                AddRow(tbody, measure.MeasureTitle, measure.CMS_No.ToString, NqfText(measure.NQF_No), measure.VersionNeutralIdentifier, measure.VersionSpecificIdentifier)
            Next

            ' The reporting parameters sit between the measure section and the patient data
            ' section, as this call order places them.
            AddReportingParameters(body, FromDate, ToDate)

            ' The same text variable is reused and now receives the Patient Data section's text
            ' element.
            section = AddSection(body, New String() {"2.16.840.1.113883.10.20.17.2.4", "2.16.840.1.113883.10.20.24.2.1"}, "55188-7", "Patient Data", text)
            tbody = AddTable(text, "Data element", "Code", "Description", "Start", "End")
            For Each measure As CatIQualityMeasureStats In Patient.QMList
                ' A measure without patient data adds nothing here, but it still appears in the
                ' Measure Section above.
                If measure.PatientDataSection Is Nothing Then Continue For
                For Each item As Object In measure.PatientDataSection
                    ' EntryKey is built from the type name and every public field. The same
                    ' encounter listed under two measures gives one key and is written once, while
                    ' entries that differ in any field are both written.
                    If written.Contains(EntryKey(item)) Then Continue For
                    written.Add(EntryKey(item))
                    ' The table row and the entry are written together, so the narrative has one
                    ' row per entry, in the same order as the entries.
                    AddRow(tbody, EntryLabel(item), Field(item, "Code"), Field(item, "Description"), Field(item, "StartDt"), Field(item, "EndDt"))
                    AddDataEntry(section, item)
                Next
            Next
        End Sub

        ''' <summary>Adds a coded element, or one with nullFlavor="UNK" when Code is empty.</summary>
        Private Sub AddCoded(ByVal Parent As XmlElement, ByVal Name As String, ByVal Code As String, ByVal CodeSystem As String, ByVal DisplayName As String)
            ' A code made only of whitespace counts as empty.
            If Code Is Nothing OrElse Code.Trim = "" Then
                Add(Parent, Name, "nullFlavor", "UNK")
            Else
                ' The code is trimmed, and the display name is written as given.
                Add(Parent, Name, "code", Code.Trim, "codeSystem", CodeSystem, "displayName", DisplayName)
            End If
        End Sub

        ''' <summary>The patient: chart number, SSN, address, phone, name, sex, birth date, race, ethnicity and language.</summary>
        Private Sub AddRecordTarget(ByVal Root As XmlElement, ByVal Patient As PatientObjStruct)
            Dim role, person As XmlElement
            role = Add(Add(Root, "recordTarget"), "patientRole")
            ' The chart-number id is written for every patient, with PatientID as its extension.
            Add(role, "id", "root", PatientIdRoot, "extension", Patient.PatientID)
            ' The second id is added only for a non-blank SSN, and the SSN is trimmed first.
            If Patient.SSN IsNot Nothing AndAlso Patient.SSN.Trim <> "" Then Add(role, "id", "root", "2.16.840.1.113883.4.1", "extension", Patient.SSN.Trim)
            AddAddress(role, Patient.Address, "HP")
            AddPhone(role, Patient.Phone1, "HP")
            person = Add(role, "patient")
            ' Name, gender, birth time, race, ethnicity and language are added in this order,
            ' which is the sequence the CDA patient element requires.
            AddName(person, Patient.Title, Patient.FirstName, Patient.LastName)
            ' A missing sex, race or ethnicity code comes out as nullFlavor UNK through AddCoded.
            AddCoded(person, "administrativeGenderCode", Patient.Sex.Code, OidGender, Patient.Sex.DisplayName)
            AddTime(person, "birthTime", Patient.BirthTime)
            AddCoded(person, "raceCode", Patient.Race.Code, OidRaceEthnicity, Patient.Race.DisplayName)
            AddCoded(person, "ethnicGroupCode", Patient.Ethnicity.Code, OidRaceEthnicity, Patient.Ethnicity.DisplayName)
            If Patient.PreferedLanguage IsNot Nothing AndAlso Patient.PreferedLanguage.Trim <> "" Then
                ' The language is written as a bare code, with no code system.
                Add(Add(person, "languageCommunication"), "languageCode", "code", Patient.PreferedLanguage.Trim)
            End If
        End Sub

        ''' <summary>A field of a data entry as text; "" when the entry has no such field.</summary>
        Private Shared Function Field(ByVal Item As Object, ByVal Name As String) As String
            ' GetField without binding flags finds only public fields. A property, or a private
            ' field of that name, therefore yields "" just like a missing field.
            Dim info As Reflection.FieldInfo = Item.GetType.GetField(Name)
            If info Is Nothing OrElse info.GetValue(Item) Is Nothing Then Return ""
            ' A Date field comes back in the current culture's ToString form. A Nothing value has
            ' already returned "".
            Return info.GetValue(Item).ToString
        End Function

        ''' <summary>What makes two data entries the same: their kind and every field.</summary>
        Private Shared Function EntryKey(ByVal Item As Object) As String
            ' For example, a type Foo with public fields A = "x" and B = Nothing gives "Foo|x|". A
            ' field holding Nothing and one holding "" therefore give the same key.
            Dim key As String = Item.GetType.Name
            ' GetFields lists only public fields, which is the same set that Field can read.
            For Each info As Reflection.FieldInfo In Item.GetType.GetFields
                key &= "|" & Field(Item, info.Name)
            Next
            Return key
        End Function

        ''' <summary>The QDM name of a data entry's kind.</summary>
        Private Shared Function EntryLabel(ByVal Item As Object) As String
            ' The match is on the type's short name, so types with that name in any namespace map
            ' the same way.
            Select Case Item.GetType.Name
                Case "EncounterPerformedStruct" : Return "Encounter, Performed"
                Case "InterventionPerformedStruct" : Return "Intervention, Performed"
                Case "InterventionOrderStruct" : Return "Intervention, Order"
                Case "CommProviderToProvider" : Return "Communication: From Provider to Provider"
                Case "CommPatientToProvider" : Return "Communication: From Patient to Provider"
                Case "DiagnosisActiveStruct" : Return "Diagnosis, Active"
                Case "DiagnosticStudyStruct" : Return "Diagnostic Study, Performed"
                Case "MedicationAdministeredStruct" : Return "Medication, Administered"
                Case "MedicationOrderStruct" : Return "Medication, Order"
                Case "PatientCharacterObsStruct" : Return "Patient Characteristic"
                Case "PatientExamFindingStruct" : Return "Physical Exam, Finding"
                Case "PatientExamPerformedStruct" : Return "Physical Exam, Performed"
                ' NotPerformed is read late-bound, so each ProcedurePerformedStruct must have a
                ' member of that name that converts to Boolean.
                Case "ProcedurePerformedStruct" : Return If(CBool(Item.NotPerformed), "Procedure, Performed (not done)", "Procedure, Performed")
                Case "RiskCategoryStruct" : Return "Risk Category Assessment"
            End Select
            ' Kinds not listed above are labelled with their type name.
            Return Item.GetType.Name
        End Function

        ''' <summary>An entry's narrative: its kind and, when it has one, its description.</summary>
        Private Shared Function EntryText(ByVal Item As Object) As String
            ' For example, "Encounter, Performed: Office visit", or just "Encounter, Performed"
            ' when there is no description.
            If Field(Item, "Description") = "" Then Return EntryLabel(Item)
            Return EntryLabel(Item) & ": " & Field(Item, "Description")
        End Function

        ''' <summary>Starts an entry's act: class and mood codes, templates and a new id.</summary>
        Private Function AddAct(ByVal Parent As XmlElement, ByVal Name As String, ByVal ClassCode As String, ByVal MoodCode As String, ByVal ParamArray Templates() As String) As XmlElement
            ' The templates go in before the id, following the element order of a CDA entry.
            Dim el As XmlElement = Add(Parent, Name, "classCode", ClassCode, "moodCode", MoodCode)
            AddTemplates(el, Templates)
            ' Each act gets a new id. Within one patient, the written-keys check in BuildCatI
            ' keeps the same data entry from getting two.
            AddNewId(el)
            Return el
        End Function

        ''' <summary>Adds the entry's code (as a code or, for Name "value", a CD value) with its value set.</summary>
        Private Sub AddEntryCode(ByVal Parent As XmlElement, ByVal Name As String, ByVal Item As Object)
            ' Only a "value" element gets xsi:type CD. For "code" the attribute is passed as "".
            Dim cdType As String = If(Name = "value", "CD", "")
            ' With no code, nullFlavor NA stands in, but the element still names the entry's value
            ' set.
            If Field(Item, "Code") = "" Then
                Add(Parent, Name, "xsi:type", cdType, "nullFlavor", "NA", "sdtc:valueSet", Field(Item, "ValueSet"))
            Else
                ' displayName is taken from the entry's Description field.
                Add(Parent, Name, "xsi:type", cdType, "code", Field(Item, "Code"), "codeSystem", Field(Item, "CodeSystem"), _
                    "codeSystemName", Field(Item, "CodeSystemName"), "displayName", Field(Item, "Description"), "sdtc:valueSet", Field(Item, "ValueSet"))
            End If
        End Sub

        ''' <summary>The entry's dates: low and high when the entry has an end date, else low alone.</summary>
        Private Sub AddEntryTime(ByVal Parent As XmlElement, ByVal Item As Object)
            Dim el As XmlElement = Add(Parent, "effectiveTime")
            ' The low bound is always written, from StartDt.
            AddTime(el, "low", Field(Item, "StartDt"))
            ' The test is whether the type has an EndDt field, not what the field holds. An EndDt
            ' that is Nothing still reaches AddTime as "".
            If Item.GetType.GetField("EndDt") IsNot Nothing Then AddTime(el, "high", Field(Item, "EndDt"))
        End Sub

        ''' <summary>The common body: code, text, status and dates.</summary>
        Private Sub AddEntryBody(ByVal El As XmlElement, ByVal Item As Object, ByVal Status As String)
            ' The order is code, text, statusCode and then effectiveTime, following the CDA
            ' element sequence, so callers add any further children after this call.
            AddEntryCode(El, "code", Item)
            AddText(El, "text", EntryText(Item))
            Add(El, "statusCode", "code", Status)
            AddEntryTime(El, Item)
        End Sub

        ''' <summary>An order's author: the time it was ordered.</summary>
        Private Sub AddOrderAuthor(ByVal El As XmlElement, ByVal Item As Object)
            Dim author As XmlElement = Add(El, "author")
            ' The order time is the entry's StartDt.
            AddTime(author, "time", Field(Item, "StartDt"))
            ' No author person is written, so the assigned author's id is nullFlavor NA.
            Add(Add(author, "assignedAuthor"), "id", "nullFlavor", "NA")
        End Sub

        ''' <summary>A communication's sender (AUT) and receiver (IRCP).</summary>
        Private Sub AddCommParticipants(ByVal El As XmlElement, ByVal FromCode As String, ByVal FromName As String)
            ' The sender's role code and name come from the caller. For example, a
            ' patient-to-provider communication passes 116154003 "Patient".
            Add(Add(Add(El, "participant", "typeCode", "AUT"), "participantRole", "classCode", "ASSIGNED"), "code", "code", FromCode, "codeSystem", OidSnomed, "displayName", FromName)
            ' The receiver is always code 158965000 "Medical Practitioner", whatever the kind of
            ' communication.
            Add(Add(Add(El, "participant", "typeCode", "IRCP"), "participantRole", "classCode", "ASSIGNED"), "code", "code", "158965000", "codeSystem", OidSnomed, "displayName", "Medical Practitioner")
        End Sub

        ''' <summary>The drug of a medication entry.</summary>
        Private Sub AddConsumable(ByVal El As XmlElement, ByVal Item As Object)
            Dim product As XmlElement = Add(Add(El, "consumable"), "manufacturedProduct", "classCode", "MANU")
            AddTemplates(product, "2.16.840.1.113883.10.20.22.4.23")
            ' The drug's code, code system and value set come from the entry's own Code,
            ' CodeSystem and ValueSet fields.
            AddEntryCode(Add(product, "manufacturedMaterial"), "code", Item)
        End Sub

        ''' <summary>Writes one data entry of the Patient Data section in its QRDA Category I template.</summary>
        Private Sub AddDataEntry(ByVal Section As XmlElement, ByVal Item As Object)
            ' The entry element is added before the type is checked, so a type matched by no case
            ' leaves an empty entry in the section.
            Dim entry As XmlElement = Add(Section, "entry", "typeCode", "DRIV")
            Dim el, inner As XmlElement
            Dim number As Decimal

            ' Each case picks the element name, classCode, moodCode and template ids. Orders use
            ' moodCode RQO with status "new", and everything else uses EVN with "completed".
            Select Case Item.GetType.Name
                Case "EncounterPerformedStruct"
                    el = AddAct(entry, "encounter", "ENC", "EVN", "2.16.840.1.113883.10.20.22.4.49", "2.16.840.1.113883.10.20.24.3.23")
                    AddEntryBody(el, Item, "completed")
                Case "InterventionPerformedStruct"
                    el = AddAct(entry, "act", "ACT", "EVN", "2.16.840.1.113883.10.20.22.4.12", "2.16.840.1.113883.10.20.24.3.32")
                    AddEntryBody(el, Item, "completed")
                Case "InterventionOrderStruct"
                    el = AddAct(entry, "act", "ACT", "RQO", "2.16.840.1.113883.10.20.22.4.39", "2.16.840.1.113883.10.20.24.3.31")
                    AddEntryBody(el, Item, "new")
                    ' The order's author is added after the body, keeping the element sequence.
                    AddOrderAuthor(el, Item)
                Case "CommProviderToProvider"
                    el = AddAct(entry, "act", "ACT", "EVN", "2.16.840.1.113883.10.20.24.3.4")
                    AddEntryBody(el, Item, "completed")
                    AddCommParticipants(el, "158965000", "Medical Practitioner")
                Case "CommPatientToProvider"
                    el = AddAct(entry, "act", "ACT", "EVN", "2.16.840.1.113883.10.20.24.3.2")
                    AddEntryBody(el, Item, "completed")
                    AddCommParticipants(el, "116154003", "Patient")
                Case "DiagnosisActiveStruct"
                    el = AddAct(entry, "observation", "OBS", "EVN", "2.16.840.1.113883.10.20.22.4.4", "2.16.840.1.113883.10.20.24.3.11")
                    ' A diagnosis is an observation with the fixed code "diagnosis". The entry's
                    ' own code goes into value as a CD, after effectiveTime.
                    Add(el, "code", "code", "282291009", "codeSystem", OidSnomed, "displayName", "diagnosis")
                    AddText(el, "text", EntryText(Item))
                    Add(el, "statusCode", "code", "completed")
                    AddEntryTime(el, Item)
                    AddEntryCode(el, "value", Item)
                    ' A nested status observation, linked by REFR, marks the diagnosis "active".
                    inner = Add(Add(el, "entryRelationship", "typeCode", "REFR"), "observation", "classCode", "OBS", "moodCode", "EVN")
                    AddTemplates(inner, "2.16.840.1.113883.10.20.22.4.6", "2.16.840.1.113883.10.20.24.3.94")
                    Add(inner, "code", "code", "33999-4", "codeSystem", OidLoinc, "displayName", "status")
                    Add(inner, "statusCode", "code", "completed")
                    Add(inner, "value", "xsi:type", "CD", "code", "55561003", "codeSystem", OidSnomed, "displayName", "active")
                Case "DiagnosticStudyStruct"
                    el = AddAct(entry, "observation", "OBS", "EVN", "2.16.840.1.113883.10.20.22.4.13", "2.16.840.1.113883.10.20.24.3.18")
                    AddEntryBody(el, Item, "completed")
                Case "MedicationAdministeredStruct"
                    el = AddAct(entry, "act", "ACT", "EVN", "2.16.840.1.113883.10.20.24.3.42")
                    ' The administration act carries the fixed "Administration" code. The drug
                    ' sits in a nested substanceAdministration linked as COMP, which repeats the
                    ' entry's dates.
                    Add(el, "code", "code", "416118004", "codeSystem", OidSnomed, "displayName", "Administration")
                    AddText(el, "text", EntryText(Item))
                    Add(el, "statusCode", "code", "completed")
                    AddEntryTime(el, Item)
                    inner = AddAct(Add(el, "entryRelationship", "typeCode", "COMP"), "substanceAdministration", "SBADM", "EVN", "2.16.840.1.113883.10.20.22.4.16")
                    Add(inner, "statusCode", "code", "completed")
                    AddEntryTime(inner, Item)
                    AddConsumable(inner, Item)
                Case "MedicationOrderStruct"
                    ' An order has no code element of its own. Its drug code is written only
                    ' inside the consumable.
                    el = AddAct(entry, "substanceAdministration", "SBADM", "RQO", "2.16.840.1.113883.10.20.22.4.42", "2.16.840.1.113883.10.20.24.3.47")
                    AddText(el, "text", EntryText(Item))
                    Add(el, "statusCode", "code", "new")
                    AddEntryTime(el, Item)
                    AddConsumable(el, Item)
                    AddOrderAuthor(el, Item)
                Case "PatientCharacterObsStruct"
                    el = AddAct(entry, "observation", "OBS", "EVN", "2.16.840.1.113883.10.20.24.3.103")
                    ' A characteristic carries the fixed ASSERTION code from ActCode, and the
                    ' characteristic's own code goes into value.
                    Add(el, "code", "code", "ASSERTION", "codeSystem", OidActCode, "codeSystemName", "ActCode")
                    AddText(el, "text", EntryText(Item))
                    Add(el, "statusCode", "code", "completed")
                    AddEntryTime(el, Item)
                    AddEntryCode(el, "value", Item)
                Case "PatientExamFindingStruct"
                    el = AddAct(entry, "observation", "OBS", "EVN", "2.16.840.1.113883.10.20.22.4.2", "2.16.840.1.113883.10.20.24.3.57")
                    AddEntryBody(el, Item, "completed")
                    ' A number with its unit is a physical quantity, anything else plain text.
                    If Decimal.TryParse(Field(Item, "Value"), NumberStyles.Number, CultureInfo.InvariantCulture, number) Then
                        ' For example, Value "98.6" with ValueUnits "[degF]" gives a PQ of 98.6,
                        ' and "1,200" parses to 1200 because NumberStyles.Number allows group
                        ' separators. The invariant culture keeps "." as the decimal point on any
                        ' machine.
                        Add(el, "value", "xsi:type", "PQ", "value", number.ToString(CultureInfo.InvariantCulture), "unit", Field(Item, "ValueUnits"))
                    ElseIf Field(Item, "Value") <> "" Then
                        Add(el, "value", "xsi:type", "ST").InnerText = Field(Item, "Value")
                    End If
                Case "PatientExamPerformedStruct"
                    el = AddAct(entry, "observation", "OBS", "EVN", "2.16.840.1.113883.10.20.22.4.13", "2.16.840.1.113883.10.20.24.3.59")
                    AddEntryBody(el, Item, "completed")
                Case "ProcedurePerformedStruct"
                    el = AddAct(entry, "procedure", "PROC", "EVN", "2.16.840.1.113883.10.20.22.4.14", "2.16.840.1.113883.10.20.24.3.64")
                    ' negationInd is set on the procedure element itself, so its code and dates
                    ' describe a procedure that was not done.
                    If CBool(Item.NotPerformed) Then el.SetAttribute("negationInd", "true")
                    AddEntryBody(el, Item, "completed")
                    ' The reason observation is added only when there is a ReasonCode. Its time
                    ' has a low bound from the procedure's StartDt and no high bound.
                    If Field(Item, "ReasonCode") <> "" Then
                        inner = AddAct(Add(el, "entryRelationship", "typeCode", "RSON"), "observation", "OBS", "EVN", "2.16.840.1.113883.10.20.24.3.88")
                        Add(inner, "code", "code", "410666004", "codeSystem", OidSnomed, "displayName", "reason")
                        Add(inner, "statusCode", "code", "completed")
                        AddTime(Add(inner, "effectiveTime"), "low", Field(Item, "StartDt"))
                        Add(inner, "value", "xsi:type", "CD", "code", Field(Item, "ReasonCode"), "codeSystem", Field(Item, "ReasonCodeSystem"), _
                            "codeSystemName", Field(Item, "ReasonCodeSystemName"), "displayName", Field(Item, "ReasonDisplayName"))
                    End If
                Case "RiskCategoryStruct"
                    el = AddAct(entry, "observation", "OBS", "EVN", "2.16.840.1.113883.10.20.22.4.69", "2.16.840.1.113883.10.20.24.3.69")
                    AddEntryBody(el, Item, "completed")
            End Select
        End Sub

    End Class

End Namespace
