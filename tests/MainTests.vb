' The program's jobs, each through main.Main as a user starts it. One class, as they share the console.
Public Class MainTests

    ''' <summary>
    ''' Swaps the console writer for a StringWriter before calling main.Main, so whatever main
    ''' prints during that call comes back as one string for the asserts.
    ''' </summary>
    Private Shared Function Run(ByVal ParamArray args() As String) As String
        Dim output As New StringWriter
        Console.SetOut(output)
        main.Main(args)
        Return output.ToString
    End Function

    <Fact>
    Public Sub MigratesEverySongIntoTheTarget()
        ' GetTempFileName makes an empty file, and running melodie.sql on it gives the target the
        ' Songs table the migration writes into.
        Dim target As String = Path.GetTempFileName
        Using connection As New SQLiteConnection("Data Source=" & target)
            connection.Open()
            Dim command As New SQLiteCommand(File.ReadAllText("melodie.sql"), connection)
            command.ExecuteNonQuery()
        End Using

        ' song.mdb and melodie.sql are opened by relative path, so both must be in the test's
        ' working directory.
        Dim output As String = Run("song.mdb", target)

        Assert.Contains("Detected 5 records.", output)
        Assert.Contains("Success!", output)
        Dim songs As New DataTable
        Using adapter As New SQLiteDataAdapter("SELECT * FROM Songs ORDER BY songnumber", "Data Source=" & target)
            adapter.Fill(songs)
        End Using
        Assert.Equal(5, songs.Rows.Count)
        Assert.Equal("Morning Hymn", songs.Rows(0)("SongTitle"))
        ' The chorus stanza must arrive in the "[chorus:...]" form, with its lines still joined by
        ' CrLf.
        Assert.Contains("[chorus:Praise with elation" & vbCrLf & "Praise every morning]", songs.Rows(0)("SongText"))
        Assert.Equal("Morning has broken", songs.Rows(0)("FirstLine"))
        Assert.Equal("Hallelujah, sing it loud", songs.Rows(1)("FirstLine"))
    End Sub

    <Fact>
    Public Sub AbortsOnABadStart()
        Dim output As String = Run()
        Assert.Contains("Expecting command arguments: [classic database file] [target melodie s3db file]", output)
        Assert.Contains("Database migration has been aborted.", output)

        ' Neither file exists, and the output must name both paths before the abort message.
        output = Run("missing.mdb", "missing.s3db")
        Assert.Contains("missing.mdb", output)
        Assert.Contains("missing.s3db", output)
        Assert.Contains("Database migration has been aborted.", output)
    End Sub

    <Fact>
    Public Sub ReportsAFatalErrorWithTheRecordNumber()
        ' A fresh temp file has no schema, so writing the first record fails with SQLite's own
        ' message, and the report must give record number 1.
        Dim output As String = Run("song.mdb", Path.GetTempFileName)
        Assert.Contains("no such table: Songs", output)
        Assert.Contains("A fatal error occured during attempt to move records. Record # 1", output)
    End Sub

End Class
