' Helpers: driving the Windows Forms screens under Xvfb as a user would, a working folder like the
' program's own, and plain ODBC reads of the store and center databases.
Imports System.Data.Odbc
Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Ui
    Private ReadOnly claimed As New List(Of Form)
    Private depth As Integer

    ''' <summary>
    ''' Runs action; the first modal dialog it opens is handed to answer, which reads it and clicks a
    ''' button. Any other dialog that opens meanwhile is closed and fails the call, so no test hangs.
    ''' Returns whether a dialog opened.
    ''' </summary>
    Function AnswerDialog(ByVal action As Action, ByVal answer As Action(Of Form)) As Boolean
        depth += 1
        Dim myDepth As Integer = depth
        Dim mine As Form = Nothing, failure As Exception = Nothing
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   If depth <> myDepth Then Return
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If f.Modal AndAlso f.Visible AndAlso Not claimed.Contains(f) Then
                                           claimed.Add(f)
                                           If mine Is Nothing Then
                                               mine = f
                                               Try
                                                   answer(f)
                                               Catch ex As Exception
                                                   failure = ex
                                                   f.Close()
                                               End Try
                                           Else
                                               failure = New Exception("unexpected dialog: " & f.Text & " " & MessageText(f))
                                               f.Close()
                                           End If
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
            depth -= 1
        End Try
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Return mine IsNot Nothing
    End Function

    ''' <summary>The text of a MessageBox form (Mono draws it itself and keeps it in a field).</summary>
    Function MessageText(ByVal box As Form) As String
        Dim field = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(field Is Nothing, "", CStr(field.GetValue(box)))
    End Function

    ''' <summary>Clicks the dialog's button with the given caption.</summary>
    Sub Click(ByVal dialog As Form, ByVal caption As String)
        For Each c As Control In dialog.Controls
            If TypeOf c Is Button AndAlso c.Text = caption Then CType(c, Button).PerformClick() : Return
        Next
        Throw New InvalidOperationException("no button " & caption)
    End Sub

    Sub Pump(Optional ByVal times As Integer = 5)
        For i As Integer = 1 To times
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>Pumps messages until done() holds, for at most the given seconds.</summary>
    Function WaitFor(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 20) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do Until done()
            If Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>A private field of an object (the sales screen keeps its sale in private fields).</summary>
    Function Field(ByVal o As Object, ByVal name As String) As Object
        Return o.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(o)
    End Function

    ''' <summary>
    ''' Makes a new, empty working folder the current one, as the program's folder is when it runs;
    ''' with settings, the shipped DBConect.xml is copied into it.
    ''' </summary>
    Function NewWorkFolder(Optional ByVal settings As Boolean = True) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "easynet-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        If settings Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DBConect.xml"), Path.Combine(dir, "DBConect.xml"))
        Environment.CurrentDirectory = dir
        Return dir
    End Function

    ''' <summary>Runs SQL on an ODBC data source (easynet: store, demo01: center) and returns the first value.</summary>
    Function Sql(ByVal dsn As String, ByVal text As String) As Object
        Using con As New OdbcConnection("DSN=" & dsn & ";UID=" & If(dsn = "demo01", "BRIVOVO", "postgres"))
            con.Open()
            Using cmd As New OdbcCommand(text, con)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Module
