Imports System.IO
Imports CEasyNETLib

' DBEngine on the OLE DB stand-in and the store database (DSN easynet).
Public Class LibraryTests
    ''' <summary>An engine in a fresh folder, set to the store's ODBC data source.</summary>
    Private Function Engine(Optional ByVal level As Short = 0) As DBEngine
        NewWorkFolder(False)
        Dim db As New DBEngine()
        db.DBKind = 4
        db.DBOleProvider = "MSDASQL"
        db.DBOleConnection = "DSN=easynet"
        db.DBLogLevel = level
        Return db
    End Function

    ' Settings written with the log elements are read back whole by a new engine.
    <Fact>
    Sub SettingsRoundTrip()
        Dim db As DBEngine = Engine(3)
        db.DBServer = "srv"
        db.DBUser = "clerk"
        db.DBPassword = "p'w<&>"
        db.DBDefault = "shop"
        db.DBMDBPath = "/data"
        db.DBInitSQL1 = "Set a=1"
        db.DBInitSQL3 = "Set c=3"
        db.DBLogOutputFile = "my.log"
        Assert.True(db.WriteConnectionData(False))

        Dim again As New DBEngine()
        Assert.Equal(4S, again.DBKind)
        Assert.Equal({"srv", "clerk", "p'w<&>", "shop", "/data", "MSDASQL", "DSN=easynet", "Set a=1", "", "Set c=3", "my.log"},
                     {again.DBServer, again.DBUser, again.DBPassword, again.DBDefault, again.DBMDBPath, again.DBOleProvider, again.DBOleConnection, again.DBInitSQL1, again.DBInitSQL2, again.DBInitSQL3, again.DBLogOutputFile})
        Assert.Equal(3S, again.DBLogLevel)
    End Sub

    ' Without a file, and from a file written without the log elements, reading with the log
    ' settings falls back to the defaults; reading the connection part alone still works.
    <Fact>
    Sub SettingsFallBackToDefaults()
        Dim db As DBEngine = Engine(2)
        Assert.Equal({"1", "NetDEMO.mdb", "Microsoft.Jet.OLEDB.4.0"}, {New DBEngine().DBKind.ToString(), New DBEngine().DBServer, New DBEngine().DBOleProvider})
        Assert.True(db.WriteConnectionData())
        db.ResetConnectionData(True)
        Assert.Equal("DSN=easynet", db.DBOleConnection)
        db.ResetConnectionData(False)
        Assert.Equal({"1", "Microsoft.Jet.OLEDB.4.0", "", "0", "DBOutput.log"}, {db.DBKind.ToString(), db.DBOleProvider, db.DBOleConnection, db.DBLogLevel.ToString(), db.DBLogOutputFile})
    End Sub

    ' Connect, kind, cut off; ids out of range and a second cut-off.
    <Fact>
    Sub ConnectAndCutoff()
        Dim db As DBEngine = Engine()
        Dim id As Short = db.Connect()
        Assert.Equal(1S, id)
        Assert.Equal(4S, db.GetDBMSKind(id))
        Assert.Equal(99S, db.GetDBMSKind(0))
        Assert.Equal(99S, db.GetDBMSKind(6))
        Assert.True(db.Cutoff(id))
        Assert.True(db.Cutoff(id))
        Assert.False(db.Cutoff(6))
        Assert.Equal("IDの指定に誤りがあります。", db.GetErrorString())
    End Sub

    ' Five connections at most; a freed slot is used again.
    <Fact>
    Sub FiveConnectionsAtMost()
        Dim db As DBEngine = Engine()
        For i As Short = 1 To 5
            Assert.Equal(i, db.Connect())
        Next
        Assert.Equal(0S, db.Connect())
        Assert.Equal("これ以上の同時接続は行えません。", db.GetErrorString())
        db.Cutoff(3)
        Assert.Equal(3S, db.Connect())
        For i As Short = 1 To 5
            db.Cutoff(i)
        Next
    End Sub

    ' A failed connection reports the driver's error, and the slot stays free.
    <Fact>
    Sub FailedConnectTellsTheError()
        Dim db As DBEngine = Engine()
        db.DBOleConnection = "DSN=nosuchsource"
        Assert.Equal(0S, db.Connect())
        Assert.StartsWith("接続=失敗:[", db.GetErrorString())
        Assert.Contains("IM002", db.GetErrorString())
        db.DBOleConnection = "DSN=easynet"
        Assert.Equal(1S, db.Connect())
    End Sub

    ' Statements, a result read field by field, NULLs, and the count.
    <Fact>
    Sub ExecuteAndReadResults()
        Dim db As DBEngine = Engine()
        Dim id As Short = db.Connect()
        Assert.True(db.ExecuteSQL(id, "Create Temp Table T (Code varchar(5), Qty integer, Rate numeric(5,2), Day date)"))
        Assert.True(db.ExecuteSQL(id, "Insert Into T Values('A', 3, 8.5, '2026/3/7'), ('B', NULL, NULL, NULL)"))
        Assert.Equal(2L, db.CountRecord(id, "T"))
        Assert.Equal(1L, db.CountRecord(id, "T", "Qty Is Null"))

        Dim r As Short = db.ResultSQL(id, "Select Code, Qty, Rate, Day From T Order by Code")
        Assert.True(db.MoveNext(r))
        Assert.Equal("A", db.GetValueText(r, 0))
        Assert.Equal(3L, db.GetValueInt64(r, 1))
        Assert.Equal(8.5, db.GetValueDouble(r, 2))
        Assert.Equal(#3/7/2026#, db.GetValueDate(r, 3))
        Assert.False(db.IsNull(r, 1))
        Assert.True(db.MoveNext(r))
        Dim err As Boolean
        Assert.True(db.IsNull(r, 1))
        Assert.Equal(0L, db.GetValueInt64(r, 1, err))
        Assert.True(err)
        Assert.Equal(#1/1/1900#, db.GetValueDate(r, 3, err))
        Assert.True(err)
        ' GetString does not convert: an integer column read as text fails too.
        Assert.Equal("", db.GetValueText(r, 1, err))
        Assert.True(err)
        Assert.False(db.MoveNext(r))
        db.ResultClose(r)
        Assert.False(db.MoveNext(r))
        Assert.Equal("指定の結果セットIDは現在､開かれていません。", db.GetErrorString())
    End Sub

    ' A bad statement or a failed count reports the database's error; the failed count's
    ' result id is free again.
    <Fact>
    Sub FailedStatementsTellTheError()
        Dim db As DBEngine = Engine()
        Dim id As Short = db.Connect()
        Assert.False(db.ExecuteSQL(id, "Insert Into NoSuchTable Values(1)"))
        Assert.StartsWith("実行=失敗:[", db.GetErrorString())
        Assert.Contains("42P01", db.GetErrorString())
        Assert.Equal(-1L, db.CountRecord(id, "NoSuchTable"))
        Assert.Equal(1S, db.ResultSQL(id, "Select 1"))
        Assert.False(db.ExecuteSQL(2, "Select 1"))
        Assert.Equal("指定の接続IDは現在､接続されていません。", db.GetErrorString())
    End Sub

    ' Ten open results at most; closing one frees its id.
    <Fact>
    Sub TenResultsAtMost()
        Dim db As DBEngine = Engine()
        Dim id As Short = db.Connect()
        For i As Short = 1 To 10
            Assert.Equal(i, db.ResultSQL(id, "Select " & i))
        Next
        Assert.Equal(0S, db.ResultSQL(id, "Select 11"))
        Assert.Equal("これ以上同時に結果セットを取得することはできません。", db.GetErrorString())
        db.ResultClose(4)
        Assert.Equal(4S, db.ResultSQL(id, "Select 4"))
        Assert.True(db.MoveNext(4))
        Assert.Equal(4L, db.GetValueInt64(4, 0))
    End Sub

    ' A rolled-back insert leaves no row, a committed one stays; no transaction, no commit. A
    ' cut-off ends its connection's transaction, and the next connection in that slot starts its own.
    <Fact>
    Sub Transactions()
        Dim db As DBEngine = Engine()
        Dim id As Short = db.Connect()
        db.ExecuteSQL(id, "Create Temp Table T (Code varchar(5))")
        Assert.True(db.BeginTran(id))
        db.ExecuteSQL(id, "Insert Into T Values('A')")
        Assert.Equal(1L, db.CountRecord(id, "T"))
        Assert.True(db.RollbackTran(id))
        Assert.Equal(0L, db.CountRecord(id, "T"))
        Assert.True(db.BeginTran(id))
        db.ExecuteSQL(id, "Insert Into T Values('B')")
        Assert.True(db.CommitTran(id))
        Assert.Equal(1L, db.CountRecord(id, "T"))
        Assert.False(db.CommitTran(id))
        Assert.Equal("指定のトランザクションは現在､開始されていません。", db.GetErrorString())
        Assert.True(db.BeginTran(id))
        db.Cutoff(id)
        id = db.Connect()
        Assert.True(db.BeginTran(id))
        Assert.True(db.ExecuteSQL(id, "Create Temp Table T (Code varchar(5))"))
        Assert.True(db.RollbackTran(id))
        Assert.Equal(-1L, db.CountRecord(id, "T"))
    End Sub

    ' Literals: quotes doubled, dates quoted by form for this kind, numbers as they are.
    <Fact>
    Sub SqlLiterals()
        Dim db As DBEngine = Engine()
        Dim id As Short = db.Connect()
        Assert.Equal("'it''s ''ok'''", db.CvFld(id, "it's 'ok'"))
        Assert.Equal("'plain'", db.CvFld(id, "plain"))
        Dim d As Date = #3/7/2026 1:05:09 PM#
        Assert.Equal({"'2026/03/07'", "'13:05:09'", "'2026/03/07 13:05:09'"}, {db.CvFld(id, d, 1), db.CvFld(id, d, 2), db.CvFld(id, d)})
        Assert.Equal("-42", db.CvFld(id, -42L))
        Assert.Equal("8.5", db.CvFld(id, 8.5))
        ' The literal goes back into SQL as the same value.
        Dim r As Short = db.ResultSQL(id, "Select " & db.CvFld(id, "it's") & ", Cast(" & db.CvFld(id, d) & " As timestamp)")
        db.MoveNext(r)
        Assert.Equal("it's", db.GetValueText(r, 0))
        Assert.Equal(d, db.GetValueDate(r, 1))
    End Sub

    ' The log holds the lines its level allows: 1 errors, 2 also SQL, 3 also successes; 0 none.
    <Fact>
    Sub LogByLevel()
        Dim logs As New List(Of String)
        For level As Short = 0 To 3
            Dim db As DBEngine = Engine(level)
            db.DBLogOutputFile = "level.log"
            Dim id As Short = db.Connect()
            db.ExecuteSQL(id, "Select 1")
            db.ExecuteSQL(id, "Select * From NoSuchTable")
            logs.Add(If(File.Exists("level.log"), File.ReadAllText("level.log"), ""))
        Next
        Assert.Equal("", logs(0))
        Assert.Contains("42P01", logs(1))
        Assert.DoesNotContain("Select 1", logs(1))
        Assert.Contains("SQL:[Select 1]", logs(2))
        Assert.DoesNotContain(":[1]", logs(2))
        Assert.Contains(":[1]", logs(3))
        Assert.Equal(1, logs(1).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Length)
    End Sub
End Class
