Imports System.Configuration
Imports System.Net.Configuration
Imports System.Net.Mail
Imports BaseClasses
Imports BaseClasses.Configuration
Imports BaseClasses.Data

''' <summary>
''' The page that "Forgot your user name or password?" of the sign-in page leads to: the user enters a
''' user name or an e-mail address, and that user is e-mailed their user name and password through the
''' SMTP settings of web.config; then back to the sign-in page.
''' </summary>
Public Class ForgotUserMobile
    Inherits BaseApplicationPage

    Public WithEvents Message As System.Web.UI.WebControls.Label
    Public WithEvents UserName As System.Web.UI.WebControls.TextBox
    Public WithEvents SendButton As System.Web.UI.WebControls.Button

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Page.Title = Me.GetResourceValue("Title:ForgotUser", "JobApplicationSystem")
        If Not Me.IsPostBack Then
            Me.UserName.Text = Me.Request.QueryString("Username")
        End If
    End Sub

    Private Sub SendButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SendButton.Click
        Dim iut As IUserIdentityTable = ApplicationSettings.Current.GetUserIdentityTable()
        Dim name As String = Me.UserName.Text.Trim()
        Dim filter As BaseFilter = BaseFilter.CombineFilters(CompoundFilter.CompoundingOperators.Or_Operator, _
            New ColumnValueFilter(iut.UserNameColumn, name), New ColumnValueFilter(iut.UserEmailColumn, name))
        Dim users As ArrayList = iut.GetRecordList(Nothing, filter, Nothing, 0, 1)
        If name = "" OrElse users.Count = 0 Then
            Me.Message.Text = Me.GetResourceValue("Txt:NoSigninInfo", "JobApplicationSystem")
            Return
        End If
        Dim user As IUserIdentityRecord = CType(users(0), IUserIdentityRecord)
        If String.IsNullOrEmpty(user.GetUserEmail()) Then
            Me.Message.Text = Me.GetResourceValue("Msg:NoEmail", "JobApplicationSystem")
            Return
        End If

        Dim mail As New MailMessage()
        mail.To.Add(user.GetUserEmail())
        mail.Subject = Me.GetResourceValue("Title:ForgotUser", "JobApplicationSystem")
        mail.Body = Me.GetResourceValue("Txt:HereisSignin", "JobApplicationSystem") & vbCrLf & vbCrLf & _
            Me.GetResourceValue("Txt:UsernameCol", "JobApplicationSystem") & ": " & user.GetUserName() & vbCrLf & _
            Me.GetResourceValue("Txt:PasswordCol", "JobApplicationSystem") & ": " & user.GetUserPassword() & vbCrLf
        ' Mono's SmtpClient leaves out the delivery method, pickup folder and sender of web.config's <smtp>:
        ' they are read from the section here. A pickup folder is a site path ("~/App_Data/...").
        Dim settings As SmtpSection = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection)
        mail.From = New MailAddress(settings.From)
        Dim smtp As New SmtpClient()
        smtp.DeliveryMethod = settings.DeliveryMethod
        If smtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory Then
            smtp.PickupDirectoryLocation = Me.Server.MapPath(settings.SpecifiedPickupDirectory.PickupDirectoryLocation)
            IO.Directory.CreateDirectory(smtp.PickupDirectoryLocation)
        End If
        Try
            smtp.Send(mail)
        Catch ex As SmtpException
            Me.Message.Text = Me.GetResourceValue("Msg:SendToFailed", "JobApplicationSystem")
            Return
        End Try
        Me.Response.Redirect(ApplicationSettings.Current.MobileSignInPageUrl & "?Message=" & Me.Server.UrlEncode(Me.GetResourceValue("Txt:UserEmailed", "JobApplicationSystem")))
    End Sub

End Class
