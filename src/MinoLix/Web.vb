Namespace MinoLix.Web

    ''' <summary>
    ''' Both properties read and write the profile by name through ProfileBase. The names must match
    ''' the configured profile properties, and the Object that GetPropertyValue returns is converted
    ''' implicitly to Integer.
    ''' </summary>
    Public Class ProfileCommon
        Inherits ProfileBase

        Public Property CartID() As Integer
            Get
                Return GetPropertyValue("CartID")
            End Get
            Set(ByVal value As Integer)
                SetPropertyValue("CartID", value)
            End Set
        End Property

        Public Property SubmissionID() As Integer
            Get
                Return GetPropertyValue("SubmissionID")
            End Get
            Set(ByVal value As Integer)
                SetPropertyValue("SubmissionID", value)
            End Set
        End Property
    End Class

    Public Class AppGlobal
        Public Enum SubmissionMethod
            MailFax
        End Enum

        ''' <summary>
        ''' Zeroing both IDs and calling Save stores the cleared values through the profile
        ''' provider; without Save the zeros would be lost when the request ends.
        ''' </summary>
        Public Shared Sub ClearWebsiteProfileProperties(ByVal profile As ProfileCommon)
            profile.CartID = 0
            profile.SubmissionID = 0
            profile.Save()
        End Sub
    End Class

    Public Class Diagnostics
        ''' <summary>
        ''' One instance per HTTP request, kept in HttpContext.Current.Items under "Diagnostics" and
        ''' created on first access. It needs a current request, because HttpContext.Current is
        ''' Nothing outside one.
        ''' </summary>
        Public Shared ReadOnly Property CurrentContext() As Diagnostics
            Get
                Dim items As IDictionary = HttpContext.Current.Items
                If items("Diagnostics") Is Nothing Then items("Diagnostics") = New Diagnostics
                Return items("Diagnostics")
            End Get
        End Property

        Public Property PageName As String

        ''' <summary>
        ''' The entry goes to the ASP.NET request trace, shown by Trace.axd when tracing is on, with
        ''' method and message joined by one space.
        ''' </summary>
        Public Sub AddTraceInfo(ByVal category As String, ByVal method As String, ByVal message As String)
            HttpContext.Current.Trace.Write(category, method & " " & message)
        End Sub

        ''' <summary>
        ''' The recipient comes from the ErrorEmailTo app setting, and SmtpClient takes its delivery
        ''' settings from configuration. PageName should be set first, or the subject ends right
        ''' after "Error on ".
        ''' </summary>
        Public Sub SendErrorEmail(ByVal ex As Exception)
            Dim message As New MailMessage With {.Subject = "Error on " & PageName, .Body = ex.ToString()}
            message.To.Add(ConfigurationManager.AppSettings("ErrorEmailTo"))
            Using client As New SmtpClient
                client.Send(message)
            End Using
        End Sub
    End Class

    Public Module Db
        Public Function Run(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("AppDb")
            Dim table As New DataTable
            Using connection As DbConnection = DbProviderFactories.GetFactory(settings.ProviderName).CreateConnection()
                connection.ConnectionString = settings.ConnectionString
                connection.Open()
                Dim command As DbCommand = connection.CreateCommand()
                command.CommandText = sql
                For i = 0 To values.Length - 1
                    Dim parameter As DbParameter = command.CreateParameter()
                    parameter.ParameterName = "@p" & i
                    parameter.Value = values(i)
                    command.Parameters.Add(parameter)
                Next
                ' The table is filled before the connection is disposed. Statements that return no
                ' result set, such as the INSERTs, give back an empty table.
                table.Load(command.ExecuteReader())
            End Using
            Return table
        End Function
    End Module

End Namespace

Namespace MinoLix.Web.UI

    Public Class BasePage
        Inherits System.Web.UI.Page
    End Class

End Namespace
