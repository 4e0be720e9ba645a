''' <summary>
''' Works the Setup wizard in this process as a person would, for the tests:
''' Driver.exe ANSWER USER PASSWORD [BUTTON]. Every message box is answered with ANSWER and its text
''' printed; after the import question the credentials are submitted, the open forms printed, and
''' BUTTON (Cancel on Setup, Finish on the success window) clicked. Lines: MESSAGE, FORMS, ALIVE.
''' </summary>
Module Driver

    Sub Main(ByVal args() As String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub() ClickButton(args(0), True)
        timer.Start()
        Dim form As New Setup()
        form.Show()
        If form.IsDisposed Then
            Console.WriteLine("FORMS:")
            Return
        End If
        form.Controls("tbxDomain").Text = "WOODGROVE"
        form.Controls("tbxUserName").Text = args(1)
        form.Controls("tbxPassword").Text = args(2)
        CType(form.Controls("btnSubmit"), Button).PerformClick()
        Dim strForms As String = "FORMS:"
        For Each f As Form In Application.OpenForms
            If f.Visible Then strForms &= " " & f.Name
        Next
        Console.WriteLine(strForms)
        If args.Length > 3 Then ClickButton(args(3), False)
        Console.WriteLine("ALIVE " & form.IsDisposed)
    End Sub

    Private Sub ClickButton(ByVal strText As String, ByVal bMessageBox As Boolean)
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso f.GetType().Name.Contains("MessageBox") = bMessageBox Then
                ' Mono's message box draws its text, which it keeps in a field of its own.
                If bMessageBox Then Console.WriteLine("MESSAGE: " & f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                For Each c As Control In f.Controls
                    If TypeOf c Is Button AndAlso c.Text = strText Then
                        CType(c, Button).PerformClick()
                        Return
                    End If
                Next
            End If
        Next
    End Sub

End Module
