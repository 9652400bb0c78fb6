Imports Npgsql

Namespace Datamate.Mediware.CAS.Core
    Public Class RegistrationBLL
        Public Function GetPANCardDetails(ByVal strPatientNo As String) As String
            Dim dt As DataTable = GetDataTable("SELECT ptc_panno FROM patient WHERE pt_no = @ptno", New NpgsqlParameter("ptno", strPatientNo))
            ' An unknown patient number gives an empty string, and so does a null ptc_panno
            ' through the & "" concatenation.
            If dt.Rows.Count = 0 Then Return ""
            Return dt.Rows(0)("ptc_panno") & ""
        End Function
    End Class
End Namespace
