Imports Cylaza.Sysatro.CAS.Core

''' <summary>
''' Shows, per row of Session("PrintData"), the bill number and the saved formatted result.
''' </summary>
Partial Class LR_ResultPrintPreview
  Inherits System.Web.UI.Page

  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    Dim _genFun As New GenFunction
    _genFun.CheckSession()
    ' PrintData must have the columns BmcSlno, BmcCnt, PdCode, PdSubCode and BmNo. With no
    ' PrintData in session, an empty table is bound.
    Dim dtPrint As DataTable = Session("PrintData")
    Dim dt As New DataTable
    dt.Columns.Add("BmNo")
    dt.Columns.Add("ReportName")
    dt.Columns.Add("Content")
    dt.Columns.Add("Impression")
    dt.Columns.Add("FooterNote")
    If Not IsNothing(dtPrint) Then
      Dim labBll As New LabResultBLL
      For Each row As DataRow In dtPrint.Rows
        Dim dtResult As DataTable = labBll.GetScanResultResultEntry(row("BmcSlno"), row("BmcCnt"), row("PdCode"), row("PdSubCode"), Session("HoCode"), Session("LbCode"), "N")
        ' A row with no saved formatted result is skipped and produces nothing in the preview.
        If dtResult.Rows.Count > 0 Then
          Dim result As DataRow = dtResult.Rows(0)
          Dim footerNotedt As DataTable = labBll.GetInterPretation(row("BmcSlno"), row("BmcCnt"), row("PdCode"), row("PdSubCode"), "N"c, "Y"c, "N")
          ' "REPORTNAME" and the other upper-case names still find the lower-case columns, because
          ' DataRow falls back to a case-insensitive column lookup.
          dt.Rows.Add(row("BmNo"), result("REPORTNAME"), ToHtml(result("SCANDATA"), result("SRC_HTMLDATA")), ToHtml(result("IMPRESSION"), result("SRC_HTMLDATA")),
                      footerNotedt.Rows(0).Item("interepretation"))
        End If
      Next
    End If
    rptResults.DataSource = dt
    rptResults.DataBind()
  End Sub

  ''' <summary>
  ''' DBNull gives "". Text whose src_htmldata is "N" is treated as RTF and converted to HTML.
  ''' Anything else is returned as stored, which includes every result saved by
  ''' SaveFormatedFormResultEntry, since it writes 'Y'.
  ''' </summary>
  Private Function ToHtml(ByVal text As Object, ByVal htmlData As String) As String
    If IsDBNull(text) Then
      Return ""
    ElseIf htmlData = "N" Then
      Return New SautinSoft.RtfToHtml.Converter().ConvertString(text)
    End If
    Return text
  End Function
End Class
