' Finds a saved SQL Server connection in an external assembly loaded at run time and turns it into
' a SqlClient connection string with a display label. TryLoadSavedConnection drives the flow:
' ResolveAssembly locates the assembly, and InvokeGetConnection calls the best-ranked
' Get_Connection or GetConnection method with placeholder arguments. The GetFirstValue helpers
' then read server, database and credential members by reflection under several alternative names.
' No state is kept in fields, and every failure, including exceptions, is reported as False with a
' message rather than thrown.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Reflection

Namespace Services
    ''' <summary>
    ''' Reads the saved SQL Server connection from SolviLorConnections.
    ''' </summary>
    Public NotInheritable Class SolviLorConnectionAdapter
        ''' <summary>
        ''' Simple assembly name, matched without case against loaded assemblies and passed to
        ''' Assembly.Load.
        ''' </summary>
        Private Const AssemblyName As String = "SolviLorConnections"

        ''' <summary>
        ''' Private constructor: the class is used only through its shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Outputs are cleared first so callers never see stale values on False. On success
        ''' connectionString is a full SqlClient string and displayName reads like
        ''' "SolviLorConnections: srv / db"; on failure only errorMessage is filled.
        ''' </summary>
        Public Shared Function TryLoadSavedConnection(ByRef connectionString As String, ByRef displayName As String, ByRef errorMessage As String) As Boolean
            connectionString = ""
            displayName = ""
            errorMessage = ""

            Try
                Dim connectionAssembly As Assembly = ResolveAssembly()
                If connectionAssembly Is Nothing Then
                    errorMessage = "SolviLorConnections.dll was not found. Place it beside the EXE or in the lib folder."
                    Return False
                End If

                ' Type lookup ignores case and returns Nothing instead of throwing, so a missing
                ' type becomes a readable message.
                Dim registryType As Type = connectionAssembly.GetType("SolviLorConnections.MyRegistryConnection", throwOnError:=False, ignoreCase:=True)
                If registryType Is Nothing Then
                    errorMessage = "SolviLorConnections.MyRegistryConnection was not found in SolviLorConnections.dll."
                    Return False
                End If

                Dim details As Object = InvokeGetConnection(registryType)
                If details Is Nothing Then
                    errorMessage = "SolviLorConnections did not return a saved SQL Server connection."
                    Return False
                End If

                ' Each name list is tried in order and the first non-blank value wins, so a member
                ' called Server_Name takes precedence over DataSource.
                Dim detailsConnectionString As String = GetConnectionString(details)
                Dim server As String = GetFirstValue(details, "Server_Name", "ServerName", "SQLServer", "DataSource")
                Dim database As String = GetFirstValue(details, "Database_Name", "DatabaseName", "InitialCatalog")
                Dim user As String = GetFirstValue(details, "User", "Username", "UserName", "User_Id", "UserID")
                Dim password As String = GetFirstValue(details, "Password")

                ' Fallback when the individual members are incomplete: if details exposes only
                ' ConnectionString "Data Source=srv;Initial Catalog=db", parsing yields server
                ' "srv" and database "db". User and password are also overwritten from the parsed
                ' string, even if they were found as members.
                If String.IsNullOrWhiteSpace(server) OrElse String.IsNullOrWhiteSpace(database) Then
                    If Not String.IsNullOrWhiteSpace(detailsConnectionString) Then
                        Dim parsedBuilder As New SqlConnectionStringBuilder(detailsConnectionString)
                        server = parsedBuilder.DataSource
                        database = parsedBuilder.InitialCatalog
                        user = parsedBuilder.UserID
                        password = parsedBuilder.Password
                    End If
                End If

                If String.IsNullOrWhiteSpace(server) OrElse String.IsNullOrWhiteSpace(database) Then
                    errorMessage = "The saved SolviLor connection does not contain both server and database names."
                    Return False
                End If

                ' Starting from the details string keeps any extra keywords it carries, while the
                ' resolved server and database overwrite its values.
                Dim builder As New SqlConnectionStringBuilder(If(String.IsNullOrWhiteSpace(detailsConnectionString), String.Empty, detailsConnectionString))
                builder.DataSource = server
                builder.InitialCatalog = database
                builder.PersistSecurityInfo = True
                builder.MultipleActiveResultSets = True

                ' A blank user selects Windows authentication; otherwise SQL authentication is
                ' used with the found user and password, which may itself be blank.
                If String.IsNullOrWhiteSpace(user) Then
                    builder.IntegratedSecurity = True
                Else
                    builder.IntegratedSecurity = False
                    builder.UserID = user
                    builder.Password = password
                End If

                connectionString = builder.ConnectionString
                displayName = "SolviLorConnections: " & server & " / " & database
                Return True
            Catch ex As Exception
                errorMessage = "Unable to load SolviLor connection: " & ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Search order: an assembly already loaded into the AppDomain, then the normal load probe
        ''' by name, then three paths relative to the application base. These are beside the EXE,
        ''' its lib subfolder, and a lib folder two levels up. The first path that exists is loaded;
        ''' Nothing means none was found.
        ''' </summary>
        Private Shared Function ResolveAssembly() As Assembly
            Dim loadedAssembly As Assembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(item) String.Equals(item.GetName().Name, AssemblyName, StringComparison.OrdinalIgnoreCase))
            If loadedAssembly IsNot Nothing Then Return loadedAssembly

            ' A failed probe is ignored so the file-path search can still run.
            Try
                Return Assembly.Load(AssemblyName)
            Catch
            End Try

            Dim baseDirectory As String = AppDomain.CurrentDomain.BaseDirectory
            For Each candidate As String In New String() {
                Path.Combine(baseDirectory, "SolviLorConnections.dll"),
                Path.Combine(baseDirectory, "lib", "SolviLorConnections.dll"),
                Path.Combine(baseDirectory, "..", "..", "lib", "SolviLorConnections.dll")
            }
                Dim fullPath As String = Path.GetFullPath(candidate)
                If File.Exists(fullPath) Then
                    Return Assembly.LoadFrom(fullPath)
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Candidates are tried from lowest to highest score. A method is skipped when its
        ''' arguments cannot be built or, for instance methods, when no registry object can be
        ''' created. The first usable connection object, from a ByRef argument or the return value,
        ''' is returned.
        ''' </summary>
        Private Shared Function InvokeGetConnection(registryType As Type) As Object
            Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic
            Dim candidateMethods As MethodInfo() = registryType.GetMethods(Flags) _
                .Where(Function(item) IsConnectionMethodName(item.Name)) _
                .OrderBy(AddressOf GetConnectionMethodScore) _
                .ToArray()
            Dim lastError As Exception = Nothing

            For Each method As MethodInfo In candidateMethods
                Dim args As Object() = Nothing
                If Not TryBuildArguments(method, args) Then Continue For

                Dim target As Object = Nothing
                If Not method.IsStatic Then
                    target = CreateRegistryTarget(registryType)
                    If target Is Nothing Then Continue For
                End If

                Try
                    Dim result As Object = method.Invoke(target, args)
                    ' Arguments are checked before the return value because Invoke copies ByRef
                    ' outputs back into args. A method that fills a connection parameter and
                    ' returns only True would otherwise be missed, since GetUsableConnectionObject
                    ' rejects Boolean results.
                    Dim argumentConnection As Object = GetUsableConnectionObjectFromArguments(args)
                    If argumentConnection IsNot Nothing Then Return argumentConnection

                    result = GetUsableConnectionObject(result)
                    If result IsNot Nothing Then Return result
                Catch ex As TargetInvocationException
                    ' Only the latest failure is kept; it is wrapped below if no candidate
                    ' succeeds.
                    lastError = If(ex.InnerException, ex)
                Catch ex As Exception
                    lastError = ex
                End Try
            Next

            ' With no recorded exception, either no candidate could be called or every call
            ' returned nothing usable; both cases end in MissingMethodException.
            If lastError IsNot Nothing Then
                Throw New InvalidOperationException("SolviLorConnections.MyRegistryConnection.Get_Connection could not be invoked. " & lastError.Message, lastError)
            End If

            Throw New MissingMethodException(registryType.FullName, "Get_Connection")
        End Function

        Private Shared Function IsConnectionMethodName(methodName As String) As Boolean
            Return String.Equals(methodName, "Get_Connection", StringComparison.OrdinalIgnoreCase) _
                OrElse String.Equals(methodName, "GetConnection", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Lower scores are tried first: ten per parameter, five for the GetConnection spelling,
        ''' two for instance methods and one hundred for a void return. Example: a static
        ''' parameterless Get_Connection scores 0 and a static Get_Connection(String) scores 10. An
        ''' instance void GetConnection with one parameter scores 10+5+2+100 = 117.
        ''' </summary>
        Private Shared Function GetConnectionMethodScore(method As MethodInfo) As Integer
            Dim score As Integer = method.GetParameters().Length * 10

            If Not String.Equals(method.Name, "Get_Connection", StringComparison.OrdinalIgnoreCase) Then
                score += 5
            End If

            If Not method.IsStatic Then
                score += 2
            End If

            If method.ReturnType Is GetType(Void) Then
                score += 100
            End If

            Return score
        End Function

        Private Shared Function CreateRegistryTarget(registryType As Type) As Object
            Try
                ' The True argument lets a non-public parameterless constructor be used; any
                ' failure yields Nothing so the caller skips the method.
                Return Activator.CreateInstance(registryType, True)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Fills each parameter with a placeholder: the declared default when optional, False, an
        ''' empty string, zero, or a new instance of a type named SolviLorConnection. Any other
        ''' parameter type makes the method unusable and returns False. ByRef parameters are matched
        ''' on their element type.
        ''' </summary>
        Private Shared Function TryBuildArguments(method As MethodInfo, ByRef args As Object()) As Boolean
            Dim parameters As ParameterInfo() = method.GetParameters()
            If parameters.Length = 0 Then
                args = New Object(-1) {}
                Return True
            End If

            args = New Object(parameters.Length - 1) {}

            For index As Integer = 0 To parameters.Length - 1
                Dim parameter As ParameterInfo = parameters(index)
                Dim parameterType As Type = If(parameter.ParameterType.IsByRef, parameter.ParameterType.GetElementType(), parameter.ParameterType)

                ' An optional parameter with no declared default reports DBNull, so it falls
                ' through to the type-based placeholders.
                If parameter.IsOptional AndAlso parameter.DefaultValue IsNot DBNull.Value Then
                    args(index) = parameter.DefaultValue
                ElseIf parameterType Is GetType(Boolean) Then
                    args(index) = False
                ElseIf parameterType Is GetType(String) Then
                    args(index) = String.Empty
                ElseIf parameterType Is GetType(Integer) Then
                    args(index) = 0
                ElseIf String.Equals(parameterType.Name, "SolviLorConnection", StringComparison.OrdinalIgnoreCase) Then
                    ' If this constructor call throws, the exception is not caught in
                    ' InvokeGetConnection and reaches TryLoadSavedConnection's handler instead of
                    ' skipping the method.
                    args(index) = Activator.CreateInstance(parameterType)
                Else
                    Return False
                End If
            Next

            Return True
        End Function

        Private Shared Function GetUsableConnectionObjectFromArguments(args As Object()) As Object
            If args Is Nothing Then Return Nothing

            For Each arg As Object In args
                Dim connectionObject As Object = GetUsableConnectionObject(arg)
                If connectionObject IsNot Nothing Then Return connectionObject
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Decides whether a value can serve as connection details. Nothing, Boolean and Integer
        ''' never do, and a SqlConnection or String does only when its connection text is non-blank.
        ''' Any other object qualifies only with a non-blank ConnectionString or both a server and a
        ''' database member.
        ''' </summary>
        Private Shared Function GetUsableConnectionObject(value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is Boolean OrElse TypeOf value Is Integer Then Return Nothing
            If TypeOf value Is SqlConnection Then Return If(String.IsNullOrWhiteSpace(CType(value, SqlConnection).ConnectionString), Nothing, value)
            If TypeOf value Is String Then Return If(String.IsNullOrWhiteSpace(CStr(value)), Nothing, value)

            Dim connectionString As String = GetFirstValue(value, "ConnectionString")
            Dim server As String = GetFirstValue(value, "Server_Name", "ServerName", "SQLServer", "DataSource")
            Dim database As String = GetFirstValue(value, "Database_Name", "DatabaseName", "InitialCatalog")
            If Not String.IsNullOrWhiteSpace(connectionString) OrElse (Not String.IsNullOrWhiteSpace(server) AndAlso Not String.IsNullOrWhiteSpace(database)) Then Return value
            Return Nothing
        End Function

        ''' <summary>
        ''' Connection text for the three accepted shapes: a SqlConnection's string, the string
        ''' itself, or a ConnectionString member; blank when none applies.
        ''' </summary>
        Private Shared Function GetConnectionString(connectionDetails As Object) As String
            If connectionDetails Is Nothing Then Return ""
            If TypeOf connectionDetails Is SqlConnection Then Return If(CType(connectionDetails, SqlConnection).ConnectionString, "").Trim()
            If TypeOf connectionDetails Is String Then Return CStr(connectionDetails).Trim()
            Return GetFirstValue(connectionDetails, "ConnectionString")
        End Function

        Private Shared Function GetFirstValue(instance As Object, ParamArray names() As String) As String
            If instance Is Nothing OrElse names Is Nothing Then Return ""
            For Each name As String In names
                Dim value As String = GetPropertyString(instance, name)
                If Not String.IsNullOrWhiteSpace(value) Then Return value
            Next
            Return ""
        End Function

        Private Shared Function GetPropertyString(instance As Object, propertyName As String) As String
            ' Public instance properties are checked before fields, both without case, and a
            ' property whose value is Nothing falls through to a field of the same name. Values
            ' are converted with the invariant culture and trimmed; a missing member gives an
            ' empty string.
            Dim prop As PropertyInfo = instance.GetType().GetProperty(propertyName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.IgnoreCase)
            If prop IsNot Nothing Then
                Dim value As Object = prop.GetValue(instance, Nothing)
                If value IsNot Nothing Then Return Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
            End If

            Dim field As FieldInfo = instance.GetType().GetField(propertyName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.IgnoreCase)
            If field Is Nothing Then Return ""
            Dim fieldValue As Object = field.GetValue(instance)
            Return If(fieldValue Is Nothing, "", Convert.ToString(fieldValue, CultureInfo.InvariantCulture).Trim())
        End Function
    End Class
End Namespace
