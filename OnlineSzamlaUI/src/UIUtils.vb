Namespace Global.OnlineSzamla

    ''' <summary>
    ''' Opens the library's windows for the calling program.
    ''' </summary>
    Public Class UIUtils

        ''' <summary>
        ''' Opens the structure viewer; a given file is loaded into it as a dictionary.
        ''' </summary>
        Public Shared Sub ShowViewer(ByVal file As String)
            Dim viewer As New OnlineSzamlaUI.frmViewer
            viewer.Show()
            If Not String.IsNullOrEmpty(file) Then
                viewer.dictname = file
            End If
        End Sub

        ''' <summary>
        ''' Shows a file's content in a plain, read-only window.
        ''' </summary>
        Public Shared Sub FileViewer(ByVal file As String)
            Dim viewer As New Form With {.Text = file, .Width = 900, .Height = 700}
            viewer.Controls.Add(New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True, .Text = IO.File.ReadAllText(file)})
            viewer.Show()
        End Sub

        ''' <summary>
        ''' Edits the settings file that the given settings were read from: OK saves every change to
        ''' it, Cancel leaves it as it was.
        ''' </summary>
        Public Shared Function Settings(ByVal appSettings As AppSettings) As DialogResult
            Dim edited As AppSettings = New AppSettings().Load(appSettings.FilePath)
            Dim dialog As New Form With {.Text = "Beállítások - " & edited.FilePath, .Width = 600, .Height = 650}
            Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            Dim cancelButton As New Button With {.Text = "Mégsem", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
            dialog.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = edited})
            dialog.Controls.Add(okButton)
            dialog.Controls.Add(cancelButton)
            dialog.AcceptButton = okButton
            dialog.CancelButton = cancelButton

            Dim result As DialogResult = dialog.ShowDialog()
            If result = DialogResult.OK Then
                edited.Save()
            End If
            Return result
        End Function

        ''' <summary>
        ''' Edits the named settings file, or the program's own when the name is empty.
        ''' </summary>
        Public Shared Function Settings(ByVal configPath As String) As DialogResult
            Return Settings(New AppSettings().Load(configPath))
        End Function

    End Class

End Namespace
