' Holds the program's shared state and helpers: settings structures for handicap, rules, unsharp
' masking and broadcasting over FTP and OGS, language and rule constants, and an
' English-to-Italian text table. Dizionario fills DictIT with pairs keyed by the English text. D
' then returns a text in the requested or current language, and DKey maps a shown text back to its
' English key. The three FTP helpers build a request from a VideoKifuTV value by joining
' FTPDestination with a file name, and report success as "OK" or failure as the exception message
' instead of throwing. TipoRegole compares a Regolamento's five flags with the fixed presets and
' returns the matching R_ constant.
Imports System.IO
Imports System.Net
Imports Emgu.CV
Module modVideoKifu
    ''' <summary>
    ''' Groups handicap data: a flag for stones placed on the hoshi points, a stone count held in
    ''' Pietre, and SGF text.
    ''' </summary>
    Public Structure Handicap
        Public InHoshi As Boolean
        Public Pietre As Integer
        Public SGF As String
    End Structure
    ''' <summary>
    ''' Pairs a chat message with a Boolean that records whether it has been sent; VideoKifuTV
    ''' carries one of these in its OGSChat field.
    ''' </summary>
    Public Structure OGSChatData
        Public Message As String
        Public Sent As Boolean
    End Structure
    ''' <summary>
    ''' Describes a rule set as separate switches so that any mix can be stored; TipoRegole reads
    ''' every field except Nome to tell whether the mix equals a named preset.
    ''' </summary>
    Public Structure Regolamento
        Public ConteggioTerritorio As Boolean
        Public HandicapInHoshi As Boolean
        Public IllecitoSconfitta As Boolean
        ''' <summary>
        ''' Holds one of the K_ constants declared below; TipoRegole compares it against
        ''' K_Giapponese, K_SuperPosizionale, K_SuperSituazionale and K_Ing, so any other value ends
        ''' up as R_Personalizzato.
        ''' </summary>
        Public Ko As Integer
        Public Nome As String
        Public SuicidioAmmesso As Boolean
    End Structure
    ''' <summary>
    ''' Holds the three unsharp-mask parameters; Raggio is the only fractional one, while Fattore
    ''' and Soglia are whole numbers.
    ''' </summary>
    Public Structure UnSharpMasking
        Public Fattore As Integer
        Public Raggio As Double
        Public Soglia As Integer
    End Structure
    ''' <summary>
    ''' Collects the FTP and OGS broadcast settings in one value. FTPdel, FTPget and FTPput take it
    ''' ByVal, so as a structure it is copied on each call and nothing they do can change the module
    ''' field VKTV.
    ''' </summary>
    Public Structure VideoKifuTV
        ''' <summary>
        ''' Read only by FTPput, which inserts it in braces before the name of .sgf files sent to
        ''' the built-in default destination.
        ''' </summary>
        Public FTPAlias As String
        Public FTPDestination As String
        Public FTPEnabled As Boolean
        Public FTPPassword As String
        Public FTPUsername As String
        Public GameID As String
        Public OGSBlackID As String
        Public OGSBlackJWT As String
        Public OGSBlackPassword As String
        Public OGSBlackToken As String
        Public OGSBlackUsername As String
        Public OGSChallengeID As String
        ''' <summary>
        ''' A nested structure, so copying VideoKifuTV also copies the message text and its Sent
        ''' flag.
        ''' </summary>
        Public OGSChat As OGSChatData
        Public OGSEnabled As Boolean
        Public OGSGameID As String
        Public OGSLastSGF As String
        Public OGSRules As String
        Public OGSTimeout As Integer
        Public OGSWhiteID As String
        Public OGSWhiteJWT As String
        Public OGSWhitePassword As String
        Public OGSWhiteToken As String
        Public OGSWhiteUsername As String
    End Structure
    Public Const EdizioneSpeciale As String = ""
    ''' <summary>
    ''' Language indices used by the Select Case in D and DKey; they must stay within 0 to
    ''' LingueTotali - 1, or the range check there would redirect them to L.
    ''' </summary>
    Public Const en As Integer = 0
    Public Const it As Integer = 1
    Public Const LatoMax As Integer = 1600
    ''' <summary>
    ''' Upper bound for the language checks in D and DKey; adding a language means raising this
    ''' count and adding a matching Case branch to both functions.
    ''' </summary>
    Public Const LingueTotali As Integer = 2
    ''' <summary>
    ''' Applied as the Timeout of every FTP request in this module; FtpWebRequest reads it in
    ''' milliseconds, so requests give up after 12 seconds.
    ''' </summary>
    Public Const NetTimeout As Integer = 12000
    Public Const Pausa As Integer = 15
    Public Const Titolo As String = "VideoKifu by Luca Bianchi & Paolo Rossi"
    ''' <summary>
    ''' An untyped ArrayList, so items are stored as Object and readers must cast them back.
    ''' </summary>
    Public VKTerminali As New ArrayList
    Public Versione As String = Format(My.Application.Info.Version.Major, "") & "." & Format(My.Application.Info.Version.Minor, "") & "." & Format(My.Application.Info.Version.Build, "")
    ''' <summary>
    ''' An Emgu.CV capture object, left as Nothing until a source is opened, so users must check for
    ''' Nothing before reading frames.
    ''' </summary>
    Public CaptureZ As VideoCapture = Nothing
    ''' <summary>
    ''' Empty until Dizionario runs; the keys are the English texts and the values their Italian
    ''' versions, so D and DKey both depend on it having been filled.
    ''' </summary>
    Public DictIT As New Dictionary(Of String, String)
    Public H As Handicap
    Public HomePath As String
    ''' <summary>
    ''' Current interface language; D and DKey fall back to it whenever the Lingua they receive is
    ''' outside the valid range.
    ''' </summary>
    Public L As Integer = en
    Public Offset As New Point(0, 0)
    Public Regole As Regolamento
    Public Ritaglio As New Size(-1, -1)
    Public Status As Integer = 0
    Public UserAddress As String = ""
    Public UserName As String = ""
    Public UserPassword As String = ""
    Public USM As UnSharpMasking
    Public VKTV As VideoKifuTV
    ''' <summary>
    ''' Ko-rule identifiers stored in Regolamento.Ko; the values 0 to 7 are only compared for
    ''' equality, and their order is never used.
    ''' </summary>
    Public Const K_Giapponese As Integer = 0
    Public Const K_SuperPosizionale As Integer = 1
    Public Const K_SuperSituazionale As Integer = 2
    Public Const K_SuperSituazionaleNaturale As Integer = 3
    Public Const K_Ing As Integer = 4
    Public Const K_CicloLungo As Integer = 5
    Public Const K_CicloCorto As Integer = 6
    Public Const K_Fisso As Integer = 7
    ''' <summary>
    ''' Results of TipoRegole; R_Personalizzato is the fallback for any rule mix that matches none
    ''' of the five presets.
    ''' </summary>
    Public Const R_AGA As Integer = 0
    Public Const R_Cinese As Integer = 1
    Public Const R_Giapponese As Integer = 2
    Public Const R_GOE As Integer = 3
    Public Const R_NZ As Integer = 4
    Public Const R_Personalizzato As Integer = 5

    ''' <summary>
    ''' Translates by using the English text itself as the key. English returns the key back and
    ''' Italian returns the stored value, but both give a text only when the key is registered in
    ''' DictIT. Callers get an empty string rather than an exception for unknown keys.
    ''' </summary>
    Public Function D(ByVal DKey As String, Optional ByVal Lingua As Integer = -1) As String
        ' While HomePath is not set, every lookup yields an empty string, so texts requested
        ' before initialisation appear blank.
        If String.IsNullOrEmpty(DKey) Or String.IsNullOrEmpty(HomePath) Then Return ""
        ' Lingua defaults to -1, so a call without it uses the current language L; a value such as
        ' 5 is treated the same way.
        If Lingua < 0 Or Lingua >= LingueTotali Then Lingua = L
        Select Case Lingua
            ' English texts are not stored separately. The key is returned as it is, but only when
            ' it is registered, so D("Black", en) gives "Black" while a misspelt "Blak" gives an
            ' empty string in English too.
            Case en
                ' Dictionary sulla seguente lingua:
                If DictIT.ContainsKey(DKey) Then
                    Return DKey
                Else
                    Return ""
                End If
            ' For example, D("Black", it) looks up "Black" and returns "Nero"; tokens such as
            ' "###", "???" or "$$$" appear unchanged in both texts, so any substitution done after
            ' the lookup works in either language.
            Case it
                ' Dictionary sulla seguente lingua:
                If DictIT.ContainsKey(DKey) Then Return DictIT(DKey)
        End Select
        ' Reached for an Italian lookup whose key is missing, so a missing Italian entry shows
        ' blank instead of falling back to English.
        Return ""
    End Function

    ''' <summary>
    ''' Fills DictIT with Dictionary.Add, which throws ArgumentException on a key that is already
    ''' present. The sub can therefore run only once per session, and a new entry must not repeat an
    ''' existing key. Two keys are built from VKTV's OGS usernames, so those must hold their final
    ''' values before this runs.
    ''' </summary>
    Public Sub Dizionario()

        ' Traduzione dei messaggi
        DictIT.Add("  [...] Look the complete list up in the SGF file.", "  [...] Consultare la lista completa nel file SGF.")
        DictIT.Add(" - Analysis paused", " - Analisi in pausa")
        DictIT.Add("  N.", "  N.")
        DictIT.Add(" by resignation.", " per abbandono.")
        DictIT.Add(" frames have been examined", " fotogrammi sono stati esaminati")
        DictIT.Add(" making a total of ", " per un totale di ")
        DictIT.Add(" point", " punto")
        DictIT.Add(" points", " punti")
        DictIT.Add("(area scoring", "(conteggio della superficie")
        DictIT.Add("(territory scoring", "(conteggio del territorio")
        DictIT.Add("; default komi: ", "; komi predefinito: ")
        DictIT.Add("; komi: ", "; komi: ")
        DictIT.Add("?", "?")
        DictIT.Add("### played ", "### ha giocato ")
        ' Entries identical in both languages are still needed. Without them D would return an
        ' empty string.
        DictIT.Add("0", "0")
        DictIT.Add("372", "466")
        DictIT.Add("A test file was sent to """ & "???" & """ and later it was retrieved, obtaining a different file.", "Un file di prova è stato spedito a """ & "???" & """ e successivamente recuperato, ottenendo un file differente dall'originale.")
        DictIT.Add("About VideoKifu", "Informazioni su VideoKifu")
        DictIT.Add("Add stone here (???)...", "Aggiungere una pietra qua (???)...")
        DictIT.Add("&Address:", "&Indirizzo:")
        DictIT.Add("Address (press <Enter> to confirm):", "Indirizzo (premere <Invio> per confermare):")
        DictIT.Add("Advanced options", "Opzioni avanzate")
        DictIT.Add("AGA", "AGA")
        DictIT.Add("Alias:", "Alias:")
        DictIT.Add("Allowed", "Permesso")
        DictIT.Add("Always show coordinates and recognized stones", "Mostra sempre le coordinate e le pietre riconosciute")
        DictIT.Add("Amount (%):", "Fattore (%):")
        DictIT.Add("1/1 (analyse each frame)", "1/1 (analizza tutti i fotogrammi)")
        DictIT.Add("###/1 (analyse each frame ### times)", "###/1 (analizza ogni fotogramma ### volte)")
        DictIT.Add("1/### (analyse one frame every ###)", "1/### (analizza un fotogramma ogni ###)")
        DictIT.Add("Analysis ", "Analisi ")
        DictIT.Add("Area", "Area")
        DictIT.Add("Automatic", "Automatico")
        DictIT.Add("Automatically maximise/demaximise the main window", "Massimizza/demassimizza automaticamente la finestra principale")
        ' Colour letters are translated too. Because "W" becomes "B", the Italian "B" means White,
        ' which matters when DKey maps a shown letter back to its key.
        DictIT.Add("B", "N")
        DictIT.Add("B+", "N+")
        DictIT.Add("B+F", "N+F")
        DictIT.Add("B+Forfeit", "N+Forfeit")
        DictIT.Add("B+R", "N+A")
        DictIT.Add("B+Resign", "N+Abbandono")
        DictIT.Add("B+T", "N+T")
        DictIT.Add("B+Time", "N+Tempo")
        DictIT.Add("Black", "Nero")
        DictIT.Add("Black team", "Team Nero")
        DictIT.Add("Black wins by ", "Nero vince di ")
        DictIT.Add("Broadcast:", "Trasmissione:")
        DictIT.Add("Broadcast error: no game created on OGS.", "Errore di trasmissine: nessuna partita creata su OGS.")
        DictIT.Add("Broadcast error: OGS is currently unavailable.", "Errore di trasmissione: OGS non è attualmente disponibile.")
        DictIT.Add("breach of the selected ko rule", "infrazione alla regola del ko selezionata")
        DictIT.Add("Browse...", "Sfoglia...")
        DictIT.Add("but it was possibly won by ", "ma probabilmente ha vinto il ")
        DictIT.Add("Byo-yomi:", "Byo-yomi:")
        DictIT.Add("&Cancel", "&Annulla")
        DictIT.Add("certain move", "mossa affidabile")
        DictIT.Add("Check FTP Settings", "Verificare impostazioni FTP")
        DictIT.Add("Chinese", "Cinesi")
        DictIT.Add("Click ", "Fare click ")
        DictIT.Add("Click on a cell:" & vbNewLine & "in the left or right column to highlight the move" & vbNewLine & "on the text of the move to edit it",
                   "Fare click sulle celle:" & vbNewLine & "nella colonna sinistra o destra per evidenziare la mossa" & vbNewLine & "sul testo della mossa per modificarla")
        DictIT.Add("Click on a cell:" & vbNewLine & "in the left column to show the corresponding frame" & vbNewLine & "in the right column to highlight the move" & vbNewLine & "on the text of the move to edit it",
                   "Fare click sulle celle:" & vbNewLine & "nella colonna sinistra per visualizzare il relativo fotogramma" & vbNewLine & "nella colonna destra per evidenziare la mossa" & vbNewLine & "sul testo della mossa per modificarla")
        DictIT.Add("Click or use the arrow keys" & vbNewLine & "for precisely pinpointing the" & vbNewLine & "corner of the grid (the red dot).",
                   "Fare click o usare i tasti freccia per" & vbNewLine & "localizzare con precisione il vertice" & vbNewLine & "della griglia (il punto rosso).")
        DictIT.Add("Click to manage broadcast", "Fare click per gestire le trasmissioni")
        DictIT.Add("[Click to modify]", "[Fare click per modificare]")
        DictIT.Add("Click to use the magnified area" & vbNewLine & "on the right or use the arrow keys" & vbNewLine & "for precisely pinpointing the" & vbNewLine & "corner of the grid (the red dot).",
                   "Fare click per sfruttare l'ingrandimento" & vbNewLine & "a destra o usare i tasti freccia per" & vbNewLine & "localizzare con precisione il vertice" & vbNewLine & "della griglia (il punto rosso).")
        DictIT.Add("Closing the game on OGS, please wait...", "Chiusura della partita su OGS, attendere prego...")
        DictIT.Add("cm", "cm")
        DictIT.Add("Computed", "Calcolata")
        DictIT.Add("Create kifu. Width:", "Genera kifu. Larghezza:")
        DictIT.Add("Create SGF file", "Creazione file SGF")
        DictIT.Add("Create SGF file and kifu", "Creazione file SGF e kifu")
        DictIT.Add("Creating kifu. Please wait...", "Creazione del kifu. Attendere prego...")
        DictIT.Add("Creating kifu.", "Creazione del kifu.")
        DictIT.Add("Crop", "Ritaglio")
        DictIT.Add("Customised", "Personalizzate")
        DictIT.Add("Data entry and initialisations.", "Immissione dati e inizializzazioni.")
        DictIT.Add("Date (yyyy-mm-dd):", "Data (aaaa-mm-gg):")
        DictIT.Add("Date: ", "Data: ")
        DictIT.Add("&Destination directory:", "&Cartella di destinazione:")
        DictIT.Add("Details...", "Dettagli...")
        DictIT.Add("&Disable automatic grid tracking", "&Disabilita il tracciamento automatico della griglia")
        DictIT.Add("Disabled", "Disattivo")
        DictIT.Add("&Display (refresh needed)", "&Visualizzazione (aggiornamento necessario)")
        DictIT.Add("&Display (these options may slow down VideoKifu)", "&Visualizzazione (queste opzioni possono rallentare VideoKifu)")
        DictIT.Add("Do not swap any stone", "Non invertire alcuna pietra")
        DictIT.Add("Donate.png", "Donazione.png")
        DictIT.Add("DPI:", "DPI:")
        DictIT.Add("Draw", "Patta")
        DictIT.Add("Enabled", "Attivo")
        DictIT.Add("End game", "Fine partita")
        DictIT.Add("End of broadcast from VideoKifu.", "Fine della trasmissione da VideoKifu.")
        DictIT.Add("Error", "Errore")
        DictIT.Add("Error: the file contents are corrupt.", "Errore: il contenuto del file è corrotto.")
        DictIT.Add("&Evaluate score", "Stima del &punteggio")
        DictIT.Add("evaluation in progress... please, wait!", "calcolo in corso... si prega di attendere!")
        DictIT.Add("Event: ", "Evento: ")
        DictIT.Add("Exact name of the window to be captured:", "Nome esatto della finestra da catturare:")
        DictIT.Add("Exit VideoKifu", "Chiusura di VideoKifu")
        DictIT.Add("Fixed-ko", "Ko fisso")
        DictIT.Add("&Focal length [", "&Distanza focale [")
        DictIT.Add("Forbidden", "Vietato")
        DictIT.Add("Forfeits the game", "Fa perdere la partita")
        DictIT.Add("FPS", "FPS")
        DictIT.Add("Frame", "Fotogramma")
        ' Keeps the "###" and "#T#" tokens in both languages so that the same replacement can fill
        ' in the frame number and the total.
        DictIT.Add("Frame ### (out of #T#)", "Fotogramma ### (su #T#)")
        DictIT.Add("Frames", "Fotogrammi")
        DictIT.Add("Frames will be automatically reduced to a maximum side of ### pixels.", "I fotogrammi saranno automaticamente ridotti a un lato massimo di ### pixel.")
        DictIT.Add("Free positioning", "Posizionamento libero")
        DictIT.Add("Game analysis already existing in the file:", "L'analisi della partita era già esistente nel file:")
        DictIT.Add("Game analysis saved in the file:", "L'analisi della partita è stata salvata nel file:")
        DictIT.Add("Game details", "Dettagli della partita")
        DictIT.Add("game in progress...", "partita in corso...")
        DictIT.Add("Game name:", "Nome della partita:")
        ' The "$$$" token appears in both versions so the section name can be put in after
        ' translation.
        DictIT.Add("Games will be streamed and stored in ""$$$"" section of:" & vbNewLine & "https://kifu-archive.example/",
                   "Le partite saranno trasmesse e salvate nella sezione ""$$$"" di:" & vbNewLine & "https://kifu-archive.example/")
        DictIT.Add("GOE", "GOE")
        DictIT.Add("Grid:", "Griglia:")
        DictIT.Add("&Handicap", "&Handicap")
        DictIT.Add("handicap stones not in hoshi", "pietre di handicap non negli hoshi")
        DictIT.Add("Height (###):", "Altezza (###):")
        DictIT.Add("&Help", "&Aiuto")
        DictIT.Add("https://creativecommons.org/licenses/by-nc-nd/4.0/", "https://creativecommons.org/licenses/by-nc-nd/4.0/deed.it")
        DictIT.Add("If you start the analysis with a manual calibration of the grid, instead of the automatic one, grid's movements will NOT be tracked during the game." & vbNewLine &
                   "Do you want to continue?", "Se si avvia l'analisi con la calibrazione manuale della griglia, anziché quella automatica, i movimenti del goban NON verranno tracciati durante la partita." & vbNewLine &
                   "Continuare?")
        DictIT.Add("&Illegal move", "Mossa &illegale")
        DictIT.Add("illicit stone colour", "colore della pietra illecito")
        DictIT.Add("illicit horizontal coordinate", "coordinata orizzontale illecita")
        DictIT.Add("illicit vertical coordinate", "coordinata verticale illecita")
        DictIT.Add("in", "pollici")
        DictIT.Add("in columns' header to copy all the moves", "nell'intestazione delle colonne per copiare tutte le mosse")
        DictIT.Add("Ing", "Ing")
        DictIT.Add("Insert new row in the selected position", "Inserimento riga nella posizione selezionata")
        DictIT.Add("Insert move number for the stone to be placed in ??? (0 for a handicap stone):", "Inserire il numero di mossa per la pietra da posizionare in ??? (0 per una pietra di handicap):")
        DictIT.Add("IP camera", "Telecamera IP")
        DictIT.Add("Is regarded as a pass", "Considerata come un passo")
        DictIT.Add("It is impossible to load the file:", "Impossibile caricare il file:")
        DictIT.Add("It is impossible to save the analysis of the game.", "Impossibile salvare l'analisi della partita.")
        DictIT.Add("It looks like the game ended before the analysis was stopped. Please, select the position most resembling the real final one (further edits will be possible later).",
                   "La partita è forse terminata prima che l'analisi fosse interrotta. Selezionare la posizione che meglio assomiglia a quella finale reale (sarà poi possibile effettuare ulteriori modifiche).")
        DictIT.Add("Japanese", "Giapponesi")
        DictIT.Add("Japanese style", "Alla giapponese")
        DictIT.Add("Kifu saved at the address:", "Il kifu è stato creato all'indirizzo:")
        DictIT.Add("&Ko rule", "Regola del &ko")
        DictIT.Add("Komi:", "Komi:")
        DictIT.Add("&Language", "&Lingua")
        DictIT.Add("Latest analysed frame (###)", "Ultimo fotogramma elaborato (###)")
        DictIT.Add("Left (###):", "Estremo sinistro (###):")
        ' The key embeds the OGS usernames that VKTV holds at the moment Dizionario runs. A later
        ' lookup must rebuild exactly the same text. If the usernames have changed since, the
        ' lookup returns an empty string.
        DictIT.Add("Live broadcasts will be displayed in the ""Active Games"" list of " & VKTV.OGSWhiteUsername & " and " & VKTV.OGSBlackUsername & " OGS accounts. Completed games are stored in their respective ""Game History"".",
                   "Le dirette saranno visibili nell'elenco delle ""Partite Attive"" degli account " & VKTV.OGSWhiteUsername & " e " & VKTV.OGSBlackUsername & " di OGS. Le partite concluse sono salvate nei rispettivi ""Storico Partite"".")
        DictIT.Add("&Live feed:", "&Diretta:")
        DictIT.Add("Looking for goban position.", "Ricerca della posizione del goban.")
        DictIT.Add("Long cycle", "Ciclo lungo")
        DictIT.Add("Looking for player's moves.", "Riconoscimento delle mosse.")
        DictIT.Add("Main time (seconds):", "Tempo principale (sec.):")
        DictIT.Add("Manage &broadcast...", "Gestione &trasmissioni...")
        DictIT.Add("Manual", "Manuale")
        DictIT.Add("Manually realign the grid", "Riallineamento manuale della griglia")
        DictIT.Add("Mark this move (???) as certain", "Considerare questa mossa (???) come affidabile")
        DictIT.Add("Move", "Mossa")
        DictIT.Add("Moves", "Mosse")
        DictIT.Add("moves", "mosse")
        DictIT.Add("n/a", "n.a.")
        DictIT.Add("&Name:", "&Nome:")
        DictIT.Add("Natural situational superko", "Superko situazionale naturale")
        DictIT.Add("Next move", "Mossa successiva")
        DictIT.Add("No move has been played yet!", "Non è ancora stata giocata alcuna mossa!")
        DictIT.Add("No rotation", "Nessuna rotazione")
        DictIT.Add("not empty intersection", "intersezione non vuota")
        ' Like the key above, this one depends on VKTV, but only on OGSWhiteUsername, so a lookup
        ' matches only while White's username is the one present when Dizionario ran.
        DictIT.Add("Notes and restrictions." & vbNewLine &
                   "1. When VideoKifu is closed, the game will be ended as a resignation, regardless of the actual result." & vbNewLine &
                   "2. If filled in, the fields under ""Game details"" will be sent as chat messages." & vbNewLine &
                   "3. In case of ""Customised"" (unsupported) rules, the default ""Japanese"" ones will be set." & vbNewLine &
                   "4. Handicap is not supported: any handicap stone will be simulated with " & VKTV.OGSWhiteUsername & "'s Passes.", "Note e restrizioni." & vbNewLine &
                   "1. Alla chiusura di VideoKifu la partita verrà terminata con un abbandono, a prescindere dall'esito effettivo." & vbNewLine &
                   "2. Se compilati, i campi dei ""Dettagli della partita"" verranno inviati come messaggi di chat." & vbNewLine &
                   "3. In caso di regole ""Personalizzate"" (non supportate), verranno impostate quelle ""Giapponesi"" predefinite." & vbNewLine &
                   "4. Lo handicap non è gestito: eventuali pietre di handicap verranno simulate con dei Passi di " & VKTV.OGSWhiteUsername & ".")
        DictIT.Add("number of handicap stones wrongly declared", "numero di pietre di handicap dichiarato erroneamente")
        DictIT.Add("NZ", "Neozelandesi")
        DictIT.Add("&OK", "&OK")
        DictIT.Add("One frame has been examined", "È stato esaminato un fotogramma")
        DictIT.Add("Open file", "Scelta file")
        DictIT.Add("Options", "Opzioni")
        DictIT.Add("Outside", "Esterno")
        DictIT.Add("Pass", "Passo")
        DictIT.Add("Passes:", "Passi:")
        DictIT.Add("&Password:", "&Password:")
        DictIT.Add("Password:", "Password:")
        DictIT.Add("pixel", "pixel")
        DictIT.Add("Place:", "Luogo:")
        DictIT.Add("Play a beep after each move", "Avviso sonoro dopo ogni mossa")
        DictIT.Add("Please, enter complete credentials of your FTP account.", "Inserire le credenziali complete dell'account FTP.")
        DictIT.Add("Please, load the correct video file for the selected analysis.", "Si prega di caricare il corretto file video relativo all'analisi selezionata.")
        DictIT.Add("Please, restore it from a distribution of VideoKifu v???", "Ripristinarlo da una distribuzione di VideoKifu v???")
        DictIT.Add("Please, review the list of the moves and amend any error, then press the button to ", "Controllare l'elenco delle mosse e correggere eventuali errori, poi premere il bottone per la ")
        DictIT.Add("Positional superko", "Superko posizionale")
        DictIT.Add("possible breach of the selected ko rule", "possibile infrazione alla regola del ko selezionata")
        DictIT.Add("Press the button to update the evaluation", "Premere il bottone per aggiornare la stima")
        DictIT.Add("Previous move", "Mossa precedente")
        DictIT.Add("Processing completed.", "Elaborazione terminata.")
        DictIT.Add("Projective", "Proiettiva")
        DictIT.Add("&Publish current position", "&Pubblicare la posizione attuale")
        DictIT.Add("Publish the game on &FTP server", "Pubblica la partita su server &FTP")
        DictIT.Add("Publish the game on O&GS", "Pubblica la partita su O&GS")
        DictIT.Add("Radius (pixels):", "Raggio (pixel):")
        ' File names can also be keys, so calling D on them picks the language-specific read-me or
        ' image file.
        DictIT.Add("ReadMe.EN", "ReadMe.IT")
        DictIT.Add("Registered to: ???", "Registrato a: ???")
        DictIT.Add("Registration", "Registrazione")
        DictIT.Add("Registration data", "Dati di registrazione")
        DictIT.Add("Remote destination path:", "Percorso remoto di destinazione:")
        DictIT.Add("Remove all warnings", "Rimuovere tutti gli avvisi")
        DictIT.Add("Remove selected row", "Rimozione riga selezionata")
        DictIT.Add("Remove this move (???)...", "Rimuovere questa mossa (???)...")
        DictIT.Add("Remove warning: ", "Eliminare l'avviso: ")
        DictIT.Add("Repetitions:", "Ripetizioni:")
        DictIT.Add("&Resolution [", "&Risoluzione [")
        DictIT.Add("Result:", "Esito:")
        DictIT.Add("Rotate 90° clockwise", "Ruotare di 90° in senso orario")
        DictIT.Add("Rotate 90° counterclockwise", "Ruotare di 90° in senso antiorario")
        DictIT.Add("Rotate 180°", "Ruotare di 180°")
        DictIT.Add("Round:", "Turno:")
        DictIT.Add("&Rules:", "&Regole:")
        DictIT.Add("&Save game analysis now", "&Salvataggio immediato dell'analisi della partita")
        DictIT.Add("Saving kifu.", "Salvataggio del kifu.")
        DictIT.Add("Score estimated after move ???", "Punteggio stimato dopo la mossa ???")
        DictIT.Add("Scoring &method", "Assegnazione del &punteggio")
        DictIT.Add("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", "Schermata (almeno una porzione della finestra da catturare DEVE essere visibile sullo schermo)")
        DictIT.Add("Select destination directory", "Scelta cartella di destinazione")
        DictIT.Add("Select video or VK file...", "Seleziona file video o VK...")
        DictIT.Add("Select with the mouse or arrow keys the point of view from which SGF file and/or kifu of the game will be created.",
                   "Selezionare, con il mouse o i tasti freccia, il lato del goban dal punto di vista del quale verranno creati il file SGF e/o il kifu della partita.")
        DictIT.Add("Selecting point of view for SGF file and/or kifu.", "Scelta del punto di vista per file SGF e/o kifu.")
        DictIT.Add("Sending current position...", "Pubblicazione della posizione attuale...")
        DictIT.Add("Set", "Imposta")
        DictIT.Add("S&ettings...", "&Impostazioni...")
        DictIT.Add("SGF file saved at the address:", "Il file SGF è stato creato all'indirizzo:")
        ' Uses the numbered tokens "?1?" and "?2?" so that two different values can be filled in,
        ' in either language.
        DictIT.Add("Shift move ""?1?"" here (?2?)", "Spostare la mossa ""?1?"" qua (?2?)")
        DictIT.Add("Shift this move (???) to [right click again to select destination]", "Spostare questa mossa (???) in [rifare click destro per selezionare la destinazione]")
        DictIT.Add("Short cycle", "Ciclo corto")
        DictIT.Add("&Show", "&Mostra")
        DictIT.Add("Show frames during processing", "Mostra i fotogrammi durante l'elaborazione")
        DictIT.Add("Show rectified frames", "Mostra fotogrammi rettificati")
        DictIT.Add("Show tooltips on standard controls", "Mostra i tooltip sui controlli standard")
        DictIT.Add("Situational superko", "Superko situazionale")
        DictIT.Add("Sorry, registration data are not valid.", "I dati di registrazione non sono validi.")
        DictIT.Add("Sorry, this is a demo version of VideoKifu: the analysis ends now. Please, consider making a donation if you are interested in the complete version. More details in the ""About VideoKifu"" window.",
                   "Questa è una versione dimostrativa di VideoKifu: l'analisi termina adesso. Si prega di fare una donazione per avere la versione completa. Maggiori dettagli nella finestra ""Informazioni su VideoKifu"".")
        DictIT.Add("Special thanks to:", "Ringraziamenti speciali a:")
        DictIT.Add("Start/pause processing", "Avvio/pausa elaborazione")
        DictIT.Add("stone possibly wrongly recognised", "pietra forse riconosciuta erroneamente")
        DictIT.Add("stone possibly recognised late", "pietra forse riconosciuta in ritardo")
        DictIT.Add("&Suicide", "&Suicidio")
        DictIT.Add("suicide move", "mossa suicida")
        DictIT.Add("&Sundries", "V&arie")
        DictIT.Add("Swap all the couples of stones after the selected stone onwards", "Invertire tutte le coppie di pietre a partire dalla pietra successiva a quella selezionata")
        DictIT.Add("Swap all the couples of stones from the selected stone onwards", "Invertire tutte le coppie di pietre a partire dalla pietra selezionata")
        DictIT.Add("Swap move ""?1?"" with move ""?2?""", "Scambiare la mossa ""?1?"" con la mossa ""?2?""")
        DictIT.Add("Swap only the selected stone with the following one", "Invertire solo la pietra selezionata con la successiva")
        DictIT.Add("Swap only the selected stone with the previous one", "Invertire solo la pietra selezionata con la precedente")
        DictIT.Add("Swap stones' colour", "Inversione del colore delle pietre")
        DictIT.Add("Swap this move (???) with [right click again to select the other move]", "Scambiare questa mossa (???) con [rifare click destro per selezionare l'altra mossa]")
        DictIT.Add("&Swapping mode", "&Modalità d'inversione")
        DictIT.Add("Team:", "Squadra:")
        DictIT.Add("Terminate processing", "Termine elaborazione")
        DictIT.Add("Territory", "Territorio")
        DictIT.Add("Testing FTP connection...", "Prova della connessione FTP...")
        DictIT.Add("Thanks!", "Grazie!")
        DictIT.Add("The estimated result of the game is: ", "L'esito stimato della partita è: ")
        DictIT.Add("The exact result of the game can not be estimated,", "Impossibile stimare il risultato preciso della partita,")
        DictIT.Add("The game on OGS will be ended with ""$$$"". If that is not the real outcome, please fill in the ""Game details / Result:"" field before closing VideoKifu, so that the correct outcome is saved in the game chat.",
                   "La partita su OGS verrà chiusa con ""$$$"". Se questo non fosse l'esito reale, si prega di compilare il campo ""Dettagli della partita / Esito:"" prima di chiudere VideoKifu, affinché l'esito corretto venga registrato nella chat della partita.")
        DictIT.Add("The kifu can not be saved.", "Non è stato possibile creare il kifu.")
        DictIT.Add("The result of the game can not be estimated!", "Impossibile stimare il risultato della partita!")
        DictIT.Add("The SGF file and/or kifu can not be saved: there are errors in the moves' list.", "Non è stato possibile creare il file SGF e/o il kifu: ci sono errori nella lista delle mosse.")
        DictIT.Add("The SGF file can not be saved.", "Non è stato possibile creare il file SGF.")
        DictIT.Add("The video live feed seems to be frozen. Please, reactivate it as soon as possible!", "La diretta video sembra essere bloccata. Ripristinarla prima possibile!")
        DictIT.Add("This intersection is not empty", "Questa intersezione non è vuota")
        DictIT.Add("This is a special release of VideoKifu exclusively for:" & vbNewLine &
                   """???""." & vbNewLine & vbNewLine &
                   "Please, do NOT distribute it!", "Questa è una versione speciale di VideoKifu in esclusiva per:" & vbNewLine &
                   """???""." & vbNewLine & vbNewLine &
                   "Si prega di NON distribuire!")
        DictIT.Add("This stone is not black", "Questa pietra non è nera")
        DictIT.Add("This stone is not white", "Questa pietra non è bianca")
        DictIT.Add("Time: ", "Tempo: ")
        DictIT.Add("Threshold (levels):", "Soglia (livelli):")
        DictIT.Add("Top (###):", "Estremo superiore (###):")
        DictIT.Add("Unchanged", "Invariate")
        DictIT.Add("Unmark this move (???) as certain", "Non considerare questa mossa (???) come affidabile")
        DictIT.Add("&Unsharp mask", "&Maschera di contrasto")
        DictIT.Add("Update lists", "Aggiorna gli elenchi")
        DictIT.Add("Username:", "Nome utente:")
        DictIT.Add("Verify &alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys." & vbNewLine & "<Esc> to restore the grid and change its size (at the moment: ###x###).",
                   "Verificare che la grigli&a rossa coincida col goban e eventualmente correggere con il mouse e/o i tasti freccia." & vbNewLine & "<Esc> per ripristinare la griglia e cambiarne la dimensione (attualmente: ###x###).")
        DictIT.Add("Verify &alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys." & vbNewLine & "<Esc> to restore the grid and change spacing type (at the moment: computed spacing).",
                   "Verificare che la grigli&a rossa coincida col goban e eventualmente correggere con il mouse e/o i tasti freccia." & vbNewLine & "<Esc> per ripristinare la griglia e cambiare la spaziatura (attualmente: calcolata).")
        DictIT.Add("Verify &alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys." & vbNewLine & "<Esc> to restore the grid and change spacing type (at the moment: projective spacing).",
                   "Verificare che la grigli&a rossa coincida col goban e eventualmente correggere con il mouse e/o i tasti freccia." & vbNewLine & "<Esc> per ripristinare la griglia e cambiare la spaziatura (attualmente: proiettiva).")
        DictIT.Add("verify moves' order", "verificare l'ordine delle mosse")
        DictIT.Add("verify Pass", "verificare il Passo")
        DictIT.Add("Version ?.?.? for Windows operating systems", "Versione ?.?.? per sistemi operativi Windows")
        DictIT.Add("&Video file:", "&File video:")
        DictIT.Add("Video files|*.asf;*.avi;*.flv;*.m4v;*.mkv;*.mov;*.mp4;*.mpg;*.mpeg;*.webm;*.wmv|All files|*.*", "File video|*.asf;*.avi;*.flv;*.m4v;*.mkv;*.mov;*.mp4;*.mpg;*.mpeg;*.webm;*.wmv|Tutti i file|*.*")
        DictIT.Add("VideoKifu files|*.asf;*.avi;*.flv;*.m4v;*.mkv;*.mov;*.mp4;*.mpg;*.mpeg;*.webm;*.wmv;*.vk|All files|*.*", "File di VideoKifu|*.asf;*.avi;*.flv;*.m4v;*.mkv;*.mov;*.mp4;*.mpg;*.mpeg;*.webm;*.wmv;*.vk|Tutti i file|*.*")
        DictIT.Add("Video source", "Sorgente video")
        DictIT.Add("VideoKifu - Manage broadcast", "VideoKifu - Gestione delle trasmissioni")
        DictIT.Add("VideoKifu - Rules Details", "VideoKifu - Dettagli delle regole")
        DictIT.Add("VideoKifu - Live feed settings", "VideoKifu - Impostazioni della diretta")
        DictIT.Add("VideoKifu completed the processing of the game.", "VideoKifu ha terminato l'elaborazione della partita.")
        DictIT.Add("VideoKifu is not able to find some files it needs. Please, restore them from a distribution of VideoKifu v???" & vbNewLine &
                   "These are the missing files:", "VideoKifu non riesce a trovare alcuni dei file di cui ha bisogno. Ripristinarli da una distribuzione di VideoKifu v???" & vbNewLine &
                   "Questi sono i file mancanti:")
        DictIT.Add("VideoKifu is not able to open the user manual", "VideoKifu non riesce a aprire il manuale dell'utente")
        DictIT.Add("VideoKifu is now unrestricted!", "VideoKifu adesso è senza restrizioni d'uso!")
        DictIT.Add("Void", "Sospesa")
        ' Maps to "B" while the key "B" maps to "N"; a reverse lookup of "B" in Italian therefore
        ' yields "W", not "B".
        DictIT.Add("W", "B")
        DictIT.Add("W+", "B+")
        DictIT.Add("W+F", "B+F")
        DictIT.Add("W+Forfeit", "B+Forfeit")
        DictIT.Add("W+R", "B+A")
        DictIT.Add("W+Resign", "B+Abbandono")
        DictIT.Add("W+T", "B+T")
        DictIT.Add("W+Time", "B+Tempo")
        DictIT.Add("Waiting for White's first stone to evaluate handicap.", "Attesa della prima pietra di Bianco per determinare lo handicap.")
        DictIT.Add("Warning list:", "Elenco degli avvisi:")
        DictIT.Add("Warning!", "Attenzione!")
        DictIT.Add("Warning: depending on camera type and driver, this interface may not work." & vbNewLine &
                   "Values between square brackets are the actual ones set in the camera (usually only a very small set of values are accepted). If a value seems to vary randomly, it is likely not modifiable. The values suggested in drop-down lists are hypothetical: they may not work and they may be incomplete.", "Attenzione: a seconda del tipo di telecamera e del driver usato, questa interfaccia potrebbe non funzionare." & vbNewLine &
                   "I valori riportati tra le parentesi quadre sono quelli effettivamente impostati nella telecamera (tipicamente solo un insieme molto limitato di valori è impostabile). Un valore che sembri variare a caso è probabilmente non modificabile. I valori suggeriti negli elenchi a discesa sono ipotetici: possono non funzionare e essere incompleti.")
        DictIT.Add("Warning: function available after ### moves.", "Attenzione: funzione disponibile solo dopo ### mosse.")
        DictIT.Add("Warning: pressing this button will interrupt the analysis for a few seconds. Besides, it would not be wise to use this feature if players are able to read its outcome.",
                    "Attenzione: premere questo bottone interromperà l'analisi per qualche secondo. Inoltre non è consigliabile utilizzare questa funzione se i giocatori possono leggerne l'esito.")
        DictIT.Add("Warning: throughout the analysis do not minimise or change the size of the captured window (""???"").", "Attenzione: durante l'analisi non minimizzare o modificare le dimensioni della finestra catturata (""???"").")
        DictIT.Add("Warnings:", "Avvisi:")
        DictIT.Add("White", "Bianco")
        DictIT.Add("White team", "Team Bianco")
        DictIT.Add("White wins by ", "Bianco vince di ")
        DictIT.Add("Width (###):", "Larghezza (###):")
        DictIT.Add("&Zoom [", "&Ingrandimento [")
        ' The aligned labels from here on are padded to one width per language, 12 characters in
        ' English and 14 in Italian, so values printed after them line up in a column.
        DictIT.Add("[Frame: ", "[Fotogramma: ")
        DictIT.Add("VK version: ", "Versione VK : ")
        DictIT.Add("Video file: ", "File video .: ")
        DictIT.Add("Tracking .: ", "Tracciamento: ")
        DictIT.Add("Spacing ..: ", "Spaziatura .: ")
        DictIT.Add("Positions : ", "Posizioni ..: ")
        DictIT.Add("Goban ....: ", "Goban ......: ")
        DictIT.Add("Colour ...: ", "Colore .....: ")
        DictIT.Add("VKTV ID ..: ", "VKTV ID ....: ")
        DictIT.Add("White ....: ", "Bianco .....: ")
        DictIT.Add("White rank: ", "Rank Bianco : ")
        DictIT.Add("White team: ", "Team Bianco : ")
        DictIT.Add("Black ....: ", "Nero .......: ")
        DictIT.Add("Black rank: ", "Rank Nero ..: ")
        DictIT.Add("Black team: ", "Team Nero ..: ")
        DictIT.Add("Komi .....: ", "Komi .......: ")
        DictIT.Add("Handicap .: ", "Handicap ...: ")
        DictIT.Add("Rules ....: ", "Regole .....: ")
        DictIT.Add("Details ..: ", "Dettagli ...: ")
        DictIT.Add("Main time : ", "Tempo ......: ")
        DictIT.Add("Byo-yomi .: ", "Byo-yomi ...: ")
        DictIT.Add("Result ...: ", "Esito ......: ")
        DictIT.Add("Place ....: ", "Luogo ......: ")
        DictIT.Add("Date .....: ", "Data .......: ")
        DictIT.Add("Event ....: ", "Evento .....: ")
        DictIT.Add("Round ....: ", "Turno ......: ")
        DictIT.Add("Game name : ", "Nome partita: ")
        DictIT.Add("Frame ....: ", "Fotogramma .: ")
        DictIT.Add("Move .....: ", "Mossa ......: ")
        DictIT.Add("Vertices .: ", "Vertici ....: ")
        DictIT.Add("Warnings .: ", "Avvisi .....: ")
        DictIT.Add("Spacings .: ", "Spaziature .: ")
        DictIT.Add("Captured .: ", "Catturate ..: ")
        DictIT.Add("Counting .: ", "Conteggio ..: ")
        DictIT.Add("Phase ....: ", "Fase .......: ")
        DictIT.Add("MoveStatus: ", "StatoMosse .: ")
        DictIT.Add("TotalTime : ", "TempoTotale : ")
        DictIT.Add("CamFocus .: ", "CamFocus ...: ")
        DictIT.Add("CamResH ..: ", "CamRisO ....: ")
        DictIT.Add("CamResV ..: ", "CamRisV ....: ")
        DictIT.Add("CamShiftH : ", "CamOffsetO .: ")
        DictIT.Add("CamShiftV : ", "CamOffsetV .: ")
        DictIT.Add("CamSizeH .: ", "CamTaglioO .: ")
        DictIT.Add("CamSizeV .: ", "CamTaglioV .: ")
        DictIT.Add("CamZoom ..: ", "CamZoom ....: ")
        DictIT.Add("Rotation .: ", "Rotazione ..: ")
        DictIT.Add("USMFilter : ", "FiltroUSM ..: ")
        DictIT.Add("USMAmount : ", "USMFattore .: ")
        DictIT.Add("USMRadius : ", "USMRaggio ..: ")
        DictIT.Add("USMThrshld: ", "USMSoglia ..: ")
        DictIT.Add("VirtualFPS: ", "FPS Virtuali: ")

    End Sub

    ''' <summary>
    ''' Does the reverse of D. English only confirms that the text is a registered key, while
    ''' Italian searches the values. In both cases the English key is returned, so text shown in
    ''' either language can be turned back into the key that D accepts.
    ''' </summary>
    Public Function DKey(ByVal DValue As String, ByVal Lingua As Integer) As String
        ' Restituisce la chiave relativa al valore Dvalue cercato nella lingua Lingua.
        ' In caso di valore (voce) non esistente in tale lingua restituisce una stringa vuota.
        If Lingua < 0 Or Lingua >= LingueTotali Then Lingua = L
        ' Unlike D, this does not check HomePath, so it works whenever DictIT has been filled.
        If String.IsNullOrEmpty(DValue) Then Return ""
        Select Case Lingua
            ' For English the shown text is the key itself, so it is returned as it is if
            ' registered; DKey("Black", en) gives "Black".
            Case en
                ' Dictionary sulla seguente lingua:
                If DictIT.ContainsKey(DValue) Then Return DValue
            Case it
                ' Dictionary sulla seguente lingua:
                For Each VoceD In DictIT
                    ' Returns on the first matching value, so if two keys ever shared one Italian
                    ' text, the key returned would be whichever the enumeration reaches first.
                    If VoceD.Value = DValue Then Return VoceD.Key
                Next
        End Select
        ' Returned both for texts that are not found and for an English text that is not a
        ' registered key.
        Return ""
    End Function

    ''' <summary>
    ''' Deletes one remote file and returns "OK" on success, or the exception's message on failure,
    ''' so callers must compare the result with "OK" rather than catch errors.
    ''' </summary>
    Public Function FTPdel(ByVal Filename As String, ByVal Settings As VideoKifuTV) As String
        Try
            Dim Request As FtpWebRequest = WebRequest.Create(Settings.FTPDestination + Filename)
            Request.Credentials = New Net.NetworkCredential(Settings.FTPUsername, Settings.FTPPassword)
            Request.Method = WebRequestMethods.Ftp.DeleteFile
            Request.Timeout = NetTimeout
            ' The command is sent only when GetResponse is called; a server refusal such as a
            ' missing file raises a WebException, which ends up in the Catch.
            Dim Response As FtpWebResponse = Request.GetResponse
            Return "OK"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Downloads a remote file as text and returns a two-element array: element 0 is "OK" or the
    ''' error message, and element 1 holds the contents, which are empty on failure.
    ''' </summary>
    Public Function FTPget(ByVal RemoteFilename As String, ByVal Binary As Boolean, ByVal Settings As VideoKifuTV) As String()
        Try
            Dim Request As FtpWebRequest = WebRequest.Create(Settings.FTPDestination + RemoteFilename)
            Request.Credentials = New Net.NetworkCredential(Settings.FTPUsername, Settings.FTPPassword)
            ' Chooses between binary and ASCII transfer mode; in ASCII mode the server may convert
            ' line endings, so text files can differ byte for byte from the original.
            Request.UseBinary = Binary
            Request.Method = WebRequestMethods.Ftp.DownloadFile
            Request.Timeout = NetTimeout

            Dim Response As FtpWebResponse = Request.GetResponse
            Dim Stream As Stream = Response.GetResponseStream
            ' Reads the whole reply into one string through a StreamReader with its default UTF-8
            ' decoding, so binary content comes back decoded as text and large files are held
            ' entirely in memory.
            Dim Contents As String = New StreamReader(Stream).ReadToEnd
            Stream.Close()
            Response.Close()
            ' A successful download of an empty file also returns an empty second element, so only
            ' element 0 tells success from failure.
            Return {"OK", Contents}

        Catch ex As Exception
            ' Any failure, including a bad URI or a timeout after NetTimeout, ends here with an
            ' empty contents element.
            Return {ex.Message, ""}
        End Try
    End Function

    ''' <summary>
    ''' Uploads a local file and returns "OK" or the exception message. The remote name is
    ''' FTPDestination plus RemoteFilename, except for the alias case handled below.
    ''' </summary>
    Public Function FTPput(ByVal LocalPath As String, ByVal RemoteFilename As String, ByVal Binary As Boolean, ByVal Settings As VideoKifuTV) As String
        Dim RemoteFile As String = Settings.FTPDestination + RemoteFilename

        ' In caso di destinazione VideoKifu predefinita
        ' si deve aggiungere il tag {Alias} davanti al nome file.
        ' ATTENZIONE: sui file .zip la sequenza {} non funziona!
        If (RemoteFilename.EndsWith(".sgf")) AndAlso (Settings.FTPDestination = "ftp://ftp.kifu-archive.example/") AndAlso (Not String.IsNullOrEmpty(Settings.FTPAlias)) Then
            ' For example, alias "Club" and file "game.sgf" produce the remote name "{Club}
            ' game.sgf" under the default destination; the space after the closing brace is part
            ' of the name.
            RemoteFile = Settings.FTPDestination + "{" + Settings.FTPAlias + "} " + RemoteFilename
        End If

        Try
            Dim Request As FtpWebRequest = WebRequest.Create(RemoteFile)
            Request.Credentials = New Net.NetworkCredential(Settings.FTPUsername, Settings.FTPPassword)
            Request.Method = WebRequestMethods.Ftp.UploadFile
            Request.Timeout = NetTimeout
            Request.UseBinary = Binary
            ' Loads the whole local file into memory; a missing or locked file throws here and is
            ' returned as a message, before any network call is made.
            Dim B As Byte() = File.ReadAllBytes(LocalPath)
            ' Opening the request stream starts the upload, and the bytes are written in a single
            ' call.
            Dim S As Stream = Request.GetRequestStream
            S.Write(B, 0, B.Length)
            ' Closing the stream completes the transfer; "OK" is returned once it closes without
            ' an exception.
            S.Close()
            Return "OK"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Finds which named preset a rule set matches by testing five fields against fixed
    ''' combinations in order and returning the first match. R is passed ByRef but is only read.
    ''' </summary>
    Public Function TipoRegole(ByRef R As Regolamento) As Integer
        ' AGA: area scoring, no suicide, situational superko, free handicap placement, and an
        ' illegal move does not lose the game; this differs from the Chinese line only in the ko
        ' rule.
        If (R.ConteggioTerritorio = False) And (R.SuicidioAmmesso = False) And (R.Ko = K_SuperSituazionale) And (R.HandicapInHoshi = False) And (R.IllecitoSconfitta = False) Then Return R_AGA
        ' Chinese: the same as AGA except for positional superko, so changing only Ko moves a rule
        ' set between these two presets.
        If (R.ConteggioTerritorio = False) And (R.SuicidioAmmesso = False) And (R.Ko = K_SuperPosizionale) And (R.HandicapInHoshi = False) And (R.IllecitoSconfitta = False) Then Return R_Cinese
        ' Japanese is the only preset with territory scoring and hoshi handicap; all five
        ' conditions must hold, so Japanese ko with area scoring falls through to
        ' R_Personalizzato.
        If (R.ConteggioTerritorio = True) And (R.SuicidioAmmesso = False) And (R.Ko = K_Giapponese) And (R.HandicapInHoshi = True) And (R.IllecitoSconfitta = True) Then Return R_Giapponese
        ' GOE: suicide allowed, Ing ko, and illegal moves lose; it differs from NZ in both the ko
        ' rule and the illegal-move flag.
        If (R.ConteggioTerritorio = False) And (R.SuicidioAmmesso = True) And (R.Ko = K_Ing) And (R.HandicapInHoshi = False) And (R.IllecitoSconfitta = True) Then Return R_GOE
        ' NZ: the same as AGA except that suicide is allowed, so flipping SuicidioAmmesso switches
        ' a rule set between AGA and NZ.
        If (R.ConteggioTerritorio = False) And (R.SuicidioAmmesso = True) And (R.Ko = K_SuperSituazionale) And (R.HandicapInHoshi = False) And (R.IllecitoSconfitta = False) Then Return R_NZ
        ' Reached by any other mix, including valid ko values such as K_CicloLungo or K_Fisso that
        ' no preset uses.
        Return R_Personalizzato
    End Function

End Module
