' Does Outlook's part in loading the add-in: creates it, raises Startup, shows its task pane in a
' window, and raises Shutdown when the window closes.
Module Program

    Sub Main()
        Dim addIn As New Noted_2007.ThisAddIn(New Microsoft.Office.Interop.Outlook.Application)
        addIn.OnStartup()
        Dim pane = addIn.CustomTaskPanes(0)
        Dim window As New Form With {.Text = pane.Title, .ClientSize = pane.Control.Size}
        pane.Control.Dock = DockStyle.Fill
        window.Controls.Add(pane.Control)
        AddHandler window.FormClosed, Sub() addIn.OnShutdown()
        Application.Run(window)
    End Sub

End Module
