Imports MinoLix.Web.BusinessObjects

Namespace MinoLix.Web.Views

    ''' <summary>
    ''' Presenters only write the three WriteOnly members; UserID is the one value the page can also
    ''' read back.
    ''' </summary>
    Public Interface IMembershipView
        Property UserID() As String
        WriteOnly Property LoginUserInformation() As UserInformation
        WriteOnly Property LoginResult() As UserLogin
        WriteOnly Property IsExistingUser() As Boolean
    End Interface

    ''' <summary>
    ''' ReceiptPresenter gets its IDs as method arguments, not from these properties, and only
    ''' writes SubmissionInfo.
    ''' </summary>
    Public Interface IReceiptView
        Property UserID() As String
        Property CartID() As Integer
        Property SubmissionID() As Integer
        WriteOnly Property SubmissionInfo() As SubmissionInformation
    End Interface

    Public Interface IReceiptViewImpression
        WriteOnly Property AdImpression() As Boolean
    End Interface

End Namespace
