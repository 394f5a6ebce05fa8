Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' Each call opens its own MySQL connection from the LabResult connection string, runs the
    ''' fixed alert query with four parameters, and returns the rows as a DataTable; the Using block
    ''' closes the connection even when the fill throws.
    ''' </summary>
    Public Class LabResultBLL

        ' A result outside its panic range is Panic; outside its normal range only, Abnormal;
        ' normal results are never listed.
        Private Const AlertQuery As String = _
            "SELECT b.BMD_DATE, p.PT_NO, p.PTC_NAME, " & _
            "CONCAT(TIMESTAMPDIFF(YEAR, p.BIRTH_DATE, b.BMD_DATE), ' Y / ', p.GENDER) AS AGEGENDER, " & _
            "b.bm_no, r.BilledProcedure, r.TESTNAME, r.RESULT, " & _
            "CONCAT(r.NORMAL_LOW, ' - ', r.NORMAL_HIGH) AS AbnormalRange, " & _
            "CONCAT(r.PANIC_LOW, ' - ', r.PANIC_HIGH) AS PanicRange, " & _
            "r.TSD_ENTDATE, r.LabTechnician, r.status " & _
            "FROM (SELECT t.*, CASE WHEN t.RESULT < t.PANIC_LOW OR t.RESULT > t.PANIC_HIGH THEN 'Panic' " & _
            "WHEN t.RESULT < t.NORMAL_LOW OR t.RESULT > t.NORMAL_HIGH THEN 'Abnormal' END AS status " & _
            "FROM test_results t) r " & _
            "JOIN bills b ON b.BM_NO = r.BM_NO JOIN patients p ON p.PT_NO = b.PT_NO " & _
            "WHERE b.HO_CODE = @hoCode AND b.BMD_DATE >= @fromDate AND b.BMD_DATE < @beforeDate " & _
            "AND r.status IS NOT NULL AND (@status = 2 OR r.status = IF(@status = 0, 'Panic', 'Abnormal')) " & _
            "ORDER BY b.BMD_DATE, b.BM_NO, r.TR_ID"

        ' Status: 0 panic, 1 abnormal, 2 all. Both dates are whole days, included.
        Public Function GetLabTestAlertDetails(ByVal hoCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal status As Integer) As DataTable
            Dim result As New DataTable
            Using connection As New MySqlConnection(WebConfigurationManager.ConnectionStrings("LabResult").ConnectionString)
                Dim command As New MySqlCommand(AlertQuery, connection)
                command.Parameters.AddWithValue("@hoCode", hoCode)
                ' Taking .Date drops any time of day, so a fromDate of 5 March 14:00 still starts
                ' the range at 5 March 00:00.
                command.Parameters.AddWithValue("@fromDate", fromDate.Date)
                ' The upper bound is exclusive and falls at the midnight after toDate, so every
                ' time on toDate counts; for example, toDate 5 March gives 6 March 00:00, so 5
                ' March 23:59:59 is listed and 6 March 00:00 is not.
                command.Parameters.AddWithValue("@beforeDate", toDate.Date.AddDays(1))
                ' In the query, 2 matches both statuses and 0 matches Panic; any other value
                ' matches Abnormal.
                command.Parameters.AddWithValue("@status", status)
                ' Fill opens the closed connection itself and closes it again afterwards.
                Call New MySqlDataAdapter(command).Fill(result)
            End Using
            ' When nothing matches, the table comes back empty rather than Nothing.
            Return result
        End Function
    End Class
End Namespace
