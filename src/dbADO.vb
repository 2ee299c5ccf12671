' Wraps an Access database reached through the Jet OLE DB provider. dbConnect must run first: it
' opens the shared myConnection, which dataSet, dataRead, dataExecute, dbState and dbDisconnect
' then use. tableExists and dbCreate open their own connections from the path, file name and
' password. Statement methods return "0" on success or an error message.
Imports System.Data.OleDb

Public Class dbADO
    Dim dserver, duid, dpwd, ddb As String
    Dim myConnection As New OleDbConnection
    Public Function dbConnect(ByVal path As String, ByVal mdb As String, ByVal pwd As String, Optional ByVal share As String = "") As Boolean
        Dim conString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & "\" & mdb & ";Persist Security Info=False;Jet OLEDB:Database Password=" & pwd

        ' Any extra text, such as a share mode setting, is appended as one more connection string
        ' option.
        If share <> "" Then
            conString = conString & ";" & share
        End If

        ' Replaces the shared connection, so every later query runs against this database.
        myConnection = New OleDbConnection(conString)
        myConnection.Open()
        If myConnection.State = ConnectionState.Open Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function dataSet(ByVal sSql As String, ByVal table As String) As DataSet
        Dim dataAdapter = New OleDbDataAdapter(sSql, myConnection)
        Dim dSet = New DataSet()
        ' Rows land in a DataTable named by the caller inside a new DataSet.
        dataAdapter.Fill(dSet, table)

        Return dSet
    End Function

    Public Function dataRead(ByVal sSql As String) As OleDbDataReader
        On Error Resume Next
        Dim dbAR As OleDbDataReader

        Dim myCommand = New OleDbCommand(sSql, myConnection)

        dbAR = myCommand.ExecuteReader

        ' A failed ExecuteReader is skipped by Resume Next, so the function returns Nothing and
        ' callers must check for it.
        If Err.Number = 0 Then
            dataRead = dbAR
        End If
    End Function

    Public Function dataExecute(ByVal sSql As String, Optional ByVal param As String = "", Optional ByVal paramtext As String = "") As String
        On Error Resume Next
        Dim myCommand = New OleDbCommand(sSql, myConnection)

        'ex: sSql = "UPDATE Passed SET QuestionFolio =?, QuestionImage = ? WHERE Passed.[index] =" & x + 1
        If param <> "" Then
            Dim sparam, sparamtext As String()
            sparam = Split(param, "|")
            sparamtext = Split(paramtext, "|")

            ' This rejects unequal counts. For example, names "a|b" with values "x" give UBounds 1
            ' and 0, and (1+0)/2 = 0.5 differs from 1, so the message returns. Equal UBounds
            ' always pass.
            If (UBound(sparam) + UBound(sparamtext)) / 2 <> UBound(sparam) Then
                dataExecute = "Parameter or Separator (|) missing"
                Exit Function
            End If

            For x As Integer = 0 To UBound(sparam)
                ' OLE DB binds parameters by position, so names must follow the order of the ?
                ' marks in sSql. Every value is passed as a string.
                myCommand.Parameters.AddWithValue(sparam(x), sparamtext(x))
            Next
        End If

        myCommand.ExecuteNonQuery()
        ' Callers test for "0". Any other result is the error text.
        If Err.Number = 0 Then
            dataExecute = "0"
        Else
            dataExecute = Err.Description
        End If
    End Function

    Public Function dbDisconnect() As Boolean
        myConnection.Close()
        If myConnection.State = ConnectionState.Closed Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function dbState() As Boolean
        If myConnection.State = ConnectionState.Open Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function tableExists(ByVal path As String, ByVal mdb As String, ByVal pwd As String, ByVal table As String) As Boolean
        Dim objConnection As New OleDbConnection
        objConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & "\" & mdb & ";Persist Security Info=False;Jet OLEDB:Database Password=" & pwd
        objConnection.Open()
        ' Restriction slot three is the table name, so any returned column row means the table
        ' exists.
        Dim dt As DataTable = objConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, table})
        Dim exists As Boolean

        If dt.Rows.Count <> 0 Then
            exists = True
        Else
            exists = False
        End If

        objConnection.Close()
        Return exists
    End Function

    Public Function dbCreate(ByVal path As String, ByVal mdb As String, ByVal pwd As String) As String
        Dim cat As ADOX.Catalog = New ADOX.Catalog()
        Dim result As String

        Try
            Dim cs As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & "\" & mdb & ";Jet OLEDB:Database Password= " & pwd
            cat.Create(cs)
            ' Closing the catalog's connection releases the newly created file.
            cat.ActiveConnection.Close()
            result = "0"
        Catch ex As System.Runtime.InteropServices.COMException
            result = ex.Message
        End Try
        cat = Nothing
        Return result
    End Function


End Class
