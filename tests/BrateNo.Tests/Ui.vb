Imports System.Globalization
Imports System.Reflection

' WinForms controls are kept on one thread at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shared steps of the tests: a shown form, and the protected On… methods that a person's input
''' reaches.
''' </summary>
Friend Module Ui
    ''' <summary>
    ''' Shows the controls on a new form, with dates read as month/day/year.
    ''' </summary>
    Friend Function ShowOnForm(ParamArray controls As Control()) As Form
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Dim form As New Form
        form.Controls.AddRange(controls)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Friend Sub Raise(target As Object, method As String, args As Object)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {args})
    End Sub
End Module
