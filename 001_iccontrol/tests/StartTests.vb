Public Class StartTests
    <Fact>
    Public Sub Start_ReportsLicenceRefusalAndShowsSampleLines()
        Using form As Form1 = OpenForm("0")
            Assert.Contains("DllKey Hatalı", Find(Of ListBox)(form, "listBox1").Items.Cast(Of String)())
            Assert.Empty(Find(Of ListBox)(form, "ListBox4").Items)
            Assert.Equal(2, Find(Of DataGridView)(form, "dataGridView1").Rows.Count)
        End Using
    End Sub
End Class
