Imports Cylaza.Sysatro.CAS.Core
Imports Npgsql

Namespace Cylaza.Sysatro.CAS

    Public Class BloodBankBLL

        ' One row per bag of every bulk sale entered on dSaleDate for the HO code. A sale with no
        ' bill gives an empty bill no and serial; the lab technician and remarks are never DBNull.
        Public Function GetBulkSaleDetails(ByVal dSaleDate As DateTime, ByVal strHoCode As String) As DataTable
            Dim strSql As String = "SELECT s.BSC_SLNO, s.BSD_SDATE, COALESCE(l.LTC_DESC, '') AS LTC_DESC, p.SUPPLIERNAME, p.ADDRESS, p.MOBILENUM, " &
                "COALESCE(s.BSC_REMARKS, '') AS BSC_REMARKS, COALESCE(b.BM_NO, '') AS BM_NO, COALESCE(s.BMC_SLNO, '') AS BMC_SLNO, " &
                "g.BAGNO, c.BCC_COMPONENTNAME, g.VOLUME, g.EXPDATE::date - current_date AS EXPDAYS, g.BLEEDDT, g.PROCESSDT, g.EXPDATE " &
                "FROM bulksale s JOIN bulksale_bag sb ON sb.BSC_SLNO = s.BSC_SLNO JOIN bag g ON g.BAGNO = sb.BAGNO " &
                "LEFT JOIN bloodcomponent c ON c.BCC_CODE = g.BCC_CODE LEFT JOIN labtech l ON l.LTC_CODE = s.LTC_CODE " &
                "LEFT JOIN supplier p ON p.SUPPLIERID = s.SUPPLIERID LEFT JOIN bill b ON b.BMC_SLNO = s.BMC_SLNO " &
                "WHERE s.BSD_SDATE = @SaleDate::date AND s.HOCODE = @HoCode ORDER BY s.BSC_SLNO, g.BAGNO"
            Return DataAccess.GetDataTable(strSql, New NpgsqlParameter("SaleDate", dSaleDate), New NpgsqlParameter("HoCode", strHoCode))
        End Function

        ' The bill joined to its patient. A bill serial finds its bill whatever its date; without
        ' one, the bill no and bill date are used.
        Public Function GetBillDetails(ByVal strBillNo As String, ByVal dBillDate As DateTime, ByVal strBillSlno As String) As DataTable
            Dim strSql As String = "SELECT b.BMD_DATE, p.PT_NO, p.PTC_NAME, p.PTN_YEARAGE, p.PTC_SEX, b.BMC_MOBILENO, b.BMC_LOADD1 " &
                "FROM bill b JOIN patient p ON p.PT_NO = b.PT_NO " &
                "WHERE CASE WHEN @BillSlno <> '' THEN b.BMC_SLNO = @BillSlno ELSE b.BM_NO = @BillNo AND b.BMD_DATE = @BillDate::date END"
            Return DataAccess.GetDataTable(strSql, New NpgsqlParameter("BillNo", strBillNo), New NpgsqlParameter("BillDate", dBillDate), New NpgsqlParameter("BillSlno", strBillSlno))
        End Function

    End Class

End Namespace
