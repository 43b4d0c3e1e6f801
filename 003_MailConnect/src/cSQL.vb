' Each provider function opens its connection and returns right after opening when the query is
' empty. Otherwise it binds values through AddValues, reads up to limitSQL rows into an ArrayList,
' and releases reader, command and connection in Finally. A Nothing result means failure, already
' shown in a message box, while an empty list means success with no rows or a bare connection
' check. The four bodies are alike line for line, so a change to one usually belongs in all.
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc

''' <summary>
''' Four variants of one routine, for OLE DB, ODBC, SQL Server and MySQL. Each returns the first
''' column of every row as a string, "col0 (col1)" with bWithType, capped at limitSQL rows; an
''' empty query only opens the connection. sValues are bound as parameters @p0, @p1, ... (by
''' position for ODBC and OLE DB). On failure it shows a message and returns Nothing.
''' </summary>
Public Class cSQL

   ''' <summary>Binds sValues as the parameters @p0, @p1, ... of the command.</summary>
   Private Shared Sub AddValues(ByVal cmd As System.Data.IDbCommand, ByVal sValues As ArrayList)
      ' Without values the command runs with no parameters, so the query text must then hold no
      ' placeholders.
      If sValues Is Nothing Then Return
      For i As Integer = 0 To sValues.Count - 1
         Dim p As System.Data.IDbDataParameter = cmd.CreateParameter()
         ' Names follow list order, so the first value becomes @p0. SqlClient and MySQL match
         ' these names in the query text, while OLE DB and ODBC ignore them and fill ? markers in
         ' order.
         p.ParameterName = "@p" & i
         p.Value = sValues(i)
         cmd.Parameters.Add(p)
      Next
   End Sub

   Friend Shared Function executeSQLOleDb(ByVal sConn As String, ByVal sQuery As String, Optional ByVal bWithType As Boolean = False, Optional ByVal sValues As ArrayList = Nothing) As ArrayList

      Dim count As Integer
      Dim strings As New ArrayList
      Dim olecon As System.Data.OleDb.OleDbConnection = Nothing
      Dim olecmd As System.Data.OleDb.OleDbCommand = Nothing
      Dim oleReader As System.Data.OleDb.OleDbDataReader = Nothing


      Try
         olecon = New System.Data.OleDb.OleDbConnection(sConn)
         olecon.Open()
         ' Returning inside Try still runs Finally, so the connection opened just above is closed
         ' again; an empty query thus only tests the connection string.
         If sQuery = "" Then Return strings

         olecmd = New System.Data.OleDb.OleDbCommand(sQuery, olecon)
         AddValues(olecmd, sValues)
         oleReader = olecmd.ExecuteReader()
         ' count rises before the check, so with limitSQL = 3 rows 1 to 3 are added and reading
         ' the fourth stops the loop; limitSQL of 0 or less yields an empty list.
         count = 0
         Do While oleReader.Read()
            count = count + 1
            If count > limitSQL Then Exit Do
            ' With bWithType the query must return at least two columns, or reading column 1
            ' throws and the whole call returns Nothing; a NULL column becomes an empty string.
            strings.Add(oleReader(0).ToString & If(bWithType, " (" & oleReader(1).ToString & ")", ""))
         Loop
      Catch ex As Exception
         TopMostMsgBox.Show(ex.Message)
         ' Finally still runs after this Return, so objects created before the failure are
         ' released.
         Return Nothing
      Finally
         ' Each object is closed only if it was created, so a failure at Open or ExecuteReader
         ' releases just what exists; the reader goes first as it sits on the open connection.
         If Not oleReader Is Nothing Then
            oleReader.Close()
            oleReader = Nothing
         End If
         If Not olecmd Is Nothing Then
            olecmd.Dispose()
            olecmd = Nothing
         End If
         If Not olecon Is Nothing Then
            olecon.Close()
            olecon = Nothing
         End If
      End Try

      Return strings

   End Function

   ''' <summary>
   ''' Same flow as executeSQLOleDb, through the ODBC driver named in sConn.
   ''' </summary>
   Friend Shared Function executeSQLODbc(ByVal sConn As String, ByVal sQuery As String, Optional ByVal bWithType As Boolean = False, Optional ByVal sValues As ArrayList = Nothing) As ArrayList

      Dim count As Integer
      Dim strings As New ArrayList
      Dim olecon As System.Data.Odbc.OdbcConnection = Nothing
      Dim olecmd As System.Data.Odbc.OdbcCommand = Nothing
      Dim oleReader As System.Data.Odbc.OdbcDataReader = Nothing


      Try
         olecon = New System.Data.Odbc.OdbcConnection(sConn)
         olecon.Open()
         If sQuery = "" Then Return strings

         olecmd = New System.Data.Odbc.OdbcCommand(sQuery, olecon)
         AddValues(olecmd, sValues)
         oleReader = olecmd.ExecuteReader()
         count = 0
         Do While oleReader.Read()
            count = count + 1
            If count > limitSQL Then Exit Do
            strings.Add(oleReader(0).ToString & If(bWithType, " (" & oleReader(1).ToString & ")", ""))
         Loop
      Catch ex As Exception
         TopMostMsgBox.Show(ex.Message)
         Return Nothing
      Finally
         If Not oleReader Is Nothing Then
            oleReader.Close()
            oleReader = Nothing
         End If
         If Not olecmd Is Nothing Then
            olecmd.Dispose()
            olecmd = Nothing
         End If
         If Not olecon Is Nothing Then
            olecon.Close()
            olecon = Nothing
         End If
      End Try

      Return strings

   End Function

   Friend Shared Function executeSQLsql(ByVal sConn As String, ByVal sQuery As String, Optional ByVal bWithType As Boolean = False, Optional ByVal sValues As ArrayList = Nothing) As ArrayList

      Dim count As Integer
      Dim strings As New ArrayList
      Dim oleCon As SqlClient.SqlConnection = Nothing
      Dim oleCmd As SqlClient.SqlCommand = Nothing
      Dim oleReader As SqlClient.SqlDataReader = Nothing

      Try

         oleCon = New SqlClient.SqlConnection(sConn)
         oleCon.Open()
         If sQuery = "" Then Return strings
         oleCmd = New SqlClient.SqlCommand(sQuery, oleCon)
         AddValues(oleCmd, sValues)
         oleReader = oleCmd.ExecuteReader()
         count = 0
         Do While oleReader.Read()
            count = count + 1
            If count > limitSQL Then Exit Do
            strings.Add(oleReader(0).ToString & If(bWithType, " (" & oleReader(1).ToString & ")", ""))
         Loop
      Catch ex As Exception
         TopMostMsgBox.Show(ex.Message)
         Return Nothing
      Finally
         If Not oleReader Is Nothing Then
            oleReader.Close()
            oleReader = Nothing
         End If
         If Not oleCmd Is Nothing Then
            oleCmd.Dispose()
            oleCmd = Nothing
         End If
         If Not oleCon Is Nothing Then
            oleCon.Close()
            oleCon = Nothing
         End If
      End Try
      Return strings

   End Function

   Friend Shared Function executeSQLmysql(ByVal sConn As String, ByVal sQuery As String, Optional ByVal bWithType As Boolean = False, Optional ByVal sValues As ArrayList = Nothing) As ArrayList

      Dim count As Integer
      Dim strings As New ArrayList
      Dim oleCon As MySqlClient.MySqlConnection = Nothing
      Dim oleCmd As MySqlClient.MySqlCommand = Nothing
      Dim oleReader As MySqlClient.MySqlDataReader = Nothing

      Try
         oleCon = New MySqlClient.MySqlConnection(sConn)
         oleCon.Open()
         If sQuery = "" Then Return strings
         oleCmd = New MySqlClient.MySqlCommand(sQuery, oleCon)
         AddValues(oleCmd, sValues)
         oleReader = oleCmd.ExecuteReader()
         count = 0
         Do While oleReader.Read()
            count = count + 1
            If count > limitSQL Then Exit Do
            strings.Add(oleReader(0).ToString & If(bWithType, " (" & oleReader(1).ToString & ")", ""))
         Loop
      Catch ex As Exception
         TopMostMsgBox.Show(ex.Message)
         Return Nothing
      Finally
         If Not oleReader Is Nothing Then
            oleReader.Close()
            oleReader = Nothing
         End If
         If Not oleCmd Is Nothing Then
            oleCmd.Dispose()
            oleCmd = Nothing
         End If
         If Not oleCon Is Nothing Then
            oleCon.Close()
            oleCon = Nothing
         End If
      End Try
      Return strings

   End Function

End Class
