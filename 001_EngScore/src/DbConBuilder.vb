Imports System.Data.OleDb

Namespace Global.DbConBuilder
    Public Class AccessDbConBuilder
        ''' <summary>
        ''' The Access connection string: provider, data source and database password, the three
        ''' keys that score_new.set_data sets by hand.
        ''' </summary>
        Public Shared Function GetBuilderWithPassword(ByVal provider As String, ByVal password As String, ByVal dataSource As String) As Common.DbConnectionStringBuilder
            Dim builder As New OleDbConnectionStringBuilder
            builder.Provider = provider
            builder.DataSource = dataSource
            builder.Add("Jet OLEDB:Database Password", password)
            Return builder
        End Function
    End Class
End Namespace
