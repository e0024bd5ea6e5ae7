Namespace MinoLix.Web.Presenters

    Public Class MembershipPresenter
        Private ReadOnly _view As IMembershipView

        Public Sub New(ByVal view As IMembershipView)
            _view = view
        End Sub

        ''' <summary>
        ''' When the membership store has no user for LoginName, IsExistingUser is False and
        ''' LoginUserInformation is Nothing. Otherwise UserID holds the provider key as text. In
        ''' both cases the given login is handed back unchanged as LoginResult.
        ''' </summary>
        Public Sub GetExistingUserInformation(ByVal login As UserLogin)
            Dim user As MembershipUser = Membership.GetUser(login.LoginName)
            _view.IsExistingUser = user IsNot Nothing
            _view.LoginUserInformation = If(user Is Nothing, Nothing, New UserInformation With {.UserID = user.ProviderUserKey.ToString()})
            _view.LoginResult = login
        End Sub
    End Class

    Public Class ReceiptPresenter
        Private ReadOnly _view As IReceiptView

        Public Sub New(ByVal view As IReceiptView)
            _view = view
        End Sub

        Public Sub GetSubmissionData(ByVal cart As Step3Values, ByVal method As AppGlobal.SubmissionMethod, ByVal flag As Boolean, ByVal value1 As Integer, ByVal value2 As Integer, ByVal text As String)
            ' Filtering on UserID as well as SubmissionID means a submission owned by a different
            ' user matches no row, so SubmissionInfo is left Nothing.
            Dim rows As DataRowCollection = Db.Run("SELECT * FROM Submissions WHERE SubmissionID = @p0 AND UserID = @p1", cart.SubmissionID, cart.UserID).Rows
            Dim info As SubmissionInformation = Nothing
            If rows.Count > 0 Then
                info = New SubmissionInformation
                ' Only the first row is used. Columns holding DBNull are skipped, so those
                ' properties keep their defaults (Nothing for strings, 0 for SubmissionID).
                ' Convert.ChangeType fits each value to the property's type, for example a 64-bit
                ' integer into Integer.
                For Each prop In GetType(SubmissionInformation).GetProperties()
                    Dim value As Object = rows(0)(prop.Name)
                    If Not IsDBNull(value) Then prop.SetValue(info, Convert.ChangeType(value, prop.PropertyType))
                Next
            End If
            _view.SubmissionInfo = info
        End Sub
    End Class

    Public Class ImpressionPresenter
        Private ReadOnly _view As IReceiptViewImpression

        Public Sub New(ByVal view As IReceiptViewImpression)
            _view = view
        End Sub

        ''' <summary>
        ''' Each call inserts one new row and never updates an earlier one. Only a DbException is
        ''' caught and turned into AdImpression = False; any other exception still propagates.
        ''' </summary>
        Public Sub AddAdImpression(ByVal siteID As Short, ByVal userName As String, ByVal pageUrl As String, ByVal banner As String, ByVal impressions As Integer, ByVal clicks As Integer)
            Try
                Db.Run("INSERT INTO AdImpressions (SiteID, UserName, PageUrl, Banner, Impressions, Clicks) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", siteID, userName, pageUrl, banner, impressions, clicks)
                _view.AdImpression = True
            Catch ex As DbException
                _view.AdImpression = False
            End Try
        End Sub
    End Class

End Namespace
