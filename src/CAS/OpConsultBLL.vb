Namespace Cylaza.Sysatro.CAS

    ' Created by the print preview page; it calls no members.
    Public Class OpConsultBLL
    End Class

End Namespace
