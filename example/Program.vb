' Creates a database in the folder given, stores a few rows, sets two columns of one through
' ? marks and prints the rows twice: through dataSet and through dataRead.
Module Program
    ''' <summary>
    ''' Running without an argument fails here, since args(0) is read without a check.
    ''' </summary>
    Sub Main(args As String())
        Dim folder = args(0)
        IO.Directory.CreateDirectory(folder)
        Dim db As New jpgUpdater.dbADO
        ' dbCreate returns "0" when it makes the file and an error text otherwise, such as
        ' "Database already exists." on a second run into the same folder.
        Console.WriteLine("dbCreate: " & db.dbCreate(folder, "example.mdb", ""))
        db.dbConnect(folder, "example.mdb", "")
        db.dataExecute("CREATE TABLE Passed ([index] INTEGER, QuestionFolio TEXT, QuestionImage TEXT)")
        For x = 1 To 3
            db.dataExecute("INSERT INTO Passed ([index], QuestionFolio) VALUES (" & x & ", 'folio " & x & "')")
        Next
        ' The values are split on "|" and bound to the ? marks by position, so row 2 gets
        ' QuestionFolio F-200 and QuestionImage page2.jpg.
        Console.WriteLine("update: " & db.dataExecute("UPDATE Passed SET QuestionFolio =?, QuestionImage = ? WHERE Passed.[index] = 2",
                                                      "QuestionFolio|QuestionImage", "F-200|page2.jpg"))
        For Each row As DataRow In db.dataSet("SELECT * FROM Passed", "Passed").Tables("Passed").Rows
            Console.WriteLine("dataSet: " & String.Join(", ", row.ItemArray))
        Next
        ' dataRead returns Nothing when the query fails, and Read would then throw.
        Dim reader = db.dataRead("SELECT * FROM Passed")
        While reader.Read()
            Console.WriteLine("dataRead: " & reader("index") & ", " & reader("QuestionFolio") & ", " & reader("QuestionImage"))
        End While
        reader.Close()
        Console.WriteLine("tableExists Passed: " & db.tableExists(folder, "example.mdb", "", "Passed"))
        Console.WriteLine("dbDisconnect: " & db.dbDisconnect())
    End Sub
End Module
