Imports System.IO
Imports BL.Remit.Biz

''' <summary>
''' Checks MediaFileFun, which turns payee rows into fixed-width text according to a layout stored
''' in rmtMediaFile and rmtMediaDetail. The constructor stores layout 1, Payees supplies two rows,
''' and Expected is the text that layout must produce. Field calls GetMediaFileFieldTxt directly
''' with a one-row setting, to pin down the rules for numbers, dates, fill, alignment and cutting.
''' The download test needs Web.Begin and captures the sent bytes with a response filter.
''' </summary>
Public Class MediaFileFunTests

    Public Sub New()
        ' Layout 1: a header (H, date, total), a detail (account, amount) and a trailer (T, count).
        Db.Exec("DELETE FROM rmtMediaDetail", "DELETE FROM rmtMediaFile",
                "INSERT INTO rmtMediaFile (rmfNo, rmfFileName, rmfFileExtension, rmfYearFormat, mfnNo) VALUES (1, 'PAY', 'dat', 0, NULL)",
                "INSERT INTO rmtMediaDetail (rmfNo, rmdNo, rmdRowPosition, rmdDefValue, rmdMainTableFlag, rmdDBFieldName, rmdDataType, rmdDecimalDigits, rmdFieldLength, rmdFillContent, rmdAlignment) VALUES " &
                "(1, 1, '3', 'H', NULL, NULL, NULL, 0, 1, NULL, NULL), (1, 2, '3', NULL, '1', 'payDate', '2', 0, 7, '0', '2'), (1, 3, '3', NULL, '1', 'total', '1', 2, 10, '0', '2'), " &
                "(1, 4, '8', 'T', NULL, NULL, NULL, 0, 1, NULL, NULL), (1, 5, '8', NULL, NULL, 'cnt', '1', 0, 4, '0', '2'), " &
                "(1, 6, '1', NULL, '1', 'acct', NULL, 0, 8, NULL, '1'), (1, 7, NULL, NULL, NULL, 'amt', '1', 2, 8, '0', '2'), (1, 8, '0', NULL, NULL, 'name', NULL, 0, 6, '*', NULL)")
    End Sub

    ''' <summary>
    ''' Only the first row has total, cnt and payDate, yet the header and trailer come out complete,
    ''' so those lines are built from that row.
    ''' </summary>
    Private Shared Function Payees() As DataTable
        Dim dt As New DataTable()
        For Each c As String In {"acct", "amt", "name", "total", "cnt"}
            dt.Columns.Add(c)
        Next
        dt.Columns.Add("payDate", GetType(Date))
        ' Its header line becomes "H", then "1120315", then 1234.05 as 123405 zero-filled to 10
        ' digits.
        dt.Rows.Add("12345", "12.05", "王小明", "1234.05", "2", New Date(2023, 3, 15))
        dt.Rows.Add("987654321", "100", "Lee", Nothing, Nothing, DBNull.Value)
        Return dt
    End Function

    ' AppendLine ends each line with the platform's newline.
    Private Shared ReadOnly Expected As String = String.Join(Environment.NewLine, "H11203150000123405", "12345   00001205王小明***",
                                                             "9876543200010000Lee***", "T0002", "")

    <Fact>
    Public Sub GetMediaFile_BuildsHeaderDetailAndTrailerLinesFromTheStoredLayout()
        ' GetMediaFile returns the text without writing any file.
        Assert.Equal(Expected, MediaFileFun.GetMediaFile(1, Payees()))
    End Sub

    <Fact>
    Public Sub DownloadMediaFile_WritesTheFileUnderTheOutputPathAndSendsIt()
        Web.Begin()
        Dim sent As New MemoryStream()
        ' Everything the response writes passes into the filter, so the sent bytes can be read
        ' back.
        System.Web.HttpContext.Current.Response.Filter = sent
        MediaFileFun.DownloadMediaFile(1, Payees())
        Dim written As String = MediaFileFun.GetFileOutputPath() & "PAY.dat"  ' MapPath gives "" outside a web server
        ' Read back with code page 950 so the Chinese name compares as text. Lengths count
        ' characters, so "王小明" plus "***" fills 6.
        Assert.Equal(Expected, File.ReadAllText(written, Text.Encoding.GetEncoding(950)))
        Assert.Contains("attachment; filename=PAY.dat", System.Web.HttpContext.Current.Response.Headers("Content-Disposition"))
        Assert.Equal(Expected, Text.Encoding.GetEncoding(950).GetString(sent.ToArray()))
    End Sub

    ' One field of layout setting: the value v of the payee row, or the default value.
    Private Shared Function Field(value As String, dataType As String, decimals As Integer, length As Integer, Optional fill As String = "",
                                  Optional align As String = "", Optional yearFormat As Integer = 0, Optional defValue As String = "",
                                  Optional column As String = "v", Optional mainTable As String = "") As String
        ' Every setting column is added untyped and takes its value as a string. The payee row
        ' holds only column "v", so naming another column reads a field that does not exist.
        Dim setting As New DataTable()
        For Each c As String In {"rmfYearFormat", "rmdDefValue", "rmdMainTableFlag", "rmdDBFieldName", "rmdDataType", "rmdDecimalDigits", "rmdFieldLength", "rmdFillContent", "rmdAlignment"}
            setting.Columns.Add(c)
        Next
        setting.Rows.Add(yearFormat, defValue, mainTable, column, dataType, decimals, length, fill, align)
        Dim payee As New DataTable()
        payee.Columns.Add("v")
        payee.Rows.Add(value)
        Return MediaFileFun.GetMediaFileFieldTxt(payee.Rows(0), setting.Rows(0))
    End Function

    <Fact>
    Public Sub Numbers_KeepTheFractionsLeadingZerosAndImplyTheDecimalPoint()
        ' With 2 decimals the point is implied: 12.05 gives 1205, and 12.5 is padded to 1250.
        Assert.Equal("1205", Field("12.05", "1", 2, 4))
        Assert.Equal("1250", Field("12.5", "1", 2, 4))
        ' 100.00 gives 10000, then it is zero-filled on the left to 8 characters.
        Assert.Equal("00010000", Field("100.00", "1", 2, 8, "0", "2"))
        ' With 0 decimals the value keeps its written form, and too long a value is cut, so
        ' "100.00" at length 3 gives "100".
        Assert.Equal("12.05", Field("12.05", "1", 0, 5))
        Assert.Equal("100", Field("100.00", "1", 0, 3))
        ' An empty value with 2 decimals and length 2 comes out as "00".
        Assert.Equal("00", Field("", "", 2, 2))
    End Sub

    <Fact>
    Public Sub Dates_FollowTheYearFormatOfTheFile()
        ' Year format 0 gives 2023 − 1911 = 112. Format 1 keeps two digits ("12"), format 2 pads
        ' to three (2010 gives "099"), format 3 pads to four ("0112"), and format 4 keeps 2023.
        Assert.Equal("1120315", Field("2023/03/15", "2", 0, 7))
        Assert.Equal("120315", Field("2023/03/15", "2", 0, 6, yearFormat:=1))
        Assert.Equal("0991231", Field("2010/12/31", "2", 0, 7, yearFormat:=2))
        Assert.Equal("01120315", Field("2023/03/15", "2", 0, 8, yearFormat:=3))
        Assert.Equal("20230315", Field("2023/03/15", "2", 0, 8, yearFormat:=4))
    End Sub

    <Fact>
    Public Sub Fields_TakeTheDefaultValueAndAreFilledOrCutToTheirLength()
        ' The default value replaces "x", and the field is filled with spaces on the right.
        Assert.Equal("TW  ", Field("x", "", 0, 4, defValue:="TW"))
        Assert.Equal("  ab", Field("ab", "", 0, 4, align:="2"))
        ' When a value is too long, right alignment ('2') keeps the rightmost characters and
        ' otherwise the leftmost: "1234567" gives "34567" or "12345".
        Assert.Equal("34567", Field("1234567", "", 0, 5, "0", "2"))
        Assert.Equal("12345", Field("1234567", "", 0, 5, "0"))
        ' A column absent from the payee row gives an empty field, filled entirely with '-'.
        Assert.Equal("----", Field("ab", "", 0, 4, "-", column:="missing"))
        ' A main-table column that holds NULL is an empty field.
        Assert.Equal("----", Field(Nothing, "", 0, 4, "-", mainTable:="1"))
    End Sub

    <Fact>
    Public Sub GetMediaFileV1_ReturnsTheTextItBuilds()
        ' A field with no fill setting is filled with spaces.
        Db.Exec("INSERT INTO rmtMediaDetail (rmfNo, rmdNo, rmdRowPosition, rmdDBFieldName, rmdDecimalDigits, rmdFieldLength) VALUES (1, 9, '3', 'memo', 0, 3)")
        ' Unlike GetMediaFile, V1 writes one header-position line per payee row, with no detail or
        ' trailer lines, ending each line with CR LF. It keeps the decimal point, so 1234 becomes
        ' "0001234.00" and an empty total becomes "0000000.00".
        Dim payees As New DataTable()
        payees.Columns.Add("payDate")
        payees.Columns.Add("total")
        payees.Columns.Add("memo")
        payees.Rows.Add("1120315", "1234", "ab")
        payees.Rows.Add("1120401", "", "")
        Try
            Assert.Equal("H11203150001234.00ab " & vbCrLf & "H11204010000000.00   " & vbCrLf, MediaFileFun.GetMediaFileV1(1, payees))
        Finally
            ' The Finally removes the file at that path whether or not the assertion passes.
            File.Delete("D:\aaaa.txt")
        End Try
    End Sub

End Class
