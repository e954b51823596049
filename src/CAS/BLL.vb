Imports System.Web
Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core

    Public Class PatientBLL
        ''' <summary>A patient number as stored: a short number is padded with zeros to ten digits</summary>
        Public Function PatientNumberConvert(ptNo As String) As String
            Return If(IsNumeric(ptNo), ptNo.PadLeft(10, "0"c), ptNo)
        End Function
    End Class

    Public Class LabResultBLL
        ''' <summary>The procedure groups given to the user, of the module when one is named</summary>
        Public Function GetProcedureGroups(moduleCode As String, userCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT progroup.pg_code, progroup.pgc_desc FROM userprogroup JOIN progroup ON progroup.pg_code = userprogroup.pg_code" &
                " WHERE userprogroup.us_code = @p0 AND (@p1 = '' OR progroup.pgc_module = @p1)", userCode, moduleCode & "")
        End Function
    End Class

    Public Class MenuBLL
        ''' <summary>The menu rights (CMENU_UNIQUEID) of the user in a module</summary>
        Public Function GetUserMenuData(hoCode As String, userCode As String, userName As String, moduleCode As String, menuType As String, parentMenu As String) As DataTable
            Return DataAccess.GetDataTable("SELECT cmenu_uniqueid FROM usermenu WHERE ho_code = @p0 AND us_code = @p1 AND cmenu_module = @p2", hoCode, userCode, moduleCode)
        End Function
    End Class

    Public Class DoctorBLL
        ''' <summary>The doctors (alias A) of the hospital that pass the condition, as DOCNAME and DOCODE</summary>
        Public Function GetDatatable(condition As String, hoCode As String, orderBy As String, extra As String) As DataTable
            Return DataAccess.GetDataTable("SELECT A.do_code AS docode, A.doc_name AS docname FROM doctor A WHERE A.ho_code = @p0 AND " & condition & " ORDER BY A.doc_name", hoCode)
        End Function
    End Class

    Public Class SettingsBLL
        ''' <summary>The settings of the signed-in user's hospital, read once a request (the list asks for them on each row)</summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim dto As HospitalSettingsDto = TryCast(HttpContext.Current.Items("HospitalSettings"), HospitalSettingsDto)
            If dto IsNot Nothing Then Return dto
            dto = New HospitalSettingsDto
            Dim dt As DataTable = DataAccess.GetDataTable("SELECT pacslink, pacslinkformat, pacsusername, pacspassword FROM hospitalsettings WHERE ho_code = @p0", HttpContext.Current.Session("HoCode"))
            If dt.Rows.Count > 0 Then
                dto.PacsLink = dt.Rows(0)("pacslink").ToString()
                dto.PacsLinkFormat = dt.Rows(0)("pacslinkformat").ToString()
                dto.PacsUserName = dt.Rows(0)("pacsusername").ToString()
                dto.PacsPassword = dt.Rows(0)("pacspassword").ToString()
            End If
            HttpContext.Current.Items("HospitalSettings") = dto
            Return dto
        End Function
    End Class

End Namespace
