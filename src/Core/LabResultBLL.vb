Imports Npgsql
Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
  ''' <summary>Lab and radiology results: parameters, tests, technicians, report forms and formatted results.</summary>
  Public Class LabResultBLL
    ' The results of a bill that have a formatted result entered.
    Private Const EnteredResults As String = " FROM testresult JOIN billmast bm ON bm.bmc_slno = testresult.bmc_slno" &
      " JOIN prodescription pd ON pd.pd_code = testresult.pd_code" &
      " JOIN scanresult sr ON sr.bmc_slno = testresult.bmc_slno AND sr.bmc_cnt = testresult.bmc_cnt" &
      " AND sr.pd_code = testresult.pd_code AND sr.tsc_pdcodesub = testresult.tsc_pdcodesub" &
      " WHERE testresult.bmc_slno = @p0 "

    Public Function GetLabParameter(ByVal hoCode As String, ByVal lbCode As String) As LABParameterSettingDTO
      Dim param As New LABParameterSettingDTO
      Dim dt As DataTable = DataAccess.GetTable("SELECT worklistrequired, screquired, formattedformpathologist FROM labparameter WHERE mh_code = @p0 AND ou_code = @p1", hoCode, lbCode)
      ' If there is no row for this hospital and lab, the returned object keeps the empty-string
      ' defaults of all three settings.
      If dt.Rows.Count > 0 Then
        param.WorkListRequired = dt.Rows(0)("worklistrequired")
        param.SCRequired = dt.Rows(0)("screquired")
        param.formattedformpathologist = dt.Rows(0)("formattedformpathologist")
      End If
      Return param
    End Function

    Public Function GetFormatedReportType() As DataTable
      ' The report types are sorted by their datatype code.
      Return DataAccess.GetTable("SELECT datatype, description FROM formatedreporttype ORDER BY datatype")
    End Function

    Public Function GetLabTestDescription(ByVal hoCode As String) As DataTable
      ' Lab tests are category type "L" limited to report type 'R'. Radiology passes its own
      ' category type and adds no extra condition.
      Return GetTestDescription(hoCode, "L", " AND pd.pdc_reptype = 'R'")
    End Function

    Public Function GetRadiologyTestDescription(ByVal hoCode As String, ByVal categoryType As String) As DataTable
      Return GetTestDescription(hoCode, categoryType, "")
    End Function

    Private Function GetTestDescription(ByVal hoCode As String, ByVal categoryType As String, ByVal condition As String) As DataTable
      ' Only active products (pdc_status 'Y') that the hospital sees through vw_prodescription are
      ' listed. The category type is reached through the product's group. The condition is pasted
      ' in right after the category test, so a non-empty one must begin with " AND".
      Return DataAccess.GetTable("SELECT pd.pd_code, pd.pdc_desc FROM prodescription pd JOIN vw_prodescription v ON v.pd_code = pd.pd_code" &
        " JOIN progroup pg ON pg.pg_code = pd.pg_code JOIN procategory pc ON pc.pc_code = pg.pc_code" &
        " WHERE pd.pdc_status = 'Y' AND v.mh_code = @p0 AND pc.pcc_type = @p1" & condition & " ORDER BY pd.pdc_desc", hoCode, categoryType)
    End Function

    ''' <summary>The patient, bill and test of one bill line; sCriteria is appended to the conditions as given.</summary>
    Public Function GetNormalValueResult(ByVal bmcSlno As String, ByVal sampleNo As String, ByVal lbCode As String, ByVal hoCode As String, ByVal pdCode As String, ByVal bmcCnt As String, ByVal groupCode As String, ByVal sCriteria As String) As DataTable
      ' bmcCnt goes through CInt, so non-numeric text throws before any query runs. The salutation
      ' and both doctors are left joins, so a missing one gives NULL columns. A missing patient,
      ' product or hospital drops the row. Elapsed time example: for a sample taken 26h10m20s ago,
      ' elapsetime truncates to 26:10:00 and justify_hours gives "1 day 02:10:00". actelapsetime
      ' is 94220 seconds / 60 = 1570 whole minutes. sCriteria comes after the hospital test, so a
      ' non-empty one must begin with AND.
      Return DataAccess.GetTable("SELECT bm.bmd_date, testresult.tsc_pdcodesub, bm.bm_no, sa.sac_alias, pt.ptc_name, pt.ptc_sex," &
        " pt.ptn_yearage, pt.ptn_monthage, pt.ptn_dayage, doc.doc_name, bm.pt_no, bm.bmc_ipop, h.mhc_name AS hospitalname," &
        " testresult.smc_slno, justify_hours(date_trunc('minute', now() - testresult.tsc_sampletime))::text AS elapsetime," &
        " (extract(epoch FROM now() - testresult.tsc_sampletime) / 60)::int AS actelapsetime, pd.pdn_duration," &
        " testresult.tsc_worklistno, testresult.tsc_checked, testresult.tsc_panic, testresult.tsc_abnormal, testresult.tsc_resulthide, testresult.lt_code," &
        " pd.pdc_desc AS mainprocedure, bm.bmc_docode, pt.sa_code, ref.doc_name AS refdocotr" &
        " FROM testresult JOIN billmast bm ON bm.bmc_slno = testresult.bmc_slno JOIN patient pt ON pt.pt_no = bm.pt_no" &
        " LEFT JOIN salutation sa ON sa.sa_code = pt.sa_code LEFT JOIN doctor doc ON doc.do_code = bm.do_code" &
        " LEFT JOIN doctor ref ON ref.do_code = bm.bmc_docode JOIN prodescription pd ON pd.pd_code = testresult.pd_code" &
        " JOIN hospital h ON h.mh_code = bm.mh_code" &
        " WHERE testresult.bmc_slno = @p0 AND testresult.bmc_cnt = @p1 AND testresult.pd_code = @p2 AND bm.mh_code = @p3 " & sCriteria,
        bmcSlno, CInt(bmcCnt), pdCode, hoCode)
    End Function

    Public Function GetDefaultLabTechnician(ByVal userCode As String) As DataTable
      ' The join is an inner join, so a user with no lab technician set gives an empty table.
      Return DataAccess.GetTable("SELECT lt.ltc_desc, lt.lt_code FROM users u JOIN labtechnician lt ON lt.lt_code = u.lt_code WHERE u.us_code = @p0", userCode)
    End Function

    ''' <summary>The technician of ltCode when given, else the active technicians whose name holds filter.</summary>
    Public Function GetLabTechnician(ByVal filter As String, ByVal ltCode As String) As DataTable
      ' A lookup by code ignores ltc_status, so an inactive technician who is already set is still
      ' found.
      If ltCode <> "" Then
        Return DataAccess.GetTable("SELECT ltc_desc, lt_code FROM labtechnician WHERE lt_code = @p0", ltCode)
      End If
      ' The filter is wrapped in % and matched with ILIKE, so it is case-insensitive and can match
      ' anywhere. An empty filter lists every active technician.
      Return DataAccess.GetTable("SELECT ltc_desc, lt_code FROM labtechnician WHERE ltc_status = 'Y' AND ltc_desc ILIKE @p0 ORDER BY ltc_desc", "%" & filter & "%")
    End Function

    Public Function GetScanResultResultEntry(ByVal bmcSlno As String, ByVal bmcCnt As String, ByVal pdCode As String, ByVal pdCodeSub As String, ByVal hoCode As String, ByVal lbCode As String, ByVal flag As String) As DataTable
      ' bmcCnt goes through CInt. The form and the radiologist are left joins, so a saved result
      ' still comes back when its form or doctor row is missing. In that case reportname and
      ' doc_name are NULL.
      Return DataAccess.GetTable("SELECT sr.scan_no, f.reportname, sr.formid, sr.src_htmldata, sr.scandata, sr.impression, sr.src_raddocode, d.doc_name" &
        " FROM scanresult sr LEFT JOIN formatedform f ON f.formid = sr.formid LEFT JOIN doctor d ON d.do_code = sr.src_raddocode" &
        " WHERE sr.bmc_slno = @p0 AND sr.bmc_cnt = @p1 AND sr.pd_code = @p2 AND sr.tsc_pdcodesub = @p3 AND sr.mh_code = @p4",
        bmcSlno, CInt(bmcCnt), pdCode, pdCodeSub, hoCode)
    End Function

    ''' <summary>The footer note saved with the formatted result, as column interepretation.</summary>
    Public Function GetInterPretation(ByVal bmcSlno As String, ByVal bmcCnt As String, ByVal pdCode As String, ByVal pdCodeSub As String, ByVal flag1 As Char, ByVal flag2 As Char, ByVal flag3 As String) As DataTable
      ' This uses the same key as the scan result but has no hospital test. A result that has not
      ' been saved gives an empty table.
      Return DataAccess.GetTable("SELECT src_footernote AS interepretation FROM scanresult WHERE bmc_slno = @p0 AND bmc_cnt = @p1 AND pd_code = @p2 AND tsc_pdcodesub = @p3",
        bmcSlno, CInt(bmcCnt), pdCode, pdCodeSub)
    End Function

    ''' <summary>The test's default interpretation of the given type (F: footer note).</summary>
    Public Function LoadIntepretation(ByVal pdCode As String, ByVal hoCode As String, ByVal type As String) As Object
      ' ExecuteScalar gives Nothing when there is no matching row, and DBNull when the stored text
      ' is NULL.
      Return DataAccess.Scalar("SELECT int_text FROM interpretation WHERE pd_code = @p0 AND mh_code = @p1 AND int_type = @p2", pdCode, hoCode, type)
    End Function

    ''' <summary>The formatted report forms that match sCriteria, appended as given.</summary>
    Public Function GetFormatedReportForm(ByVal sCriteria As String) As DataTable
      ' Nothing comes before sCriteria, so it must be a complete condition on its own.
      Return DataAccess.GetTable("SELECT * FROM formatedform WHERE " & sCriteria & " ORDER BY reportname")
    End Function

    Public Function GetApprovedDoctorByType(ByVal isPathologist As String, ByVal hoCode As String, ByVal filter As String, ByVal doCode As String) As DataTable
      ' The filter is wrapped in % for ILIKE, so an empty filter lists every active doctor of that
      ' kind in the hospital.
      Return DataAccess.GetTable("SELECT doc_name, do_code FROM doctor WHERE doc_active = 'Y' AND doc_pathologist = @p0 AND mh_code = @p1 AND doc_name ILIKE @p2 ORDER BY doc_name",
        isPathologist, hoCode, "%" & filter & "%")
    End Function

    ''' <summary>Creates or updates the formatted result of the bill line and test; refuses (C) a verified one.</summary>
    Public Function SaveFormatedFormResultEntry(ByVal obj As FormatedFormResultDTO) As FormatedFormResultDTO
      ' The key order must match @p0 to @p3 in KeyCondition and in both statements below. bmc_cnt
      ' goes through CInt, so non-numeric text throws before the connection opens.
      Dim key() As Object = {obj.bmc_slno, CInt(obj.bmc_cnt), obj.pd_code, obj.tsc_pdcodesub}
      Const KeyCondition As String = " WHERE bmc_slno = @p0 AND bmc_cnt = @p1 AND pd_code = @p2 AND tsc_pdcodesub = @p3"
      Using cn As NpgsqlConnection = DataAccess.Open()
        ' The transaction covers the check and both writes. Leaving this Using without Commit
        ' rolls back and releases the row lock. That happens on the early "C" return and on any
        ' exception.
        Using tr As NpgsqlTransaction = cn.BeginTransaction()
          ' FOR UPDATE OF testresult locks the test row until the end of the transaction. A
          ' concurrent change to tsc_verified therefore waits, and the result cannot become
          ' verified between this check and the writes.
          Dim test As DataTable = DataAccess.Fill(DataAccess.Command(cn, "SELECT tsc_verified, pdc_desc FROM testresult JOIN prodescription USING (pd_code)" &
            KeyCondition & " FOR UPDATE OF testresult", key))
          ' A missing test row throws with the key joined by "/", for example "No test
          ' 1003/1/R01/S1", and nothing is written.
          If test.Rows.Count = 0 Then Throw New ApplicationException("No test " & String.Join("/", key))
          ' Only the exact value "Y" blocks the save. ReturnRemarks then carries the test's
          ' description for the screen.
          If test.Rows(0)("tsc_verified") = "Y" Then
            obj.ReturnStatus = "C"
            obj.ReturnRemarks = test.Rows(0)("pdc_desc")
            Return obj
          End If
          ' The key fills p0 to p3, so the appended values become p4 (MultiHospitalCode) through
          ' p19 (UserCode). src_htmldata is the literal 'Y' and takes no parameter, which is why
          ' SCANDATA is p7. Ages go through Val and then CInt: "" gives 0, "12y" gives 12, and
          ' "2.5" rounds to even and gives 2.
          Dim values() As Object = key.Concat(New Object() {obj.MultiHospitalCode, obj.ou_code, CInt(obj.FORMID), obj.SCANDATA, obj.IMPRESSION,
            obj.FooterNote, obj.SRC_RADDOCODE, obj.PT_NO, obj.PTC_PTNAME, obj.PTC_SEX, CInt(Val(obj.PTN_DAYAGE)), CInt(Val(obj.PTN_MONTHAGE)),
            CInt(Val(obj.PTN_YEARAGE)), obj.REFDO_CODE, obj.SA_CODE, obj.UserCode}).ToArray()
          ' NULLIF stores an empty radiologist code as NULL. On a second save of the same four key
          ' columns, ON CONFLICT updates the existing row in place. That keeps its mh_code,
          ' patient fields and scan_no, and stamps src_date with now(). RETURNING gives the
          ' scan_no in both cases. ON CONFLICT needs a unique constraint on those four columns.
          obj.SCAN_NO = DataAccess.Command(cn, "INSERT INTO scanresult (bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub, mh_code, ou_code, formid, src_htmldata," &
            " scandata, impression, src_footernote, src_raddocode, pt_no, ptc_ptname, ptc_sex, ptn_dayage, ptn_monthage, ptn_yearage, refdo_code, sa_code, src_usercode)" &
            " VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, 'Y', @p7, @p8, @p9, NULLIF(@p10, ''), @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19)" &
            " ON CONFLICT (bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub) DO UPDATE SET ou_code = excluded.ou_code, formid = excluded.formid," &
            " src_htmldata = 'Y', scandata = excluded.scandata, impression = excluded.impression, src_footernote = excluded.src_footernote," &
            " src_raddocode = excluded.src_raddocode, src_usercode = excluded.src_usercode, src_date = now() RETURNING scan_no", values).ExecuteScalar().ToString
          ' The appended values are p4 to p7. A Nothing TSC_CHECKED is stored as "N", while a
          ' Nothing TSC_RESULTHIDE or LT_CODE becomes NULL through DataAccess.Command.
          DataAccess.Command(cn, "UPDATE testresult SET tsc_checked = @p4, tsc_provusercode = @p5, tsc_resulthide = @p6, lt_code = @p7" & KeyCondition,
            key.Concat(New Object() {If(obj.TSC_CHECKED, "N"), obj.TSC_ProvUserCode, obj.TSC_RESULTHIDE, obj.LT_CODE}).ToArray()).ExecuteNonQuery()
          tr.Commit()
        End Using
      End Using
      ' "T" is set only after the commit has succeeded. An exception leaves ReturnStatus as it
      ' was.
      obj.ReturnStatus = "T"
      Return obj
    End Function

    ''' <summary>The entered formatted results of the bill; sCriteria is appended to the conditions as given.</summary>
    Public Function GetResultVerification(ByVal sampleNo As String, ByVal lbCode As String, ByVal sCriteria As String, ByVal hoCode As String, ByVal bmcSlno As String, ByVal pdCode As String, ByVal verified As Boolean, ByVal printed As Boolean, ByVal rejected As Boolean, ByVal orderBy As String) As DataTable
      ' EnteredResults inner-joins scanresult, so only tests that have a saved formatted result
      ' are listed. @p0 is the bill inside that constant and @p1 is the hospital. sCriteria
      ' follows the hospital test, so a non-empty one must begin with AND.
      Return DataAccess.GetTable("SELECT testresult.bmc_slno, testresult.bmc_cnt, bm.bm_no, testresult.pd_code, testresult.tsc_pdcodesub, pd.pdc_reptype," &
        " pd.pg_code, testresult.smc_slno, testresult.tsc_printed, testresult.tsc_resulthide" & EnteredResults & " AND bm.mh_code = @p1 " & sCriteria &
        " ORDER BY testresult.bmc_cnt", bmcSlno, hoCode)
    End Function

    ''' <summary>Every entered formatted result of the bill.</summary>
    Public Function GetSelectedResultForTempPrint(ByVal bmcSlno As String) As DataTable
      ' This uses the same constant with no hospital test. Here pdc_testreptype is read from
      ' testresult, and tsc_resulthide is renamed tsc_resulthideparam.
      Return DataAccess.GetTable("SELECT testresult.bmc_slno, testresult.bmc_cnt, bm.bm_no, testresult.pd_code, testresult.tsc_pdcodesub, testresult.pdc_testreptype," &
        " pd.pg_code, testresult.smc_slno, testresult.tsc_printed, testresult.tsc_resulthide AS tsc_resulthideparam" & EnteredResults &
        " ORDER BY testresult.bmc_cnt", bmcSlno)
    End Function
  End Class
End Namespace
