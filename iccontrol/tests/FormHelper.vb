Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens Form1 as the program does (inc_sys.ini beside it, then Show runs its Load) and reaches
''' its controls by Name. Closing the form stops its socket server.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Protected ReadOnly form As Form1

    Protected Sub New(Optional start As String = "0")
        IO.File.WriteAllText(IO.Path.Combine(Application.StartupPath, "inc_sys.ini"),
            "[sys]" & vbLf & "Limit=6500" & vbLf & "Log=0" & vbLf & "Start=" & start & vbLf & "ecrpass=0000" & vbLf)
        form = New Form1()
        form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not form.IsDisposed Then form.Close()
    End Sub

    Protected Function Find(Of T As Control)(name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Protected Sub Click(name As String)
        Find(Of Button)(name).PerformClick()
        Application.DoEvents()
    End Sub

    Protected Sub SetText(name As String, text As String)
        Find(Of Control)(name).Text = text
    End Sub

    Protected Function Text(name As String) As String
        Return Find(Of Control)(name).Text
    End Function

    Protected Function Messages() As String()
        Return Find(Of ListBox)("listBox1").Items.Cast(Of Object)().Select(Function(m) m.ToString()).ToArray()
    End Function

    Protected Function Rst() As RstPairingClass
        Return CType(GetType(Form1).GetProperty("rstclass", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), RstPairingClass)
    End Function

    ''' <summary>Steps behind the licence: the test's own call sets the class's own key, then starts again.</summary>
    Protected Sub Unlock()
        Dim rstclass As RstPairingClass = Rst()
        rstclass.DllKey = rstclass.Kkkkkk
        rstclass.Start()
    End Sub

    ''' <summary>Behind the licence, pairs the first listed device with the pairing button.</summary>
    Protected Sub Pair()
        Unlock()
        Click("button1")
    End Sub

    ''' <summary>Raises a protected On... event method of a control, as a key or mouse would.</summary>
    Protected Shared Sub Raise(target As Control, method As String, args As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {args.GetType()}, Nothing).Invoke(target, New Object() {args})
    End Sub
End Class
