' Declares the main form's shared state. It holds fixed tuning values and integer codes grouped by
' name prefix. It holds the working fields for images, grids, game data and the HTTP and websocket
' clients, plus the designer components. It also holds Win32 declarations for enumerating, naming
' and capturing other windows. Nothing here runs by itself: fields keep their type defaults,
' except where an initializer is shown, until other members of the class set them.
Imports System.Drawing.Drawing2D
Imports System.Linq.Enumerable
Imports System.Net.NetworkInformation
Imports System.Net.WebSockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.Json
Imports System.Threading
Imports DirectShowLib
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports Microsoft.VisualBasic.ApplicationServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits Form

#Region " Costanti "

    Private Const DQ = 25
    Private Const FPSE = 6
    Private Const LatoTachimetroBase = 400
    Private Const MaxOffset = 1
    ''' <summary>
    ''' These three are ReadOnly rather than Const because a Point, a PointF or an array cannot be a
    ''' VB constant. They can be assigned only in a constructor, and for PiQuarti that fixes the
    ''' array reference, not its elements.
    ''' </summary>
    Private ReadOnly Passo As Point
    Private ReadOnly PiQuarti() As Double
    Private ReadOnly SogliaHC As PointF
    Private Const SogliaSuperGrigliaOK = 3
    Private Const Stability = 0.5
    Private Const Zoom = 5

#End Region

#Region " Enumerazioni "

    Private Const A_NessunaSorgente = -1
    Private Const A_File = 0
    Private Const A_Stream = 1

    ''' <summary>
    ''' AMR_OK is 0 and every rejection code is the negative of a distinct power of two, from -1 to
    ''' -16, so any rejection is below zero and negating one yields a single bit, for example -8
    ''' gives 8.
    ''' </summary>
    Private Const AMR_OK = 0
    Private Const AMR_NoPerBirapporto = -1
    Private Const AMR_NoPerDeltaVSingolo = -2
    Private Const AMR_NoPerDeltaVCoppia = -4
    Private Const AMR_NoPerDeltaP = -8
    Private Const AMR_NoPerDubbi = -16
    ''' <summary>
    ''' Its five characters match in count the five non-zero AMR_ codes, whose negations 1, 2, 4, 8
    ''' and 16 are bits 0 to 4.
    ''' </summary>
    Private Const AMR_StringaRifiuti = "BSCPD"
    ''' <summary>
    ''' The D_ values run from 0 to 9 without gaps, so they fit as indices of a ten-element array.
    ''' </summary>
    Private Const D_DimensioneMaxSuGriglia = 0
    Private Const D_DimensioneMinSuGriglia = 1
    Private Const D_LarghezzaSuGriglia = 2
    Private Const D_AltezzaSuGriglia = 3
    Private Const D_LarghezzaEllittica = 4
    Private Const D_AltezzaEllittica = 5
    Private Const D_AngoloAscissaGriglia = 6
    Private Const D_AngoloOrdinataGriglia = 7
    Private Const D_LarghezzaSuAsseX = 8
    Private Const D_AltezzaSuAsseY = 9

    Private Const F_RiconoscimentoGriglia = 0
    Private Const F_Inizializzazioni = 1
    Private Const F_AttesaPrimaBianca = 2
    Private Const F_RicercaPietre = 3
    ''' <summary>
    ''' H_OK is 0, the next codes run 1 to 9, and the last is 16. Because 1 to 9 use only bits 0 to
    ''' 3, 16 can be added to any of them and recovered with And 16, for example 9 + 16 = 25 and 25
    ''' And 16 = 16.
    ''' </summary>
    Private Const H_OK = 0
    Private Const H_TroppePietre = 1
    Private Const H_NoPuntiAllInfinito = 2
    Private Const H_PocheRetteSelezionate = 3
    Private Const H_NessunPuntoSuLineaTerra = 4
    Private Const H_NessunaGrigliaRegolamentare = 5
    Private Const H_NessunaDiagonale = 6
    Private Const H_FuoriDalGobanEsteso = 7
    Private Const H_VerticiFuoriDalFrame = 8
    Private Const H_AreaTroppoPiccola = 9
    Private Const H_PochePietreNonDecentrate = 16
    ''' <summary>
    ''' Each non-zero I_ code is a single bit: 1, 2, 4, 8, 16 and 64 in the low byte, and 65536 to
    ''' 524288 as bits 16 to 19. Several issues can therefore share one Integer, joined with Or and
    ''' tested with And.
    ''' </summary>
    Private Const I_OK = 0
    ''' <summary>
    ''' 896 is 128 + 256 + 512, bits 7 to 9, which no named I_ flag occupies.
    ''' </summary>
    Private Const I_MascheraSuperFunzione = 896
    Private Const I_HandicapNonInHoshi = 1
    Private Const I_HandicapMalDichiarato = 2
    Private Const I_PassoDaVerificare = 8
    Private Const I_SequenzaDaVerificare = 16
    Private Const I_MossaIllecita = 4
    Private Const I_InfrazioneKo = 64
    Private Const I_ColoreIllecito = 65536
    Private Const I_CoordinataXIllecita = 131072
    Private Const I_CoordinataYIllecita = 262144
    Private Const I_IntersezioneOccupata = 524288
    ''' <summary>
    ''' 2147483647 is Integer.MaxValue, with bits 0 to 30 set. And with it keeps every flag above
    ''' and clears only the sign bit.
    ''' </summary>
    Private Const I_MascheraTotale = 2147483647
    Private Const P_Spostare = 0
    Private Const P_ScambiareNera = 1
    Private Const S_Rosso = -1
    Private Const S_Giallo = 0
    Private Const S_Verde = 1
    ''' <summary>
    ''' S_Start shares the value 0 with S_Giallo, A_File and others, so a state should only be
    ''' compared with constants from its own group.
    ''' </summary>
    Public Const S_Start = 0
    ''' <summary>
    ''' S_Start to S_End take the values 0 to 4 in the listed order. S_Start, S_Run and S_End are
    ''' Public, so code outside the form can compare against them.
    ''' </summary>
    Public Const S_Run = 1
    Private Const S_Pause = 2
    Private Const S_Kifu = 3
    Public Const S_End = 4

