Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>Radiology settings of a hospital outlet</summary>
    Public Class RadiologyParameterDTO
        ''' <summary>"N": the outlet works without radiology order numbers</summary>
        Public Property orderAcceptenceRequResultEntry As String = ""
    End Class

    ''' <summary>A radiologist chosen for a study</summary>
    Public Class AssignStudy
        Public Property DO_CODE As String
    End Class

    ''' <summary>A sub-tag and the tag (TRN_NO) that it goes under</summary>
    Public Class AddSubTag
        Public Property SubTagName As String
        Public Property trSlno As String
    End Class

    ''' <summary>PACS viewer settings of the hospital</summary>
    Public Class HospitalSettingsDto
        Public Property PacsLink As String = ""
        Public Property PacsLinkFormat As String = ""
        Public Property PacsUserName As String = ""
        Public Property PacsPassword As String = ""
    End Class

End Namespace
