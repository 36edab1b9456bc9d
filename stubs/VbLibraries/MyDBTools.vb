' Stand-in for the maker's MyDBTools library (the original is not available): only the members the
' parts call, doing the work on System.Data.SqlClient with the connection string SqlDbConnStr of the
' configuration file.
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Transactions

Namespace MyDBTools

    Public Class DBBaseTool

        ''' <summary>The parameters of one command.</summary>
        Public Class ParameterCollection
            Inherits List(Of SqlParameter)
        End Class

    End Class

    Public Class DBSQLTool

        ' One open connection per ambient transaction and connection string, closed when the transaction
        ' completes: under Mono an enlisted connection closed before its TransactionScope ends aborts the scope.
        Private Shared ReadOnly AmbientCns As New Dictionary(Of String, SqlConnection)

        Public Shared Function GetSqlParameter(ByVal parName As String, ByVal parValue As Object, ByVal parType As SqlDbType) As SqlParameter
            Dim p As New SqlParameter(parName, parType)
            p.Value = If(parValue Is Nothing, DBNull.Value, parValue)
            Return p
        End Function

        ''' <summary>An open connection: the configuration's SqlDbConnStr, or the given connection string.
        ''' Inside a TransactionScope it is the scope's own connection.</summary>
        Public Shared Function NewCn(Optional ByVal parConnStr As String = Nothing) As SqlConnection
            If parConnStr Is Nothing Then parConnStr = ConfigurationManager.ConnectionStrings("SqlDbConnStr").ConnectionString
            Dim tx As Transaction = Transaction.Current
            If tx IsNot Nothing Then
                Dim key As String = tx.TransactionInformation.LocalIdentifier & " " & parConnStr
                SyncLock AmbientCns
                    Dim cn As SqlConnection = Nothing
                    If Not AmbientCns.TryGetValue(key, cn) Then
                        cn = OpenCn(parConnStr)
                        AmbientCns(key) = cn
                        AddHandler tx.TransactionCompleted, Sub(s, e)
                                                                SyncLock AmbientCns
                                                                    AmbientCns.Remove(key)
                                                                End SyncLock
                                                                cn.Close()
                                                            End Sub
                    End If
                    Return cn
                End SyncLock
            End If
            Return OpenCn(parConnStr)
        End Function

        Private Shared Function OpenCn(ByVal parConnStr As String) As SqlConnection
            Dim cn As New SqlConnection(parConnStr)
            cn.Open()
            Return cn
        End Function

        ''' <summary>Disposes the command and the transaction (rolling back what is not committed) and
        ''' closes the connection, unless it belongs to the ambient transaction.</summary>
        Public Shared Sub CloseCn(ByVal parCn As SqlConnection, Optional ByVal parCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            If parCm IsNot Nothing Then parCm.Dispose()
            If parTrans IsNot Nothing Then parTrans.Dispose()
            If parCn Is Nothing Then Return
            SyncLock AmbientCns
                If AmbientCns.ContainsValue(parCn) Then Return
            End SyncLock
            parCn.Close()
        End Sub

        Public Shared Function GetDBTable(ByVal parSql As String, Optional ByVal parPrm As DBBaseTool.ParameterCollection = Nothing, Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing) As DataTable
            Return Run(parSql, parPrm, parCn, parTrans, Function(cm)
                                                             Dim dt As New DataTable()
                                                             Using da As New SqlDataAdapter(cm)
                                                                 da.Fill(dt)
                                                             End Using
                                                             Return dt
                                                         End Function)
        End Function

        ''' <summary>The first column of the first row; Nothing when there is no row or the value is NULL.</summary>
        Public Shared Function GetDBVal(ByVal parSql As String, Optional ByVal parPrm As DBBaseTool.ParameterCollection = Nothing, Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing) As Object
            Return Run(parSql, parPrm, parCn, parTrans, Function(cm)
                                                             Dim v As Object = cm.ExecuteScalar()
                                                             Return If(v Is DBNull.Value, Nothing, v)
                                                         End Function)
        End Function

        ''' <summary>Runs the statements and returns the rows they changed.</summary>
        Public Shared Function GetDBExec(ByVal parSql As String, Optional ByVal parPrm As DBBaseTool.ParameterCollection = Nothing, Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing) As Integer
            Return Run(parSql, parPrm, parCn, parTrans, Function(cm) cm.ExecuteNonQuery())
        End Function

        ' Runs on the caller's connection and transaction, or else on one of its own.
        Private Shared Function Run(Of T)(ByVal parSql As String, ByVal parPrm As DBBaseTool.ParameterCollection, ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction, ByVal parWork As Func(Of SqlCommand, T)) As T
            Dim own As Boolean = parCn Is Nothing
            If own Then parCn = NewCn()
            If parCn.State = ConnectionState.Closed Then parCn.Open() : own = True
            Try
                Using cm As New SqlCommand(parSql, parCn, parTrans)
                    If parPrm IsNot Nothing Then
                        For Each p As SqlParameter In parPrm
                            cm.Parameters.Add(CType(CType(p, ICloneable).Clone(), SqlParameter))
                        Next
                    End If
                    Return parWork(cm)
                End Using
            Finally
                If own Then CloseCn(parCn)
            End Try
        End Function

    End Class

End Namespace
