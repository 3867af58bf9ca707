''' <summary>
''' Plays the calling program of the OnlineSzamlaUI library. The first argument picks the window:
''' "viewer [dictionary file]", "query", or "genxml [document number]" (the default).
''' </summary>
Module Program
    <STAThread>
    Sub Main(ByVal args As String())
        OnlineSzamla.Utils.Initparams()
        OnlineSzamla.Utils.initUSer()
        Application.EnableVisualStyles()

        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Select Case If(args.Length > 0, args(0), "genxml")
            Case "viewer"
                OnlineSzamla.UIUtils.ShowViewer(If(args.Length > 1, args(1), ""))
                Application.Run(Application.OpenForms(0))
            Case "query"
                Dim query As New OnlineSzamlaUI.frmQueryParams
                If query.ShowDialog() = DialogResult.OK Then
                    For Each p As OnlineSzamla.Param In query.RetParams
                        Console.WriteLine(p.XMLname & " = " & Convert.ToString(p.Value))
                    Next
                End If
            Case Else
                ' The data folder is the program's own: the sample invoice and OnlineSzamla.config are there.
                Dim genxml As New OnlineSzamlaUI.frmGenXML(If(args.Length > 1, args(1), "SZ-2026-0001"), folder)
                genxml.invoiceDefsPath = IO.Path.Combine(folder, "InvoiceDefs") & IO.Path.DirectorySeparatorChar
                Application.Run(genxml)
        End Select
    End Sub
End Module
