Imports System.Xml

Namespace Melralin.Solutions.chirowrite.qrdabuilder

    ''' <summary>
    ''' The QRDA builder: writes the quality measure results as HL7 CDA documents, the Category III
    ''' summary of a reporting period (GenerateCatIII, then SaveCDA) and one Category I file per
    ''' patient (GenerateCatI). The types below are what the screens fill in.
    ''' </summary>
    Partial Public Class QDACreator

        ''' <summary>
        ''' The population a count or a patient belongs to. Each value is the section number the
        ''' screens keep in cqm_qrda1_list.section_type; the names that mean the same population
        ''' share a value.
        ''' </summary>
        Public Enum ObservationPopulationInclusion
            NumeratorPopulation = 1
            Numerator = 1
            PopulationMeasurePerformed = 1
            NumeratorExclusion = 2
            DenominatorExclusion = 3
            DenominatorExclusions = 3
            DenominatorException = 4
            DenominatorExceptions = 4
            Denominator_Exceptions = 4
            DenominatorPopulation = 5
            Denominator = 5
            InitialPopulation = 6
            PopulationInclusion = 6
        End Enum

        ''' <summary>One payer stratum of a population: the source of payment code and its count.</summary>
        Public Structure PayerStruct
            Public PayerCode As String
            Public PayerDescription As String
            Public CountValue As Integer
        End Structure

        ''' <summary>One population of a measure with its count and its strata.</summary>
        Public Structure PopulationCounts
            Public PopulationType As ObservationPopulationInclusion
            Public PopulationCount As Integer
            Public GenderFemale As Integer
            Public GenderMale As Integer
            Public GenderUndifferentiated As Integer
            Public EthnicityHispanic As Integer
            Public EthnicityNotHispanic As Integer
            Public RaceAmericanIndian As Integer
            Public RaceAsian As Integer
            Public RaceBlack As Integer
            Public RaceHawaiian As Integer
            Public RaceOther As Integer
            Public RaceWhite As Integer
            Public PayerMedicare As Integer
            Public PayerMedicaid As Integer
            Public PayerPrivate As Integer
            Public PayerOther As Integer
            ''' <summary>PayerStruct items; when empty the four Payer counts above are written instead.</summary>
            Public PayersList As ArrayList
        End Structure

        ''' <summary>A measure's results for the Category III summary.</summary>
        Public Structure QualityMeasureStats
            Public MeasureTitle As String
            Public CMS_No As Integer
            Public NQF_No As Integer
            Public VersionNeutralIdentifier As String
            Public VersionSpecificIdentifier As String
            ''' <summary>PopulationCounts items, in the order they were counted.</summary>
            Public PopulationCounts As ArrayList
            ''' <summary>The performance rate (a Decimal fraction) as its first item.</summary>
            Public PerformanceRate As ArrayList
            ''' <summary>True for the second population set of a measure that has two.</summary>
            Public SecondObsPopulation As Boolean
        End Structure

        ''' <summary>A measure a patient is reported for, with the patient's data for it.</summary>
        Public Structure CatIQualityMeasureStats
            Public MeasureTitle As String
            Public CMS_No As Integer
            Public NQF_No As Integer
            Public VersionNeutralIdentifier As String
            Public VersionSpecificIdentifier As String
            ''' <summary>The data entries (the *Struct and Comm* types below).</summary>
            Public PatientDataSection As ArrayList
        End Structure

        Public Structure AddressStruct
            Public OrganizationName As String
            Public Street1 As String
            Public Street2 As String
            Public City As String
            Public State As String
            Public PostalCode As String
        End Structure

        Public Structure PhoneStruct
            Public Telephone As String
        End Structure

        ''' <summary>A coded value: race, sex or ethnicity.</summary>
        Public Structure CodedValueStruct
            Public Code As String
            Public DisplayName As String
        End Structure

        Public Structure PatientObjStruct
            Public PatientID As String
            Public Title As String
            Public FirstName As String
            Public LastName As String
            Public SSN As String
            ''' <summary>Date of birth as a short date string.</summary>
            Public BirthTime As String
            ''' <summary>ISO 639-1 language code.</summary>
            Public PreferedLanguage As String
            Public Sex As CodedValueStruct
            Public Race As CodedValueStruct
            Public Ethnicity As CodedValueStruct
            Public Phone1 As PhoneStruct
            Public Address As AddressStruct
        End Structure

        ''' <summary>A patient of a Category I report.</summary>
        Public Structure CatIPatient
            Public PatientObj As PatientObjStruct
            ''' <summary>CatIQualityMeasureStats items.</summary>
            Public QMList As ArrayList
        End Structure

        ''' <summary>The reporting provider (ProviderID is the NPI) and the office's address.</summary>
        Public Structure ProviderObjStruct
            Public ProviderID As String
            Public Name As String
            Public Phone1 As PhoneStruct
            Public Address As AddressStruct
        End Structure

        ''' <summary>The person who signs the documents.</summary>
        Public Structure AdminPersonObjStruct
            Public Title As String
            Public FirstName As String
            Public LastName As String
        End Structure

        ' The data entries of a Category I report. Dates are short date strings; CodeSystem is the
        ' code system's OID and ValueSet the value set's OID.

        Public Structure EncounterPerformedStruct
            Public StartDt As String
            Public EndDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        Public Structure InterventionPerformedStruct
            Public StartDt As String
            Public EndDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        Public Structure InterventionOrderStruct
            Public StartDt As String
            Public EndDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        Public Structure CommProviderToProvider
            Public StartDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        Public Structure CommPatientToProvider
            Public StartDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        Public Structure DiagnosisActiveStruct
            Public StartDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        Public Structure DiagnosticStudyStruct
            Public StartDt As String
            Public EndDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        Public Structure MedicationAdministeredStruct
            Public StartDt As String
            Public EndDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        Public Structure MedicationOrderStruct
            Public StartDt As String
            Public EndDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        Public Structure PatientCharacterObsStruct
            Public StartDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        Public Structure PatientExamFindingStruct
            Public StartDt As String
            Public EndDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
            Public Value As String
            Public ValueUnits As String
        End Structure

        Public Structure PatientExamPerformedStruct
            Public StartDt As String
            Public EndDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        Public Structure ProcedurePerformedStruct
            Public StartDt As String
            Public EndDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
            ''' <summary>True when the procedure was not done; the Reason fields say why.</summary>
            Public NotPerformed As Boolean
            Public ReasonCode As String
            Public ReasonCodeSystem As String
            Public ReasonCodeSystemName As String
            Public ReasonDisplayName As String
        End Structure

        Public Structure RiskCategoryStruct
            Public StartDt As String
            Public EndDt As String
            Public Code As String
            Public CodeSystem As String
            Public CodeSystemName As String
            Public Description As String
            Public ValueSet As String
        End Structure

        ''' <summary>The document being built, saved by SaveCDA.</summary>
        Private Doc As XmlDocument

        Public Sub New()
        End Sub

        ''' <summary>Writes the document last generated to Path.</summary>
        Public Sub SaveCDA(ByVal Path As String)
            Dim settings As New XmlWriterSettings
            settings.Indent = True
            settings.Encoding = New System.Text.UTF8Encoding(False)
            Using writer As XmlWriter = XmlWriter.Create(Path, settings)
                Doc.Save(writer)
            End Using
        End Sub

    End Class

End Namespace
