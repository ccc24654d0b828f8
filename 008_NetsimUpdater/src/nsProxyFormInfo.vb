' Holds proxy settings (address, port, user, domain, password and method) as plain properties and
' can load them from the PROXY category of an AppSettings table in a SQL Server Compact database.
' GetProxyInfoFromDatabase builds and returns a fresh instance, leaving the object it is called on
' unchanged. Once the connection is open, read errors are logged rather than thrown.
Imports log4net
Imports System.Data.SqlServerCe
Imports CytaFen.Activation

Public Class nsProxyFormInfo
    Dim _username As String
    Dim _password As String
    Dim _address As String
    Dim _port As String
    Dim _domain As String

    Private Shared ReadOnly log As ILog = log4net.LogManager.GetLogger(GetType(nsProxy))
    Dim _method As ProxyMethodEnum

    Public Sub New()

    End Sub
    Public Property Address() As String
        Get
            Return _address
        End Get
        Set(ByVal value As String)
            _address = value
        End Set
    End Property
    Public Property Username() As String
        Get
            Return _username
        End Get
        Set(ByVal value As String)
            _username = value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return _password

        End Get
        Set(ByVal value As String)
            _password = value
        End Set
    End Property
    Public Property Port() As String
        Get
            Return _port

        End Get
        Set(ByVal value As String)
            _port = value
        End Set
    End Property
    Public Property Domain() As String
        Get
            Return _domain
        End Get
        Set(ByVal value As String)
            _domain = value
        End Set
    End Property
    Public Property Method() As ProxyMethodEnum
        Get
            Return _method
        End Get
        Set(ByVal value As ProxyMethodEnum)
            _method = value
        End Set
    End Property

    ''' <summary>
    ''' Each row's Key picks one property; unknown keys are ignored and a later row with the same
    ''' key overwrites an earlier one. Properties with no row stay Nothing, and Method stays 0.
    ''' </summary>
    Public Function GetProxyInfoFromDatabase(ByVal DBConnectionString As String) As nsProxyFormInfo
        Dim newPxyInfo As New nsProxyFormInfo

        Dim conn As New SqlCeConnection
        Dim cmd As New SqlCeCommand
        Dim rdr As SqlCeDataReader = Nothing

        conn.ConnectionString = DBConnectionString
        ' The connection is opened outside the Try, so a bad connection string or a missing
        ' database file throws to the caller.
        conn.Open()
        cmd.Connection = conn
        cmd.CommandType = CommandType.Text

        Dim key As String

        cmd.CommandText = "select [Key], Value from AppSettings where Category='PROXY'"
        Try


            rdr = cmd.ExecuteReader()

            Do While (rdr.Read())
                ' Per-row Try: a NULL value, which makes GetString throw, or a bad method value
                ' skips only that row and reading continues with the next.
                Try
                    key = rdr.GetString(0)
                    Dim value As String = rdr.GetString(1)

                    Select Case key
                        Case "PROXYADDRESS"
                            newPxyInfo.Address = value
                        Case "PROXYPORT"
                            newPxyInfo.Port = value
                        Case "PROXYUSER"
                            newPxyInfo.Username = value
                        Case "PROXYDOMAIN"
                            newPxyInfo.Domain = value
                        Case "PROXYPASS"
                            newPxyInfo.Password = value
                        Case "ProxyMethod"
                            ' The stored text must be the enum's numeric form, so "1" becomes
                            ' value 1; text that is not a number throws, and the row is skipped by
                            ' the Catch below.
                            newPxyInfo.Method = CType(value, ProxyMethodEnum)
                    End Select
                Catch ex As Exception
                    log.Info("Could not get values from data reader. " & ex.Message)
                    log.Debug(ex.ToString)
                End Try
            Loop
        Catch ex As Exception
            log.Info("Could not execute reader. " & ex.ToString)
        Finally
            ' The Finally block runs after success or failure, closing the reader before disposing
            ' the command and closing the connection.
            If rdr IsNot Nothing Then
                rdr.Close()
            End If
            cmd.Dispose()
            conn.Close()
            conn.Dispose()
        End Try
        ' If the reader failed partway, the instance holds whatever rows were read before the
        ' failure.
        Return newPxyInfo
    End Function

End Class