#End Region

#Region " Variabili "

    Private Analisi As Integer
    Private AnnullaRipristinoMiniGoban As Boolean
    Private AvvisoScreenshot As Boolean

    ''' <summary>
    ''' Complex is a value type, so these start at 0 + 0i and are copied, not shared, on assignment.
    ''' </summary>
    Private BirapportoVertici As System.Numerics.Complex
    Private BirapportoVerticiConfermato As System.Numerics.Complex
    Private bmpFrame As Bitmap
    ''' <summary>
    ''' The position that ScoreCompute counts, filled by CalcolaEsito.
    ''' </summary>
    Private board(18, 18) As Integer
    Private BVToll As Double
    Private CannyQSuper As Image(Of Gray, Byte)
    Public CaricatoVK As Boolean
    ''' <summary>
    ''' ArrayList stores items as Object, so reading them back needs a cast.
    ''' </summary>
    Private Catturate As ArrayList
    Private ChiusuraEffettuata As Boolean

    Private ColoreCatturato As Integer
    Private Consecut As Integer
    Private Conteggio As Integer
    ''' <summary>
    ''' DateTime fields here start at DateTime.MinValue until the class sets them.
    ''' </summary>
    Private Cronometro As DateTime
    Private Cos() As Double
    Private DeltaSpazi As Point
    Public DG As Integer
    Public DG1 As Integer
    Private DimensioneFrameElaborato As Size
    Private DR() As Integer
    Private Dubbi As Integer
    Private DubbiSuper As Integer
    Private DuplicationCounter As Integer
    Private EffettuataCalibrazioneManuale As Boolean
    Private ELP() As Point
    Private Evidenzia As Boolean
    Private EvitareAMR As Boolean
    Private Fase As Integer
    Private FE As DateTime
    Private FEi As Integer
    Private FEv As Double
    ''' <summary>
    ''' Emgu Image and Mat objects wrap unmanaged buffers released by Dispose, so replacing one of
    ''' these fields without disposing the old value keeps its memory until finalization.
    ''' </summary>
    Private FileAttualeSuper As Image(Of Bgr, Byte)
    Private FileHLSAsync As Image(Of Hls, Byte)
    Private FileHLSsuper As Image(Of Hls, Byte)
    Private FileLetto As Mat
    Private FileOld As Mat
    Private FileOldN As Integer
    Private FileOriginale As Mat
    Private FontRatio As Double
    Private FormStatus As Integer()
    Private FrameEsaminati As Integer
    Private FramePrecedenti As Integer
    Private FrameTemporaneo As Image(Of Bgr, Byte)
    Private FrameTotali As String
    ''' <summary>
    ''' Array fields declared without bounds, such as these grids, stay Nothing until ReDim or an
    ''' assignment; indexing them earlier throws NullReferenceException.
    ''' </summary>
    Private Frammento(,) As Image(Of Gray, Byte)
    Private FrammentoROI(,) As Point
    Private Funzione(,) As Double
    Private FunzioneSuper(,) As Double
    Private Goban(,) As Point
    Private GobanAsync(,) As Point
    Private GobanAsyncVecchio(,) As Point
    Private GobanSuper(,) As Point
    Private GobanEsteso(,) As RettaHS
    Private GobanEstesoAsync(,) As RettaHS
    Private GobanEstInd As Point
    Private GobanEstIndAsync As Point
    Private GobanGrigio As Boolean
    Private GobanRGB As Color
    Private Griglia As TracciamentoGriglia
    Private GrigliaAsyncStabile As Integer
    Private GrigliaNera As Boolean
    Private Gruppo(,) As Integer
    ''' <summary>
    ''' ReadOnly lets this client be set only at declaration or in a constructor, so one instance
    ''' serves the whole form.
    ''' </summary>
    Private ReadOnly HTTPclient As System.Net.Http.HttpClient
    Private hWnd As IntPtr
    Private Incrocio() As Point
    Private IncrocioSup As Point
    Private IndiceSuper As Integer
    Private InizioAnalisi As DateTime
    Private LatoOrtogonale As Double
    ''' <summary>
    ''' A bound of 2 gives three elements, indexed 0 to 2.
    ''' </summary>
    Private LetturaVuoto(2) As Double
    Private LGColore As Integer
    Private LGTotL As Integer
    Private LiveForm As String
    Private LiveIP As String
    Private Matrice As Mat
    Private MatriceInversa As Mat
    Private Manuale As Boolean
    Private MediaL As Double
    Private MG() As Image(Of Bgr, Byte)
    Private MGPietre() As Image(Of Bgr, Byte)
    Private MinSize As Size
    Private Moltiplicatori() As Integer
    Private NB As Integer
    Private NN As Integer
    Private NodoGeometrico() As PointF
    Private NomeSorgenteVideo As String
    Private Numero As Integer
    Private NumeroAvvisi() As Integer
    Private NumeroSuper As Integer
    Private OGSBlackResigns As Boolean
    Private OGSIsBusy As Boolean
    ' The OGS server's address, read once at start; REST and websocket addresses come from it.
    Private ReadOnly OGSServer As String = If(Environment.GetEnvironmentVariable("VIDEOKIFU_OGS"), "https://online-go.com")
    ''' <summary>
    ''' A System.Threading.Timer runs its callback on a thread-pool thread, so any control it
    ''' touches must be reached through Invoke or BeginInvoke.
    ''' </summary>
    Private OGSTimer As System.Threading.Timer
    Private OldFrame As Integer
    Private OldMediaBC As Double
    Private OldMediaBH As Double
    Private OldMediaBL As Double
    Private OldMediaBO As Double
    Private OldMediaBS As Double
    Private OldMediaNC As Double
    Private OldMediaNH As Double
    Private OldMediaNL As Double
    Private OldMediaNO As Double
    Private OldMediaNS As Double
    Public Partita As Struttura
    Private PartitaSuper As Struttura
    Private PdV7D As Point7D
    Private Pframe As PointF
    Private Popup As PopupEdit
    Private PosN As String = "S"
    Private Preavvisi() As Integer
    Private PrimoTime(,) As Integer
    Private QOld As Image(Of Gray, Byte)
    Private RaiseFlag As Boolean
    Friend RegolePersonalizzate As Regolamento
    ''' <summary>
    ''' Inside the class, the name Rnd refers to this field, not to the Visual Basic Rnd function.
    ''' </summary>
    Private Rnd As Random
    Private Salva As Boolean
    Private ScreenshotSize As Size
    Public SelectedWebcam As String
    ''' <summary>
    ''' What tmrVideo does at the end of its tick: 1 goes on, 0 pauses, -1 ends the analysis.
    ''' </summary>
    Private Semaforo As Integer = 1
    Private SemaforoMain As Integer
    Private SemaforoSuper As Integer
    Private SemaforoWarning As Integer
    Private SG(,) As Size
    Private SGAsync(,) As Size
    Private SGSuper(,) As Size
    Private Sigmoid As Matrix(Of Byte)
    Private Sin() As Double
    Private Skip() As Boolean
    Private SpaziaturaHT As Boolean
    Private StatoMosse As String
    Private StatoProvv As String
    Private Tachimetro As Image(Of Bgr, Byte)
    Private TimeMachine() As Mat
    Private TimerAvvisi() As Date
    Private TMindex As Integer
    ''' <summary>
    ''' Visual Basic Collection objects index from 1, not 0.
    ''' </summary>
    Private TrovateB As Collection
    Private TrovateN As Collection
    Private TrovateV As Collection
    Private ToolTipP As PointF
    Private TotBianco As Double
    Private TotNero As Double
    Private UltimaFase As Integer
    Private UltimoStato As String
    Private UltimoZoom As Point
    Private Valori() As Double
    Private ValoriSuper() As Double
    Private VFPindex As Integer
    Private VisualizzareSG As Boolean
    Private VKTVstrings() As String
    Private Warning As Integer
    Public WCD As WindowCaptureData
    Public WinRect As Rect
    ''' <summary>
    ''' A ClientWebSocket connects only once; after it closes or fails, a new instance is needed to
    ''' connect again.
    ''' </summary>
    Private WSClientBlack As ClientWebSocket
    Private WSClientWhite As ClientWebSocket

