' Hosts a web page inside an Outlook add-in pane and bridges it to Outlook through the hosted
' browser. On load the browser opens the login URL and exposes this control to page script, so the
' page can call the public Callback_ methods to store or clear credentials, show the browser or
' start a reply. Each completed document is classified as the main page or the login page, and the
' login page is prefilled from saved settings. The add-in feeds Outlook selections into
' selectObject and key presses into CaptureSpecialKey; both forward data to page script functions
' by name.
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class MainControl

    Private app As ThisAddIn
    Private base As String

    Public Sub New(ByVal theapp As ThisAddIn, ByVal thebase As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.app = theapp
        Me.base = thebase
        Me.WebBrowser1.Url = New Uri(app.base & "login/?agent=outlook")
    End Sub

    ''' <summary>
    ''' Returns True when the key was handled here and False otherwise; keys are only handled while
    ''' the browser has focus. Backspace is re-sent as Shift+Backspace followed by a Break
    ''' keystroke, and Tab is passed to the page script.
    ''' </summary>
    Public Function CaptureSpecialKey(ByRef p As KBDLLHOOKSTRUCT, ByVal shiftPressed As Boolean) As Boolean
        If Me.WebBrowser1.Focused Then
            If p.vkCode = Keys.Back Then
                System.Windows.Forms.SendKeys.Send("+{BS}")
                System.Windows.Forms.SendKeys.Send("{BREAK}")
                Return True
            ElseIf p.vkCode = Keys.Tab Then
                handleTabKey(shiftPressed)
                Return True
            Else
                Return False
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Last object passed to selectObject while the main page was shown, including Nothing or item
    ''' types that were then skipped.
    ''' </summary>
    Private currentSelection As Object = Nothing
    Private searchType As String = ""

    Private Sub MainControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.WebBrowser1.Url = New Uri(app.base & "login/?agent=outlook")
        ' Exposing this control lets page script call its public methods, such as
        ' Callback_StoreLogin.
        Me.WebBrowser1.ObjectForScripting = Me
    End Sub

    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        ' IsPageLogin is the negation of IsPageMain, so exactly one branch runs, and both end by
        ' making the browser visible.
        If IsPageLogin() Then FillLogin()
        If IsPageMain() Then Me.Callback_SetBrowserVisible()
    End Sub

    Public Function IsPageLogin() As Boolean
        Return Not IsPageMain()
    End Function

    Public Sub Callback_StoreLogin(ByVal userEmail As String, ByVal userToken As String)
        MySettings.Default.userEmail = userEmail
        MySettings.Default.userToken = userToken
        MySettings.Default.Save()
    End Sub

    Public Sub Callback_SetBrowserVisible()
        Me.WebBrowser1.Visible = True
    End Sub

    Private Sub FillLogin()
        ' After Callback_ClearLoginData the stored token is empty, so the page gets no prefill but
        ' is still shown.
        If MySettings.Default.userToken <> "" Then
            Me.WebBrowser1.Document.InvokeScript("outlook_fill_login", New String() {MySettings.Default.userEmail, MySettings.Default.userToken})
        End If
        Me.Callback_SetBrowserVisible()
    End Sub

    Public Function IsPageMain() As Boolean
        ' The main page is recognised only by an element with id outlook_main_account.
        Return Me.WebBrowser1.Document.GetElementById("outlook_main_account") IsNot Nothing
    End Function


    Public Sub Callback_ClearLoginData()
        Me.Callback_StoreLogin("", "")
    End Sub

    Public Sub Callback_ReplyToEmail(ByVal from_name As String, ByVal from_address As String, _
     ByVal subject_stripped As String, ByVal content As String)
        Dim newMessage As Outlook.MailItem = Me.app.Application.CreateItem(Outlook.OlItemType.olMailItem)
        newMessage.Subject = "Re: " + subject_stripped
        Dim recipient As Outlook.Recipient
        ' If the content is blank, the body is left as Outlook created it and no quoted block is
        ' added.
        If content.Trim() <> "" Then
            Dim body As String
            body = ""
            body += vbCrLf
            body += vbCrLf
            body += vbCrLf
            body += "-----Original Message-----" & vbCrLf
            If from_name <> "" Then
                ' With name "Ann" and address "a@x" this writes "From: Ann (a@x)".
                body += "From: " & from_name & " (" & from_address & ")" & vbCrLf
            Else
                body += "From: " & from_address & vbCrLf
            End If
            body += vbCrLf
            body += content
            newMessage.Body = body
        End If

        recipient = newMessage.Recipients.Add(from_address)
        recipient.Resolve()
        ' Passing True shows the new message modally.
        newMessage.Display(True)
    End Sub

    Public Sub handleTabKey(ByVal shiftPressed As Boolean)
        ' Because IsPageLogin is the negation of IsPageMain, this condition holds for any loaded
        ' document.
        If IsPageMain() Or IsPageLogin() Then
            If shiftPressed Then
                Me.WebBrowser1.Document.InvokeScript("outlook_shift_tab_press", New String() {""})
            Else
                Me.WebBrowser1.Document.InvokeScript("outlook_tab_press", New String() {""})
            End If
        End If

    End Sub
    Public Sub selectObject(ByVal obj As Object)

        If Me.IsPageMain() Then
            currentSelection = obj
            ' Nothing clears the page's selection by sending an empty string.
            If obj Is Nothing Then
                Me.WebBrowser1.Document.InvokeScript("outlook_mail_selected", New String() {""})
                Return
            End If

            Dim theMeetingItem As Outlook.MeetingItem = TryCast(obj, Outlook.MeetingItem)
            Dim theMailItem As Outlook.MailItem = TryCast(obj, Outlook.MailItem)
            Dim recipients As Outlook.Recipients
            Dim reply_recipients As Outlook.Recipients
            Dim email_owner As String
            If theMeetingItem IsNot Nothing Then
                reply_recipients = theMeetingItem.ReplyRecipients
                recipients = theMeetingItem.Recipients
                email_owner = theMeetingItem.SenderEmailAddress
            ElseIf theMailItem IsNot Nothing Then
                reply_recipients = theMailItem.ReplyRecipients
                recipients = theMailItem.Recipients
                email_owner = theMailItem.SenderEmailAddress
            Else
                ' Items that are neither meetings nor mail return without telling the page,
                ' leaving its previous selection in place.
                Return
            End If

            '' things to send to the web version
            Dim string_of_people As String = ""

            ' Addresses are joined in a fixed order: reply-to, sender, To, CC, then BCC, each
            ' followed by ";" and with no duplicates removed.
            For Each recp As Outlook.Recipient In reply_recipients
                string_of_people &= recp.Address & ";"
            Next

            string_of_people &= email_owner & ";"

            For Each recp As Outlook.Recipient In recipients
                If recp.Type = Outlook.OlMailRecipientType.olTo Then
                    string_of_people &= recp.Address & ";"
                End If
            Next
            For Each recp As Outlook.Recipient In recipients
                If recp.Type = Outlook.OlMailRecipientType.olCC Then
                    string_of_people &= recp.Address & ";"
                End If
            Next
            For Each recp As Outlook.Recipient In recipients
                If recp.Type = Outlook.OlMailRecipientType.olBCC Then
                    string_of_people &= recp.Address & ";"
                End If
            Next
            ' Trim strips semicolons at both ends, so reply-to "a@x", sender "b@x" and To "c@x"
            ' give "a@x;b@x;c@x".
            string_of_people = string_of_people.Trim(";"c)
            Me.WebBrowser1.Document.InvokeScript("outlook_mail_selected", New String() {string_of_people})
        End If

    End Sub


    Private Sub MainControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The browser stays 10 pixels narrower than the control and matches its full height.
        Me.WebBrowser1.Size = New Size(Me.Width - 10, Me.Height)


    End Sub

End Class
