' Shows a signed-in user the receipt for a mail or fax submission and records banner ad
' impressions. The page acts as the view for three presenters created in Init. Load copies the
' cart and submission IDs from the user profile into ViewState-backed properties, then on the
' first GET calls LoadPageData to query the membership and receipt presenters. Results come back
' through the write-only interface properties: SubmissionInfo fills the labels through
' DisplayUserInfo, and AdImpression sets the flag checked after each impression call. Anonymous
' requests are redirected to the login page.
Imports MinoLix.Web
Imports MinoLix.Web.BusinessObjects
Imports MinoLix.Web.UI
Imports MinoLix.Web.Views
Imports System.Configuration
Imports System.Text
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI.WebControls
Imports MinoLix.Web.Presenters

Public Class CydeTec_User_MailFaxReceipt
    Inherits BasePage
    Implements IRequiresSessionState
    Implements IMembershipView
    Implements IReceiptView
    Implements IReceiptViewImpression

    Protected WithEvents lblEmailAddress As Label
    Protected WithEvents lnkPrintPage As HyperLink
    Protected WithEvents lblFaxNumber As Label
    Protected WithEvents lblPoBox As Label
    Protected WithEvents lblObsaliaPromoNumber As Label
    Protected WithEvents lblUserInfo As Label
    Protected WithEvents lblVehicleTireInfo As Label
    Protected WithEvents lblSubmissionType As Label
    Protected WithEvents imgBarCode As Image
    Protected WithEvents lblBarCode As Label
    Protected WithEvents ibtnBanner As ImageButton
    Protected WithEvents btnFriends As ImageButton
    Protected WithEvents btnRegister As ImageButton
    Protected WithEvents btnTeamCydeTec As ImageButton
    Protected WithEvents btnReturnHome As ImageButton

    Private _uploadRootDirectory As String = "~/Upload/CydeTec/"
    ''' <summary>
    ''' Instance field, so it starts at 0 for every request; it is set to 1 once the page-view
    ''' impression has been recorded.
    ''' </summary>
    Private pageLoadCount As Integer = 0
    Private membershipPresenter As MembershipPresenter
    Private receiptPresenter As ReceiptPresenter

    ''' <summary>
    ''' Shadows the base Profile with a cast to ProfileCommon so that CartID, SubmissionID and
    ''' UserName can be read as typed properties.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As ProfileCommon
        Get
            Return CType(MyBase.Context.Profile, ProfileCommon)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As HttpApplication
        Get
            Return Me.Context.ApplicationInstance
        End Get
    End Property

    WriteOnly Property LoginUserInformation() As UserInformation Implements IMembershipView.LoginUserInformation
        Set(ByVal value As UserInformation)

            ' A Nothing value leaves UserID unchanged, so an ID already held in ViewState survives
            ' a lookup that found no user.
            If Not value Is Nothing Then
                UserID = value.UserID
            End If
        End Set
    End Property

    WriteOnly Property LoginResult() As UserLogin Implements IMembershipView.LoginResult
        Set(ByVal value As UserLogin)

        End Set
    End Property

    WriteOnly Property IsExistingUser() As Boolean Implements IMembershipView.IsExistingUser
        Set(ByVal value As Boolean)
            _isExistingUser = value
        End Set
    End Property

    Private _isExistingUser As Boolean
#Region "Public Interface"

    Public Property UserID() As String Implements IMembershipView.UserID, IReceiptView.UserID
        Get
            ' In VB, Nothing = "" is True, so a null or empty field falls back to the value saved
            ' in ViewState on an earlier request.
            If _userID = "" Then _userID = CType(ViewState("UserID"), String)
            Return _userID
        End Get
        Set(ByVal value As String)
            _userID = value
            ViewState("UserID") = value
        End Set
    End Property
    Private _userID As String

#End Region

    WriteOnly Property SubmissionInfo() As SubmissionInformation Implements IReceiptView.SubmissionInfo
        Set(ByVal value As SubmissionInformation)
            DisplayUserInfo(value)
        End Set
    End Property
    Private _cartID As Integer
    Public Property CartID() As Integer Implements IReceiptView.CartID
        Get
            ' Nothing for an Integer is 0, so a zero field is reloaded from ViewState; CType gives
            ' 0 when nothing was saved there.
            If _cartID = Nothing Then
                _cartID = CType(ViewState("CartID"), Integer)
            End If
            Return _cartID
        End Get
        Set(ByVal value As Integer)
            _cartID = value
            ViewState("CartID") = value
        End Set
    End Property
    Private _submissionID As Integer
    Public Property SubmissionID() As Integer Implements IReceiptView.SubmissionID
        Get
            If _submissionID = Nothing Then
                _submissionID = CType(ViewState("SubmissionID"), Integer)
            End If
            Return _submissionID
        End Get
        Set(ByVal value As Integer)
            _submissionID = value
            ViewState("SubmissionID") = value
        End Set
    End Property


    Protected Sub CydeTec_User_MailFaxReceipt_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Error
        ' log errors and send error Email
        Dim ex As Exception = Server.GetLastError()
        ' The page name is set before the email is sent so that the report identifies this page.
        Diagnostics.CurrentContext.PageName = "CydeTec/User/MailFaxReceipt.aspx"
        Diagnostics.CurrentContext.SendErrorEmail(ex)
    End Sub


    Protected Sub CydeTec_User_MailFaxReceipt_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' create and bind the presenters
        membershipPresenter = New MinoLix.Web.Presenters.MembershipPresenter(Me)
        receiptPresenter = New MinoLix.Web.Presenters.ReceiptPresenter(Me)

        impressionPresenter = New ImpressionPresenter(Me)
    End Sub

    Private impressionPresenter As ImpressionPresenter
    Private _isBannerTracked As Boolean

    ''' <summary>
    ''' Holds the result of the latest AddAdImpression call, which both Load and btnTrackAd_Click
    ''' check right after calling it.
    ''' </summary>
    WriteOnly Property AdImpression() As Boolean Implements IReceiptViewImpression.AdImpression
        Set(ByVal value As Boolean)
            _isBannerTracked = value
        End Set
    End Property

    Protected Sub CydeTec_User_MailFaxReceipt_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Page.Title = Server.UrlDecode(ConfigurationManager.AppSettings("CydeTecWebSiteName")) & "Mail/Fax Submission Receipt"
        lblFaxNumber.Text = ConfigurationManager.AppSettings("FaxNumber")

        If Request.IsAuthenticated Then
            ' Returning false from the handler stops the link from navigating, so a click only
            ' opens the print dialog.
            lnkPrintPage.Attributes.Add("onclick", "window.print(); return false;")

            ' A profile without a cart gives CartID = 0 instead of a negative or missing value.
            If Profile.CartID > 0 Then
                CartID = Profile.CartID
            Else
                CartID = 0
            End If
            ' A positive submission ID is required; otherwise the user is sent to the dashboard,
            ' and this Redirect ends the response.
            If Profile.SubmissionID > 0 Then
                SubmissionID = Profile.SubmissionID
            Else
                Context.Response.Redirect("~/CydeTec/User/dashboard.aspx")
            End If

            ' Data is loaded only on the first GET; on postbacks the IDs come from ViewState and
            ' the labels keep their rendered text.
            If Not Page.IsPostBack Then
                LoadPageData()
                If (pageLoadCount = 0) Then
                    ' The page-view impression differs from the banner-click one in
                    ' btnTrackAd_Click only in the last two arguments (1, 0 here, 0, 1 there).
                    impressionPresenter.AddAdImpression(3, Profile.UserName, HttpContext.Current.Request.Url.AbsoluteUri, "BFG_Banner.jpg", 1, 0)
                    pageLoadCount = 1
                    ' If the impression was not confirmed through AdImpression, the request goes
                    ' to the error page.
                    If Not _isBannerTracked Then
                        Response.Redirect("~/Errors/Default.aspx")

                    End If
                End If

            End If
        Else
            ' Passing False skips the thread abort; CompleteRequest then moves the request
            ' straight to the end of the pipeline.
            Context.Response.Redirect("~/CydeTec/Login.aspx", False)
            Context.ApplicationInstance.CompleteRequest()
        End If

    End Sub

    Protected Sub btnReturnHome_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnReturnHome.Click

        ' The profile properties are cleared before leaving, so SubmissionID no longer holds this
        ' receipt.
        AppGlobal.ClearWebsiteProfileProperties(Profile)
        Context.Response.Redirect("~/CydeTec/user/dashboard.aspx")
    End Sub

    Protected Sub LoadPageData()
        ' Writes a trace entry that names this page type.
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "LoadPageData", String.Empty)


        ' get user information
        Dim userLogin As New UserLogin
        userLogin.LoginName = User.Identity.Name
        userLogin.LoginStatus = UserLogin.Status.Permanent
        ' Runs before Step3Values is filled because UserID is read there, and a non-null
        ' LoginUserInformation set during this call is what updates UserID.
        membershipPresenter.GetExistingUserInformation(userLogin)

        ' load submission information
        Dim cartInformation As New Step3Values
        cartInformation.CartID = CartID
        cartInformation.UserID = UserID
        cartInformation.SubmissionID = SubmissionID
        cartInformation.CreateUser = Context.User.Identity.Name
        ' Asks for the submission as a mail/fax receipt; the data comes back through the
        ' SubmissionInfo setter, which calls DisplayUserInfo.
        receiptPresenter.GetSubmissionData(cartInformation, AppGlobal.SubmissionMethod.MailFax, False, 2, 0, String.Empty)

    End Sub
    ''' <summary>
    ''' Each value is HTML-encoded before it is joined with literal "&lt;br /&gt;" tags, so the
    ''' labels render line breaks but not markup supplied by the user.
    ''' </summary>
    Protected Sub DisplayUserInfo(ByVal submissionInfo As SubmissionInformation)

        lblEmailAddress.Text = HttpUtility.HtmlEncode(submissionInfo.Email)
        lblPoBox.Text = HttpUtility.HtmlEncode(submissionInfo.POBox)

        ' user info
        Dim displayString As StringBuilder = New StringBuilder
        displayString.Append(HttpUtility.HtmlEncode(submissionInfo.FirstName)).Append(" ").Append(HttpUtility.HtmlEncode(submissionInfo.LastName)).Append("<br />")
        displayString.Append(HttpUtility.HtmlEncode(submissionInfo.Address)).Append(" ").Append("<br />")
        displayString.Append(HttpUtility.HtmlEncode(submissionInfo.City)).Append(", ").Append(HttpUtility.HtmlEncode(submissionInfo.StProv)).Append(" ").Append(HttpUtility.HtmlEncode(submissionInfo.PostalCode)).Append("<br />")
        displayString.Append(HttpUtility.HtmlEncode(submissionInfo.Phone))
        lblUserInfo.Text = displayString.ToString()

        displayString = New StringBuilder
        displayString.Append(HttpUtility.HtmlEncode(submissionInfo.VehicleYear)).Append(" ").Append(HttpUtility.HtmlEncode(submissionInfo.VehicleMake)).Append(" ").Append(HttpUtility.HtmlEncode(submissionInfo.VehicleModel)).Append("<br />")
        displayString.Append(HttpUtility.HtmlEncode(submissionInfo.TireModel)).Append(" ").Append(HttpUtility.HtmlEncode(submissionInfo.TireSize)).Append("<br />")
        lblVehicleTireInfo.Text = displayString.ToString()
        lblSubmissionType.Text = HttpUtility.HtmlEncode(submissionInfo.DocumentSubmitMethodType)
        lblObsaliaPromoNumber.Text = HttpUtility.HtmlEncode(submissionInfo.ObsaliaPromotionNumber)
        ' The ID is shown as a number without encoding, so no escaping is needed.
        lblBarCode.Text = "Submission ID: " & submissionInfo.SubmissionID.ToString
        ' Saves the submission ID as a string in session under "upccode" for later requests in the
        ' same session.
        Session.Item("upccode") = submissionInfo.SubmissionID.ToString

    End Sub

    Protected Sub btnTrackAd_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        impressionPresenter.AddAdImpression(3, Profile.UserName, HttpContext.Current.Request.Url.AbsoluteUri, "BFG_Banner.jpg", 0, 1)
        ' The redirect target depends on the flag that AdImpression set during the call above:
        ' confirmed clicks go to the external page, unconfirmed ones to the error page.
        If _isBannerTracked Then
            Response.Redirect("http://www.tire-brand.example/tirereviews")
        Else
            Response.Redirect("~/Errors/Default.aspx")
        End If
    End Sub
End Class
