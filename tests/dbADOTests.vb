Imports jpgUpdater

Public Class dbADOTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own temporary folder and
    ''' dbADO.
    ''' </summary>
    Private ReadOnly folder As String = IO.Directory.CreateTempSubdirectory().FullName
    Private ReadOnly db As New dbADO

    ' A new database with a table Passed of three rows, connected.
    Private Sub Connected()
        db.dbCreate(folder, "t.mdb", "")
        db.dbConnect(folder, "t.mdb", "")
        db.dataExecute("CREATE TABLE Passed ([index] INTEGER, QuestionFolio TEXT, QuestionImage TEXT)")
        ' The tests below check against these rows: (1, a, a.jpg), (2, b, b.jpg), (3, c, c.jpg).
        db.dataExecute("INSERT INTO Passed VALUES (1, 'a', 'a.jpg'), (2, 'b', 'b.jpg'), (3, 'c', 'c.jpg')")
    End Sub

    <Fact>
    Public Sub dbCreateMakesFileOnceThenReturnsMessage()
        Assert.Equal("0", db.dbCreate(folder, "t.mdb", "pw"))
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "t.mdb")))
        Assert.Equal("Database already exists.", db.dbCreate(folder, "t.mdb", "pw"))
        ' The folder named here does not exist, so creation fails, and the failure comes back as
        ' text rather than as an exception.
        Assert.NotEqual("0", db.dbCreate(folder & "\none", "t.mdb", ""))
    End Sub

    <Fact>
    Public Sub dbConnectStateDisconnect()
        db.dbCreate(folder, "t.mdb", "")
        ' The file exists but no connection has been opened yet, so the state is False.
        Assert.False(db.dbState())
        Assert.True(db.dbConnect(folder, "t.mdb", ""))
        Assert.True(db.dbState())
        Assert.True(db.dbDisconnect())
        Assert.False(db.dbState())
        ' A failed connect is thrown, unlike statement errors, which come back as text.
        Assert.ThrowsAny(Of Exception)(Function() db.dbConnect(folder, "missing.mdb", ""))
    End Sub

    <Fact>
    Public Sub dataExecuteBindsValuesByPosition()
        Connected()
        ' The names are listed in reverse, yet x still lands in QuestionFolio at the first ? mark,
        ' so only position decides where a value goes.
        Assert.Equal("0", db.dataExecute("UPDATE Passed SET QuestionFolio =?, QuestionImage = ? WHERE Passed.[index] = 2",
                                         "QuestionImage|QuestionFolio", "x|y.jpg"))
        Dim row = db.dataSet("SELECT * FROM Passed WHERE [index] = 2", "Passed").Tables("Passed").Rows(0)
        Assert.Equal("x", CStr(row("QuestionFolio")))
        Assert.Equal("y.jpg", CStr(row("QuestionImage")))
    End Sub

    <Fact>
    Public Sub dataSetFillsNamedTable()
        Connected()
        ' The DataSet table takes its name from the second argument, Folios, not from the table in
        ' the SQL.
        Dim table = db.dataSet("SELECT QuestionFolio FROM Passed ORDER BY [index]", "Folios").Tables("Folios")
        Assert.Equal({"a", "b", "c"}, table.AsEnumerable().Select(Function(r) CStr(r(0))))
    End Sub

    <Fact>
    Public Sub dataReadReadsRows()
        Connected()
        Dim reader = db.dataRead("SELECT * FROM Passed WHERE [index] > 1 ORDER BY [index]")
        ' The filter leaves rows 2 and 3, so two reads succeed and the third returns False.
        Assert.True(reader.Read())
        Assert.Equal("b.jpg", CStr(reader("QuestionImage")))
        Assert.True(reader.Read())
        Assert.False(reader.Read())
        reader.Close()
    End Sub

    <Fact>
    Public Sub tableExistsOnlyAfterTableIsMade()
        db.dbCreate(folder, "t.mdb", "")
        ' tableExists opens the file from its own arguments, so it works before dbConnect.
        Assert.False(db.tableExists(folder, "t.mdb", "", "Passed"))
        db.dbConnect(folder, "t.mdb", "")
        db.dataExecute("CREATE TABLE Passed ([index] INTEGER)")
        Assert.True(db.tableExists(folder, "t.mdb", "", "Passed"))
    End Sub

    <Fact>
    Public Sub statementErrorsAreReturnedNotThrown()
        Connected()
        ' There are two ? marks but only one value, so the statement is not run and this message
        ' is returned.
        Assert.Equal("Parameter or Separator (|) missing",
                     db.dataExecute("UPDATE Passed SET QuestionFolio = ?, QuestionImage = ?", "a|b", "x"))
        Dim message = db.dataExecute("UPDATE Nowhere SET a = 1")
        Assert.NotEqual("0", message)
        Assert.Contains("Nowhere", message)
        ' A failing query makes dataRead return Nothing rather than throw.
        Assert.Null(db.dataRead("SELECT * FROM Nowhere"))
    End Sub
End Class
