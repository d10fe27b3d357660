Imports System.IO
Imports Xunit

Public Class IniControlTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test writes into its own random temporary
    ''' folder.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Ini As New Ini_Control

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    <Fact>
    Public Sub AddToIniWritesKeysThatGetFromIniReads()
        Dim file As String = Path.Combine(Folder, "test.ini")
        Assert.True(Ini.AddToINI("ZLOAN", "ADOParm", "first", file))
        Assert.True(Ini.AddToINI("ZLOAN", "Other", "kept", file))
        ' Writing ADOParm a second time replaces its value and leaves the Other key in the same
        ' section as it was.
        Assert.True(Ini.AddToINI("ZLOAN", "ADOParm", "second", file))
        Assert.Equal("second", Ini.GetFromINI("ZLOAN", "ADOParm", "", file))
        Assert.Equal("kept", Ini.GetFromINI("ZLOAN", "Other", "", file))
        Assert.Equal("none", Ini.GetFromINI("ZLOAN", "Missing", "none", file))
        ' The default comes back both for a key that is not there and for a file that does not
        ' exist.
        Assert.Equal("none", Ini.GetFromINI("ZLOAN", "ADOParm", "none", Path.Combine(Folder, "missing.ini")))
        ' AddToINI returns False when the file's folder does not exist, because it does not create
        ' it.
        Assert.False(Ini.AddToINI("ZLOAN", "ADOParm", "x", Path.Combine(Folder, "missing", "test.ini")))
    End Sub

    <Fact>
    Public Sub KeysGoInTheirOwnSection()
        Dim file As String = Path.Combine(Folder, "sections.ini")
        ' Lines end in LF only and a blank line separates the sections, so both have to be
        ' handled.
        System.IO.File.WriteAllText(file, "[A]" & vbLf & "x=1" & vbLf & vbLf & "[B]" & vbLf & "x=2")
        Assert.True(Ini.AddToINI("A", "y", "3", file))
        ' Section C is not in the file yet, so writing to it must add a new section.
        Assert.True(Ini.AddToINI("C", "x", "4", file))
        Assert.Equal("3", Ini.GetFromINI("A", "y", "", file))
        ' A key written to A must not be found under B.
        Assert.Equal("", Ini.GetFromINI("B", "y", "", file))
        Assert.Equal("2", Ini.GetFromINI("B", "x", "", file))
        Assert.Equal("4", Ini.GetFromINI("C", "x", "", file))
    End Sub

    <Fact>
    Public Sub NamesMatchWhateverTheirCaseAndSpaces()
        Dim file As String = Path.Combine(Folder, "case.ini")
        ' The section and key names differ in case and have spaces around them, and the value has
        ' spaces on both sides.
        System.IO.File.WriteAllText(file, " [ Zloan ] " & vbCrLf & " adoparm = a value " & vbCrLf)
        Assert.Equal("a value", Ini.GetFromINI("ZLOAN", "ADOParm", "", file))
    End Sub

    <Fact>
    Public Sub LongValuesComeBackCut()
        Dim file As String = Path.Combine(Folder, "long.ini")
        Assert.True(Ini.AddToINI("ZLOAN", "ADOParm", New String("x"c, 300), file))
        ' GetFromINI returns at most 254 characters, so 300 written characters come back cut to
        ' 254.
        Assert.Equal(New String("x"c, 254), Ini.GetFromINI("ZLOAN", "ADOParm", "", file))
    End Sub

End Class
