Namespace Cylaza.Mediware.CAS.Domain

    ' The page only constructs these; none of their members is called.
    Public Class OutPatientBLL
    End Class

    Public Class AppointmentBLL
    End Class

    Public Class ReferenceBLL
    End Class

    Public Class InvestigationBLL
    End Class

    Public Class OpConsultBLL
    End Class

    Public Class OPAdvanceBLL
    End Class

End Namespace
