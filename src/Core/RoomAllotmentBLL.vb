Namespace Datamate.Mediware.CAS.Core
    Public Class RoomAllotmentBLL
    End Class
End Namespace
