Module Module1
    Public logflag As String = ""

    ' Set by faturaform; read by Form1 for FaturaSatisGonder.
    Public faturaturu As RstPairingClass.FaturaTuru = RstPairingClass.FaturaTuru.KAGITFATURA
    Public faturano As String = ""
    Public fatturatcno As String = ""
    Public fatturavrgno As String = ""
    Public faturatarihi As Date = Today
    Public faturatamam As Integer = 0

    ''' <summary>
    ''' The value of key in [section] of an INI file, read from the file itself. "" when the file,
    ''' the section or the key is missing.
    ''' </summary>
    Public Function ReadINI(section As String, key As String, file As String) As String
        If Not IO.File.Exists(file) Then Return ""
        Dim current As String = ""
        For Each line As String In IO.File.ReadAllLines(file)
            line = line.Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                current = line.Substring(1, line.Length - 2).Trim()
            ElseIf String.Equals(current, section, StringComparison.OrdinalIgnoreCase) AndAlso line.Contains("=") Then
                Dim parts As String() = line.Split(New Char() {"="c}, 2)
                If String.Equals(parts(0).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return parts(1).Trim()
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Appends a dated line to error_log.txt beside the exe when logflag is "1". Logging never
    ''' throws to callers.
    ''' </summary>
    Public Sub ErrorLog(text As String)
        If logflag <> "1" Then Exit Sub
        Try
            IO.File.AppendAllText(Application.StartupPath + "\error_log.txt", Now.ToString() & ": " & text & Environment.NewLine)
        Catch
        End Try
    End Sub
End Module
