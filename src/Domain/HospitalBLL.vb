Namespace Cylaza.Mediware.CAS.Domain
    Public Class Criteria
    End Class

    ''' <summary>
    ''' Carries one hospital's MHC_DECIMAL value as text.
    ''' </summary>
    Public Class HospitalDto
        Public Property HospitalDecimal As String
    End Class

    Public Class HospitalBLL
        ''' <summary>One HospitalDto per hospital row, in code order.</summary>
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            ' Rows come in MH_CODE order, and ToString turns a NULL MHC_DECIMAL into an empty
            ' string rather than failing.
            Return DataAccess.Query("SELECT MHC_DECIMAL FROM hospital ORDER BY MH_CODE").AsEnumerable().
                Select(Function(r) New HospitalDto With {.HospitalDecimal = r("MHC_DECIMAL").ToString()}).ToList()
        End Function
    End Class

    Public Class HospitalSettingsDto
        ''' <summary>Hours a discharged patient stays on the lists; 0 = none.</summary>
        Public Property DichargeHours As Integer
        ''' <summary>Base URL of the patient photos.</summary>
        Public Property WebImagePath As String = ""
    End Class

    Public Class SettingsBLL
        Public Function GetHospitalSettings() As HospitalSettingsDto
            ' The settings start from their defaults, so with no hsettings row the result is 0
            ' hours and an empty path, and with several rows the last one read wins.
            Dim settings As New HospitalSettingsDto
            For Each r As DataRow In DataAccess.Query("SELECT HSN_DISCHARGEHOURS, HSC_WEBIMAGEPATH FROM hsettings").Rows
                ' The column value converts implicitly to Integer, so a NULL here cannot convert
                ' and throws instead of giving 0.
                settings.DichargeHours = r("HSN_DISCHARGEHOURS")
                settings.WebImagePath = r("HSC_WEBIMAGEPATH").ToString()
            Next
            Return settings
        End Function

        Public Function GetRelations(ByVal sWord As String) As DataTable
            ' Relations come from the REL code list with no parent filter, with columns named
            ' RELATIONCODE and RELATIONSHIP for the pick-list.
            Return DataAccess.CodeList("REL", sWord, "RELATIONCODE", "RELATIONSHIP")
        End Function
    End Class
End Namespace
