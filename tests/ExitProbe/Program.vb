''' <summary>
''' Test helper run as its own process: it quits the program the way the main window's "&amp;Exit"
''' item does. Exit code 3 means the program went on after Exit.
''' </summary>
Module Program
    Sub Main()
        Dim oMdi As New ReportViewer.MdiFrm
        oMdi.OnExitClick(oMdi, EventArgs.Empty)
        Environment.Exit(3)
    End Sub
End Module
