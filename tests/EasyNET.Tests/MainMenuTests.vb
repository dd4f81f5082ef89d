Public Class MainMenuTests
    ' Focusing a menu button shows its description; leaving restores the general text.
    <Fact>
    Sub FocusShowsDescriptionAndLeavingRestoresGeneralText()
        Using frm As New EasyNET.frmMain()
            frm.Show()
            Pump()
            frm.btnMenu3.Focus()
            Pump()
            Assert.StartsWith("ブラウザ機能を利用して", frm.lblNote.Text)
            ' Paint draws the caption of this button as the title (0 draws "DEMO").
            Assert.Equal(3, Field(frm, "focusMenuNumber"))
            frm.btnMenu5.Focus()
            Pump()
            Assert.StartsWith("センター側の指定位置より", frm.lblNote.Text)
            frm.btnMenu5.GetType().GetMethod("OnMouseLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm.btnMenu5, {EventArgs.Empty})
            Assert.Equal("左側のメニューより" & vbCrLf & "動作を選択してください。", frm.lblNote.Text)
            Assert.Equal(0, Field(frm, "focusMenuNumber"))
        End Using
    End Sub

    ' Buttons 2 to 6 answer with the book-only message, which the user closes with OK.
    <Fact>
    Sub BookOnlyButtonsAnswerWithTheMessage()
        Using frm As New EasyNET.frmMain()
            frm.Show()
            Pump()
            For Each btn As Button In {frm.btnMenu2, frm.btnMenu3, frm.btnMenu4, frm.btnMenu5, frm.btnMenu6}
                Dim text As String = Nothing
                Assert.True(AnswerDialog(AddressOf btn.PerformClick, Sub(box)
                                                                         text = box.Text & ":" & MessageText(box)
                                                                         Click(box, "OK")
                                                                     End Sub))
                Assert.Equal("利用できません:この機能は書籍版でしか利用できません。", text)
            Next
        End Using
    End Sub
End Class
