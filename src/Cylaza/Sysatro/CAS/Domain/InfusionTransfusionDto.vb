Namespace Cylaza.Sysatro.CAS.Domain

    Public Class InfusionTransfusionDto
        ''' <summary>
        ''' Admission number that selects the infusion / transfusion rows.
        ''' </summary>
        Public Property IP_NO As String
    End Class

End Namespace
