' The bank remittance media-file layouts: a file (rmtMediaFile, rmf*) and its fields (rmtMediaDetail, rmd*).
Imports System.Data
Imports MyDBTools

Namespace DB.Remit.DAT

    Public Class rmtMediaFileFun

        ''' <summary>The layout of media file parRmfNo: one row per field, in field order, each with the
        ''' file's name, extension, year format and mfnNo. The callers pass Nothing for the other five.</summary>
        Public Shared Function GetSelectDT(ByVal parRmfNo As Integer, ByVal par2 As Object, ByVal par3 As Object, ByVal par4 As Object, ByVal par5 As Object, ByVal par6 As Object) As DataTable
            Dim prm As New DBBaseTool.ParameterCollection
            prm.Add(DBSQLTool.GetSqlParameter("@rmfNo", parRmfNo, SqlDbType.Int))
            Return DBSQLTool.GetDBTable("SELECT F.rmfFileName, F.rmfFileExtension, F.rmfYearFormat, F.mfnNo, D.rmdRowPosition, D.rmdDefValue, D.rmdMainTableFlag, D.rmdDBFieldName, D.rmdDataType, D.rmdDecimalDigits, D.rmdFieldLength, D.rmdFillContent, D.rmdAlignment" &
                                        " FROM rmtMediaFile F JOIN rmtMediaDetail D ON D.rmfNo = F.rmfNo WHERE F.rmfNo = @rmfNo ORDER BY D.rmdNo", prm)
        End Function

    End Class

End Namespace
