''' <summary>
''' The saved connection that the installed programs use.
''' </summary>
Public Module mycon
    ''' <summary>
    ''' The default saved connection, read again on each use, so it follows every registration the
    ''' wizard makes; Nothing while none is saved.
    ''' </summary>
    Public ReadOnly Property con As SolviLorConnections.SolviLorConnection
        Get
            Return frm_conn.Get_Connection()
        End Get
    End Property

    ''' <summary>
    ''' Like VB6's IsNull function: fallback when value is Nothing or DBNull, else value.
    ''' </summary>
    Public Function IsNull(value As Object, fallback As Object) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return fallback
        Return value
    End Function

    ''' <summary>
    ''' True when a saved connection can be read into con. Unless silent, the user is told why not.
    ''' </summary>
    Public Function load_connection_file(silent As Boolean) As Boolean
        Try
            If con IsNot Nothing Then Return True
            If Not silent Then MsgBox("No saved connection was found on this computer. Choose Install New to install the database.")
        Catch ex As Exception
            If Not silent Then MsgBox("The saved connection could not be read: " & ex.Message)
        End Try
        Return False
    End Function
End Module
