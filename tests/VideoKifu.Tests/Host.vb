Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Runs the program's main form, the default instance My.Forms.frmMain, on one STA thread with
''' its own message loop, as the program's start does, and lets the tests reach it.
''' </summary>
Public Module Host

    Private Const Tutti As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Private UI As Thread
    Private Forma As VideoKifu.frmMain
    Private ReadOnly Pronto As New ManualResetEvent(False)
    Private Declare Sub Termina Lib "libc" Alias "_exit" (ByVal Codice As Integer)

    ''' <summary>The running main form; the first call starts it.</summary>
    Public ReadOnly Property Main As VideoKifu.frmMain
        Get
            If UI Is Nothing Then
                UI = New Thread(Sub()
                                    ' Default instances belong to the thread that asks, so the UI thread makes it.
                                    Forma = VideoKifu.My.MyProject.Forms.frmMain
                                    AddHandler Forma.Shown, Sub() Pronto.Set()
                                    Application.Run(Forma)
                                End Sub)
                UI.SetApartmentState(ApartmentState.STA)
                UI.IsBackground = True
                UI.Start()
                Pronto.WaitOne(60000)
                ' When the runner is done the process ends at once: Mono's own shutdown aborts the
                ' form's thread, which can leave the exit hanging in libgdiplus.
                AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Termina(Environment.ExitCode)
            End If
            Return Forma
        End Get
    End Property

    ''' <summary>Runs a on the form's thread and waits for it.</summary>
    Public Sub Run(ByVal a As Action)
        Main.Invoke(a)
    End Sub

    ''' <summary>Calls a member of frmMain, private ones too, on the form's thread.</summary>
    Public Function Chiama(ByVal Nome As String, ParamArray Argomenti() As Object) As Object
        Dim r As Object = Nothing
        Run(Sub() r = GetType(VideoKifu.frmMain).InvokeMember(Nome, BindingFlags.InvokeMethod Or Tutti, Nothing, Main, Argomenti))
        Return r
    End Function

    ''' <summary>Reads a field of frmMain, private ones too.</summary>
    Public Function Campo(ByVal Nome As String) As Object
        Return GetType(VideoKifu.frmMain).GetField(Nome, Tutti).GetValue(Main)
    End Function

End Module
