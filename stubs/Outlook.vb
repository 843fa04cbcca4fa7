' Stand-in for Outlook's object model (its interop assembly, which no registry serves): only the
' members that the add-in calls. With Outlook on Windows the real interop assembly takes its place.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Enum OlMailRecipientType
        olTo = 1
        olCC = 2
        olBCC = 3
    End Enum

    Public Class Application
        Private ReadOnly explorer As New Explorer

        Public Function CreateItem(ByVal ItemType As OlItemType) As Object
            Return New MailItem
        End Function

        Public Function ActiveExplorer() As Explorer
            Return explorer
        End Function
    End Class

    Public Class Explorer
        Public Event SelectionChange()

        ' Outlook numbers the selected items from 1, as Collection does.
        Public ReadOnly Property Selection As New Collection
    End Class

    Public Class MeetingItem
        Public Property SenderEmailAddress As String = ""
        Public ReadOnly Property Recipients As New Recipients
        Public ReadOnly Property ReplyRecipients As New Recipients
    End Class

    Public Class MailItem
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property SenderEmailAddress As String = ""
        Public ReadOnly Property Recipients As New Recipients
        Public ReadOnly Property ReplyRecipients As New Recipients

        ' Stands in for Outlook's message window: writes the message to standard output.
        Public Sub Display(Optional ByVal Modal As Object = False)
            For Each recipient As Recipient In Recipients
                Console.WriteLine(recipient.Type.ToString().Substring(2) & ": " & recipient.Address)
            Next
            Console.WriteLine("Subject: " & Subject)
            Console.WriteLine()
            Console.WriteLine(Body)
        End Sub
    End Class

    Public Class Recipients
        Inherits System.Collections.ObjectModel.Collection(Of Recipient)

        Public Overloads Function Add(ByVal Name As String) As Recipient
            Dim recipient As New Recipient With {.Address = Name}
            Add(recipient)
            Return recipient
        End Function
    End Class

    Public Class Recipient
        Public Property Address As String
        Public Property Type As OlMailRecipientType = OlMailRecipientType.olTo

        ' Without an address book, an SMTP address resolves to itself.
        Public Function Resolve() As Boolean
            Return Address Like "*@*"
        End Function
    End Class

End Namespace
