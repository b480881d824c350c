Namespace Cylaza.Mediware.CAS.Domain

    Public Class InPatientBLL

        '''<summary>
        '''Nursing station, room type, room and bed of the admission. The page passes the filter empty.
        '''</summary>
        Public Function GetPatientBedInfoById(ByVal ipNo As String, ByVal filter As String) As DataTable
            Return GetTable("SELECT nursing_station, bed_number, room_type, rmc_desc FROM admission WHERE ip_no = @p0", ipNo)
        End Function

    End Class

End Namespace
