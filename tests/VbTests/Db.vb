Imports System.Configuration

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Puts the tests' rows into the database through plain SqlClient.</summary>
Public Module Db

    ''' <summary>
    ''' Read from the config file on each access. Web.Begin copies that file to web.config, so the
    ''' string stays the same under a web context.
    ''' </summary>
    Public ReadOnly Property ConnStr As String
        Get
            Return ConfigurationManager.ConnectionStrings("SqlDbConnStr").ConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Statements run in order without a transaction: if one fails, the earlier ones stay applied
    ''' and the later ones never run.
    ''' </summary>
    Public Sub Exec(ParamArray sqls As String())
        Using cn As New SqlConnection(ConnStr)
            cn.Open()
            For Each sql As String In sqls
                Using cm As New SqlCommand(sql, cn)
                    cm.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row, Nothing when there is no row, and DBNull for a
    ''' NULL.
    ''' </summary>
    Public Function Value(sql As String) As Object
        Using cn As New SqlConnection(ConnStr)
            cn.Open()
            Using cm As New SqlCommand(sql, cn)
                Return cm.ExecuteScalar()
            End Using
        End Using
    End Function

End Module
