' Builds a printable blood bank bulk-sale report from an HTML template file and shows it in
' PrintAreaDiv. Page_Load switches on the "Page" request value; only "BulkSale" does anything, and
' it passes the sale serial, date text and code from the request to BulkDetailsPrintPreview. That
' method reads the template, lets HospitalInformationIncReport fill the hospital placeholders in
' the same string by reference, and then replaces the user, date, sale, bill and patient
' placeholders. It also generates an HTML table of bag rows for the [Details] placeholder.
' Exceptions raised after the template is read are logged, not shown.
Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Text
Imports System.Configuration
Imports System.IO
Imports System.Drawing

Partial Class BloodBank_BBPrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Helper used here for date formatting, date parsing and log writing; one instance serves the
    ''' whole request.
    ''' </summary>
    Dim objGenFun As New GenFunction

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Any other value, including a missing one, matches no Case, so the title and print area
        ' stay as the markup defines them.
        Dim Page As String = Request("Page")
        Select Case Page
            Case "BulkSale"
                DivTitle.InnerText = "Bulk Sale Details"
                BulkDetailsPrintPreview(Request("Slno"), Request("dDate"), Request("Hocode"))
        End Select
    End Sub

    Private Sub BulkDetailsPrintPreview(ByVal Slno As String, ByVal dDate As String, ByVal HoCode As String)
        Dim dtData As DataTable = New DataTable
        Dim strHtml As String
        Dim strbuilder As StringBuilder = New StringBuilder()
        Dim objFileInfo As IO.FileInfo
        Dim sr As StreamReader
        Dim _FileData As String
        Dim dDateTime As DateTime = Nothing
        Dim HTMPath As String
        Dim strEnquiryNumber As String = ""
        ' The template folder is derived from the PhysicalApplicationPath app setting, so the file
        ' must exist under BloodBank/html of that path.
        HTMPath = ConfigurationManager.AppSettings.Get("PhysicalApplicationPath") + "/BloodBank/html/"
        objFileInfo = New System.IO.FileInfo(HTMPath & "BulkSaleDetails.html")
        sr = objFileInfo.OpenText()
        ' The template text is HTML-decoded before any replacement, so entities stored in the file
        ' become literal markup in the output.
        strHtml = Server.HtmlDecode(sr.ReadToEnd())
        sr.Close()

        Try
            ' The hospital name and address placeholders are replaced inside strHtml by reference.
            Dim HptlDt As Boolean = HospitalInformationIncReport(strHtml, "P")
            PrintAreaDiv.InnerHtml = strHtml
            If Session("Username") <> "" Then
                strHtml = strHtml.Replace("[UserName]", HttpUtility.HtmlEncode(StrConv(Session("Username"), VbStrConv.ProperCase)))
            Else
                strHtml = strHtml.Replace("[UserName]", "")
            End If

            ' The printed date is always the server's current date in day/month/year form.
            strHtml = strHtml.Replace("[PrintedDate]", StrConv(objGenFun.GetDateString(DateTime.Now, "dd/MM/yyyy"), VbStrConv.ProperCase))
            strHtml = strHtml.Replace("[ReportName]", "Bulk Sale Report")
            ' dDateTime starts as Nothing, which is DateTime.MinValue, and that is the value the
            ' query receives if the conversion leaves it unset.
            objGenFun.ConvertToDate(dDate, dDateTime, "dd/MM/yyyy")

            Dim dtBulkSale As DataTable = New BloodBankBLL().GetBulkSaleDetails(dDateTime, HoCode)
            If Not IsNothing(dtBulkSale) Then
                ' Single quotes are doubled so the serial cannot break the DataTable filter; for
                ' example O'1 becomes the filter literal 'O''1'. Every row with that serial is one
                ' bag line of the same sale.
                Dim dr() As DataRow = dtBulkSale.Select("[BSC_SLNO]='" & Replace(Slno, "'", "''") & "' ")
                If dr.Count > 0 Then
                    ' Header fields come from the first matching row only, on the basis that all
                    ' rows of one sale carry the same header values.
                    strHtml = strHtml.Replace("[EntryDt]", objGenFun.GetDateString(dr(0)("BSD_SDATE"), "dd/MM/yyyy"))
                    ' CStr throws on a DBNull value here and for the remarks, which sends control
                    ' to the Catch; address and phone are guarded against DBNull instead.
                    strHtml = strHtml.Replace("[LabTech]", HttpUtility.HtmlEncode(CStr(dr(0)("LTC_DESC"))))
                    strHtml = strHtml.Replace("[SupplierName]", HttpUtility.HtmlEncode(dr(0)("SUPPLIERNAME").ToString))
                    strHtml = strHtml.Replace("[SupplierAddress]", HttpUtility.HtmlEncode(CStr(IIf(IsDBNull(dr(0)("ADDRESS")), "", dr(0)("ADDRESS")))))
                    strHtml = strHtml.Replace("[SupplierPhone]", HttpUtility.HtmlEncode(CStr(IIf(IsDBNull(dr(0)("MOBILENUM")), "", dr(0)("MOBILENUM")))))
                    strHtml = strHtml.Replace("[Remarks]", HttpUtility.HtmlEncode(CStr(dr(0)("BSC_REMARKS"))))
                    strHtml = strHtml.Replace("[BillNo]", HttpUtility.HtmlEncode(dr(0)("BM_NO").ToString))
                    ' A blank BMC_SLNO means no linked bill, so the bill date and patient
                    ' placeholders are emptied rather than left as bracket text.
                    If dr(0)("BMC_SLNO").ToString.Trim <> "" Then
                        Dim objBloodBankBLL As BloodBankBLL = New BloodBankBLL
                        Dim dtbill As DataTable = objBloodBankBLL.GetBillDetails("", Date.Today, dr(0)("BMC_SLNO").ToString)

                        If dtbill.Rows.Count > 0 Then
                            strHtml = strHtml.Replace("[BillDate]", objGenFun.GetDateString(dtbill.Rows(0)("BMD_DATE"), "dd/MM/yyyy"))
                            ' With sample values the summary reads "P1 Name, 40 /M", then ",Mob :
                            ' 999" and ",Address : X" are appended only when those fields are
                            ' non-empty.
                            Dim strPatDetl As String = dtbill.Rows(0)("PT_NO").ToString & " " & dtbill.Rows(0)("PTC_NAME").ToString & ", " & dtbill.Rows(0)("PTN_YEARAGE").ToString & " /" & dtbill.Rows(0)("PTC_SEX").ToString
                            If dtbill.Rows(0)("BMC_MOBILENO").ToString <> "" Then
                                strPatDetl = strPatDetl & ",Mob : " & dtbill.Rows(0)("BMC_MOBILENO").ToString
                            End If
                            If dtbill.Rows(0)("BMC_LOADD1").ToString <> "" Then
                                strPatDetl = strPatDetl & ",Address : " & dtbill.Rows(0)("BMC_LOADD1").ToString
                            End If
                            ' The whole summary is encoded once after it is assembled, so no part
                            ' of it is encoded twice.
                            strHtml = strHtml.Replace("[PatDetails]", HttpUtility.HtmlEncode(strPatDetl))
                        Else
                            strHtml = strHtml.Replace("[BillDate]", "")
                            strHtml = strHtml.Replace("[PatDetails]", "")
                        End If
                    Else
                        strHtml = strHtml.Replace("[BillDate]", "")
                        strHtml = strHtml.Replace("[PatDetails]", "")
                    End If
                    ' The bag table is built only when rows matched; with no match, [Details]
                    ' becomes empty and the sale placeholders such as [EntryDt] stay unreplaced.
                    strbuilder.AppendLine("<table class='TableData' style='width:100%;overflow:scroll; padding:5px;'>")
                    strbuilder.AppendLine("<thead style='font-weight:bold; background-color:#ccc;'>")
                    strbuilder.AppendLine("<tr style='border-bottom: 1px solid gray;'>")
                    strbuilder.AppendLine("<td>Bag#</td>")
                    strbuilder.AppendLine("<td>Type</td>")
                    strbuilder.AppendLine("<td style='text-align:right; padding-right:1%;'>Volume</td>")
                    strbuilder.AppendLine("<td style='text-align:right; padding-right:1%;'>Days To Expiry</td>")
                    strbuilder.AppendLine("<td>Collection Date</td>")
                    strbuilder.AppendLine("<td>Process Date</td>")
                    strbuilder.AppendLine("<td>Expiry Date</td>")
                    strbuilder.AppendLine("</tr></thead>")
                    ' Each matching DataRow becomes one table row, and every text cell is
                    ' HTML-encoded.
                    For i As Integer = 0 To dr.Count - 1
                        strbuilder.AppendLine("<tr>")
                        strbuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dr(i)("BAGNO"))) & " </td> ")
                        strbuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dr(i)("BCC_COMPONENTNAME"))) & "</td> ")
                        strbuilder.AppendLine("<td style='text-align:right; padding-right:1%;'>" & HttpUtility.HtmlEncode(Convert.ToString(dr(i)("VOLUME"))) & "</td>")
                        strbuilder.AppendLine("<td style='text-align:right; padding-right:1%;'>" & HttpUtility.HtmlEncode(Convert.ToString(dr(i)("EXPDAYS"))) & "</td>")
                        ' Collection, process and expiry columns show both the date and the time.
                        strbuilder.AppendLine("<td>" & objGenFun.GetDateString(dr(i)("BLEEDDT"), "dd/MM/yyyy HH:mm:ss  ") & "</td>")
                        strbuilder.AppendLine("<td>" & objGenFun.GetDateString(dr(i)("PROCESSDT"), "dd/MM/yyyy HH:mm:ss  ") & "</td>")
                        strbuilder.AppendLine("<td>" & objGenFun.GetDateString(dr(i)("EXPDATE"), "dd/MM/yyyy HH:mm:ss  ") & "</td>")
                        strbuilder.AppendLine("</tr>")
                    Next
                    strbuilder.AppendLine("</table>")
                End If
            End If
            ' This replacement runs even when no table was built, so the literal [Details] never
            ' reaches the page.
            strHtml = strHtml.Replace("[Details]", strbuilder.ToString)
            PrintAreaDiv.InnerHtml = strHtml
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request URL
            ' next to the exception itself.
            objGenFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills [HospitalName] and [HospitalAddress] in the caller's string from the first row of the
    ''' hospital table. It returns True whenever it completes, and Rows(0) throws if the table has
    ''' no rows.
    ''' </summary>
    Private Function HospitalInformationIncReport(ByRef _FileData As String, ByVal processType As String) As Boolean
        Dim objOpSvc As OpConsultBLL
        Dim opDto As OpConsultDto = New OpConsultDto
        objOpSvc = New OpConsultBLL
        Dim dtHptl As DataTable
        Dim svcHptl As New HospitalBLL
        dtHptl = svcHptl.RetrieveAsDt
        Dim svcPat As New PatientBLL
        Dim dtPatData As New DataTable
        Dim PrintedFilePath As String = ""
        Dim prtFipNo As String
        Dim strHospitalAddress As String
        prtFipNo = ""
        strHospitalAddress = ""
        ' Only the first hospital row is used, and the name is encoded because it is inserted as
        ' markup.
        _FileData = _FileData.Replace("[HospitalName]", HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalName"))))

        ' Address parts are encoded one at a time and joined with spaces; from the second part on,
        ' each is followed by a clearing div, so A1 and A2 give "A1 A2<div class='clear'></div>".
        If Not IsDBNull(dtHptl.Rows(0)("HospitalAddress1")) Then
            strHospitalAddress = HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalAddress1")))
        End If
        If Not IsDBNull(dtHptl.Rows(0)("HospitalAddress2")) Then
            If strHospitalAddress.Trim.Length > 0 Then
                strHospitalAddress = strHospitalAddress & " " & HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalAddress2"))) & "<div class='clear'></div>"
            Else
                strHospitalAddress = HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalAddress2")))
            End If
        End If
        If processType.Length > 0 Then
            If Not IsDBNull(dtHptl.Rows(0)("HospitalAddress3")) Then
                If strHospitalAddress.Trim.Length > 0 Then
                    strHospitalAddress = strHospitalAddress & " " & HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalAddress3"))) & "<div class='clear'></div>"
                Else
                    strHospitalAddress = HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalAddress3")))
                End If
            End If

            If Not IsDBNull(dtHptl.Rows(0)("HospitalAddress4")) Then
                If strHospitalAddress.Trim.Length > 0 Then
                    strHospitalAddress = strHospitalAddress & " " & HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalAddress4"))) & "<div class='clear'></div>"
                Else
                    strHospitalAddress = HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalAddress4")))
                End If
            End If

        End If


        ' Phone is appended with no leading space; when nothing came before it, the text starts
        ' with a line break and "Phone:" instead.
        If Not IsDBNull(dtHptl.Rows(0)("HospitalPhone")) Then
            If strHospitalAddress.Trim.Length > 0 Then
                strHospitalAddress = strHospitalAddress & "Phone : " & HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalPhone"))) & "<div class='clear'></div>"
            Else : strHospitalAddress = "<br/>Phone: " & HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalPhone")))
            End If
        End If

        If Not IsDBNull(dtHptl.Rows(0)("HospitalEmail")) Then
            If strHospitalAddress.Trim.Length > 0 Then
                strHospitalAddress = strHospitalAddress & " Email : " & HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalEmail"))) & "<div class='clear'></div>"
            Else : strHospitalAddress = "Email : " & HttpUtility.HtmlEncode(CStr(dtHptl.Rows(0)("HospitalEmail")))
            End If
        End If

        ' Encoded values and the raw clearing divs are inserted together, so the divs render as
        ' markup while the hospital text stays literal.
        _FileData = _FileData.Replace("[HospitalAddress]", strHospitalAddress)
        Return True
    End Function

End Class
