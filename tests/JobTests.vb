''' <summary>
''' Runs the built sonel.exe as its users do, under Mono with MONO_IOMAP=all on a display of its own,
''' and answers its windows through xdotool by their names (Mono names each control's X window by
''' its text). Each test makes the sample client file from stubs/sample-client.sql in a fresh HOME.
''' </summary>
Public Class JobTests
    Implements IClassFixture(Of Display), IDisposable

    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    Private ReadOnly Expected As String() = File.ReadAllLines(Path.Combine(Root, "tests/expected.csv"))
    Private ReadOnly Home As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Client As String = Path.Combine(Home, "sample.client")
    ''' <summary>The fixed destination that frmMain_Load names under local application data.</summary>
    Private ReadOnly TempCsv As String = Path.Combine(Home, ".local/share/PELVATOR Systems/SimplyPats7/Temp/Temp Sonel Metro iPAT.csv")
    Private ReadOnly Screen As Display
    Private Program As Process

    Public Sub New(screen As Display)
        Me.Screen = screen
        ' The program that calls this one makes the destination folder.
        Directory.CreateDirectory(Path.GetDirectoryName(TempCsv))
        Sqlite(File.ReadAllText(Path.Combine(Root, "stubs/sample-client.sql")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Program IsNot Nothing AndAlso Not Program.HasExited Then Program.Kill()
        Program?.WaitForExit()
        Directory.Delete(Home, True)
    End Sub

    <Fact>
    Public Sub FileArgumentConvertsToTheFixedCsvAndEnds()
        Open(Client)
        Assert.True(Program.WaitForExit(60000), "the program did not end")
        Assert.Equal(Expected, File.ReadAllLines(TempCsv))
    End Sub

    <Fact>
    Public Sub MissingFileShowsFileNotFoundAndWritesNothing()
        Open(Path.Combine(Home, "missing.client"))
        Xdo("key --window " & Find("File Not Found")(0) & " Return")
        Assert.True(Program.WaitForExit(60000), "the program did not end")
        Assert.False(File.Exists(TempCsv))
    End Sub

    <Fact>
    Public Sub ClientWithoutAppliancesShowsABox()
        Sqlite("DELETE FROM Tree WHERE TRE_ElementType = 2;")
        Open(Client)
        Find("sonel")
    End Sub

    <Fact>
    Public Sub WindowConvertsTheChosenSourceToTheChosenDestination()
        Dim Other As String = Path.Combine(Home, "other.csv")
        File.WriteAllText(Other, "old")
        Open()
        Find("Sonel Metro iPAT")
        Find("Waiting For User")
        Click("Convert")
        Xdo("key --window " & Find("Select Sonel File")(0) & " Return")
        Find("Select Sonel File", gone:=True)

        Click("Source File")
        Dim Dialog As String = Find("Open Sonel Database")(0)
        Xdo("type --window " & Dialog & " " & Quote(Client))
        Xdo("key --window " & Dialog & " Return")
        Find(Client)
        Find(Home & "\sample.csv")
        ' Cancel keeps the chosen source.
        Click("Source File")
        Click("Cancel")
        Find("Open Sonel Database", gone:=True)

        ' A file that does not exist yet may be chosen too.
        For Each Destination As String In {Path.Combine(Home, "new.csv"), Other}
            Click("Destination File")
            Dialog = Find("Save CSV File")(0)
            Xdo("key --window " & Dialog & " ctrl+a")
            Xdo("type --window " & Dialog & " " & Quote(Destination))
            Xdo("key --window " & Dialog & " Return")
            ' The dialog asks before overwriting the existing file.
            If Destination = Other Then Click("OK")
            Find(Destination)
        Next

        Click("Convert")
        Assert.True(Program.WaitForExit(60000), "the program did not end")
        Assert.Equal(Expected, File.ReadAllLines(Other))
    End Sub

    Private Sub Open(Optional sourceFile As String = Nothing)
        Dim Info As New ProcessStartInfo("mono", Quote(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sonel.exe")) & If(sourceFile Is Nothing, "", " " & Quote(sourceFile))) With {.UseShellExecute = False}
        Info.EnvironmentVariables("HOME") = Home
        Info.EnvironmentVariables("DISPLAY") = Screen.Name
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Program = Process.Start(Info)
    End Sub

    Private Sub Sqlite(sql As String)
        Using Shell As Process = Process.Start(New ProcessStartInfo("sqlite3", Quote(Client)) With {.UseShellExecute = False, .RedirectStandardInput = True})
            Shell.StandardInput.Write(sql)
            Shell.StandardInput.Close()
            Shell.WaitForExit()
            Assert.Equal(0, Shell.ExitCode)
        End Using
    End Sub

    Private Function Xdo(args As String) As String
        Dim Info As New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Info.EnvironmentVariables("DISPLAY") = Screen.Name
        Using Tool As Process = Process.Start(Info)
            Dim Output As String = Tool.StandardOutput.ReadToEnd()
            Tool.WaitForExit()
            Return Output
        End Using
    End Function

    ''' <summary>Waits up to a minute for windows named exactly so (or, with gone, for none) and returns their ids.</summary>
    Private Function Find(name As String, Optional gone As Boolean = False) As String()
        Dim Deadline As DateTime = DateTime.Now.AddSeconds(60)
        Do
            Dim Ids As String() = Xdo("search --name " & Quote("^" & Regex.Replace(name, "[\\.^$*+?()\[\]{}|]", "\$0") & "$")).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If (Ids.Length = 0) = gone Then Return Ids
            Assert.True(DateTime.Now < Deadline, If(gone, "still a window ", "no window ") & name)
            Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>Clicks the narrowest window of the name: a button, where a label shows the same text.</summary>
    Private Sub Click(name As String)
        Dim Button As String = Find(name).OrderBy(Function(id) CInt(Regex.Match(Xdo("getwindowgeometry --shell " & id), "WIDTH=(\d+)").Groups(1).Value)).First()
        Xdo("mousemove --window " & Button & " 5 5 click 1")
    End Sub

    ''' <summary>Mono splits a process's arguments as a POSIX shell does, so a backslash is doubled in quotes.</summary>
    Private Shared Function Quote(text As String) As String
        Return """" & text.Replace("\", "\\") & """"
    End Function
End Class
