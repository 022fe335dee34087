''' <summary>
''' Runs the built program as its users do, with Mono, in a fresh copy of its folder, and reads the .clr files there.
''' </summary>
Public Class JobTests

    ' The program's build output: src/bin/CONFIGURATION/net48, beside tests/bin/CONFIGURATION/net10.0.
    Private Shared ReadOnly BuildDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../src/bin",
        New DirectoryInfo(AppContext.BaseDirectory).Parent.Name, "net48"))

    ' Copies the program into a new folder, writes colorslist_i.clr (lines split at |) and colorslist.clr where given,
    ' runs it with args and returns the folder.
    Private Shared Function Run(ByVal list As String, ByVal oldList As String, ByVal ParamArray args() As String) As String
        Dim dir As String = Directory.CreateTempSubdirectory("colorblender").FullName
        ' .clr files left in the build folder by a run started from the README stay behind.
        For Each f As String In Directory.GetFiles(BuildDir)
            If Not f.EndsWith(".clr") Then File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        If list IsNot Nothing Then File.WriteAllText(Path.Combine(dir, "colorslist_i.clr"), list.Replace("|", vbLf))
        If oldList IsNot Nothing Then File.WriteAllText(Path.Combine(dir, "colorslist.clr"), oldList)
        Dim start As New ProcessStartInfo("mono") With {.WorkingDirectory = dir}
        start.ArgumentList.Add(Path.Combine(dir, "ColorBlender.exe"))
        For Each a As String In args
            start.ArgumentList.Add(a)
        Next
        Using p As Process = Process.Start(start)
            Assert.True(p.WaitForExit(60000), "the program did not end")
        End Using
        Return dir
    End Function

    Private Shared Function Read(ByVal dir As String, ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(dir, name))
    End Function

    <Fact>
    Public Sub TwoColours_WriteTheMidpointBlend()
        Dim dir As String = Run(Nothing, Nothing, "#FF0000", "#0000FF")
        Assert.Equal("#800080", Read(dir, "color.clr"))
        Assert.False(File.Exists(Path.Combine(dir, "ERROR.clr")))
    End Sub

    <Fact>
    Public Sub Readlist_BlendsEachPairIntoALine()
        Dim dir As String = Run("#000000|#FFFFFF|#ff0000|#0000FF", Nothing, "readlist")
        Assert.Equal({"#808080", "#800080"}, File.ReadAllLines(Path.Combine(dir, "colorslist.clr")))
    End Sub

    <Fact>
    Public Sub ReadlistTrue_UsesTheMultiplyFormula()
        Dim dir As String = Run("#000000|#FFFFFF|#FF0000|#0000FF", Nothing, "readlist", "True")
        Assert.Equal({"#C0C0C0", "#C000C0"}, File.ReadAllLines(Path.Combine(dir, "colorslist.clr")))
    End Sub

    <Theory>
    <InlineData("notacolor", "#000000")>
    <InlineData("#FF0000")>
    Public Sub BadColourOrMissingArgument_WritesTheErrorAndNoColour(ByVal ParamArray args() As String)
        Dim dir As String = Run(Nothing, Nothing, args)
        Assert.NotEmpty(Read(dir, "ERROR.clr"))
        Assert.False(File.Exists(Path.Combine(dir, "color.clr")))
    End Sub

    ' No list, a line that is no colour, an odd number of colours, a flag that is no Boolean: each writes ERROR.clr
    ' (just "ERROR" where given) and leaves the old colorslist.clr as it was.
    <Theory>
    <InlineData(Nothing, "False", "ERROR")>
    <InlineData("#000000|bogus", "False", "ERROR")>
    <InlineData("#000000|#FFFFFF|#FF0000", "False", Nothing)>
    <InlineData("#000000|#FFFFFF", "maybe", Nothing)>
    Public Sub ListErrors_WriteTheErrorAndKeepTheOldList(ByVal list As String, ByVal flag As String, ByVal message As String)
        Dim dir As String = Run(list, "old", "readlist", flag)
        If message Is Nothing Then Assert.NotEmpty(Read(dir, "ERROR.clr")) Else Assert.Equal(message, Read(dir, "ERROR.clr"))
        Assert.Equal("old", Read(dir, "colorslist.clr"))
    End Sub

End Class
