Namespace Datamate.Mediware.CAS.Domain
    ''' <summary>
    ''' Has no members, so it carries no filter values.
    ''' </summary>
    Public Class Criteria
    End Class
End Namespace
