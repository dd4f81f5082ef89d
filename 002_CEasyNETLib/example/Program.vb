''' <summary>
''' A caller of the database library: settings, a connection, a table filled and read back, one
''' committed and one rolled-back transaction, and the error text of a bad statement.
''' </summary>
Module Program
    Sub Main()
        Dim db As New CEasyNETLib.DBEngine()
        ' Settings: an ODBC data source reached through the MSDASQL provider, and a level 2 log.
        db.DBKind = 4
        db.DBOleProvider = "MSDASQL"
        db.DBOleConnection = "DSN=easynet"
        db.DBLogLevel = 2
        db.DBLogOutputFile = "DBOutput.log"
        ' Passing False writes the log elements too, so the ResetConnectionData(False) below,
        ' which also reads them, gets level 2 and the log file back; the tests show such a reread
        ' falling back to level 0 and DBOutput.log when the file was written with the default
        ' argument.
        Console.WriteLine("settings written: " & db.WriteConnectionData(False))
        db.ResetConnectionData(False)
        Console.WriteLine("settings reread: " & db.DBOleConnection & ", log level " & db.DBLogLevel)

        ' Connect hands out slot ids 1 to 5 and reuses freed ones; 0 means no connection, with the
        ' reason in GetErrorString.
        Dim id As Short = db.Connect()
        If id = 0 Then
            Console.WriteLine("connect failed: " & db.GetErrorString())
            Return
        End If
        Console.WriteLine("connected: id " & id & ", kind " & db.GetDBMSKind(id))

        db.ExecuteSQL(id, "Drop Table If Exists ExampleItem")
        db.ExecuteSQL(id, "Create Table ExampleItem (Code varchar(10), Name varchar(40), Price integer, Rate numeric(5,2), Added date)")
        db.BeginTran(id)
        ' CvFld doubles quotes and wraps text, so "Tom's pen" becomes 'Tom''s pen'; form 1 gives
        ' the date alone ('2026/03/07'); 120 and 8.5 go in unquoted.
        db.ExecuteSQL(id, "Insert Into ExampleItem Values(" & db.CvFld(id, "A01") & "," & db.CvFld(id, "Tom's pen") & "," & db.CvFld(id, 120L) & "," & db.CvFld(id, 8.5) & "," & db.CvFld(id, #3/7/2026#, 1) & ")")
        db.ExecuteSQL(id, "Insert Into ExampleItem Values(" & db.CvFld(id, "A02") & ",NULL," & db.CvFld(id, 300L) & ",NULL,NULL)")
        Console.WriteLine("commit: " & db.CommitTran(id))
        db.BeginTran(id)
        ' Rolled back below, so CountRecord then reports 2.
        db.ExecuteSQL(id, "Insert Into ExampleItem Values('A03','rolled back',1,NULL,NULL)")
        Console.WriteLine("rollback: " & db.RollbackTran(id))
        Console.WriteLine("rows: " & db.CountRecord(id, "ExampleItem"))

        ' ResultSQL takes one of ten result ids, which only ResultClose frees; MoveNext is False
        ' once the rows run out.
        Dim r As Short = db.ResultSQL(id, "Select Code, Name, Price, Rate, Added From ExampleItem Order by Code")
        Do While db.MoveNext(r)
            Dim line As String = db.GetValueText(r, 0)
            If db.IsNull(r, 1) Then line &= " (no name)" Else line &= " " & db.GetValueText(r, 1)
            line &= " " & db.GetValueInt64(r, 2)
            ' A02 has NULL rate and date, so the test on column 3 keeps both readers off them;
            ' read anyway, they give a default (1900/01/01 for a date) and set the error flag.
            If Not db.IsNull(r, 3) Then line &= " " & db.GetValueDouble(r, 3) & "% " & db.GetValueDate(r, 4).ToString("yyyy/MM/dd")
            Console.WriteLine("row: " & line)
        Loop
        db.ResultClose(r)

        ' A failing statement returns False, and GetErrorString then starts with 実行=失敗:[ and
        ' carries the database's SQLSTATE.
        If Not db.ExecuteSQL(id, "Select * From NoSuchTable") Then
            Console.WriteLine("bad statement: " & db.GetErrorString())
        End If
        ' Cutoff also ends any open transaction on this connection.
        Console.WriteLine("cut off: " & db.Cutoff(id))
    End Sub
End Module
