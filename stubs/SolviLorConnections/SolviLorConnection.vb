' Stand-in for SolviLorConnections.SolviLorConnection of the host ERP's SolviLorConnections.dll:
' one saved SQL Server connection, with only the properties that the setup wizard (mycon.con) and
' the designer's SolviLorConnectionAdapter read.
Public Class SolviLorConnection
    Public Property Connectionname As String
    Public Property servername As String
    Public Property databasename As String
    Public Property userid As String
    Public Property password As String
    Public Property version As String
    Public Property app_path As String
End Class
