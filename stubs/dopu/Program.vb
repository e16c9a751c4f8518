' Stands in for the maker's HealthVault uploader, dopu.exe, which the Meaningful Use statistics screen starts
' from the program's folder to fetch the timely-access figures from the HealthVault service (command=stat
' ...). That program and its cloud service can't be had, and the screen reads nothing back from it: this
' one takes the arguments and exits.
Public Module Program

    Public Function Main(ByVal args As String()) As Integer
        Return 0
    End Function

End Module
