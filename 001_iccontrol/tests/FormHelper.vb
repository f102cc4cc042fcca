Imports System.Reflection

''' <summary>Opens Form1 as the program does and reaches its controls by Name.</summary>
Module FormHelper
    ''' <summary>Writes Start into inc_sys.ini beside the program, then shows Form1 (its Load runs).</summary>
    Function OpenForm(start As String) As Form1
        IO.File.WriteAllText(IO.Path.Combine(Application.StartupPath, "inc_sys.ini"),
            "[sys]" & vbLf & "Limit=6500" & vbLf & "Log=0" & vbLf & "Start=" & start & vbLf & "ecrpass=0000" & vbLf)
        Dim form As New Form1()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Function Rst(form As Form1) As RstPairingClass
        Return CType(GetType(Form1).GetProperty("rstclass", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), RstPairingClass)
    End Function

    ''' <summary>Steps behind the licence: the test's own call sets the class's own key, then starts again.</summary>
    Sub Unlock(form As Form1)
        Dim rstclass As RstPairingClass = Rst(form)
        rstclass.DllKey = rstclass.Kkkkkk
        rstclass.Start()
    End Sub
End Module
