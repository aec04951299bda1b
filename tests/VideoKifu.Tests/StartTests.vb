Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports Xunit

Public Class StartTests

    ''' <summary>Runs a command and returns what it printed.</summary>
    Friend Shared Function Esegui(ByVal Comando As String, ByVal Argomenti As String) As String
        ' Standard output is redirected, which needs UseShellExecute off, and read to the end
        ' before WaitForExit so the child cannot block on a full pipe; Trim drops the trailing
        ' newline.
        Dim p As Process = Process.Start(New ProcessStartInfo(Comando, Argomenti) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim s As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return s.Trim()
    End Function

    <Fact>
    Public Sub MainFormLoadsWithItsTabsAndClosesThroughExit()
        ' The default instance that the start creates loads with its four tabs in English.
        Dim Main As VideoKifu.frmMain = Host.Main
        Dim Schede As New List(Of String)
        Dim Uscita As Point
        Host.Run(Sub()
                     For Each t As Windows.Forms.TabPage In Main.tabContenitore.TabPages
                         Schede.Add(t.Text.Replace("&", ""))
                     Next
                     ' This is a point 20,20 inside the Exit button, made relative to the form's
                     ' top-left corner so it can be added to the window position that xdotool
                     ' reports for the separate process.
                     Uscita = Main.cmdExit.PointToScreen(New Point(20, 20)) - New Size(Main.PointToScreen(Point.Empty))
                     Main.Hide()
                 End Sub)
        Assert.Equal({"Video source", "Game details", "Options", "Advanced options"}, Schede.ToArray())

        ' The program's own start, in a process of its own: Exit, confirmed, writes the INI.
        Dim Ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VideoKifu.ini")
        ' Deleting the INI first means that its presence later proves this run wrote it.
        File.Delete(Ini)
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", "VideoKifu.exe") With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        Dim Finestra As String = ""
        For i As Integer = 1 To 120
            Thread.Sleep(500)
            ' Window ids come back one per line and the first is kept; the result is empty while
            ' no window matches, so the loop waits up to 60 seconds for both the window and the
            ' INI.
            Finestra = Esegui("xdotool", "search --pid " & p.Id & " --name ^VideoKifu").Split(ControlChars.Lf)(0)
            If Finestra <> "" AndAlso File.Exists(Ini) Then Exit For
        Next
        Thread.Sleep(3000)
        ' The second line of the geometry output starts with spaces, so its fourth space-separated
        ' token is the window's "x,y" position.
        Dim Geometria As String() = Esegui("xdotool", "getwindowgeometry " & Finestra).Split(ControlChars.Lf)(1).Split(" "c)(3).Split(","c)
        Esegui("xdotool", String.Format("mousemove {0} {1} click 1", CInt(Geometria(0)) + Uscita.X, CInt(Geometria(1)) + Uscita.Y))
        Thread.Sleep(2000)
        ' "y" answers the confirmation that Exit asks for.
        Esegui("xdotool", "key y")
        Assert.True(p.WaitForExit(30000))
        Assert.StartsWith("[VideoKifu v1.6.0", File.ReadAllLines(Ini)(0))
    End Sub

End Class