#End Region

#Region " Componenti "

    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblSoglia As Label
    Friend WithEvents cmdAvviso As Button
    Friend WithEvents cboFinestre As ComboBox
    ''' <summary>
    ''' Windows Forms timers raise Tick on the UI thread, unlike OGSTimer, so their handlers can
    ''' touch controls directly.
    ''' </summary>
    Friend WithEvents tmrVKTV As System.Windows.Forms.Timer
    Friend WithEvents cboFPS As ComboBox
    Friend WithEvents lblFPS As Label
    Friend WithEvents cboRotazione As ComboBox
    Friend WithEvents tmrOGSChat As System.Windows.Forms.Timer

#End Region

#Region " Declare "

    ''' <summary>
    ''' Returns an HRESULT that is 0 on success. cbAttribute must equal the Rectangle's size in
    ''' bytes, four Integers or 16.
    ''' </summary>
    <DllImport("dwmapi.dll", SetLastError:=True)>
    Friend Shared Function DwmGetWindowAttribute(ByVal hwnd As IntPtr,
                                                 ByVal dwAttribute As DWMWINDOWATTRIBUTE,
                                                 ByRef pvAttribute As Rectangle,
                                                 ByVal cbAttribute As Integer) As Integer
    End Function

    ''' <summary>
    ''' Both declarations bind the same user32 export under different names. The callback runs once
    ''' per top-level window with lParam passed through, and returning False stops the enumeration.
    ''' </summary>
    Private Declare Function EnumWindowsDllImport Lib "user32.dll" Alias "EnumWindows" (ByVal callback As EnumWindowsCallback, ByVal lParam As Integer) As Integer

    Private Declare Function EnumWindows Lib "user32.dll" (ByVal callback As EnumWindowsCallback, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' FindWindowA and the other "A" aliases marshal strings as ANSI. Title characters outside the
    ''' system code page then fail to match, or come back as "?". LPStr passes Nothing as a null
    ''' pointer, where Mono throws on a VB String passed by reference.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr

    ''' <summary>
    ''' Returns 0 when the window has no parent or owner.
    ''' </summary>
    Private Declare Function GetParent Lib "user32.dll" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' wCmd selects the relation, such as next sibling or owner; the result is 0 when no window
    ''' holds it.
    ''' </summary>
    Private Declare Function GetWindow Lib "user32.dll" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer

    ''' <summary>
    ''' nIndex picks the value read; for instance -16 returns the window style bits.
    ''' </summary>
    Private Declare Function GetWindowLong Lib "user32.dll" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' True when the window and its parents carry the visible style, even if other windows cover
    ''' it.
    ''' </summary>
    Private Declare Function IsWindowVisible Lib "user32.dll" (ByVal hwnd As Integer) As Boolean

    ''' <summary>
    ''' Draws the window into the device context hdcBlt even when it is covered, and returns
    ''' non-zero on success.
    ''' </summary>
    Private Declare Function PrintWindow Lib "User32.dll" (ByVal hWnd As IntPtr, ByVal hdcBlt As IntPtr, ByVal nFlags As Integer) As Integer

    ''' <summary>
    ''' As a Sub it discards the copied length. The StringBuilder needs a capacity of at least
    ''' nMaxCount, and the text is cut to nMaxCount - 1 characters; with 256, at most 255 are kept.
    ''' </summary>
    Private Declare Sub GetWindowText Lib "user32.dll" Alias "GetWindowTextA" (ByVal hWnd As Integer, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer)

    ''' <summary>
    ''' Compares runs of digits by numeric value and ignores case, so "frame2" sorts before
    ''' "frame10". It returns a negative, zero or positive Integer, which suits a Comparison for
    ''' Sort.
    ''' </summary>
    Private Declare Unicode Function StrCmpLogicalW Lib "shlwapi.dll" (ByVal s1 As String, ByVal s2 As String) As Integer

#End Region

End Class ' frmMain
