Imports Datamate.Mediware.CAS.Domain

Namespace Datamate.Mediware.CAS.Core
    Public Class HospitalBLL
        ' The hospitals, the one the site serves first.
        Public Function Retrieve(ByVal objCriteria As Criteria) As List(Of HospitalDto)
            Dim lstHospital As New List(Of HospitalDto)
            ' Every hospital row is read, ordered by hs_code, and HospitalInformation takes
            ' element 0 of the result; no rows gives an empty list.
            Dim dt As DataTable = GetDataTable("SELECT hsc_name, hsc_address, hsc_phone, hsn_decimal FROM hospital ORDER BY hs_code")
            For Each dr As DataRow In dt.Rows
                Dim objHospitalDto As New HospitalDto
                ' Concatenating "" turns a DBNull column into an empty string, so a null name,
                ' address or phone prints as nothing.
                objHospitalDto.HospitalName = dr("hsc_name") & ""
                objHospitalDto.HospitalAddress = dr("hsc_address") & ""
                objHospitalDto.HospitalPhone = dr("hsc_phone") & ""
                ' Unlike the text columns, a null hsn_decimal is not absorbed: Convert.ToInt32
                ' throws on DBNull.
                objHospitalDto.HospitalDecimal = Convert.ToInt32(dr("hsn_decimal"))
                lstHospital.Add(objHospitalDto)
            Next
            Return lstHospital
        End Function
    End Class
End Namespace
