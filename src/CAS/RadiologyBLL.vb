' The worklist reads and the assignment, tag and priority writes all go through DataAccess with
' positional parameters. Only the caller's filter text and the Studies constant are pasted into
' the SQL. Operations on several studies take three parallel comma lists, bmc_slno, bmc_cnt and
' pd_code; Studies zips them into rows of keys, and the statements match those rows against
' billdetl. The session's UserCode is read by GetResultStatus and saveTagRadiology. Writes return
' a boxed Boolean that is True when rows changed.
Imports System.Web
Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>Radiology worklist: settings, studies, look-ups, assignment, tags and priority</summary>
    Public Class RadiologyBLL

        ''' <summary>The studies (bmc_slno, bmc_cnt, pd_code) given as three comma lists in @p0, @p1, @p2</summary>
        Private Const Studies As String = "SELECT * FROM unnest(string_to_array(@p0, ','), string_to_array(@p1, ','), string_to_array(@p2, ','))"

        ''' <summary>
        ''' When no row exists for the hospital and outlet, the DTO keeps its default "" for the
        ''' flag.
        ''' </summary>
        Public Function GetRadiologyParaMeterSettings(hoCode As String, outletCode As String) As RadiologyParameterDTO
            Dim dto As New RadiologyParameterDTO
            Dim dt As DataTable = DataAccess.GetDataTable("SELECT rpc_orderacceptreq FROM radiologyparameter WHERE ho_code = @p0 AND outlet_code = @p1", hoCode, outletCode)
            ' A NULL column gives "" through ToString, so it behaves the same as a missing row.
            If dt.Rows.Count > 0 Then dto.orderAcceptenceRequResultEntry = dt.Rows(0)(0).ToString()
            Return dto
        End Function

        ''' <summary>The radiology outlet of the hospital</summary>
        Public Function GetRadiooutlet(hoCode As String) As String
            ' When the hospital has several outlets, the lowest outlet_code is taken. With none,
            ' the result is "".
            Dim dt As DataTable = DataAccess.GetDataTable("SELECT outlet_code FROM radiologyparameter WHERE ho_code = @p0 ORDER BY outlet_code LIMIT 1", hoCode)
            Return If(dt.Rows.Count > 0, dt.Rows(0)(0).ToString(), "")
        End Function

        ''' <summary>The studies of the outlet that pass the filter; rowEnable &gt; 0: the user may modify the reports that he verified</summary>
        Public Function GetResultStatus(outlet As String, hoCode As String, filter As String, rowEnable As Integer) As DataTable
            ' The filter is appended after "@p1 ", so it must be empty or begin with AND. @p2
            ' comes back unchanged as loginuser: the session user when rowEnable > 0, otherwise
            ' "". The left joins keep studies that have no scan result, and their flags are
            ' coalesced to 'N'. assigneddr lists the names of the assigned radiologists in
            ' alphabetical order, or "" when there are none. Rows are sorted by date, then bill
            ' number, then count.
            Return DataAccess.GetDataTable(
                "SELECT billdetl.bmc_slno, billdetl.bmc_cnt, billdetl.pd_code, billmast.bm_no, billmast.pt_no, billmast.ptc_name, billmast.ptc_sex, billmast.ptc_age AS age," &
                " billmast.bmc_cacr, billdetl.bmd_date, billdetl.bdc_radorderno, billdetl.bdc_remarks AS remarks, billdetl.bdc_techinstns AS techinstns," &
                " coalesce(billdetl.bdc_radaccepted, 'N') AS bdc_radaccepted, coalesce(billdetl.bmc_studystatus, '') AS bmc_studystatus, coalesce(billdetl.bmc_priority, '') AS bmc_priority," &
                " prodescription.pdc_desc, prodescription.pdc_desc AS prodesc, scanresult.scan_no, scanresult.scan_entdate, scanresult.scan_checkuscode," &
                " coalesce(scan_entered, 'N') AS scan_enterd, coalesce(scan_checked, 'N') AS scan_checked, coalesce(scan_printed, 'N') AS scan_printed," &
                " coalesce(src_delivered, 'N') AS src_delivered, coalesce(src_repstatus, '') AS src_repstatus, src_deliveredto AS deliveredto, src_deliverytime AS deliverytime," &
                " coalesce(src_blockuser, '') AS blockuser, @p2 AS loginuser, coalesce(referdr.doc_name, '') AS referdr," &
                " coalesce((SELECT string_agg(doctor.doc_name, ', ' ORDER BY doctor.doc_name) FROM assignstudy JOIN doctor ON doctor.do_code = assignstudy.do_code" &
                "   WHERE assignstudy.bmc_slno = billdetl.bmc_slno AND assignstudy.bmc_cnt = billdetl.bmc_cnt AND assignstudy.pd_code = billdetl.pd_code), '') AS assigneddr" &
                " FROM billmast JOIN billdetl ON billdetl.bmc_slno = billmast.bmc_slno" &
                " JOIN prodescription ON prodescription.pd_code = billdetl.pd_code" &
                " JOIN progroup ON progroup.pg_code = prodescription.pg_code" &
                " LEFT JOIN procategory ON procategory.pc_code = prodescription.pc_code" &
                " LEFT JOIN scanresult ON scanresult.bmc_slno = billdetl.bmc_slno AND scanresult.bmc_cnt = billdetl.bmc_cnt AND scanresult.pd_code = billdetl.pd_code" &
                " LEFT JOIN doctor referdr ON referdr.do_code = billmast.do_code" &
                " WHERE billmast.outlet_code = @p0 AND billmast.ho_code = @p1 " & filter &
                " ORDER BY billdetl.bmd_date, billmast.bm_no, billdetl.bmc_cnt",
                outlet, hoCode, If(rowEnable > 0, HttpContext.Current.Session("UserCode"), ""))
        End Function

        ''' <summary>
        ''' The match is a case-insensitive substring, so an empty filter lists every procedure of a
        ''' 'R' group. A Nothing filter becomes NULL, and LIKE NULL matches no row.
        ''' </summary>
        Public Function GetRadiologyProcedures(hoCode As String, filter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT prodescription.pd_code, prodescription.pdc_desc FROM prodescription JOIN progroup ON progroup.pg_code = prodescription.pg_code" &
                " WHERE progroup.pgc_module = 'R' AND upper(pdc_desc) LIKE '%' || upper(@p0) || '%' ORDER BY pdc_desc", filter)
        End Function

        ''' <summary>
        ''' Matching works as for procedures: case-insensitive substring, and "" lists every
        ''' radiology group.
        ''' </summary>
        Public Function GetRadiologyProgroup(hoCode As String, filter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT pg_code, pgc_desc FROM progroup WHERE pgc_module = 'R' AND upper(pgc_desc) LIKE '%' || upper(@p0) || '%' ORDER BY pgc_desc", filter)
        End Function

        ''' <summary>The categories of a type ("R": radiology) with the status given</summary>
        Public Function GetProcedureCategory(type As String, status As String) As DataTable
            ' Both type and status must match exactly.
            Return DataAccess.GetDataTable("SELECT pc_code, pcc_desc FROM procategory WHERE pcc_type = @p0 AND pcc_status = @p1 ORDER BY pcc_desc", type, status)
        End Function

        ''' <summary>The radiologists linked to the user</summary>
        Public Function GetMarkedRadiologists(userCode As String, hoCode As String, filter As String) As DataTable
            ' Only doctors linked to this user through userradiolink and belonging to the hospital
            ' are listed, filtered by a case-insensitive name substring.
            Return DataAccess.GetDataTable("SELECT doctor.do_code, doctor.doc_name FROM userradiolink JOIN doctor ON doctor.do_code = userradiolink.do_code" &
                " WHERE userradiolink.us_code = @p0 AND doctor.ho_code = @p1 AND upper(doctor.doc_name) LIKE '%' || upper(@p2) || '%' ORDER BY doctor.doc_name", userCode, hoCode, filter)
        End Function

        ''' <summary>Tags whose name holds tagName, of one study when bmcslno is given; distinctNames "Y": each name once</summary>
        Public Function GetTagRadiology(tagName As String, bmcslno As String, bmccnt As String, pdcode As String, distinctNames As String) As DataTable
            ' In this branch the study arguments are not used: each matching name appears once
            ' across all studies.
            If distinctNames = "Y" Then
                Return DataAccess.GetDataTable("SELECT DISTINCT trc_name FROM tagradiology WHERE upper(trc_name) LIKE '%' || upper(@p0) || '%' ORDER BY trc_name", tagName)
            End If
            ' When @p1 is '' the study condition is skipped and tags of all studies match. Sorting
            ' by trn_no puts a tag before the sub-tags that were saved after it.
            Return DataAccess.GetDataTable("SELECT trn_no, trc_name, trn_maintrno, us_code FROM tagradiology WHERE upper(trc_name) LIKE '%' || upper(@p0) || '%'" &
                " AND (@p1 = '' OR (bmc_slno = @p1 AND bmc_cnt = @p2 AND pd_code = @p3)) ORDER BY trn_no", tagName, bmcslno, bmccnt, pdcode)
        End Function

        ''' <summary>The studies saved as linked to the studies given (comma lists), these left out</summary>
        Public Function GetSavedLinkingDetails(bmcslno As String, bmccnt As String, pdcode As String) As DataTable
            ' The self-join on bdc_linkno finds every study that shares a link number with a given
            ' one. A NULL link number never equals anything, so unlinked studies add nothing. For
            ' example, lists "1,2", "1,1", "P1,P3" become rows (1,1,P1) and (2,1,P3). Studies
            ' linked to either of them come back, but these two are left out. unnest pads the
            ' shorter lists with NULL.
            Return DataAccess.GetDataTable("SELECT DISTINCT linked.bmc_slno, linked.bmc_cnt, linked.pd_code FROM billdetl JOIN billdetl linked ON linked.bdc_linkno = billdetl.bdc_linkno" &
                " WHERE (billdetl.bmc_slno, billdetl.bmc_cnt, billdetl.pd_code) IN (" & Studies & ")" &
                " AND (linked.bmc_slno, linked.bmc_cnt, linked.pd_code) NOT IN (" & Studies & ")", bmcslno, bmccnt, pdcode)
        End Function

        ''' <summary>Replaces the radiologists of the studies (comma lists) with those given; docode: the doctor who assigns</summary>
        Public Function AssignStudy(radiologists As List(Of Domain.AssignStudy), docode As String, bmcslno As String, bmccnt As String, pdcode As String) As Object
            ' The three statements run in one transaction. They drop the studies' old assignments,
            ' insert one row per existing study and radiologist, and set bmc_assignstudy to 'Y',
            ' or to 'N' when the list is empty. The result is the total rows changed > 0. For
            ' example, 2 studies with 1 old row each and 2 radiologists give 2 + 4 + 2 = 8, which
            ' is True. If no key matches billdetl, every statement changes 0 rows and the result
            ' is False. An empty list still returns True when the studies exist.
            Return DataAccess.Execute("DELETE FROM assignstudy WHERE (bmc_slno, bmc_cnt, pd_code) IN (" & Studies & ");" &
                "INSERT INTO assignstudy (bmc_slno, bmc_cnt, pd_code, do_code, as_assignedby) SELECT bmc_slno, bmc_cnt, pd_code, radiologist, @p4 FROM billdetl, unnest(@p3) radiologist" &
                " WHERE (bmc_slno, bmc_cnt, pd_code) IN (" & Studies & ");" &
                "UPDATE billdetl SET bmc_assignstudy = CASE WHEN cardinality(@p3) > 0 THEN 'Y' ELSE 'N' END WHERE (bmc_slno, bmc_cnt, pd_code) IN (" & Studies & ")",
                bmcslno, bmccnt, pdcode, radiologists.Select(Function(r) r.DO_CODE).ToArray(), docode) > 0
        End Function

        ''' <summary>Saves the tag (when named) and the sub-tags under their tag, or under the new tag where they name none</summary>
        Public Function saveTagRadiology(bmcslno As String, bmccnt As String, pdcode As String, tagname As String, subTags As List(Of AddSubTag)) As Object
            ' RETURNING trn_no makes the insert yield the new key, which GetDataTable reads back
            ' as a one-row table.
            Const Insert As String = "INSERT INTO tagradiology (bmc_slno, bmc_cnt, pd_code, trc_name, trn_maintrno, us_code) VALUES (@p0, @p1, @p2, @p3, @p4, @p5) RETURNING trn_no"
            Dim userCode As Object = HttpContext.Current.Session("UserCode")
            Dim tagNo As Long = 0
            ' A main tag is stored with trn_maintrno 0. Without a tag name, tagNo stays 0.
            If tagname <> "" Then tagNo = CLng(DataAccess.GetDataTable(Insert, bmcslno, bmccnt, pdcode, tagname, 0, userCode).Rows(0)(0))
            For Each subTag As AddSubTag In subTags
                ' Val turns trSlno into a number. "0", "" or non-numeric text gives 0, so the
                ' sub-tag goes under the tag just saved (or 0 when none was). "15" places it under
                ' tag 15. Each insert runs on its own connection with no shared transaction, so
                ' rows saved before a failing insert remain.
                DataAccess.GetDataTable(Insert, bmcslno, bmccnt, pdcode, subTag.SubTagName, If(Val(subTag.trSlno) > 0, CLng(Val(subTag.trSlno)), tagNo), userCode)
            Next
            ' The result reports only whether anything was asked for; the inserted rows are not
            ' counted.
            Return tagname <> "" OrElse subTags.Count > 0
        End Function

        ''' <summary>Deletes the tag with its sub-tags</summary>
        Public Function DeleteTagRadiology(tagslno As Long) As Object
            ' A main tag's number removes it and the sub-tags pointing to it in one statement. The
            ' result is False when nothing matched, as on a second delete of the same tag.
            Return DataAccess.Execute("DELETE FROM tagradiology WHERE trn_no = @p0 OR trn_maintrno = @p0", tagslno) > 0
        End Function

        ''' <summary>
        ''' The table is empty when no study matches. bmc_priority may be NULL.
        ''' </summary>
        Public Function GetRadiologyPriority(pdcode As String, bmcslno As String, bmccnt As String) As DataTable
            Return DataAccess.GetDataTable("SELECT bmc_priority FROM billdetl WHERE pd_code = @p0 AND bmc_slno = @p1 AND bmc_cnt = @p2", pdcode, bmcslno, bmccnt)
        End Function

        ''' <summary>
        ''' False when the three keys match no billdetl row.
        ''' </summary>
        Public Function savePriorityRadiology(bmcslno As String, bmccnt As String, pdcode As String, priority As String) As Object
            Return DataAccess.Execute("UPDATE billdetl SET bmc_priority = @p3 WHERE bmc_slno = @p0 AND bmc_cnt = @p1 AND pd_code = @p2", bmcslno, bmccnt, pdcode, priority) > 0
        End Function

    End Class

End Namespace
