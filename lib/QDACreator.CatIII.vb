Imports System.Xml
Imports System.Globalization

Namespace Melralin.Solutions.chirowrite.qrdabuilder

    ' The QRDA Category III document: the aggregate results of a reporting period.
    Partial Public Class QDACreator

        ''' <summary>
        ''' Builds the Category III summary of Measures (QualityMeasureStats items) for the period
        ''' FromDate to ToDate (short date strings); SaveCDA writes it. Each measure gets a Measure
        ''' Reference and Results organizer with each population's count and its sex, ethnicity,
        ''' race and payer strata, and its performance rate. Custodian and LegalAuthenticator are
        ''' passed as Nothing by the screens: the provider's office stands as custodian and
        ''' AdminPerson signs.
        ''' </summary>
        Public Sub GenerateCatIII(ByVal FromDate As String, ByVal ToDate As String, ByVal Custodian As Object, ByVal Provider As ProviderObjStruct, ByVal AdminPerson As AdminPersonObjStruct, ByVal LegalAuthenticator As Object, ByVal Measures As ArrayList)
            Dim root, body, section, text, tbody, organizer As XmlElement
            Dim measure As QualityMeasureStats
            Dim title As String

            ' NewDocument replaces the class's Doc with a fresh XmlDocument, so anything built
            ' before this call is dropped and SaveCDA writes only this summary. The LOINC code and
            ' title passed here end up in the header's code and title elements.
            root = NewDocument(New String() {"2.16.840.1.113883.10.20.27.1.1"}, "55184-6", _
                               "Quality Reporting Document Architecture Calculated Summary Report", "QRDA Calculated Summary Report")
            ' The summary is about no one patient.
            Add(Add(Add(root, "recordTarget"), "patientRole"), "id", "nullFlavor", "NA")
            ' The CDA header is an ordered sequence, so recordTarget has to be appended before
            ' AddParticipants adds author, custodian, legalAuthenticator and documentationOf after
            ' it.
            AddParticipants(root, FromDate, ToDate, Provider, AdminPerson)
            ' The body comes after every header element, so it is added only once AddParticipants
            ' has finished.
            body = Add(Add(root, "component"), "structuredBody")

            ' AddSection fills text through its ByRef parameter with the section's empty narrative
            ' element, which AddTable then builds the human-readable table into.
            text = Nothing
            section = AddSection(body, New String() {"2.16.840.1.113883.10.20.24.2.2", "2.16.840.1.113883.10.20.27.2.1"}, "55186-1", "Measure Section", text)
            ' The narrative table gets one row per population, with an empty rate cell. Each
            ' measure with a rate also gets one extra row whose population and count cells are
            ' empty.
            tbody = AddTable(text, "Measure", "CMS", "NQF", "Population", "Count", "Performance Rate")
            ' Each ArrayList item is converted to QualityMeasureStats at run time, so an item of
            ' another type throws InvalidCastException here.
            For Each measure In Measures
                title = measure.MeasureTitle
                ' For example, a measure titled "X" that is its second population set becomes "X
                ' (population 2)" in both the measure reference and the table. This keeps the two
                ' organizers for the measure apart.
                If measure.SecondObsPopulation Then title &= " (population 2)"
                ' Each measure gets its own entry holding one cluster organizer. The organizer's
                ' measure reference comes first, followed by one component per population and at
                ' most one performance rate component.
                organizer = Add(Add(section, "entry"), "organizer", "classCode", "CLUSTER", "moodCode", "EVN")
                AddTemplates(organizer, "2.16.840.1.113883.10.20.24.3.98", "2.16.840.1.113883.10.20.27.3.1")
                Add(organizer, "statusCode", "code", "completed")
                AddMeasureReference(organizer, title, measure.NQF_No, measure.VersionNeutralIdentifier, measure.VersionSpecificIdentifier)
                ' A measure with no PopulationCounts list still gets an organizer and measure
                ' reference, but no Measure Data components or population rows.
                If measure.PopulationCounts IsNot Nothing Then
                    For Each population As PopulationCounts In measure.PopulationCounts
                        AddMeasureData(organizer, population)
                        ' The NQF cell is blank when NQF_No is zero or negative. The population
                        ' cell shows the same code that is written into the entry's value.
                        AddRow(tbody, title, measure.CMS_No.ToString, NqfText(measure.NQF_No), PopulationCode(population.PopulationType), population.PopulationCount.ToString, "")
                    Next
                End If
                ' Only the first item of PerformanceRate is used, and CDec converts it from its
                ' boxed form. A missing or empty list writes no rate observation and no rate row.
                If measure.PerformanceRate IsNot Nothing AndAlso measure.PerformanceRate.Count > 0 Then
                    AddPerformanceRate(organizer, CDec(measure.PerformanceRate(0)))
                    ' The invariant culture keeps the narrative rate in the same form as the
                    ' entry's REAL value. For example, 0.75 stays "0.75" even where the current
                    ' culture would write "0,75".
                    AddRow(tbody, title, measure.CMS_No.ToString, NqfText(measure.NQF_No), "", "", CDec(measure.PerformanceRate(0)).ToString(CultureInfo.InvariantCulture))
                End If
            Next

            ' The Reporting Parameters section becomes the body's second component, after the
            ' Measure Section. It repeats the same FromDate and ToDate.
            AddReportingParameters(body, FromDate, ToDate)
        End Sub

        Private Shared Function NqfText(ByVal NQF_No As Integer) As String
            ' The number is padded to four digits, so 18 gives "0018" and 1234 stays "1234". A
            ' value of 0 gives "", which leaves the narrative cell blank.
            Return If(NQF_No > 0, NQF_No.ToString("0000"), "")
        End Function

        ''' <summary>The HL7 ObservationValue code of a population.</summary>
        Private Shared Function PopulationCode(ByVal PopulationType As ObservationPopulationInclusion) As String
            ' Enum aliases share values, so Numerator and PopulationMeasurePerformed match the
            ' NumeratorPopulation case. Likewise, Denominator matches DenominatorPopulation and
            ' PopulationInclusion matches InitialPopulation.
            Select Case PopulationType
                Case ObservationPopulationInclusion.InitialPopulation
                    Return "IPP"
                Case ObservationPopulationInclusion.DenominatorPopulation
                    Return "DENOM"
                Case ObservationPopulationInclusion.DenominatorExclusion
                    Return "DENEX"
                Case ObservationPopulationInclusion.DenominatorException
                    Return "DENEXCEP"
                Case ObservationPopulationInclusion.NumeratorPopulation
                    Return "NUMER"
                Case ObservationPopulationInclusion.NumeratorExclusion
                    Return "NUMEX"
            End Select
            ' Any value outside these six cases gives "". When this is passed to Add as the code
            ' attribute, Add leaves the attribute out.
            Return ""
        End Function

        ''' <summary>Adds an observation of the given template holding an aggregate count of Count.</summary>
        Private Sub AddAggregateCount(ByVal Observation As XmlElement, ByVal Count As Integer)
            ' The count observation is nested under its parent observation through an
            ' entryRelationship with inversionInd set to true. This is how both a population and
            ' each of its strata carry their own count.
            Dim obs As XmlElement = Add(Add(Observation, "entryRelationship", "typeCode", "SUBJ", "inversionInd", "true"), "observation", "classCode", "OBS", "moodCode", "EVN")
            AddTemplates(obs, "2.16.840.1.113883.10.20.27.3.3")
            Add(obs, "code", "code", "MSRAGG", "codeSystem", OidActCode, "codeSystemName", "ActCode", "displayName", "rate aggregation")
            ' Unlike strata, a population's count is written even when it is zero, because
            ' AddMeasureData calls this without checking.
            Add(obs, "value", "xsi:type", "INT", "value", Count.ToString)
            Add(obs, "methodCode", "code", "COUNT", "codeSystem", "2.16.840.1.113883.5.84", "codeSystemName", "ObservationMethod", "displayName", "Count")
        End Sub

        ''' <summary>
        ''' Adds a supplemental data element (sex, ethnicity, race or payer) with its count; a
        ''' stratum with no patients is left out.
        ''' </summary>
        Private Sub AddStratum(ByVal MeasureData As XmlElement, ByVal Template As String, ByVal Code As String, ByVal CodeSystem As String, ByVal DisplayName As String, _
                               ByVal ValueCode As String, ByVal ValueSystem As String, ByVal ValueName As String, ByVal Count As Integer)
            Dim obs As XmlElement
            ' A zero or negative count writes nothing. For example, GenderUndifferentiated = 0
            ' produces no "UN" sex stratum at all.
            If Count <= 0 Then Return
            obs = Add(Add(MeasureData, "entryRelationship", "typeCode", "COMP"), "observation", "classCode", "OBS", "moodCode", "EVN")
            AddTemplates(obs, Template)
            Add(obs, "code", "code", Code, "codeSystem", CodeSystem, "displayName", DisplayName)
            Add(obs, "statusCode", "code", "completed")
            Add(obs, "value", "xsi:type", "CD", "code", ValueCode, "codeSystem", ValueSystem, "displayName", ValueName)
            ' The stratum's own count goes inside the stratum observation, not beside it, so each
            ' stratum carries its own aggregate count.
            AddAggregateCount(obs, Count)
        End Sub

        ''' <summary>The Measure Data observation of one population: its code, count and strata.</summary>
        Private Sub AddMeasureData(ByVal Organizer As XmlElement, ByVal Population As PopulationCounts)
            ' Strata of the same kind share one template id. They differ only in the value code
            ' that each AddStratum call passes.
            Const SexTid As String = "2.16.840.1.113883.10.20.27.3.6"
            Const EthnicityTid As String = "2.16.840.1.113883.10.20.27.3.7"
            Const RaceTid As String = "2.16.840.1.113883.10.20.27.3.8"
            Const PayerTid As String = "2.16.840.1.113883.10.20.27.3.9"
            Dim obs As XmlElement

            ' One Measure Data component is written per population, appended to the organizer
            ' after its measure reference.
            obs = Add(Add(Organizer, "component"), "observation", "classCode", "OBS", "moodCode", "EVN")
            AddTemplates(obs, "2.16.840.1.113883.10.20.27.3.5")
            Add(obs, "code", "code", "ASSERTION", "codeSystem", OidActCode, "codeSystemName", "ActCode", "displayName", "Assertion")
            Add(obs, "statusCode", "code", "completed")
            ' The population code from PopulationCode goes into a CD value. If that code is empty,
            ' the value element keeps its type and codeSystem but has no code.
            Add(obs, "value", "xsi:type", "CD", "code", PopulationCode(Population.PopulationType), "codeSystem", "2.16.840.1.113883.5.1063", "codeSystemName", "ObservationValue")
            AddAggregateCount(obs, Population.PopulationCount)

            With Population
                AddStratum(obs, SexTid, "184100006", OidSnomed, "patient sex", "F", OidGender, "Female", .GenderFemale)
                AddStratum(obs, SexTid, "184100006", OidSnomed, "patient sex", "M", OidGender, "Male", .GenderMale)
                AddStratum(obs, SexTid, "184100006", OidSnomed, "patient sex", "UN", OidGender, "Undifferentiated", .GenderUndifferentiated)
                AddStratum(obs, EthnicityTid, "364699009", OidSnomed, "Ethnic Group", "2135-2", OidRaceEthnicity, "Hispanic or Latino", .EthnicityHispanic)
                AddStratum(obs, EthnicityTid, "364699009", OidSnomed, "Ethnic Group", "2186-5", OidRaceEthnicity, "Not Hispanic or Latino", .EthnicityNotHispanic)
                AddStratum(obs, RaceTid, "103579009", OidSnomed, "Race", "1002-5", OidRaceEthnicity, "American Indian or Alaska Native", .RaceAmericanIndian)
                AddStratum(obs, RaceTid, "103579009", OidSnomed, "Race", "2028-9", OidRaceEthnicity, "Asian", .RaceAsian)
                AddStratum(obs, RaceTid, "103579009", OidSnomed, "Race", "2054-5", OidRaceEthnicity, "Black or African American", .RaceBlack)
                AddStratum(obs, RaceTid, "103579009", OidSnomed, "Race", "2076-8", OidRaceEthnicity, "Native Hawaiian or Other Pacific Islander", .RaceHawaiian)
                AddStratum(obs, RaceTid, "103579009", OidSnomed, "Race", "2106-3", OidRaceEthnicity, "White", .RaceWhite)
                AddStratum(obs, RaceTid, "103579009", OidSnomed, "Race", "2131-1", OidRaceEthnicity, "Other Race", .RaceOther)
                ' A non-empty PayersList takes precedence, and the four fixed Payer counts are
                ' ignored. List entries whose CountValue is zero or less are skipped by
                ' AddStratum.
                If .PayersList IsNot Nothing AndAlso .PayersList.Count > 0 Then
                    For Each payer As PayerStruct In .PayersList
                        AddStratum(obs, PayerTid, "48768-6", OidLoinc, "Payment source", payer.PayerCode, OidSop, payer.PayerDescription, payer.CountValue)
                    Next
                Else
                    ' Only when PayersList is Nothing or empty are the four fixed Payer fields
                    ' written, each with its own code.
                    AddStratum(obs, PayerTid, "48768-6", OidLoinc, "Payment source", "1", OidSop, "Medicare", .PayerMedicare)
                    AddStratum(obs, PayerTid, "48768-6", OidLoinc, "Payment source", "2", OidSop, "Medicaid", .PayerMedicaid)
                    AddStratum(obs, PayerTid, "48768-6", OidLoinc, "Payment source", "5", OidSop, "Private Health Insurance", .PayerPrivate)
                    AddStratum(obs, PayerTid, "48768-6", OidLoinc, "Payment source", "349", OidSop, "Other", .PayerOther)
                End If
            End With
        End Sub

        ''' <summary>The performance rate (a fraction, 0.75 for 75%) of a measure.</summary>
        Private Sub AddPerformanceRate(ByVal Organizer As XmlElement, ByVal Rate As Decimal)
            Dim obs As XmlElement = Add(Add(Organizer, "component"), "observation", "classCode", "OBS", "moodCode", "EVN")
            AddTemplates(obs, "2.16.840.1.113883.10.20.27.3.14")
            Add(obs, "code", "code", "72510-1", "codeSystem", OidLoinc, "codeSystemName", "LOINC", "displayName", "Performance Rate")
            Add(obs, "statusCode", "code", "completed")
            ' The rate is written as a REAL in invariant form, so a fraction of 0.75 becomes
            ' value="0.75" whatever the current culture.
            Add(obs, "value", "xsi:type", "REAL", "value", Rate.ToString(CultureInfo.InvariantCulture))
        End Sub

    End Class

End Namespace
