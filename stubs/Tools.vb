' Stand-in for the VSTO add-in runtime (Microsoft.Office.Tools), which no registry serves: the host
' raises Startup and Shutdown through OnStartup and OnShutdown. On Windows the real VSTO takes its place.
Namespace Microsoft.Office.Tools

    Public MustInherit Class AddIn
        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler
        Public ReadOnly Property CustomTaskPanes As New CustomTaskPaneCollection

        Public Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Public Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class CustomTaskPaneCollection
        Inherits System.Collections.ObjectModel.Collection(Of CustomTaskPane)

        Public Overloads Function Add(ByVal control As System.Windows.Forms.UserControl, ByVal title As String) As CustomTaskPane
            Dim pane As New CustomTaskPane With {.Control = control, .Title = title}
            Add(pane)
            Return pane
        End Function
    End Class

    Public Class CustomTaskPane
        Public Property Control As System.Windows.Forms.UserControl
        Public Property Title As String
        Public Property Visible As Boolean
    End Class

End Namespace
