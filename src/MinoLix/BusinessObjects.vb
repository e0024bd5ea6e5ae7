Namespace MinoLix.Web.BusinessObjects

    Public Class UserInformation
        ''' <summary>
        ''' UserID is the membership provider's user key turned into text, as MembershipPresenter
        ''' fills it from ProviderUserKey.
        ''' </summary>
        Public Property UserID As String
    End Class

    Public Class UserLogin
        Public Enum Status
            Permanent
        End Enum

        Public Property LoginName As String
        Public Property LoginStatus As Status
    End Class

    ''' <summary>
    ''' ReceiptPresenter fills these properties by reflection from the Submissions column with the
    ''' same name. Renaming a property therefore needs a matching column rename, because reading a
    ''' column that does not exist raises an error.
    ''' </summary>
    Public Class SubmissionInformation
        Public Property SubmissionID As Integer
        Public Property Email As String
        Public Property POBox As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property Address As String
        Public Property City As String
        Public Property StProv As String
        Public Property PostalCode As String
        Public Property Phone As String
        Public Property VehicleYear As String
        Public Property VehicleMake As String
        Public Property VehicleModel As String
        Public Property TireModel As String
        Public Property TireSize As String
        Public Property DocumentSubmitMethodType As String
        Public Property ObsaliaPromotionNumber As String
    End Class

    Public Class Step3Values
        ''' <summary>
        ''' Of these values, ReceiptPresenter reads only SubmissionID and UserID to find the
        ''' submission; CartID and CreateUser are not used there.
        ''' </summary>
        Public Property CartID As Integer
        Public Property UserID As String
        Public Property SubmissionID As Integer
        Public Property CreateUser As String
    End Class

End Namespace
