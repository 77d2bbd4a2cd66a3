Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>
''' Runs the built program as its user does, with POWER_SUPPLY_DIR pointed at a folder that each
''' test makes, and reads what the character does from its standard output.
''' </summary>
Public Class ProgramTests
    Implements IDisposable

    Private Const SpokenCharge As String = "La percentuale di carica della Batteria rimasta è "
    ''' <summary>
    ''' Each test instance gets its own random folder under the temp directory, so tests never share
    ''' battery files; Dispose deletes the whole folder.
    ''' </summary>
    Private ReadOnly supplies As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly battery As String = Path.Combine(supplies, "BAT0")
    ''' <summary>
    ''' The output handler adds to this list on another thread while the test reads it, so every
    ''' access takes its lock.
    ''' </summary>
    Private ReadOnly lines As New List(Of String)
    Private program As Process

    Public Sub New()
        Directory.CreateDirectory(battery)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills only a program that is still running, since it would otherwise keep reading the
        ' folder that the next line deletes.
        If program IsNot Nothing AndAlso Not program.HasExited Then program.Kill()
        Directory.Delete(supplies, True)
    End Sub

    ''' <summary>Replaces the battery's file whole, so that the program never reads it half written.</summary>
    Private Sub Write(ByVal name As String, ByVal value As String)
        Dim file As String = Path.Combine(battery, name)
        ' The value is written first to a sibling ".new" file; the trailing line feed matches the
        ' kernel's files and is removed by the stub's Trim.
        IO.File.WriteAllText(file & ".new", value & vbLf)
        ' File.Replace needs the target to exist, so the first write of a name moves the new file
        ' into place instead.
        If IO.File.Exists(file) Then IO.File.Replace(file & ".new", file, Nothing) Else IO.File.Move(file & ".new", file)
    End Sub

    Private Function Run(ByVal command As String, ByVal arguments As String) As Process
        Dim start As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' Only the child's environment changes; the stub searcher looks in this folder instead of
        ' /sys/class/power_supply.
        start.EnvironmentVariables("POWER_SUPPLY_DIR") = supplies
        Return Process.Start(start)
    End Function

    Private Sub StartProgram()
        ' The path is quoted so that a space in the build folder still reaches mono as one
        ' argument.
        program = Run("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BatteryAssistent.exe") & """")
        AddHandler program.OutputDataReceived, Sub(sender, e)
                                                   SyncLock lines
                                                       ' A null Data marks the end of the stream, not a
                                                       ' printed line.
                                                       If e.Data IsNot Nothing Then lines.Add(e.Data)
                                                   End SyncLock
                                               End Sub
        ' Asynchronous reading starts only here, after the handler is attached, so no line is
        ' missed.
        program.BeginOutputReadLine()
    End Sub

    ''' <summary>
    ''' Waits up to 30 s for the first line past index after that begins with start, and gives its
    ''' index.
    ''' </summary>
    Private Function WaitFor(ByVal start As String, Optional ByVal after As Integer = -1) As Integer
        Dim until As Date = Date.Now.AddSeconds(30)
        Do
            SyncLock lines
                ' Searching from after + 1 skips lines already matched, so a repeated message
                ' waits for its next occurrence; the default -1 searches from index 0.
                Dim found As Integer = lines.FindIndex(after + 1, Function(l) l.StartsWith(start))
                If found >= 0 Then Return found
            End SyncLock
            Thread.Sleep(100)
        Loop While Date.Now < until
        ' All output so far goes into the message, showing what was printed instead.
        Throw New TimeoutException("Not printed: " & start & vbLf & String.Join(vbLf, lines))
    End Function

    <Fact>
    Public Sub StartShowsMovesAndGreetsTheUser()
        StartProgram()

        Dim first As Integer = WaitFor("Ti informerò sullo stato della Batteria e se è in carica o meno!!!!") - 6
        Assert.Equal({"Show", "MoveTo 0,640", "MoveTo 1100,640",
                      "Ciao " & Environment.UserName & " sono Merlino, sono stato creato da Marco-77!!!!",
                      "Sono ancora una Beta, non sono ancora sviluppato completamente!!!!",
                      "Sono il tuo assistente virtuale, riguardo il reparto energetico del tuo PC Notebook!!!!"},
                     lines.GetRange(first, 6))
    End Sub

    <Fact>
    Public Sub StatusIsSpokenAtStartAndOnceOnEachChange()
        ' This folder's type is Mains, not Battery, so the searcher skips it and reports BAT0
        ' alone.
        Directory.CreateDirectory(Path.Combine(supplies, "AC"))
        IO.File.WriteAllText(Path.Combine(supplies, "AC", "type"), "Mains")
        Write("type", "Battery")
        Write("capacity", "80")
        Write("status", "Discharging")
        StartProgram()

        Dim spoken As Integer = WaitFor("Lo stato della Batteria è 'Non collegata alla rete elettrica'!!!!")
        Write("status", "Charging")
        ' Passing the previous index makes each status line count only if it comes after the last
        ' one.
        spoken = WaitFor("Lo stato della Batteria è 'In Caricamento'!!!!", spoken)
        Write("status", "Full")
        spoken = WaitFor("Lo stato della Batteria è 'Livello massimo di carica'!!!!", spoken)
        ' "Not charging" is none of Discharging, Charging or Full, so the stub answers code 2.
        Write("status", "Not charging")
        WaitFor("Lo stato della Batteria è 'Collegata alla rete elettrica'!!!!", spoken)

        ' Four lines mean one at start and one per change, with no repeats while the status is
        ' unchanged.
        Assert.Equal(4, lines.FindAll(Function(l) l.StartsWith("Lo stato")).Count)
    End Sub

    <Fact>
    Public Sub ChangedChargeIsSpokenAndBelow30AlsoTheWarning()
        Write("type", "Battery")
        Write("capacity", "80")
        Write("status", "Discharging")
        StartProgram()
        WaitFor("Lo stato della Batteria è")

        Write("capacity", "70")
        Dim above30 As Integer = WaitFor(SpokenCharge & "70!!!!")
        ' Timer2 has just read the charge, so Timer1 reads this one a second before Timer2 does.
        Write("capacity", "29")
        Dim below30 As Integer = WaitFor(SpokenCharge & "29!!!!", above30)

        ' The two charge lines must be adjacent, and the warning must follow the 29 line directly.
        Assert.Equal(above30 + 1, below30)
        Assert.Equal(below30 + 1, WaitFor(Environment.UserName & " la percentuale di carica della Batteria rimasta è inferiore", below30))
    End Sub

    <Fact>
    Public Sub FailedBatteryReadingShowsTheErrorBox()
        Write("type", "Battery")
        ' No capacity file is written, so EstimatedChargeRemaining reads as Nothing and the
        ' program is expected to show its error window.
        Write("status", "Discharging")
        StartProgram()

        Dim windows As String = ""
        Dim until As Date = Date.Now.AddSeconds(30)
        Do Until windows.Contains("""Errore eccezione non gestita""") OrElse Date.Now > until
            Thread.Sleep(100)
            ' xwininfo -root -tree lists every X window with its title in double quotes, so the
            ' window is polled for until it appears or 30 s pass.
            windows = Run("xwininfo", "-root -tree").StandardOutput.ReadToEnd()
        Loop
        Assert.Contains("""Errore eccezione non gestita""", windows)
    End Sub

End Class
