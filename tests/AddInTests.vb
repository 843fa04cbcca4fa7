Imports Outlook = Microsoft.Office.Interop.Outlook

' Each test starts the add-in as Outlook does, and works on the pane that Startup created.
Public Class AddInTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets a fresh add-in and pane.
    ''' </summary>
    Private ReadOnly addIn As New Noted_2007.ThisAddIn(New Outlook.Application)
    Private ReadOnly main As Noted_2007.MainControl

    Public Sub New()
        addIn.OnStartup()
        main = addIn.CustomTaskPanes(0).Control
    End Sub

    <Fact>
    Public Sub StartupAddsOneVisiblePaneNamedNoted()
        Dim pane = Assert.Single(addIn.CustomTaskPanes)
        Assert.True(pane.Visible)
        Assert.Equal("Noted", pane.Title)
        Assert.IsType(Of Noted_2007.MainControl)(pane.Control)
    End Sub

    ''' <summary>
    ''' The stub MailItem.Display prints the message to standard output, so the reply is captured
    ''' there. Console.Out is restored in Finally so a throwing call cannot leave later tests
    ''' writing into this buffer.
    ''' </summary>
    Private Function Reply(ByVal name As String, ByVal content As String) As String
        Dim printed As New IO.StringWriter, standardOutput = Console.Out
        Console.SetOut(printed)
        Try
            main.Callback_ReplyToEmail(name, "ann@example.com", "Plans", content)
        Finally
            Console.SetOut(standardOutput)
        End Try
        Return printed.ToString()
    End Function

    <Fact>
    Public Sub ReplyGoesToTheSenderQuotingTheContent()
        Dim nl = Environment.NewLine
        ' Display lines end with Environment.NewLine while the body uses vbCrLf. The recipient
        ' type shows as "To" because Display drops the "ol" prefix of olTo.
        Assert.Equal("To: ann@example.com" & nl & "Subject: Re: Plans" & nl & nl &
                     vbCrLf & vbCrLf & vbCrLf & "-----Original Message-----" & vbCrLf &
                     "From: Ann (ann@example.com)" & vbCrLf & vbCrLf & "See you" & nl, Reply("Ann", "See you"))
    End Sub

    <Fact>
    Public Sub ReplyWithoutNameOrContent()
        ' With an empty name, the From line shows the bare address without parentheses.
        Assert.Contains(vbCrLf & "From: ann@example.com" & vbCrLf, Reply("", "See you"))
        ' Whitespace-only content yields an empty body, so the output ends with the subject line,
        ' the blank line and an empty body line.
        Assert.EndsWith("Subject: Re: Plans" & Environment.NewLine & Environment.NewLine & Environment.NewLine, Reply("Ann", " " & vbTab))
        Assert.Throws(Of NullReferenceException)(Sub() main.Callback_ReplyToEmail("Ann", "ann@example.com", "Plans", Nothing))
    End Sub

    <Fact>
    Public Sub KeysActOnlyWhileTheBrowserIsFocused()
        Dim backspace As New Noted_2007.KBDLLHOOKSTRUCT With {.vkCode = 8}
        Dim letter As New Noted_2007.KBDLLHOOKSTRUCT With {.vkCode = 65}
        Assert.False(main.CaptureSpecialKey(backspace, False))
        Using window As New Form
            window.Controls.Add(main)
            window.Show()
            main.WebBrowser1.Focus()
            Assert.True(main.WebBrowser1.Focused)
            Assert.True(main.CaptureSpecialKey(backspace, False))
            Assert.False(main.CaptureSpecialKey(letter, False))
        End Using
    End Sub

    <Fact>
    Public Sub BrowserFillsThePaneLessARightMargin()
        main.Size = New Drawing.Size(300, 400)
        Assert.Equal(New Drawing.Size(290, 400), main.WebBrowser1.Size)
    End Sub

    <Fact>
    Public Sub LoginIsKeptUntilCleared()
        main.Callback_StoreLogin("ann@example.com", "token")
        ' Reload rereads the stored settings, so these asserts prove the login was saved and not
        ' only set in memory.
        Noted_2007.MySettings.Default.Reload()
        Assert.Equal("ann@example.com", Noted_2007.MySettings.Default.userEmail)
        Assert.Equal("token", Noted_2007.MySettings.Default.userToken)
        main.Callback_ClearLoginData()
        Noted_2007.MySettings.Default.Reload()
        ' Concatenating them equals "" only if both are empty or Nothing.
        Assert.Equal("", Noted_2007.MySettings.Default.userEmail & Noted_2007.MySettings.Default.userToken)
    End Sub

End Class
