' Copies song records from an Access database, opened through Jet OLE DB, into a SQLite database
' named by the second argument. Main checks both paths, loads the whole SONGS table into a
' DataTable, then inserts each row into the SQLite Songs table with one reused parameterised
' command. On the way, ConvertChorusMarkings rewrites the song text, using getEndOfStanza to find
' where each chorus ends, and GetFirstLine picks the text for the FirstLine column. An exception
' inside Main stops the run and reports the record number reached.
Imports System.Data.OleDb
Imports System.Data.SQLite


Public Module main
    Public Sub Main(ByVal args() As String)
        ' Set by either argument check; the Finally block also reads it, so connections are closed
        ' only on the path that created them.
        Dim hasErrors As Boolean = False
        Dim SQLLiteConnection As New SQLiteConnection
        Dim AccessCmd As New OleDbCommand
        Dim SQLLiteCmd As New SQLiteCommand
        Dim AccessConnection As OleDbConnection
        Dim AccessDataAdapter As New OleDbDataAdapter
        Dim SongsDataTable As New DataTable

        ' 1-based number of the row being copied; it advances only after a row's insert succeeds,
        ' so the catch reports the row that failed.
        Dim i As Integer = 1




        'define various datagtype for copy functioning 
        Try
            '1. project header
            Console.WriteLine("**************************************")
            Console.WriteLine("Melodie Database Migration Tool v1.0.0")
            Console.WriteLine("**************************************")
            '2. validate argumemts 
            If args.Length < 2 Then
                Console.WriteLine("Expecting command arguments: [classic database file] [target melodie s3db file]")
                hasErrors = True
            Else
                'make sure both database files exist 
                If Not My.Computer.FileSystem.FileExists(args(0)) Then
                    Console.WriteLine("System cannot find song.mdb database in the specified path:")
                    Console.WriteLine(args(0))
                    hasErrors = True
                End If


                If Not My.Computer.FileSystem.FileExists(args(1)) Then
                    Console.WriteLine("System cannot find target melodie system database in the specified path:")
                    Console.WriteLine(args(1))
                    hasErrors = True

                End If


            End If
            'if no errors, then we can proceed to moving the recoords 
            If hasErrors = False Then
                AccessConnection = New OleDbConnection(getConnStringAccess(args(0)))
                SQLLiteConnection = New SQLiteConnection(getConnStringSQLLite(args(1)))

                AccessConnection.Open()
                SQLLiteConnection.Open()

                AccessCmd.Connection = AccessConnection
                SQLLiteCmd.Connection = SQLLiteConnection

                AccessCmd.CommandText = "SELECT * FROM SONGS"

                AccessDataAdapter.SelectCommand = AccessCmd
                ' Fill loads every source row into memory before any insert starts.
                AccessDataAdapter.Fill(SongsDataTable)


                If SongsDataTable.Rows.Count > 0 Then
                    Console.WriteLine("Detected " & SongsDataTable.Rows.Count & " records.")
                    Console.WriteLine("Attempting to migrate these records into database engine ...")
                    For Each row As DataRow In SongsDataTable.Rows

                        SQLLiteCmd.CommandText = "INSERT INTO Songs(songnumber,SongTitle,SongText,FirstLine) VALUES (@songNumber, @songTitle, @songText, @FirstLine);"
                        ' The same command serves every row, so the old parameters must be cleared
                        ' or each pass would add another set with the same names.
                        SQLLiteCmd.Parameters.Clear()
                        ' Columns are taken by position from SELECT *, so the source table's
                        ' column order matters; column 0 is not copied.
                        SQLLiteCmd.Parameters.AddWithValue("@songNumber", row(1))
                        SQLLiteCmd.Parameters.AddWithValue("@songTitle", row(2))
                        SQLLiteCmd.Parameters.AddWithValue("@songText", ConvertChorusMarkings(row(3).ToString))
                        SQLLiteCmd.Parameters.AddWithValue("@FirstLine", GetFirstLine(row(3).ToString))
                        SQLLiteCmd.ExecuteNonQuery()
                        ' Moving the cursor back to column 0 overwrites the previous percentage on
                        ' the same line; with 3 rows it shows 33%, 67%, then 100%.
                        Console.CursorLeft = 0
                        Console.Write(CInt(i / SongsDataTable.Rows.Count * 100) & "%")
                        i += 1


                    Next
                    Console.WriteLine("Success!")
                Else
                    Console.WriteLine("No records or connnectivity error in existing database song file.")
                    Console.WriteLine("")
                    Console.WriteLine("Please press any key to continue.")
                    Console.ReadKey()
                End If


            Else
                Console.WriteLine("Database migration has been aborted.")
                Console.WriteLine("")
                Console.WriteLine("Please press any key to continue.")
                Console.ReadKey()

            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Console.WriteLine("A fatal error occured during attempt to move records. Record # " & i)
            Console.WriteLine("")
            Console.WriteLine("Please press any key to continue.")
            Console.ReadKey()
        Finally
            If Not hasErrors Then
                AccessConnection.Close()
                SQLLiteConnection.Close()
            End If

        End Try


    End Sub


    ''' <summary>
    ''' Splits on LF and returns the first line that is not blank and has no case-sensitive
    ''' "(Chorus)", trimmed (Trim also drops a trailing CR) and cut to 99 characters. For example,
    ''' "(Chorus) Glory\r\nAmazing grace\r\n" gives "Amazing grace". Text with no LF, or whose first
    ''' LF is at index 0, is returned whole and uncut. If every line is blank or a chorus, the whole
    ''' text is cut to 99 characters instead. Any exception, such as one from a Nothing argument,
    ''' gives "".
    ''' </summary>
    Function GetFirstLine(ByRef songText As String) As String
        Try
            '1. if the line is a chorus - skip it  - then find first line from text
            If songText.IndexOf(ControlChars.Lf) > 0 Then
                'cycle through the text for stanzas 
                For Each stanza As String In songText.Split(ControlChars.Lf) 'split on new line character
                    If stanza.IndexOf("(Chorus)") = -1 Then
                        If stanza.Trim <> "" Then
                            songText = stanza.Trim
                            Exit For
                        End If
                    End If
                Next
                If songText.Length > 99 Then
                    songText = songText.Substring(0, 99)
                End If
            End If

            '2. save to same string that gets returned later 
            Return songText
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Turns each "(Chorus)" block into "[chorus:...]". For example, "(Chorus)\r\nSing\r\n\r\nNext"
    ''' gets an end of 14 from getEndOfStanza, "]" is inserted there, "(Chorus)" and its CRLF are
    ''' removed, and the result is "[chorus:Sing]\r\n\r\nNext".
    ''' </summary>
    Function ConvertChorusMarkings(ByRef songText As String) As String


        Try
            Dim startChorus As Integer
            Dim endChorus As Integer
            Dim convertedText As String = songText

            'while loop to replace markings 
            While convertedText.IndexOf("(Chorus)") <> -1
                ' Each pass removes one case-sensitive "(Chorus)" and adds only lowercase text, so
                ' the loop ends.
                startChorus = convertedText.IndexOf("(Chorus)")
                endChorus = getEndOfStanza(startChorus, convertedText)

                ' "]" goes in before the head is edited, because endChorus lies after startChorus
                ' and would shift once 10 characters were removed.
                convertedText = convertedText.Insert(endChorus, "]") 'insert chorus 
                ' The 10 characters are the 8 of "(Chorus)" plus the two that follow it, normally
                ' its CRLF.
                convertedText = convertedText.Remove(startChorus, 10) 'remove the (chorus) string 
                convertedText = convertedText.Insert(startChorus, "[chorus:") 'add new markings 
            End While
            Return convertedText
        Catch ex As Exception
            ' If any step throws, including Insert when getEndOfStanza returns -1, the original
            ' text is returned with no markings converted.
            Return songText
        End Try

    End Function


    ''' <summary>
    ''' The path is placed into the connection string as given.
    ''' </summary>
    Function getConnStringAccess(ByVal path As String) As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0;" + _
           "Data Source=" + path + ";" + _
           "Persist Security Info=True"
    End Function

    Function getConnStringSQLLite(ByVal path As String) As String
        Return "Data Source=" + path + ";"

    End Function

    ''' <summary>
    ''' Returns the index of the CRLF that ends the stanza. That CRLF is followed by another CRLF,
    ''' or by spaces and then a CR (read with Mid, which is 1-based and gives "" past the end). Returns
    ''' source.Length if no such CRLF follows start or the text ends in CRLF, and -1 on any exception.
    ''' </summary>
    Function getEndOfStanza(ByVal start As Integer, ByVal source As String) As Integer
        Try
            Dim count As Integer
            Dim carraigeReturnPosition As Integer

            If source.IndexOf(vbCrLf, start) <> -1 Then
                ' Each pass takes the first CRLF at or after start; when it does not end the
                ' stanza, start moves on by one, so the same CRLF is found again until start
                ' passes it.
                Do While (1 = 1)
                    carraigeReturnPosition = source.IndexOf(vbCrLf, start)
                    If source.IndexOf(vbCrLf, start) <> -1 Then
                        If (carraigeReturnPosition + 2 <> source.Length) Then
                            If Mid(source, carraigeReturnPosition + 3, 2) = vbCrLf Then
                                Exit Do
                            ElseIf source.Substring(carraigeReturnPosition + 2, 1) = " " Then
                                count = 2
                                ' count steps over the spaces after the CRLF. For "A\r\n  \r\nB"
                                ' the CRLF is at 1, count reaches 4, Mid(source, 6, 1) is the CR,
                                ' and 1 is returned.
                                Do While Mid(source, carraigeReturnPosition + count + 1, 1) = " "
                                    count = count + 1
                                Loop
                                If Mid(source, carraigeReturnPosition + count + 1, 1) = vbCr Then
                                    Exit Do
                                Else
                                    start = start + 1
                                End If
                            Else
                                start = start + 1
                            End If
                        Else
                            Return source.Length
                        End If
                    Else
                        Return source.Length
                    End If
                Loop

                Return carraigeReturnPosition
            Else
                Return source.Length
            End If

        Catch
        End Try

        ' Reached only when the Try is left through the empty Catch.
        Return -1
    End Function

End Module
