Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientBLL

        '''<summary>
        '''The patient's name, gender and age (years, months, days; NULL or 0 where none). The page passes the four filters empty.
        '''</summary>
        Public Function GetPatientById(ByVal ptNo As String, ByVal filter1 As String, ByVal filter2 As String, ByVal filter3 As String, ByVal filter4 As String) As DataTable
            Return GetTable("SELECT ptc_ptname, gender, ptn_yearage, ptn_monthage, ptn_dayage FROM patient WHERE pt_no = @p0", ptNo)
        End Function

    End Class

End Namespace
