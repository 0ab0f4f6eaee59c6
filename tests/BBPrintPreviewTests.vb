Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports Cylaza.Sysatro.CAS.Core
Imports Npgsql
Imports Xunit

' Requests the page from the site that start.sh started, on the rows of BulkSale.sql.
Public Class BBPrintPreviewTests

    ''' <summary>
    ''' Four folders up from the test output folder is taken as the repository root, from which both
    ''' tests/BulkSale.sql and src/ErrorLog.txt are found.
    ''' </summary>
    Shared ReadOnly strRoot As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))

    ''' <summary>
    ''' The shared constructor runs the seed script once, before any fact of this class requests the
    ''' page, so each fact starts from the rows it loads.
    ''' </summary>
    Shared Sub New()
        RunSql(File.ReadAllText(Path.Combine(strRoot, "tests/BulkSale.sql")))
    End Sub

    ''' <summary>
    ''' The whole script is sent as one command to the local bloodbank database, which the site's
    ''' queries are expected to read.
    ''' </summary>
    Private Shared Sub RunSql(ByVal strSql As String)
        Using conn As New NpgsqlConnection("Host=localhost;Database=bloodbank;Username=bloodbank;Password=bloodbank")
            conn.Open()
            Using cmd As New NpgsqlCommand(strSql, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' strQuery is appended raw after Page=, so its first segment becomes the Page value and the
    ''' rest are further query fields; the serial A'1 is sent unencoded.
    ''' </summary>
    Private Shared Function GetPage(ByVal strQuery As String) As String
        Using wc As New WebClient
            Return wc.DownloadString("http://127.0.0.1:8088/BBPrintPreview.aspx?Page=" & strQuery)
        End Using
    End Function

    ' The page's text without its tags, white space folded.
    Private Shared Function GetText(ByVal strHtml As String) As String
        ' Tags are replaced by spaces before runs of white space fold to one, so adjacent cell
        ' texts stay apart and the asserts can match values separated by single spaces.
        Return Regex.Replace(Regex.Replace(strHtml, "<[^>]+>", " "), "\s+", " ")
    End Function

    ''' <summary>
    ''' Expiry cells are expected at midnight; InDays(10) gives today plus ten days as dd/MM/yyyy
    ''' followed by 00:00:00, the bag whose days-to-expiry column reads 10.
    ''' </summary>
    Private Shared Function InDays(ByVal nDays As Integer) As String
        Return Date.Today.AddDays(nDays).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " 00:00:00"
    End Function

    <Fact>
    Public Sub BilledSaleShowsHospitalSaleBillAndBags()
        Dim strHtml As String = GetPage("BulkSale&Slno=A1&dDate=02/12/2026&Hocode=H1")
        Dim strText As String = GetText(strHtml)
        Assert.Contains("<div id=""DivTitle"">Bulk Sale Details</div>", strHtml)
        Assert.Contains(" City Hospital 1 Main Road Kochi Phone : 0484 111 Email : info@city.test ", strText)
        Assert.Contains(" Entry Date : 02/12/2026 Lab Technician : Anna Lab Bill No : B-77 ", strText)
        Assert.Contains(" Supplier : Red Cross Address : 5 Side Street Phone : 98470 ", strText)
        Assert.Contains(" Bill Date : 01/12/2026 Patient : P100 John Mathew, 45 /M,Mob : 99461,Address : 7 Hill Road Remarks : Urgent ", strText)
        Assert.Contains(" BG1 Plasma 350 10 30/11/2026 08:00:00 30/11/2026 10:30:00 " & InDays(10) & " ", strText)
        ' BG2 carries one date fewer than BG1, so this row expects an empty processed-date cell
        ' between its bleed date and expiry.
        Assert.Contains(" BG2 Platelets 250 3 30/11/2026 09:00:00 " & InDays(3) & " ", strText)
    End Sub

    <Fact>
    Public Sub UnbilledSaleWithQuoteInSerialShowsItsOwnBagAndNoBill()
        Dim strText As String = GetText(GetPage("BulkSale&Slno=A'1&dDate=02/12/2026&Hocode=H1"))
        ' A sale with no bill is expected to leave the bill date, patient and remarks labels with
        ' nothing after them.
        Assert.Contains(" Bill Date : Patient : Remarks : ", strText)
        Assert.Contains(" BG3 Plasma 300 5 ", strText)
        Assert.DoesNotContain("BG1", strText)
    End Sub

    <Fact>
    Public Sub SerialOrDayWithNoSaleLeavesPlaceholdersAndNoTable()
        ' One query names a serial with no sale and the other a day with none; both must keep the
        ' header placeholders and render no bag table.
        For Each strQuery As String In {"BulkSale&Slno=Z9&dDate=02/12/2026&Hocode=H1", "BulkSale&Slno=A1&dDate=03/12/2026&Hocode=H1"}
            Dim strText As String = GetText(GetPage(strQuery))
            Assert.Contains(" City Hospital ", strText)
            Assert.Contains(" Entry Date : [EntryDt] ", strText)
            Assert.DoesNotContain("Bag#", strText)
        Next
    End Sub

    <Fact>
    Public Sub OtherPageValueLeavesTitleAndPrintArea()
        Dim strHtml As String = GetPage("Other&Slno=A1&dDate=02/12/2026&Hocode=H1")
        Assert.Contains("<span id=""spTitle"">Print Preview</span>", strHtml)
        Assert.Contains("<div id=""PrintAreaDiv""></div>", strHtml)
    End Sub

    <Fact>
    Public Sub NoHospitalRowIsLoggedAndPageStillAnswers()
        Dim strLog As String = Path.Combine(strRoot, "src/ErrorLog.txt")
        ' Noting the log's length first lets the check read only the text this request appends.
        Dim nOld As Integer = If(File.Exists(strLog), File.ReadAllText(strLog).Length, 0)
        ' With every hospital row deleted the hospital lookup returns no rows; the page must still
        ' answer and log an entry naming BulkDetailsPrintPreview.
        RunSql("DELETE FROM hospital")
        Try
            Assert.Contains("<div id=""DivTitle"">Bulk Sale Details</div>", GetPage("BulkSale&Slno=A1&dDate=02/12/2026&Hocode=H1"))
            Assert.Contains("Method : BulkDetailsPrintPreview , Exception: ", File.ReadAllText(strLog).Substring(nOld))
        Finally
            ' The seed script is rerun even when an assert fails, since the other facts expect the
            ' hospital header it loads.
            RunSql(File.ReadAllText(Path.Combine(strRoot, "tests/BulkSale.sql")))
        End Try
    End Sub

End Class

Public Class GenFunctionTests

    <Fact>
    Public Sub UnparsedDateIsKeptAndEmptyDateGivesEmptyText()
        Dim objGenFun As New GenFunction
        Dim dDate As DateTime = #1/5/2026#
        ' 31/02 is no real date and the ISO text does not fit dd/MM/yyyy, so both parses fail and
        ' dDate keeps 5 January 2026.
        objGenFun.ConvertToDate("31/02/2026", dDate, "dd/MM/yyyy")
        objGenFun.ConvertToDate("2026-02-03", dDate, "dd/MM/yyyy")
        Assert.Equal(#1/5/2026#, dDate)
        Assert.Equal("", objGenFun.GetDateString(DBNull.Value, "dd/MM/yyyy"))
    End Sub

End Class
