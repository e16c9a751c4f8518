Namespace PatientWebService

    ''' <summary>The data an intake candidate carries, as the intake web service sends it (JSON).</summary>
    Public Class SubmitDataDTO
        Public Property Demographics As DemographicsDTO
        Public Property Insurance As InsuranceDTO
    End Class

    ''' <summary>The candidate's demographics.</summary>
    Public Class DemographicsDTO
        Public Property FirstName As String
        Public Property LastName As String
        Public Property DateOfBirth As Date?
        Public Property Sex As String
        Public Property Address1 As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property Phone As String
        Public Property Email As String
    End Class

    ''' <summary>The candidate's insurance card.</summary>
    Public Class InsuranceDTO
        Public Property Company As String
        Public Property PolicyNumber As String
        Public Property FrontImageBase64String As String
    End Class

End Namespace
