Namespace Datamate.Mediware.CAS.Domain
    Public Class HospitalDto
        Public Property HospitalName As String
        Public Property HospitalAddress As String
        Public Property HospitalPhone As String
        ' Decimal places of every amount the hospital prints.
        Public Property HospitalDecimal As Integer
    End Class
End Namespace
