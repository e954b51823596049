Imports System.Reflection.MethodBase
Imports System.Web
Imports System.Web.HttpContext
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Core.BaseFunctions
Imports System.Text.RegularExpressions
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Globalization

''' <summary>
''' Lists radiology studies that match the search fields, using FillRepeater and the RptBillDetails
''' repeater. Its Shared web methods serve the page script: autocomplete lists, assigning
''' radiologists, tags and priority. Those methods read session values through HttpContext.Current
''' and return plain strings, which are HTML fragments, a priority code, or "Success", "Failure" or
''' error text.
''' </summary>
Public Class Radiology_RadiologyResultStatus
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Controls are matched to the page markup by ID. Several lookup text boxes have a paired
    ''' hidden field: test, procedure group, category, assigned and referring doctor. The visible
    ''' text only decides whether FillRepeater adds a filter, and the hidden field supplies the code
    ''' that goes into the SQL.
    ''' </summary>
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress
    Protected WithEvents hdnPageAutoRefresh As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtPtNo As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFromDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtToDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmbSearch As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtBillNo As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPtName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtRefDr As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnRefDr As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents cmdStatus As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtTagSearch As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtMobile As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtProGroup As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnProGroup As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtTest As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnTest As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtAssignedDr As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnAssihnedDr As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtOrderNo As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPtAddress As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCategory As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdncatcode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtKeyword As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmbPriorityFilter As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnSearch As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnClear As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents chkAssigned As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkUnAssigned As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents RptBillDetails As Global.System.Web.UI.WebControls.Repeater
    ''' <summary>
    ''' Holds the order-view setting read on the first load. The hidden input keeps it across
    ''' postbacks, so the Finally block in FillRepeater can choose which columns to hide without
    ''' reading the settings again.
    ''' </summary>
    Protected WithEvents hidOrderViewStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents UpdParameter As Global.System.Web.UI.UpdatePanel
    Protected WithEvents divRadiologist As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cmbPriority As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents divPriority As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divTags As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divConfirmationOpen As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divEditedDates As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' One helper per page instance, used by the instance handlers. The Shared web methods cannot
    ''' reach instance fields, so they each create their own GenFunction.
    ''' </summary>
    Dim _genFun As New GenFunction
    ''' <summary>
    ''' On a postback this runs before the button click handlers, so a search started by btnSearch
    ''' or btnClear sees the posted field values. Only the first request loads the settings and the
    ''' results itself.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The session check runs on every request, before any control or session value is read.
        _genFun.CheckSession()
        _genFun.RunScript(Me, "ChanegActive();", True)

        If Not Page.IsPostBack Then
            ' Both dates default to today. They are written with InvariantCulture so the slash
            ' separator matches the "dd/MM/yyyy" format that FillRepeater parses, whatever the
            ' server culture.
            txtFromDate.Value = Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            txtToDate.Value = Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)

            Dim oBLL As New RadiologyBLL
            Dim paramDto As New RadiologyParameterDTO
            ' The settings are looked up with the head office and outlet codes held in the
            ' session.
            paramDto = oBLL.GetRadiologyParaMeterSettings(Session("HoCode"), Session("OutletCode"))
            hidOrderViewStatus.Value = paramDto.orderAcceptenceRequResultEntry

            ' Len of a missing query value is 0. So any request without AutoRefresh, or with it
            ' empty, stores "N" in the hidden field.
            If Len(Request("AutoRefresh")) > 0 Then
                hdnPageAutoRefresh.Value = Request("AutoRefresh")
            Else
                hdnPageAutoRefresh.Value = "N"
            End If
            ' The first load shows today's studies, because both date boxes were just set to today
            ' and no other filter is filled.
            FillRepeater()
        Else
            ' This script is registered only on postbacks; the first load does not register it.
            _genFun.RunScript(Me, "DateFunction();", True)

        End If
    End Sub
    ''' <summary>
    ''' Resets every text, hidden code and dropdown filter to its default, then reloads the list,
    ''' which shows today's studies. The assigned and unassigned check boxes are not touched, so
    ''' whatever they hold still filters the reload.
    ''' </summary>
    Protected Sub btnClear_ServerClick(sender As Object, e As EventArgs) Handles btnClear.ServerClick
        txtBillNo.Value = ""
        txtPtNo.Value = ""
        txtFromDate.Value = Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        txtToDate.Value = Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        txtFromDate.Disabled = False
        txtToDate.Disabled = False
        txtPtName.Value = ""
        txtPtAddress.Value = ""
        txtTest.Value = ""
        hdnTest.Value = ""
        txtProGroup.Value = ""
        hdnProGroup.Value = ""
        txtMobile.Value = ""
        txtOrderNo.Value = ""
        txtCategory.Value = ""
        hdncatcode.Value = ""
        txtAssignedDr.Value = ""
        hdnAssihnedDr.Value = ""
        txtKeyword.Value = ""
        txtRefDr.Value = ""
        hdnRefDr.Value = ""
        txtTagSearch.Value = ""
        ' SelectedIndex 0 picks the first option in each list. For cmbPriorityFilter that is the
        ' position FillRepeater treats as no priority filter.
        cmdStatus.SelectedIndex = 0
        cmbSearch.SelectedIndex = 0
        cmbPriorityFilter.SelectedIndex = 0

        txtPtNo.Focus()
        FillRepeater()
    End Sub

#Region "Radiology SearchResult"

    ''' <summary>
    ''' Loads the search results into the result repeater
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillRepeater()
        ' Builds one SQL condition string in sbFilter from the search fields, each piece starting
        ' with AND. It passes that string, with the outlet, head office and a permission count, to
        ' GetResultStatus. Errors are logged and shown as a generic message. The Finally block
        ' always applies column hiding, even after the early Exit Sub for a bad date range.
        Try
            _genFun.CheckSession()

            Dim ObjRadBll As New RadiologyBLL
            Dim sbFilter As New Text.StringBuilder

            If txtPtNo.Value.Trim.Length > 0 Then
                ' cmbSearch sets the match style for most text fields below. "AW" wraps the value
                ' in % on both sides, "ED" puts % only in front, "EX" compares with =, and "ST"
                ' puts % only at the end. Any other value adds no filter for that field. Single
                ' quotes are doubled so a typed quote stays inside the SQL literal. Example: "12"
                ' under "ST" gives PT_NO like '12%'.
                If cmbSearch.Value = "AW" Then
                    sbFilter.Append(" and billmast.PT_NO like '%" & txtPtNo.Value.Trim().Replace("'", "''") & "%' ")
                ElseIf cmbSearch.Value = "ED" Then
                    sbFilter.Append(" and billmast.PT_NO like '%" & txtPtNo.Value.Trim().Replace("'", "''") & "' ")
                ElseIf cmbSearch.Value = "EX" Then
                    ' In "EX" mode the typed patient number is first converted by
                    ' PatientNumberConvert and written back into the box. The user then sees the
                    ' value actually searched for, and the next postback starts from it.
                    Dim ptNo As String
                    ptNo = New PatientBLL().PatientNumberConvert(txtPtNo.Value.Trim())
                    txtPtNo.Value = ptNo
                    sbFilter.Append(" and billmast.PT_NO = '" & txtPtNo.Value.Trim().Replace("'", "''") & "' ")
                ElseIf cmbSearch.Value = "ST" Then
                    sbFilter.Append(" and billmast.PT_NO like '" & txtPtNo.Value.Trim().Replace("'", "''") & "%' ")
                End If
            End If

            ' Both variables stay at DateTime.MinValue when their date box is empty, which matters
            ' for the range check below.
            Dim dtFrmdate As DateTime
            Dim dtToDate As DateTime


            If txtFromDate.Value.Trim().Length > 0 Then
                ' A False result throws, and the Catch turns it into the generic "Error on loading
                ' results" message rather than a field-specific one.
                If Not _genFun.ConvertToDate(txtFromDate.Value.Trim(), dtFrmdate, "dd/MM/yyyy") Then
                    Throw New Exception("Invalid From Date Format")
                End If

            End If


            If txtToDate.Value.Trim().Length > 0 Then
                If Not _genFun.ConvertToDate(txtToDate.Value.Trim(), dtToDate, "dd/MM/yyyy") Then
                    Throw New Exception("Invalid To Date Format")
                End If
            End If


            ' The comparison is in seconds. A From date one day after To gives -86400, so the
            ' warning shows and the method exits before any query; the Finally block still runs.
            ' If only From is empty, dtFrmdate is MinValue and the check passes.
            If txtToDate.Value.Trim().Length > 0 AndAlso DateDiff("s", dtFrmdate, dtToDate) < 0 Then
                _genFun.RunScript(Me, "ShowError('Warning','From date cannot be greater than To date');", True)
                Exit Sub
            End If

            ' A bill number search ignores dates, so a bill from any day can be found. Without a
            ' bill number, filling both dates restricts results to that range, unless a tag search
            ' is given; then tags are searched across all dates. If either date is empty, the
            ' range falls back to today.
            If txtBillNo.Value.Trim.Length <= 0 Then
                If txtFromDate.Value.Trim.Length > 0 And txtToDate.Value.Trim.Length > 0 Then
                    If txtTagSearch.Value.Trim() = "" Then
                        ' The To bound is extended to 23:59:59 so studies at any time on the last
                        ' day are included. For example, From and To both set to today cover the
                        ' whole of today.
                        sbFilter.Append(" AND billdetl.bmd_date BETWEEN TO_DATE ('" & dtFrmdate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','dd/mm/yyyy') AND TO_DATE ('" & dtToDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " 23:59:59','dd/mm/yyyy hh24:mi:ss') ")
                    End If
                Else
                    sbFilter.Append(" AND billdetl.bmd_date BETWEEN TO_DATE ('" & Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','dd/mm/yyyy') AND TO_DATE ('" & Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " 23:59:59','dd/mm/yyyy hh24:mi:ss') ")
                End If

            End If

            ' Bill number uses the same match styles as patient number. Under "EX" it compares the
            ' text as typed, with no conversion.
            If txtBillNo.Value.Trim.Length > 0 Then
                If cmbSearch.Value = "AW" Then
                    sbFilter.Append(" AND billmast.bm_no like '%" & txtBillNo.Value.Trim().Replace("'", "''") & "%' ")
                ElseIf cmbSearch.Value = "ED" Then
                    sbFilter.Append(" AND billmast.bm_no like '%" & txtBillNo.Value.Trim().Replace("'", "''") & "' ")
                ElseIf cmbSearch.Value = "EX" Then
                    sbFilter.Append(" AND billmast.bm_no = '" & txtBillNo.Value.Trim().Replace("'", "''") & "' ")
                ElseIf cmbSearch.Value = "ST" Then
                    sbFilter.Append(" AND billmast.bm_no like '" & txtBillNo.Value.Trim().Replace("'", "''") & "%' ")
                End If
            End If

            ' Name and address comparisons upper-case both the column and the value, so matching
            ' ignores case.
            If txtPtName.Value.Trim.Length > 0 Then
                If cmbSearch.Value = "AW" Then
                    sbFilter.Append(" AND upper(billmast.PTC_NAME) like '%" & txtPtName.Value.Trim().ToUpper().Replace("'", "''") & "%' ")
                ElseIf cmbSearch.Value = "ED" Then
                    sbFilter.Append(" AND upper(billmast.PTC_NAME) like '%" & txtPtName.Value.Trim().ToUpper().Replace("'", "''") & "' ")
                ElseIf cmbSearch.Value = "EX" Then
                    sbFilter.Append(" AND upper(billmast.PTC_NAME) = '" & txtPtName.Value.Trim().ToUpper().Replace("'", "''") & "' ")
                ElseIf cmbSearch.Value = "ST" Then
                    sbFilter.Append(" AND upper(billmast.PTC_NAME) like '" & txtPtName.Value.Trim().ToUpper().Replace("'", "''") & "%' ")
                End If
            End If

            If txtPtAddress.Value.Trim.Length > 0 Then
                If cmbSearch.Value = "AW" Then
                    sbFilter.Append(" AND upper(billmast.BMC_LOADD1) like '%" & txtPtAddress.Value.Trim().ToUpper().Replace("'", "''") & "%' ")
                ElseIf cmbSearch.Value = "ED" Then
                    sbFilter.Append(" AND upper(billmast.BMC_LOADD1) like '%" & txtPtAddress.Value.Trim().ToUpper().Replace("'", "''") & "' ")
                ElseIf cmbSearch.Value = "EX" Then
                    sbFilter.Append(" AND upper(billmast.BMC_LOADD1) = '" & txtPtAddress.Value.Trim().ToUpper().Replace("'", "''") & "' ")
                ElseIf cmbSearch.Value = "ST" Then
                    sbFilter.Append(" AND upper(billmast.BMC_LOADD1) like '" & txtPtAddress.Value.Trim().ToUpper().Replace("'", "''") & "%' ")
                End If
            End If

            If txtMobile.Value.Trim.Length > 0 Then
                If cmbSearch.Value = "AW" Then
                    sbFilter.Append(" AND  billmast.BMC_MOBILENO like '%" & txtMobile.Value.Trim().Replace("'", "''") & "%' ")
                ElseIf cmbSearch.Value = "ED" Then
                    sbFilter.Append(" AND  billmast.BMC_MOBILENO like '%" & txtMobile.Value.Trim().Replace("'", "''") & "' ")
                ElseIf cmbSearch.Value = "EX" Then
                    sbFilter.Append(" AND billmast.BMC_MOBILENO = '" & txtMobile.Value.Trim().Replace("'", "''") & "' ")
                ElseIf cmbSearch.Value = "ST" Then
                    sbFilter.Append(" AND billmast.BMC_MOBILENO like '" & txtMobile.Value.Trim().Replace("'", "''") & "%' ")
                End If
            End If

            ' The visible test text switches this filter on, but the value used is the code in
            ' hdnTest. If text was typed without picking a suggestion, hdnTest may be empty and
            ' the condition becomes pd_code=''.
            If txtTest.Value.Trim.Length > 0 Then
                sbFilter.Append("AND prodescription.pd_code='" & hdnTest.Value.Trim().Replace("'", "''") & "'")
            End If

            If txtOrderNo.Value.Trim.Length > 0 Then
                ' Order number always uses a contains match, whatever cmbSearch holds.
                sbFilter.Append("AND BDC_RADORDERNO like '%" & txtOrderNo.Value.Trim().Replace("'", "''") & "%' ")
            End If

            ' Status codes map to scan flags: "E" is entered and not yet checked, "C" is checked
            ' 'Y', "V" is checked 'P', "P" is printed, and "O" is not entered. For "E" and "O", a
            ' null flag counts as 'N'. Any other value adds no status filter.
            If cmdStatus.Value = "E" Then
                sbFilter.Append("AND SCAN_ENTERED='Y' AND nvl(SCAN_CHECKED,'N')='N' ")
            ElseIf cmdStatus.Value = "C" Then
                sbFilter.Append("AND SCAN_CHECKED='Y' ")
            ElseIf cmdStatus.Value = "V" Then
                sbFilter.Append("AND SCAN_CHECKED='P' ")
            ElseIf cmdStatus.Value = "P" Then
                sbFilter.Append("AND SCAN_PRINTED='Y' ")
            ElseIf cmdStatus.Value = "O" Then

                sbFilter.Append("AND nvl(SCAN_ENTERED,'N')='N'")
            End If


            ' The procedure group and category filters use the codes kept in the hidden fields;
            ' the visible text only turns them on.
            If txtProGroup.Value.Trim.Length > 0 Then
                sbFilter.AppendLine("AND progroup.PG_CODE='" & hdnProGroup.Value.Trim().Replace("'", "''") & "'")
            End If
            If txtCategory.Value.Trim.Length > 0 Then
                sbFilter.AppendLine("AND PROCATEGORY.PC_CODE='" & hdncatcode.Value.Trim().Replace("'", "''") & "'")
            End If
            If txtAssignedDr.Value.Trim.Length > 0 Then
                ' Keeps only studies whose serial number, count and procedure code appear together
                ' as a row in AssignStudy for the chosen assigned doctor.
                sbFilter.AppendLine("  AND (billdetl.BMC_SLNO,billdetl.BMC_CNT ,billdetl.PD_CODE )  in (select  AssignStudy.BMC_SLNO,AssignStudy.BMC_CNT ,AssignStudy.PD_CODE from AssignStudy where DO_CODE ='" & hdnAssihnedDr.Value.Replace("'", "''") & "' ) ")
            End If


            If txtRefDr.Value.Trim.Length > 0 Then
                sbFilter.AppendLine("AND Billmast.DO_CODE='" & hdnRefDr.Value.Trim().Replace("'", "''") & "'")
            End If

            ' The keyword is searched inside the upper-cased result text (scandata). The keyword
            ' is upper-cased too, so case is ignored.
            If txtKeyword.Value.Trim() <> "" Then
                If cmbSearch.Value = "AW" Then
                    sbFilter.Append(" AND upper(scanresult.scandata) like '%" & txtKeyword.Value.Trim().ToUpper().Replace("'", "''") & "%' ")
                ElseIf cmbSearch.Value = "ED" Then
                    sbFilter.Append(" AND upper(scanresult.scandata) like '%" & txtKeyword.Value.Trim().ToUpper().Replace("'", "''") & "' ")
                ElseIf cmbSearch.Value = "EX" Then
                    sbFilter.Append(" AND upper(scanresult.scandata) like '" & txtKeyword.Value.Trim().ToUpper().Replace("'", "''") & "%' ")
                ElseIf cmbSearch.Value = "ST" Then
                    sbFilter.Append(" AND upper(scanresult.scandata) like '" & txtKeyword.Value.Trim().ToUpper().Replace("'", "''") & "%' ")
                End If


            End If

            ' Checking both boxes, or neither, adds no filter. "Assigned" alone keeps studies
            ' flagged as assigned to a doctor linked to the logged-in user in USERRADIOLINK.
            ' "Unassigned" alone keeps studies whose flag is 'N' or null.
            If chkAssigned.Checked = True And chkUnAssigned.Checked = True Then
            ElseIf chkAssigned.Checked = True Then
                sbFilter.Append("  AND (billdetl.BMC_SLNO,billdetl.BMC_CNT ,billdetl.PD_CODE )  in (select  AssignStudy.BMC_SLNO,AssignStudy.BMC_CNT ,AssignStudy.PD_CODE from AssignStudy where DO_CODE IN")
                sbFilter.Append("  (select DO_CODE from USERRADIOLINK where us_code='" & HttpContext.Current.Session("Usercode") & "')) ")
                sbFilter.Append(" AND nvl(billdetl.bmc_ASSIGNSTUDY,'N')='Y' ")
            ElseIf chkUnAssigned.Checked = True Then
                sbFilter.Append(" AND nvl(billdetl.bmc_ASSIGNSTUDY,'N')='N' ")
            End If

            If txtTagSearch.Value.Trim() <> "" Then
                ' Tag search is an exact, case-insensitive match on a tag name, not a pattern.
                sbFilter.Append("  AND (billdetl.BMC_SLNO,billdetl.BMC_CNT ,billdetl.PD_CODE )  in (select  TagRadiology.BMC_SLNO,TagRadiology.BMC_CNT ,TagRadiology.PD_CODE from TagRadiology where upper(trc_name)='" & txtTagSearch.Value.Trim().ToUpper().Replace("'", "''") & "')")
            End If

            ' Index 0 means no priority filter. Otherwise the first letter of the chosen value,
            ' upper-cased, is compared with BMC_PRIORITY; for example, a value "urgent" becomes
            ' 'U'.
            If cmbPriorityFilter.SelectedIndex > 0 Then
                sbFilter.Append("  AND (billdetl.BMC_PRIORITY='" & Left(cmbPriorityFilter.Value.ToUpper(), 1).Replace("'", "''") & "')")
            End If

            Dim outlet As String = ""
            ' Uses the session outlet when it is set; otherwise GetRadiooutlet supplies one for
            ' the head office.
            If Len(Session("OutletCode")) > 0 Then
                outlet = Session("OutletCode")
            Else
                outlet = ObjRadBll.GetRadiooutlet(Session("HoCode"))
            End If


            ' With no procedure group chosen, results are limited to the groups GetProcedureGroups
            ' returns for this module and user. Codes are sorted by description and joined as a
            ' quoted list: codes A1 and B2 give "'A1' ,'B2'" after the final Trim. If no groups
            ' come back, no group restriction is added.
            If txtProGroup.Value.Trim.Length = 0 Then
                Dim pdt As New DataTable
                Dim objLabResultBll As New LabResultBLL
                Dim strPgCode As String = ""
                pdt = objLabResultBll.GetProcedureGroups(Request("Module"), Session("UserCode"))
                If pdt.Rows.Count > 0 Then
                    For Each dr As DataRow In pdt.Select("", "PGC_DESC")
                        If strPgCode <> "" Then strPgCode &= ","
                        strPgCode &= "'" & dr("PG_CODE").Trim() & "' "
                    Next
                    If strPgCode <> "" Then
                        sbFilter.Append(" AND prodescription.pg_code IN (" & strPgCode.Trim() & ")")
                    End If
                End If
            End If

            Dim dtMenu As New DataTable
            Dim objMenuBLL As New MenuBLL
            dtMenu = objMenuBLL.GetUserMenuData(HttpContext.Current.Session.Item("HoCode"), HttpContext.Current.Session.Item("UserCode"), HttpContext.Current.Session.Item("UserName"), "RD", "S", "")

            ' Counts the user's menu entries with the id MODIFY_AFTER_VERIFCATION under the "RD"
            ' menu. The count, 0 when the user lacks that entry, is passed to GetResultStatus as
            ' rowEnable.
            Dim rowEnable As Integer = dtMenu.Select("[CMENU_UNIQUEID]='MODIFY_AFTER_VERIFCATION'").Count

            Dim dtOrders As New DataTable

            dtOrders = ObjRadBll.GetResultStatus(outlet, Session("HoCode"), sbFilter.ToString, rowEnable)

            ' The table script is registered only when rows exist. Binding an empty string gives
            ' the repeater zero items, so results from a previous search are cleared.
            If dtOrders.Rows.Count > 0 Then
                RptBillDetails.DataSource = dtOrders
                RptBillDetails.DataBind()
                _genFun.RunScript(Me, "SetDatatable();", True)
            Else
                RptBillDetails.DataSource = ""
                RptBillDetails.DataBind()
            End If

        Catch ex As Exception
            ' Logs the method name, message and URL. The user sees only a generic message, so the
            ' log is where the cause can be found.
            _genFun.AddToLogFile("Method : " & GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
            _genFun.RunScript(Me, "ShowError('Error','Error on loading results ');", True)

        Finally
            ' Uses the setting stored on the first load: "N" hides elements with class HidOrder,
            ' and any other value hides ClsAddr. Running this in Finally keeps it applied after
            ' errors and early exits.
            If hidOrderViewStatus.Value.Trim = "N" Then
                _genFun.RunScript(Me, "$('.HidOrder').hide();", True)
            Else
                _genFun.RunScript(Me, "$('.ClsAddr').hide();", True)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the list from the current field values; Page_Load does not reload results on a
    ''' postback.
    ''' </summary>
    Protected Sub btnSearch_ServerClick(sender As Object, e As System.EventArgs) Handles btnSearch.ServerClick
        FillRepeater()
    End Sub

    ''' <summary>
    ''' Returns "-------" for a database null. With D = "Y" the value is formatted as a
    ''' day/month/year date; otherwise it is returned converted to String. A value that is not a
    ''' date makes CDate throw when D is "Y".
    ''' </summary>
    Function CheckNull(ByVal Data As Object, ByVal D As Char) As String
        If IsDBNull(Data) Then
            Return "-------"
        Else
            If D = "Y" Then
                Return CDate(Data).ToString("dd/MM/yyyy")
            Else
                Return Data
            End If

        End If
    End Function


