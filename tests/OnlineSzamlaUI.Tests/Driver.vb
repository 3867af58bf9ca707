<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the library's forms as a user at the screen would: handlers invoked, message boxes read
''' and closed, file dialogs answered, other dialogs handed to the test.
''' </summary>
Module Driver
    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>The folder of the tests, where the example's sample invoice and settings lie.</summary>
    Public ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar

    ''' <summary>
    ''' Runs the action. Each message box it shows is read and closed, each file dialog gets the next
    ''' of the file names and OK, and any other dialog is handed to answer. Returns the boxes' texts.
    ''' </summary>
    Function Drive(ByVal action As Action, Optional ByVal files As String() = Nothing, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Dim shown As New List(Of String)
        Dim names As New Queue(Of String)(If(files, New String() {}))
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                        Select Case dialog.GetType().Name
                            Case "MessageBoxForm"
                                shown.Add(CStr([Get](dialog, "msgbox_text")))
                                dialog.Close()
                            Case "DialogForm"
                                Dim owner As Object = [Get](dialog, "owner")
                                CType(GetType(FileDialog).GetField("fileNameComboBox", Members).GetValue(owner), ComboBox).Text = names.Dequeue()
                                CType(GetType(FileDialog).GetField("openSaveButton", Members).GetValue(owner), Button).PerformClick()
                            Case Else
                                answer(dialog)
                        End Select
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return shown
    End Function

    ''' <summary>Calls a form's event handler as its control would.</summary>
    Sub Click(ByVal form As Object, ByVal handler As String)
        form.GetType().GetMethod(handler, Members).Invoke(form, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>Calls a form's non-public method.</summary>
    Sub [Call](ByVal form As Object, ByVal method As String, ParamArray args As Object())
        form.GetType().GetMethod(method, Members).Invoke(form, args)
    End Sub

    ''' <summary>A form's control or field, public or not.</summary>
    Function [Get](ByVal form As Object, ByVal name As String) As Object
        Dim p As PropertyInfo = form.GetType().GetProperty(name, Members)
        Return If(p IsNot Nothing, p.GetValue(form), form.GetType().GetField(name, Members).GetValue(form))
    End Function

    ''' <summary>A new empty folder for the files a test writes, with a trailing separator.</summary>
    Function NewFolder() As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "OnlineSzamlaUI.Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(path)
        Return path & IO.Path.DirectorySeparatorChar
    End Function
End Module

''' <summary>
''' Each test starts as the calling program does, and ends with its fonts and windows finalized
''' while no window draws: Mono's GDI+ is not safe against the finalizer thread freeing them.
''' </summary>
Public MustInherit Class FormTests
    Implements IDisposable

    Protected Sub New()
        OnlineSzamla.Utils.Initparams()
        OnlineSzamla.Utils.initUSer()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
End Class
