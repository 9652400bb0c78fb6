Imports Npgsql

Namespace Datamate.Mediware.CAS.Core
    Public Class PortalUserBLL
        ' The HoCode's portal settings with its default portal user; no rows when it has none.
        Public Function GetPortalSettings(ByVal strHoCode As String) As DataTable
            Return GetDataTable("SELECT p.psc_defportaluscode, u.usc_name FROM portal_settings p " &
                                "JOIN users u ON u.usc_code = p.psc_defportaluscode WHERE p.psc_hocode = @hocode",
                                New NpgsqlParameter("hocode", strHoCode & ""))
        End Function
    End Class
End Namespace
