Imports System.Configuration
Imports System.Data.Common

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>Runs the data layer's queries on the site's database, the connection string "CRM" of web.config.</summary>
    Friend Module Database

        ''' <summary>The rows of <paramref name="sql"/>, whose parameters @p0, @p1, … take <paramref name="values"/> in order.</summary>
        Function Fill(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim _setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("CRM")
            Dim _factory As DbProviderFactory = DbProviderFactories.GetFactory(_setting.ProviderName)
            Using _con As DbConnection = _factory.CreateConnection()
                _con.ConnectionString = _setting.ConnectionString
                Using _cmd As DbCommand = _con.CreateCommand()
                    _cmd.CommandText = sql
                    For i As Integer = 0 To values.Length - 1
                        Dim _param As DbParameter = _cmd.CreateParameter()
                        _param.ParameterName = "@p" & i
                        _param.Value = If(values(i), DBNull.Value)
                        _cmd.Parameters.Add(_param)
                    Next
                    Dim _adapter As DbDataAdapter = _factory.CreateDataAdapter()
                    _adapter.SelectCommand = _cmd
                    Dim _dt As New DataTable()
                    _adapter.Fill(_dt)
                    Return _dt
                End Using
            End Using
        End Function

    End Module

End Namespace
