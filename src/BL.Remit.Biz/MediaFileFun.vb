' Builds fixed-width text from a table of field settings and a table of data rows, and sends it to
' the client as a downloaded file. Each setting row describes one field: a default value or source
' column, data type, year format, decimal digits, length, fill character and alignment.
' GetMediaFileFieldTxt renders one field, GetMediaFileRowTxt joins the fields of one setting group
' for one data row, and GetMediaFile groups the settings by rmdRowPosition into lines before,
' during and after the data rows. DownloadMediaFile picks a file name, writes that text under the
' configured output folder and passes the path to DownloadFile.
Imports System.Text
Imports MyEnumTools.EnumFun
Imports MyEnumTools.EnumDate
Imports MyExtensionsTools.ExtenNum
Imports MyExtensionsTools.ExtenDate
Imports DB.Remit.DAT
Imports MyWebTools
Imports MyFileTools.FileTool
Imports MyDownloadTools.DownloadTool
Imports MyEnumTools.EnumFun.YearFormat

Public Class MediaFileFun

    ''' <summary>
    ''' Needs a current HttpContext, because the configured "outputPath" is turned into a physical
    ''' server path through Server.MapPath.
    ''' </summary>
    Public Shared Function GetFileOutputPath() As String
        '获取配置文件中的输出字符串
        Dim filepath As String = ConfigTool.GetAppSettingVal("outputPath")
        ' In VB a string compared with Nothing is compared with the empty string, so both a
        ' missing and an empty setting skip MapPath and are returned as they are.
        If filepath <> Nothing Then
            filepath = System.Web.HttpContext.Current.Server.MapPath(filepath)
        End If

        ' Callers append a file name straight onto this value without adding a separator, so the
        ' configured path has to end with one.
        Return filepath
    End Function


    ''' <summary>
    ''' 根据参数表获取媒体文件文本
    ''' </summary>
    ''' <param name="parRmfNo"></param>
    ''' <param name="parDataDT"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function GetMediaFile(ByVal parRmfNo As Integer, ByRef parDataDT As DataTable) As String
        ' Loads the settings by number and then follows the same three-stage layout as the
        ' table-based overload.
        Dim resultDt, multiDatadt As DataTable
        Dim sbfile As StringBuilder = New StringBuilder()

        resultDt = rmtMediaFileFun.GetSelectDT(parRmfNo, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' ToTable(True, ...) yields the distinct rmdRowPosition values, so each multi-field group
        ' is rendered once rather than once per setting row.
        multiDatadt = resultDt.DefaultView.ToTable(True, "rmdRowPosition")
        ' The match is on text, so positions such as "3", "31" and "32" all count as lines placed
        ' before the data rows.
        multiDatadt.DefaultView.RowFilter = " rmdRowPosition Like '3%'"
        If multiDatadt.DefaultView.Count > 0 AndAlso parDataDT.Rows.Count > 0 Then
            ' The sort is also on text: "3", "31", "4x" sort in that order, and "310" comes before
            ' "32".
            multiDatadt.DefaultView.Sort = "rmdRowPosition"
            For i = 0 To multiDatadt.DefaultView.Count - 1
                ' Narrows the full settings to one group; ToTable copies only the rows the filter
                ' leaves visible.
                resultDt.DefaultView.RowFilter = "rmdRowPosition='" & multiDatadt.DefaultView.Item(i)("rmdRowPosition") & "'"
                ' These lines take their values only from the first data row.
                sbfile.AppendLine(GetMediaFileRowTxt(parDataDT.Rows(0), resultDt.DefaultView.ToTable))
            Next
        End If
        ' IsNull turns a missing position into '0', so unpositioned settings join the '1' settings
        ' as detail fields; positions outside 1, 0, 3x and 8x never reach the output.
        resultDt.DefaultView.RowFilter = " IsNull(rmdRowPosition, '0') ='1' Or IsNull(rmdRowPosition, '0') ='0'  "
        ' One detail line per data row, so an empty data table gives no detail lines, and the
        ' guards above also skip the other groups, leaving an empty result.
        For x = 0 To parDataDT.Rows.Count - 1
            sbfile.AppendLine(GetMediaFileRowTxt(parDataDT.Rows(x), resultDt.DefaultView.ToTable))
        Next

        ' Reuses the distinct-position table with a new filter for the lines written after the
        ' data rows.
        multiDatadt.DefaultView.RowFilter = " rmdRowPosition Like '8%'"
        If multiDatadt.DefaultView.Count > 0 AndAlso parDataDT.Rows.Count > 0 Then
            multiDatadt.DefaultView.Sort = "rmdRowPosition"
            For j = 0 To multiDatadt.DefaultView.Count - 1
                resultDt.DefaultView.RowFilter = "rmdRowPosition='" & multiDatadt.DefaultView.Item(j)("rmdRowPosition") & "'"
                sbfile.AppendLine(GetMediaFileRowTxt(parDataDT.Rows(0), resultDt.DefaultView.ToTable))
            Next
        End If

        ' AppendLine ends every line with Environment.NewLine, including the last one.
        Return sbfile.ToString
    End Function

    ''' <summary>
    ''' 根据参数表获取媒体文件文本
    ''' </summary>
    ''' <param name="parDTSetting">参数表</param>
    ''' <param name="parDataDT">数据</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function GetMediaFile(ByRef parDTSetting As DataTable, ByRef parDataDT As DataTable) As String
        Dim resultDt, multiDatadt As DataTable
        Dim sbfile As StringBuilder = New StringBuilder()

        ' The caller's table is used directly, so after the call its DefaultView keeps whichever
        ' RowFilter was applied last.
        resultDt = parDTSetting
        multiDatadt = resultDt.DefaultView.ToTable(True, "rmdRowPosition")
        multiDatadt.DefaultView.RowFilter = " rmdRowPosition Like '3%'"
        If multiDatadt.DefaultView.Count > 0 AndAlso parDataDT.Rows.Count > 0 Then
            multiDatadt.DefaultView.Sort = "rmdRowPosition"
            For i = 0 To multiDatadt.DefaultView.Count - 1
                resultDt.DefaultView.RowFilter = "rmdRowPosition='" & multiDatadt.DefaultView.Item(i)("rmdRowPosition") & "'"
                sbfile.AppendLine(GetMediaFileRowTxt(parDataDT.Rows(0), resultDt.DefaultView.ToTable))
            Next
        End If
        resultDt.DefaultView.RowFilter = " IsNull(rmdRowPosition, '0') ='1' Or IsNull(rmdRowPosition, '0') ='0'  "
        For x = 0 To parDataDT.Rows.Count - 1
            sbfile.AppendLine(GetMediaFileRowTxt(parDataDT.Rows(x), resultDt.DefaultView.ToTable))
        Next

        multiDatadt.DefaultView.RowFilter = " rmdRowPosition Like '8%'"
        If multiDatadt.DefaultView.Count > 0 AndAlso parDataDT.Rows.Count > 0 Then
            multiDatadt.DefaultView.Sort = "rmdRowPosition"
            For j = 0 To multiDatadt.DefaultView.Count - 1
                resultDt.DefaultView.RowFilter = "rmdRowPosition='" & multiDatadt.DefaultView.Item(j)("rmdRowPosition") & "'"
                sbfile.AppendLine(GetMediaFileRowTxt(parDataDT.Rows(0), resultDt.DefaultView.ToTable))
            Next
        End If

        Return sbfile.ToString
    End Function

    ''' <summary>
    ''' 获取媒体文件并下载
    ''' </summary>
    ''' <param name="parRmfNo"></param>
    ''' <param name="parDataDT"></param>
    ''' <remarks></remarks>
    Public Overloads Shared Sub DownloadMediaFile(ByVal parRmfNo As Integer, ByRef parDataDT As DataTable)
        Dim resultDt As DataTable
        Dim filename, filefullpath, filecontent, filepath As String

        ' The settings are loaded once here and passed to the table overload of GetMediaFile, so
        ' the database is not queried a second time.
        resultDt = rmtMediaFileFun.GetSelectDT(parRmfNo, Nothing, Nothing, Nothing, Nothing, Nothing)

        filepath = GetFileOutputPath()
        ' An empty path skips folder creation, and the file name is then used on its own.
        If filepath <> "" AndAlso Not System.IO.Directory.Exists(filepath) Then
            System.IO.Directory.CreateDirectory(filepath)
        End If

        filename = ""
        filefullpath = ""
        If resultDt.Rows.Count > 0 Then
            ' A non-empty mfnNo leaves filename empty, so the default name below is used.
            If resultDt.Rows(0)("mfnNo").ToString <> "" Then
            Else
                If resultDt.Rows(0)("rmfFileName").ToString <> "" Then
                    If resultDt.Rows(0)("rmfFileExtension").ToString <> "" Then
                        ' For example, rmfFileName "PAY" with extension "dat" gives "PAY.dat";
                        ' with no extension it gives "PAY.txt".
                        filename = resultDt.Rows(0)("rmfFileName").ToString & "." & resultDt.Rows(0)("rmfFileExtension").ToString
                    Else
                        filename = resultDt.Rows(0)("rmfFileName").ToString & ".txt"
                    End If
                End If
            End If
        End If

        ' Path and name are joined with no separator between them.
        If filename <> "" Then filefullpath = filepath & filename Else filefullpath = filepath & "MediaFile.txt"
        filecontent = GetMediaFile(resultDt, parDataDT)
        ' The text is written to disk before DownloadFile receives the path.
        WriteText(filefullpath, filecontent)
        DownloadFile(filefullpath)
    End Sub

    ''' <summary>
    ''' 获取媒体文件并下载
    ''' </summary>
    ''' <param name="parDTSetting">参数表</param>
    ''' <param name="parDataDT">数据</param>
    ''' <remarks></remarks>
    Public Overloads Shared Sub DownloadMediaFile(ByVal parDTSetting As DataTable, ByRef parDataDT As DataTable)
        ' Same flow as the number-based overload; the caller's table is passed by reference, so
        ' its DefaultView filter is changed by GetMediaFile.
        Dim filename, filefullpath, filecontent, filepath As String

        filepath = GetFileOutputPath()
        If filepath <> "" AndAlso Not System.IO.Directory.Exists(filepath) Then
            System.IO.Directory.CreateDirectory(filepath)
        End If

        filename = ""
        filefullpath = ""
        If parDTSetting.Rows.Count > 0 Then
            If parDTSetting.Rows(0)("mfnNo").ToString <> "" Then
            Else
                If parDTSetting.Rows(0)("rmfFileName").ToString <> "" Then
                    If parDTSetting.Rows(0)("rmfFileExtension").ToString <> "" Then
                        filename = parDTSetting.Rows(0)("rmfFileName").ToString & "." & parDTSetting.Rows(0)("rmfFileExtension").ToString
                    Else
                        filename = parDTSetting.Rows(0)("rmfFileName").ToString & ".txt"
                    End If
                End If
            End If
        End If

        If filename <> "" Then filefullpath = filepath & filename Else filefullpath = filepath & "MediaFile.txt"
        filecontent = GetMediaFile(parDTSetting, parDataDT)
        WriteText(filefullpath, filecontent)
        DownloadFile(filefullpath)
    End Sub

    Public Shared Function GetMediaFileV1(ByVal parRmfNo As Integer, ByRef parDataDT As DataTable) As String
        Dim result, tempStr, tempStrPara As String
        Dim sbfile As StringBuilder = New StringBuilder()
        Dim dt As DataTable
        tempStr = ""

        dt = rmtMediaFileFun.GetSelectDT(parRmfNo, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This filter stays in force for the loop below, so every line is built only from settings
        ' whose position starts with 3.
        dt.DefaultView.RowFilter = " rmdRowPosition Like '3%'"
        If dt.DefaultView.Count > 0 Then
            For m = 0 To parDataDT.Rows.Count - 1

            Next
        End If


        ' One line per data row; fields follow the filtered view's order, and line width is the
        ' sum of the field lengths.
        For k = 0 To parDataDT.Rows.Count - 1
            tempStr = ""
            For i = 0 To dt.DefaultView.Count - 1
                tempStrPara = ""
                If dt.DefaultView.Item(i)("rmdDefValue").ToString <> "" Then
                    tempStrPara = dt.DefaultView.Item(i)("rmdDefValue").ToString
                Else
                    ' The & "" turns a DBNull value into an empty string.
                    If dt.DefaultView.Item(i)("rmdMainTableFlag") & "" = "1" Then
                        tempStrPara = parDataDT.Rows(k).Item(dt.DefaultView.Item(i)("rmdDBFieldName")) & ""
                    ElseIf (dt.DefaultView.Item(i)("rmdDBFieldName") & "") <> "" Then
                        If parDataDT.Columns.Contains(dt.DefaultView.Item(i)("rmdDBFieldName")) Then
                            tempStrPara = parDataDT.Rows(k).Item(dt.DefaultView.Item(i)("rmdDBFieldName")).ToString
                        End If
                    End If
                End If

                ' Unlike GetMediaFileFieldTxt, this keeps the decimal point: 12.5 with 2 digits
                ' becomes "12.50", an empty value becomes "0.00", and non-numeric text is left as
                ' it is.
                If dt.DefaultView.Item(i)("rmdDecimalDigits").ToString.ToMyInteger > 0 Then
                    If IsNumeric(tempStrPara) Then
                        tempStrPara = Microsoft.VisualBasic.Format(tempStrPara.ToMyDouble, "#0." & New String("0", dt.DefaultView.Item(i)("rmdDecimalDigits").ToString.ToMyInteger))
                    ElseIf tempStrPara.Trim = "" Then
                        tempStrPara = "0." & New String("0", dt.DefaultView.Item(i)("rmdDecimalDigits").ToString.ToMyInteger)
                    End If
                End If

                ' As in GetMediaFileFieldTxt, an empty fill setting falls back to a space.
                Dim tempChar As String = New String(CChar(IIf(dt.DefaultView.Item(i)("rmdFillContent").ToString = "", " ", dt.DefaultView.Item(i)("rmdFillContent").ToString)), dt.DefaultView.Item(i)("rmdFieldLength"))
                ' Alignment "2" pads on the left and keeps the rightmost characters, so "12.50" at
                ' length 8 with fill "0" gives "00012.50"; a longer value loses its leading
                ' characters.
                If dt.DefaultView.Item(i)("rmdAlignment").ToString = "2" Then
                    tempStrPara = tempChar & tempStrPara
                    tempStrPara = Microsoft.VisualBasic.Right(tempStrPara, dt.DefaultView.Item(i)("rmdFieldLength"))
                Else
                    ' Any other alignment pads on the right and keeps the leftmost characters.
                    tempStrPara = tempStrPara & tempChar
                    tempStrPara = Microsoft.VisualBasic.Left(tempStrPara, dt.DefaultView.Item(i)("rmdFieldLength"))
                End If

                tempStr = tempStr & tempStrPara

            Next
            sbfile.Append(tempStr & vbCrLf)
        Next

        WriteText("D:\aaaa.txt", sbfile.ToString)

        Return sbfile.ToString
    End Function

    ''' <summary>
    ''' 捕获记录格式并给文本赋值
    ''' </summary>
    ''' <param name="parDRPayee">一条收款人记录</param>
    ''' <param name="parDRSetting">需要赋值的文本设置</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMediaFileFieldTxt(ByRef parDRPayee As DataRow, ByRef parDRSetting As DataRow) As String
        ' The value passes through four stages in order: source (default value or column),
        ' data-type conversion, implied decimal digits, then padding to the field length.
        Dim result, tempStr() As String
        Dim tempYearFormat As YearFormat
        Dim tempFillChar, yearFormatStr As String

        result = ""
        ' A default value is used as it stands, but it still goes through the conversion and
        ' padding below.
        If parDRSetting("rmdDefValue").ToString <> "" Then
            result = parDRSetting("rmdDefValue").ToString
        Else
            ' With the main-table flag the column is read directly, so it has to exist (a NULL gives
            ' an empty field); otherwise a missing column leaves the field empty.
            If parDRSetting("rmdMainTableFlag") & "" = "1" Then
                result = parDRPayee.Item(parDRSetting("rmdDBFieldName")) & ""
            ElseIf (parDRSetting("rmdDBFieldName") & "") <> "" Then
                If parDRPayee.Table.Columns.Contains(parDRSetting("rmdDBFieldName")) Then
                    result = parDRPayee.Item(parDRSetting("rmdDBFieldName")).ToString
                End If
            End If
        End If

        ' Type "1" drops a zero fraction: "15.00" becomes "15", while "15.50" stays "15.50"
        ' because Val("50") is above zero.
        If parDRSetting("rmdDataType").ToString = "1" Then
            '取小数点后的小数字符串，由于小数位数为0，因此取整数部分
            tempStr = result.Split(".")
            If tempStr.Length > 1 AndAlso Val(tempStr(1)) > 0 Then
                result = tempStr(0) & "." & tempStr(1)
            Else
                result = tempStr(0)
            End If
        ElseIf parDRSetting("rmdDataType").ToString = "2" Then
            '值类型是时间的时候要根据设定转换文本
            If parDRSetting("rmfYearFormat").ToString.ToMyInteger = 0 Then
                tempYearFormat = YearFormat.ChineseYear3Digital
            Else
                ' Any other number is cast straight to YearFormat; a value matching none of the
                ' branches below leaves the text unconverted.
                tempYearFormat = CType(parDRSetting("rmfYearFormat").ToString.ToMyInteger, YearFormat)
            End If
            yearFormatStr = ""

            If tempYearFormat = YearFormat.ChineseYear2Digital Then
                result = result.ToMyChineseDate(DateSplitSymbol.NoneSymbol)
                ' Keeps only the last six characters of the undelimited date.
                result = Microsoft.VisualBasic.Right(result, 6)
            ElseIf tempYearFormat = YearFormat.ChineseYear3Digital Then
                result = result.ToMyChineseDate(DateSplitSymbol.NoneSymbol)
            ElseIf tempYearFormat = YearFormat.ChineseYear4Digital Then
                result = result.ToMyChineseDate(DateSplitSymbol.NoneSymbol)
                ' Left-pads with zeros to eight characters, so a seven-character date gains one
                ' leading zero.
                result = Microsoft.VisualBasic.Right("0000" & result, 8)
            ElseIf tempYearFormat = YearFormat.WesterenYear4Digital Then
                result = result.ToMyWesternDate(DateSplitSymbol.NoneSymbol)
            End If
        End If

        ' Writes an implied decimal with the point removed and the fraction padded or truncated,
        ' not rounded, to the digit count. With 2 digits: "12.5" gives "1250", "12.345" gives
        ' "1234", "12" and "12.0" give "1200", and an empty value gives "00".
        If parDRSetting("rmdDecimalDigits").ToString.ToMyInteger > 0 Then
            If IsNumeric(result) Then
                tempStr = result.Split(".")
                If tempStr.Length > 1 AndAlso Val(tempStr(1)) > 0 Then
                    result = tempStr(0) & Left(tempStr(1) & New String("0", parDRSetting("rmdDecimalDigits").ToString.ToMyInteger), parDRSetting("rmdDecimalDigits").ToString.ToMyInteger)
                Else
                    result = tempStr(0) & New String("0", parDRSetting("rmdDecimalDigits").ToString.ToMyInteger)
                End If
            Else
                result = result & New String("0", parDRSetting("rmdDecimalDigits").ToString.ToMyInteger)
            End If
        End If

        ' CChar takes only the first character of rmdFillContent. For example, "1250" at length 8
        ' with fill "0" gives "00001250" when alignment is "2" and "12500000" otherwise; a value
        ' that is too long is cut down to the field length.
        If result.Length <> parDRSetting("rmdFieldLength").ToString.ToMyInteger Then
            tempFillChar = New String(CChar(IIf(parDRSetting("rmdFillContent").ToString = "", " ", parDRSetting("rmdFillContent").ToString)), parDRSetting("rmdFieldLength"))
            If parDRSetting("rmdAlignment").ToString = "2" Then
                result = Microsoft.VisualBasic.Right(tempFillChar & result, parDRSetting("rmdFieldLength"))
            Else
                result = Microsoft.VisualBasic.Left(result & tempFillChar, parDRSetting("rmdFieldLength"))
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' 遍历数据行给文本赋值
    ''' </summary>
    ''' <param name="parDRPayee"></param>
    ''' <param name="parDRSetting"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMediaFileRowTxt(ByRef parDRPayee As DataRow, ByRef parDRSetting As DataTable) As String
        ' Fields are joined in the setting table's row order with no separators, and an empty
        ' setting table gives an empty string.
        GetMediaFileRowTxt = ""
        Dim tempStr As String
        For Each drMfd As DataRow In parDRSetting.Rows
            tempStr = GetMediaFileFieldTxt(parDRPayee, drMfd)

            GetMediaFileRowTxt = GetMediaFileRowTxt & tempStr
        Next
    End Function


End Class
