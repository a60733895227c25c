' Stand-in for the licence library FENROTOR_World, whose licence service can't be reached here. It always
' refuses: no key, code, date, setting or trial lets a check pass.
Namespace FENROTOR_World

    Public Class LicenseOptions
        Public Property AppPath As String
        Public Property iCode As String
        Public Property ProductName As String
        Public Property ProductVersion As Version
        Public Property AcadAppCOM As Object
        Public Property SpecialKey As String
        Public Property TrialMode As License.TrialMode
        Public Property TrialLimit As Integer
    End Class

    Public Class License

        Public Enum TrialMode
            None
            TimeLimit
        End Enum

        Private Const Refusal As String = "Not licensed: the licence service can't be reached."

        Public Shared Function NewLicense(options As LicenseOptions, productCode As String) As License
            Return New License
        End Function

        Public Function CheckLicenseOrTrial(option1 As Boolean, option2 As Integer, option3 As Boolean) As String
            Return Refusal
        End Function

        Public Function Licensed(option1 As Boolean, option2 As Boolean, option3 As Boolean) As String
            Return Refusal
        End Function

    End Class

End Namespace