#End Region
    ''' <summary>
    ''' Serves the autocomplete lists. paramData("Type") chooses the data source, and
    ''' paramData("sFilter") is both the search text and the text highlighted in each entry. The
    ''' result is an HTML list whose links call page script to put the chosen name and code into the
    ''' form. An unknown Type returns an empty string; an exception, such as a missing key, is
    ''' logged and returns "0".
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadAjax(ByVal paramData As Dictionary(Of String, String)) As String
        Dim strResult As String
        Dim dt As New DataTable
        Dim strquery As New Text.StringBuilder
        Dim oRadBll As New RadiologyBLL()

        strquery.Append("")
        Try

            Dim sType As String = paramData("Type")
            If sType = "Test" Then
                dt = oRadBll.GetRadiologyProcedures(HttpContext.Current.Session("HoCode"), paramData("sFilter"))
                If dt.Rows.Count > 0 Then
                    strquery.AppendLine("<Ul>")
                End If
                For Each item As DataRow In dt.Rows
                    ' Each match of the filter is found case-insensitively and taken literally,
                    ' thanks to Regex.Escape, then replaced by the filter text in a red span.
                    ' Because the replacement is the typed text, the shown case follows the
                    ' filter: "Chest X-Ray" with filter "chest" shows "chest X-Ray", with "chest"
                    ' in red.
                    strquery.AppendLine("<li><a href=""javascript:InsertProc('" + item("PDC_DESC").ToString() + "','" & item("pd_code") & "');"">" & Regex.Replace(item("PDC_DESC").ToString(), Regex.Escape(paramData("sFilter")), "<span style='color:red'>" + paramData("sFilter").ToString() + "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                Next
                If dt.Rows.Count > 0 Then
                    strquery.AppendLine("</Ul>")
                Else
                    ' With no rows, a single "No Data Found" entry is returned so the dropdown
                    ' still shows something.
                    strquery.AppendLine("<Ul>")
                    strquery.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                    strquery.AppendLine("</Ul>")
                End If


            ElseIf sType = "Progroup" Then
                dt = oRadBll.GetRadiologyProgroup(HttpContext.Current.Session("HoCode"), paramData("sFilter"))
                If dt.Rows.Count > 0 Then
                    strquery.AppendLine("<Ul>")
                End If
                For Each item As DataRow In dt.Rows
                    strquery.AppendLine("<li><a href="" javascript:InsertProGroup('" + item("PGC_DESC").ToString() + "','" & item("PG_CODE") & "');""> " & Regex.Replace(item("PGC_DESC").ToString(), Regex.Escape(paramData("sFilter")), "<span style='color:red'>" + paramData("sFilter").ToString() + "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                Next
                If dt.Rows.Count > 0 Then
                    strquery.AppendLine("</Ul>")
                Else
                    strquery.AppendLine("<Ul>")

                    strquery.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                    strquery.AppendLine("</Ul>")
                End If


            ElseIf sType = "ProCategory" Then
                ' Categories are fetched without the filter, so every category is listed; sFilter
                ' only drives the highlighting.
                dt = oRadBll.GetProcedureCategory("R", "Y")
                If dt.Rows.Count > 0 Then
                    strquery.AppendLine("<Ul>")
                End If
                For Each item As DataRow In dt.Rows
                    strquery.AppendLine("<li><a href="" javascript:InsertProCategory('" + item("PCC_DESC").ToString() + "','" & item("PC_CODE") & "');""> " & Regex.Replace(item("PCC_DESC").ToString(), Regex.Escape(paramData("sFilter")), "<span style='color:red'>" + paramData("sFilter").ToString() + "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                Next
                If dt.Rows.Count > 0 Then
                    strquery.AppendLine("</Ul>")
                Else
                    strquery.AppendLine("<Ul>")
                    strquery.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                    strquery.AppendLine("</Ul>")
                End If

            ElseIf sType = "Radiologist" Then
                Dim radiologistBll As New RadiologyBLL
                dt = radiologistBll.GetMarkedRadiologists(HttpContext.Current.Session("UserCode"), HttpContext.Current.Session("HoCode"), paramData("sFilter"))
                If dt.Rows.Count > 0 Then
                    strquery.AppendLine("<Ul>")
                    For Each item As DataRow In dt.Rows
                        ' The name goes through JavaScriptStringEncode and then
                        ' HtmlAttributeEncode, because it sits inside a quoted script argument
                        ' inside a double-quoted onclick attribute.
                        strquery.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRadiolgist('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(item("DOC_NAME").ToString())) & "','" & item("do_Code") & "');"">" & Regex.Replace(item("DOC_NAME").ToString(), Regex.Escape(paramData("sFilter")), "<span style='color:red'>" + paramData("sFilter") + "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                    Next
                    strquery.AppendLine("</Ul>")
                Else
                    strquery.AppendLine("<Ul>")
                    strquery.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                    strquery.AppendLine("</Ul>")
                End If

            ElseIf sType = "ReferDr" Then
                Dim Doctor As New DoctorBLL
                Dim strWhere As String = ""

                ' The filter is upper-cased, its quotes doubled, and matched anywhere in DOC_NAME.
                ' Only doctors with status 'Y' are included.
                strWhere = " DOC_NAME like '%" & paramData("sFilter").ToUpper().Replace("'", "''") & "%' "
                strWhere &= " AND A.doc_status='Y'"
                dt = Doctor.GetDatatable(strWhere, HttpContext.Current.Session("HoCode"), "", "")

                If dt.Rows.Count > 0 Then
                    strquery.AppendLine("<Ul>")
                    For Each item As DataRow In dt.Rows
                        strquery.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(item("DOCNAME").ToString())) & "','" & item("doCode") & "');"">" & Regex.Replace(item("DOCNAME").ToString(), Regex.Escape(paramData("sFilter")), "<span style='color:red'>" + paramData("sFilter") + "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                    Next
                    strquery.AppendLine("</Ul>")
                Else
                    strquery.AppendLine("<Ul>")
                    strquery.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                    strquery.AppendLine("</Ul>")
                End If

            ElseIf sType = "RadiologyTag" Then
                Dim objRadiologyBll As New RadiologyBLL

                ' The two tag branches differ only in the last flag passed to GetTagRadiology ("Y"
                ' here, "N" below) and in the script function each entry calls. Tag names are
                ' HTML-encoded before highlighting. When nothing matches, both return an empty
                ' string instead of a "No Data Found" entry.
                dt = objRadiologyBll.GetTagRadiology(paramData("sFilter"), "", "", "", "Y")

                If dt.Rows.Count > 0 Then
                    strquery.AppendLine("<Ul>")
                    For Each item As DataRow In dt.Rows
                        strquery.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRadiolgyTag('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(item("TRC_NAME").ToString())) & "');"">" & Regex.Replace(HttpUtility.HtmlEncode(item("TRC_NAME").ToString()), Regex.Escape(paramData("sFilter")), "<span style='color:red'>" + paramData("sFilter") + "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                    Next
                    strquery.AppendLine("</Ul>")

                End If


            ElseIf sType = "RadiologyTagSearch" Then
                Dim objRadiologyBll As New RadiologyBLL

                dt = objRadiologyBll.GetTagRadiology(paramData("sFilter"), "", "", "", "N")

                If dt.Rows.Count > 0 Then
                    strquery.AppendLine("<Ul>")
                    For Each item As DataRow In dt.Rows
                        strquery.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRadiolgyTagSearch('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(item("TRC_NAME").ToString())) & "');"">" & Regex.Replace(HttpUtility.HtmlEncode(item("TRC_NAME").ToString()), Regex.Escape(paramData("sFilter")), "<span style='color:red'>" + paramData("sFilter") + "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                    Next
                    strquery.AppendLine("</Ul>")

                End If

            End If


            strResult = strquery.ToString

        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Assigning 0 to a String gives "0", which is what the caller receives on any error.
            strResult = 0

        End Try
        Return strResult

    End Function
#Region "Assign Study"
    ''' <summary>
    ''' Function to Assign Doctor to Study
    ''' </summary>
    ''' <param name="paramData"></param>
    ''' <param name="docode">DO_Code</param>
    ''' <param name="bmcslno">BMC_SlNo</param>
    ''' <param name="bmccnt">BMC_cnt</param>
    ''' <param name="pdcode">PD_Code</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    <WebMethod()>
    Public Shared Function AssignStudy(ByVal paramData As Dictionary(Of String, String), ByVal docode As String, bmcslno As String, bmccnt As String, pdcode As String) As String

        ' Turns the "~"-separated radiologist list into AssignStudy objects and widens the study
        ' key lists with already linked studies. Both are handed to RadiologyBLL.AssignStudy. A
        ' Boolean result becomes "Success" or "Failure", any other result is returned as its text,
        ' and an exception returns "Error".
        Dim oGen As New GenFunction
        Dim strResult As String
        Dim lstassignPro As New List(Of AssignStudy)
        Try
            ' Entries are separated by "~" and fields by ","; only the first field of each entry
            ' is used as DO_CODE. Example: "~,D01,X~,D02,Y" gives entries ",D01,X" and ",D02,Y".
            ' The leading comma is dropped, and the codes are D01 and D02.
            Dim strDrList() As String = paramData("RadiologistDetails").ToString.Split("~"c)
            Dim arrList As New ArrayList()
            If True Then
                For Each item As String In strDrList
                    ' Empty entries from a leading, trailing or doubled "~" are dropped here. This
                    ' also keeps Substring(0, 1) below from failing on an empty string.
                    If (item <> "") Then
                        arrList.Add(item)
                    End If
                Next
                For Each selarr As Object In arrList
                    Dim firstCh As String = selarr.ToString().Substring(0, 1)
                    If (firstCh = ",") Then
                        selarr = selarr.ToString().Remove(0, 1)
                    End If
                    Dim strval() As String = selarr.Split(",")
                    Dim strAssignPro As New AssignStudy
                    strAssignPro.DO_CODE = strval(0)
                    lstassignPro.Add(strAssignPro)
                Next
            End If
            Dim dtDocs As New DataTable
            ' Linked studies are appended to the three key strings, one value per row, so position
            ' n in bmcslno, bmccnt and pdcode describes the same study. Example: "10" plus a
            ' linked row with slno 11 becomes "10,11". A comma is added only when the string is
            ' not already empty.
            dtDocs = New RadiologyBLL().GetSavedLinkingDetails(bmcslno, bmccnt, pdcode)
            If dtDocs.Rows.Count > 0 Then
                For Each item As DataRow In dtDocs.Rows
                    If (bmcslno <> "") Then
                        bmcslno = bmcslno & ","
                    End If
                    bmcslno = bmcslno & item("bmc_slno").ToString()
                    If (bmccnt <> "") Then
                        bmccnt = bmccnt & ","
                    End If
                    bmccnt = bmccnt & item("bmc_cnt").ToString()
                    If (pdcode <> "") Then
                        pdcode = pdcode & ","
                    End If
                    pdcode = pdcode & item("pd_code").ToString()
                Next
            End If

            Dim ret As New Object

            ' docode is passed alongside the doctor list built from paramData.
            ret = New RadiologyBLL().AssignStudy(lstassignPro, docode, bmcslno, bmccnt, pdcode)
            If TypeOf ret Is Boolean Then
                If CBool(ret) Then
                    strResult = "Success"
                Else
                    strResult = "Failure"
                End If
            Else
                strResult = ret

            End If

        Catch ex As Exception
            oGen.AddToLogFile("Method : " & GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            strResult = "Error"
        End Try
        Return strResult

    End Function
#End Region

#Region "Tags for Radiology"
    ''' <summary>
    ''' Function to Insert tags for the studies
    ''' </summary>
    ''' <param name="bmcslno">BMC_SlNo</param>
    ''' <param name="bmccnt">BMC_Cnt</param>
    ''' <param name="pdcode">PD_Code</param>
    ''' <param name="tagname">TRC_Name</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    <WebMethod()>
    Public Shared Function saveTagRadiology(bmcslno As String, bmccnt As String, pdcode As String, tagname As String, ByVal subtaglist As String) As String

        Dim oGen As New GenFunction
        Dim strResult As String
        Dim lstSubTag As New List(Of AddSubTag)
        Try
            ' Sub tags arrive as "~"-separated entries of "name,serial", and a leading comma on an
            ' entry is removed. Example: ",Follow up,5" gives SubTagName "Follow up" and trSlno
            ' "5". An entry without a second field throws, and the method returns "Failure".
            Dim strSubTagList() As String = subtaglist.ToString.Split("~"c)
            Dim arrList As New ArrayList()
            If True Then
                For Each item As String In strSubTagList
                    If (item <> "") Then
                        arrList.Add(item)
                    End If
                Next
                For Each selarr As Object In arrList
                    Dim firstCh As String = selarr.ToString().Substring(0, 1)
                    If (firstCh = ",") Then
                        selarr = selarr.ToString().Remove(0, 1)
                    End If
                    Dim strval() As String = selarr.Split(",")
                    Dim strSubTag As New AddSubTag
                    strSubTag.SubTagName = strval(0)
                    strSubTag.trSlno = strval(1)
                    lstSubTag.Add(strSubTag)
                Next
            End If
            Dim ret As New Object

            ' All study keys are trimmed. Single quotes are removed from the tag name, not
            ' doubled, so "it's" is saved as "its".
            ret = New RadiologyBLL().saveTagRadiology(bmcslno.Trim, bmccnt.Trim, pdcode.Trim, tagname.Trim.Replace("'", ""), lstSubTag)
            If TypeOf ret Is Boolean Then
                If CBool(ret) Then
                    strResult = "Success"
                Else
                    strResult = "Failure"
                End If
            Else
                strResult = ret
            End If
        Catch ex As Exception
            oGen.AddToLogFile("Method : " & GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            strResult = "Failure"
        End Try
        Return strResult

    End Function
    ''' <summary>
    ''' Function to build the tag table of a study
    ''' </summary>
    ''' <param name="bmcslno">BMC_SlNo</param>
    ''' <param name="bmccnt">BMC_Cnt</param>
    ''' <param name="pdcode">PD_Code</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    <WebMethod()>
    Public Shared Function LoadTag(bmcslno As String, bmccnt As String, pdcode As String) As String
        ' Renders a study's tags as an HTML table, with sub tags listed under their main tag. It
        ' returns an empty string when the study has no tags or on error.
        Dim oGen As New GenFunction
        Dim strResult As String
        Try
            Dim sbTag As New Text.StringBuilder
            Dim dt As New DataTable
            Dim objRadiologyBll As New RadiologyBLL

            dt = objRadiologyBll.GetTagRadiology("", bmcslno, bmccnt, pdcode, "N")
            If dt.Rows.Count > 0 Then
                sbTag.AppendLine("<table id='tblradTags'  class='CommonTable TableDataHover' cellspacing='0' cellpadding='5' style='width:100%'>")
                sbTag.AppendLine("<thead>")
                sbTag.AppendLine(" <tr>")
                sbTag.AppendLine("  <th style='width:5%;text-align:left;' class='tblradAssignHead'>Sl#</th>")
                sbTag.AppendLine("  <th style='width:80%;text-align:left;' class='tblradAssignHead'>Tags</th>")
                sbTag.AppendLine(" <th class='txtSubTag'></th>")
                sbTag.AppendLine("  <th style='width:15%;text-align:left;' class='tblradAssignHead'></th>")
                sbTag.AppendLine(" </tr>")
                sbTag.AppendLine("</thead>")
                sbTag.AppendLine("<tbody>")
                Dim r As Integer
                For Each Data As DataRow In dt.Rows

                    ' Rows whose TRN_MAINTRNO is 0 are main tags. Val also yields 0 for empty or
                    ' non-numeric text, so such rows count as main tags too. Sub tags are rendered
                    ' only under their parent, never on their own.
                    If Val(Data("TRN_MAINTRNO").ToString()) = 0 Then
                        Dim k As Integer = 0
                        ' r numbers main tags from 1, since an Integer starts at 0; k restarts for
                        ' each main tag to number its sub tags.
                        r = r + 1
                        sbTag.AppendLine(" <tr>")
                        sbTag.AppendLine("  <td>" & r & "</td>")
                        sbTag.AppendLine("  <td class='txtSubTag'>" & HttpUtility.HtmlEncode(Data("TRC_NAME").ToString()) & "</td>")
                        ' This hidden input carries the main tag's TRN_NO in data-trno, for page
                        ' script that adds a sub tag.
                        sbTag.AppendLine("  <td><input type='text' id='txtSubTag' class='txtSubTag'  style='display:none;margin-left:2px;' data-trno='" & Data("TRN_NO") & "'/></td>")
                        ' The delete icon shows only when the logged-in user created the main tag;
                        ' the add-sub-tag icon shows for everyone. Both icons carry the tag number
                        ' and study keys as data attributes for page script.
                        If Data("US_CODE").ToString = HttpContext.Current.Session("UserCode") Then
                            sbTag.AppendLine("  <td><img src='../img/clear.png' class='btnDelete NewButton' data-code='" & Data("TRN_NO") & "' data-bmcslno='" & bmcslno & "' ")
                            sbTag.AppendLine("  data-bmccnt='" & bmccnt & "' data-pdcode='" & pdcode & "'  />")
                            sbTag.AppendLine("  <img src='../img/AddMaster.png' title='Add Sub Tag' class='btnaddnewtag NewButton' data-code='" & Data("TRN_NO") & "' data-bmcslno='" & bmcslno & "' ")
                            sbTag.AppendLine("  data-bmccnt='" & bmccnt & "' data-pdcode='" & pdcode & "'  />")
                            sbTag.AppendLine("  </td>")
                        Else
                            sbTag.AppendLine("  <td><img src='../img/AddMaster.png' title='Add Sub Tag' class='btnaddnewtag NewButton' data-code='" & Data("TRN_NO") & "' data-bmcslno='" & bmcslno & "' ")
                            sbTag.AppendLine("  data-bmccnt='" & bmccnt & "' data-pdcode='" & pdcode & "'  />")
                            sbTag.AppendLine("  </td>")
                        End If

                        sbTag.AppendLine(" </tr>")

                        ' Sub tags are the rows whose TRN_MAINTRNO equals this tag's TRN_NO.
                        ' Example: main tag 7 with sub tags 9 and 12 renders rows "1", "(1) …" and
                        ' "(2) …".
                        If dt.Select("TRN_MAINTRNO=" & Data("TRN_NO") & "", "").Length > 0 Then
                            Dim dtnew As New DataTable
                            dtnew = dt.Select("TRN_MAINTRNO=" & Data("TRN_NO") & "", "").CopyToDataTable()

                            For Each dat As DataRow In dtnew.Rows
                                k = k + 1
                                sbTag.AppendLine(" <tr>")
                                sbTag.AppendLine("  <td></td>")
                                sbTag.AppendLine("  <td>" & "(" & k & ") " & HttpUtility.HtmlEncode(dat("TRC_NAME").ToString()) & "</td>")
                                sbTag.AppendLine("  <td></td>")
                                ' Sub tag delete icons follow the owner of the main tag, read from
                                ' Data, not the sub tag's own US_CODE.
                                If Data("US_CODE").ToString = HttpContext.Current.Session("UserCode") Then
                                    sbTag.AppendLine("  <td><img src='../img/clear.png' class='btnDelete NewButton' data-code='" & dat("TRN_NO") & "' data-bmcslno='" & bmcslno & "' ")
                                    sbTag.AppendLine("  data-bmccnt='" & bmccnt & "' data-pdcode='" & pdcode & "'  />")
                                    sbTag.AppendLine("  </td>")
                                Else
                                    sbTag.AppendLine("  <td>")
                                    sbTag.AppendLine("  </td>")
                                End If
                                sbTag.AppendLine(" </tr>")
                            Next
                        End If
                    End If
                Next
                sbTag.AppendLine("</tbody>")
                sbTag.AppendLine(" </table>")
                strResult = sbTag.ToString()
            Else
                strResult = ""

            End If


        Catch ex As Exception
            oGen.AddToLogFile("Method : " & GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            strResult = ""
        End Try
        Return strResult

    End Function

    ''' <summary>
    ''' For each data row, puts a PACS viewer link in front of the row's existing divPacs content
    ''' when a PACS link is configured. Header and footer items are skipped. Hospital settings are
    ''' fetched again for every row.
    ''' </summary>
    Protected Sub RptBillDetails_ItemDataBound(sender As Object, e As RepeaterItemEventArgs) Handles RptBillDetails.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim divPacs As HtmlGenericControl = DirectCast(e.Item.FindControl("divPacs"), HtmlGenericControl)
            Dim ptno As String = DirectCast(e.Item.FindControl("hidPtno"), HtmlInputHidden).Value
            Dim objHospitalSettingsDto As New HospitalSettingsDto
            Dim strlink As String = ""
            objHospitalSettingsDto = New SettingsBLL().GetHospitalSettings()
            ' An empty PacsLink means no link is added and divPacs keeps its markup unchanged.
            If objHospitalSettingsDto.PacsLink.Trim.Length > 0 Then
                If objHospitalSettingsDto.PacsLinkFormat = "Format-4" Then
                    ' "Format-4" appends query parameters, passing the patient number through Val.
                    ' Val drops leading zeros and stops at the first non-digit: "00123" becomes
                    ' 123 and "AB12" becomes 0.
                    strlink = objHospitalSettingsDto.PacsLink & "PatientID=" & Val(ptno) & "&Username=" & objHospitalSettingsDto.PacsUserName & "&Password=" & objHospitalSettingsDto.PacsPassword
                    Dim strhtml As String = divPacs.InnerHtml
                    divPacs.InnerHtml = " "
                    ' Links starting with "http", in any case, open in a new tab; other links open
                    ' in place. The old content was saved first and is appended after the new
                    ' anchor.
                    divPacs.InnerHtml = "<a href='" & strlink & "' " & IIf(Left(strlink, 4).ToLower = "http", " target='_blank' ", "") & " class='' style='color: rgb(9, 94, 162);text-decoration: none;position:relative; top:2px;' title='PACS View'><img src='../Radiology/img/PACSViewer.png' alt='PACS View' height='24'/></a>" & strhtml
                Else
                    ' Other formats append the trimmed patient number to PacsLink unchanged.
                    strlink = objHospitalSettingsDto.PacsLink & ptno.ToString.Trim()
                    Dim strhtml As String = divPacs.InnerHtml
                    divPacs.InnerHtml = " "
                    divPacs.InnerHtml = divPacs.InnerHtml & "<a href='" & strlink & "' " & IIf(Left(strlink, 4).ToLower = "http", " target='_blank' ", "") & " class='' style='color: rgb(9, 94, 162);text-decoration: none;position:relative;top:2px;' title='PACS View'><img src='../Radiology/img/PACSViewer.png' alt='PACS View' height='24'/></a>" & strhtml
                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' Function to Delete Tags for the studies
    ''' </summary>
    ''' <param name="tagslno">TRN_No</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    <WebMethod()>
    Public Shared Function DeleteTagRadiology(tagslno As Long) As String

        ' Deletes the tag with this TRN_NO. A Boolean result becomes "Success" or "Failure", other
        ' values are returned as text, and exceptions give "Failure".
        Dim oGen As New GenFunction
        Dim strResult As String

        Try
            Dim ret As New Object

            ret = New RadiologyBLL().DeleteTagRadiology(tagslno)
            If TypeOf ret Is Boolean Then
                If CBool(ret) Then
                    strResult = "Success"
                Else
                    strResult = "Failure"
                End If
            Else
                strResult = ret
            End If
        Catch ex As Exception
            oGen.AddToLogFile("Method : " & GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            strResult = "Failure"
        End Try
        Return strResult
    End Function
#End Region

#Region "Priority for Radiology"

    ''' <summary>
    ''' Function to GET Priority for the studies
    ''' </summary>
    ''' <param name="docode">DO_Code</param>
    ''' <param name="bmcslno">BMC_SlNO</param>
    ''' <param name="bmccnt">BMC_cnt</param>
    ''' <param name="pdcode">PD_Code</param>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    <WebMethod()>
    Public Shared Function LoadPriority(docode As String, bmcslno As String, bmccnt As String, pdcode As String) As String
        ' Returns the BMC_PRIORITY of the first row GetRadiologyPriority finds for the study keys.
        ' It returns an empty string when nothing is found or on error.
        Dim oGen As New GenFunction
        Dim strResult As String
        Try
            Dim dt As New DataTable
            Dim objRadiologyBll As New RadiologyBLL

            dt = objRadiologyBll.GetRadiologyPriority(pdcode, bmcslno, bmccnt)
            If dt.Rows.Count > 0 Then
                strResult = dt.Rows(0)("BMC_PRIORITY").ToString
            Else
                strResult = ""
            End If

        Catch ex As Exception
            oGen.AddToLogFile("Method : " & GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            strResult = ""
        End Try
        Return strResult

    End Function
    ''' <summary>
    ''' Function to Insert Priority for the studies
    ''' </summary>
    ''' <param name="priority">Priority</param>
    ''' <param name="bmcslno">BMC_SlNo</param>
    ''' <param name="bmccnt">BMC_cnt</param>
    ''' <param name="pdcode">PD_Code</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    <WebMethod()>
    Public Shared Function savePriority(priority As String, bmcslno As String, bmccnt As String, pdcode As String) As String

        ' The study keys are trimmed and the priority is passed unchanged. The result is mapped
        ' like the tag methods: a Boolean becomes "Success" or "Failure", other values are
        ' returned as text, and exceptions give "Failure".
        Dim oGen As New GenFunction
        Dim strResult As String

        Try
            Dim ret As New Object

            ret = New RadiologyBLL().savePriorityRadiology(bmcslno.Trim, bmccnt.Trim, pdcode.Trim, priority)
            If TypeOf ret Is Boolean Then
                If CBool(ret) Then
                    strResult = "Success"
                Else
                    strResult = "Failure"
                End If
            Else
                strResult = ret
            End If
        Catch ex As Exception
            oGen.AddToLogFile("Method : " & GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            strResult = "Failure"
        End Try
        Return strResult
    End Function
#End Region

End Class
