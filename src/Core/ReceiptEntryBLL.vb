Imports Npgsql

Namespace Datamate.Mediware.CAS.Core
    Public Class ReceiptEntryBLL
        ' The receipt with its patient, admission, bill, counter and user.
        Public Function SearchResult(ByVal slno As String) As DataTable
            ' slno goes through Convert.ToInt32 before the query, so an empty or non-numeric value
            ' throws FormatException, while Nothing becomes 0. Patient and admission are inner
            ' joins, so a receipt lacking either yields no row. Salutation, doctor, bill, counter
            ' and user are left joins, and their columns come back as DBNull when missing.
            Return GetDataTable("SELECT r.*, b.dmd_date, b.dmc_type, p.pt_no, p.ptc_ptname, p.ptc_age, p.ptc_sex, " &
                                "p.ptc_loadd1, p.ptc_loadd2, p.ptc_loadd3, p.ptc_loadd4, p.ptc_mobile, s.sac_alias, " &
                                "d.doc_name, c.cnname, u.usc_name FROM ip_receipt r " &
                                "JOIN ip_admission a ON a.ip_no = r.ip_no JOIN patient p ON p.pt_no = a.pt_no " &
                                "LEFT JOIN salutation s ON s.sa_code = p.sa_code LEFT JOIN doctor d ON d.doc_code = a.doc_code " &
                                "LEFT JOIN bill b ON b.dm_no = r.dm_no LEFT JOIN counter c ON c.cn_code = r.cn_code " &
                                "LEFT JOIN users u ON u.usc_code = r.usc_code WHERE r.ir_slno = @slno",
                                New NpgsqlParameter("slno", Convert.ToInt32(slno)))
        End Function
    End Class
End Namespace
