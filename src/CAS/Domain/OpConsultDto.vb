Namespace Cylaza.Sysatro.CAS.Domain

    ' Created by the print preview page; it calls no members.
    Public Class OpConsultDto
    End Class

End Namespace
