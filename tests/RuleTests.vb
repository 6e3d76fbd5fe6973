' The rules that the migration rests on.
Public Class RuleTests

    ''' <summary>
    ''' In each row, a "(Chorus)" line is dropped and the lines after it are wrapped as
    ''' "[chorus:...]". The wrapping runs up to the blank or whitespace-only line that ends the
    ''' stanza, or to the end of the text. A "(Chorus)" line with nothing after it stays unchanged.
    ''' </summary>
    <Theory>
    <InlineData("Verse" & vbCrLf & vbCrLf & "(Chorus)" & vbCrLf & "Sing" & vbCrLf & "Praise" & vbCrLf & vbCrLf & "Verse",
                "Verse" & vbCrLf & vbCrLf & "[chorus:Sing" & vbCrLf & "Praise]" & vbCrLf & vbCrLf & "Verse")>
    <InlineData("(Chorus)" & vbCrLf & "Sing" & vbCrLf & "   " & vbCrLf & "Verse",
                "[chorus:Sing]" & vbCrLf & "   " & vbCrLf & "Verse")>
    <InlineData("No chorus here", "No chorus here")>
    <InlineData("(Chorus)" & vbCrLf & "Sing" & vbCrLf & "X", "[chorus:Sing" & vbCrLf & "X]")>
    <InlineData("Verse" & vbCrLf & "(Chorus)", "Verse" & vbCrLf & "(Chorus)")>
    Public Sub ConvertChorusMarkingsMarksEachChorusStanza(ByVal text As String, ByVal expected As String)
        Assert.Equal(expected, ConvertChorusMarkings(text))
    End Sub

    <Theory>
    <InlineData("Amen.")>
    <InlineData("(Chorus)" & vbCrLf & "Sing" & vbCrLf & "X")>
    <InlineData("(Chorus)" & vbCrLf & "Sing" & vbCrLf & "   ")>
    Public Sub GetEndOfStanzaGivesTheLengthWhenNoStanzaEndFollows(ByVal text As String)
        ' None of these texts has a stanza end after 0, not even a trailing whitespace-only line
        ' with no line break after it, so the full length comes back.
        Assert.Equal(text.Length, getEndOfStanza(0, text))
    End Sub

    <Fact>
    Public Sub GetFirstLineSkipsChorusAndBlankLinesAndCutsTo99Characters()
        ' The "(Chorus)" line and the whitespace-only line are skipped, a 120-character line is
        ' cut to 99, and a trailing space is kept.
        Assert.Equal("Morning has broken", GetFirstLine("(Chorus)" & vbCrLf & "  " & vbCrLf & "Morning has broken" & vbCrLf & "Like the first"))
        Assert.Equal(New String("x"c, 99), GetFirstLine(New String("x"c, 120) & vbCrLf & "second"))
        Assert.Equal("Just one line ", GetFirstLine("Just one line "))
    End Sub

End Class
