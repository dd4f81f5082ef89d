' Helpers for driving the Windows Forms screens under Xvfb as a user would.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Ui
    ''' <summary>
    ''' Runs action; the first modal dialog it opens is handed to answer (which reads it and clicks a
    ''' button). Fails if no dialog opened.
    ''' </summary>
    Function AnswerDialog(ByVal action As Action, ByVal answer As Action(Of Form)) As Boolean
        Dim seen As Boolean = False
        Dim before As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If Not before.Contains(f) AndAlso f.Modal AndAlso f.Visible Then
                                           timer.Stop()
                                           seen = True
                                           answer(f)
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        action()
        timer.Stop()
        timer.Dispose()
        Return seen
    End Function

    ''' <summary>The text of a MessageBox form (Mono draws it itself, so it is kept in a field).</summary>
    Function MessageText(ByVal box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
    End Function

    ''' <summary>Clicks the dialog's button with the given caption.</summary>
    Sub Click(ByVal dialog As Form, ByVal caption As String)
        For Each c As Control In dialog.Controls
            If TypeOf c Is Button AndAlso c.Text = caption Then CType(c, Button).PerformClick() : Return
        Next
        Throw New InvalidOperationException("no button " & caption)
    End Sub

    Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub
End Module
