' Holds the board geometry, scoring, SGF export and capture-area routines of the main form, all
' working on shared form state such as Goban, Partita, Regole, Numero, Ritaglio and Offset.
' CalcolaGobanDaEsteso fills an intersection grid from pairs of extended lines and, in full mode,
' passes it to CalcolaSpaziHT, which stores each side's node distances in Partita.SpaziHT.
' CalcolaGrigliaDaVertici reuses those distances while SpaziaturaHT is set and otherwise rebuilds
' the grid from its four corners by perspective. CalcolaEsito and CalcolaFileSGF both start from
' Lista2SGFRuotato, whose second string holds the move nodes.
Imports System.IO
Imports System.Net.Http
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports System.Runtime.InteropServices
Imports System.Text.Json

Partial Public Class frmMain
	Inherits Form
#Region "Declarations"
#Region "Declarations.Controls"
#End Region
#Region "Declarations.Dichiarazioni"


#End Region
#End Region
#Region "Calculations.Text"
	''' <summary>
	''' Returns the top-left corner for Testo so that it is centred on a point offset from
	''' intersection (Gx,Gy) toward the neighbour (Gx+Ix,Gy+Iy). Ix and Iy are unit steps along one
	''' axis.
	''' </summary>
	Private Function CalcolaCoordinateTesto(Gx As Integer, Gy As Integer, Ix As Integer, Iy As Integer, p As Double, ByRef f As Font, Testo As String) As Point
		Dim Coordinate As Point
		' The step is accepted only when exactly one of Ix and Iy is zero, the other is ±1 and the
		' neighbour lies within 0..DG1. For example, (1,1) fails because both tests give False and
		' compare equal. A rejected step returns minus the image size, which puts the text off the
		' picture.
		If (Ix = 0) = (Iy = 0) Or Not (Math.Abs(Ix + Iy) = 1) Or Gx + Ix < 0 Or Gx + Ix > DG1 Or Gy + Iy < 0 Or Gy + Iy > DG1 Then
			Coordinate = New Point(-picFrame.Image.Width, -picFrame.Image.Height)
		Else
			Dim Angolo, Distanza As Double
			If chkRettifica.Checked Then
				If Ix = 0 Then
					Angolo = PiQuarti(2)
				Else
					Angolo = 0
				End If
				' The sign of Iy-Ix sets the side, so Ix=1 gives -DQ/2 and Iy=1 gives +DQ/2. The
				' offset is fixed at half of DQ whatever the local spacing.
				Distanza = Math.Sign(Iy - Ix) * DQ / 2
				' The sine term is subtracted because screen Y grows downward. Half the measured
				' text size is subtracted on both axes to centre the string.
				Coordinate = New Point(CInt(QDaFrame(Goban(Gx, Gy)).X + Distanza * Math.Cos(Angolo) - TextRenderer.MeasureText(Testo, f).Width / 2), CInt(QDaFrame(Goban(Gx, Gy)).Y - Distanza * Math.Sin(Angolo) - TextRenderer.MeasureText(Testo, f).Height / 2))
			Else
				If Ix = 0 Then
					Angolo = DimensionePietra(Gx, Gy, D_AngoloOrdinataGriglia)
				Else
					Angolo = DimensionePietra(Gx, Gy, D_AngoloAscissaGriglia)
				End If
				' Here p is a fraction of the real distance to the neighbour. For example, p=0.5,
				' a spacing of 40 px and Ix=-1 give Distanza = 0.5*1*40 = 20.
				Distanza = p * (Iy - Ix) * Modulo(Goban(Gx, Gy), Goban(Gx + Ix, Gy + Iy))
				Coordinate = New Point(CInt(Goban(Gx, Gy).X + Distanza * Math.Cos(Angolo) - TextRenderer.MeasureText(Testo, f).Width / 2), CInt(Goban(Gx, Gy).Y - Distanza * Math.Sin(Angolo) - TextRenderer.MeasureText(Testo, f).Height / 2))
			End If
		End If
		Return Coordinate
	End Function
#End Region
#Region "Calculations.Score"
	''' <summary>
	''' Loads board with the position at row count minus 2 of lstMosse, picks a komi and passes the
	''' stone counts to ScoreCompute.
	''' </summary>
	Private Function CalcolaEsito(AggiornaDettagli As Boolean) As String
		Dim P As Double
		Dim i, driga, dcella As Integer
		Dim Komi As Double
		Dim minore, Esito As String, QuantiBianco, QuantiNero As Integer
		QuantiBianco = 0 : QuantiNero = 0
		Dim rigaGIB As String() = Lista2SGFRuotato()
		For driga = 0 To DG1
			For dcella = 0 To DG1
				board(dcella, driga) = Partita.Posizione(dcella, driga, lstMosse.Rows.Count - 2)
			Next
		Next
		' A typed komi always wins. Otherwise a handicap gives 0.5, Japanese rules give 6.5 and
		' other rules give 7.5. NZ then truncates the default, so 7.5 becomes 7 and 0.5 becomes 0.
		If Not String.IsNullOrEmpty(cboKomi.Text) Then
			Komi = Val(cboKomi.Text)
		Else
			If Val(cboHandicap.Text) > 0 Then
				Komi = 0.5
			Else
				If Regole.Nome = D("Japanese", -1) Then
					Komi = 6.5
				Else
					Komi = 7.5
				End If
			End If
			If Regole.Nome = D("NZ", -1) Then
				Komi = Int(Komi)
			End If
		End If
		' Counts Black and White move nodes by their three-character openers. The loop ends five
		' characters early, so only openers followed by a full coordinate are counted.
		For i = 1 To Len(rigaGIB(1)) - 5
			If Mid(rigaGIB(1), i, 3) = ";B[" Then QuantiNero = QuantiNero + 1
			If Mid(rigaGIB(1), i, 3) = ";W[" Then QuantiBianco = QuantiBianco + 1
		Next
		Try
			P = ScoreCompute(DG1, Regole.ConteggioTerritorio, Komi, CInt(Val(cboHandicap.Text)), QuantiBianco, QuantiNero)
			' 0 means a draw and ±1000 is read as a resignation, which returns at once without the
			' scoring line. Any other value is Black's margin when positive and White's when
			' negative.
			Select Case P
				Case 0
					' cboEsito is written only when AggiornaDettagli is set and the box is empty,
					' so a result the user typed is never overwritten.
					minore = D("Draw", -1).ToLower : If AggiornaDettagli And String.IsNullOrEmpty(cboEsito.Text) Then cboEsito.Text = D("Draw", -1)
				Case 1000
					minore = D("Black", -1)
					If AggiornaDettagli And String.IsNullOrEmpty(cboEsito.Text) Then cboEsito.Text = D("B+Resign", -1)
					Return D("The exact result of the game can not be estimated,", -1) & vbCrLf & D("but it was possibly won by ", -1) & minore & D(" by resignation.", -1)
				Case -1000
					minore = D("White", -1)
					If AggiornaDettagli And String.IsNullOrEmpty(cboEsito.Text) Then cboEsito.Text = D("W+Resign", -1)
					Return D("The exact result of the game can not be estimated,", -1) & vbCrLf & D("but it was possibly won by ", -1) & minore & D(" by resignation.", -1)
				Case Else
					If P > 0 Then
						minore = D("Black wins by ", -1)
						If AggiornaDettagli And String.IsNullOrEmpty(cboEsito.Text) Then cboEsito.Text = D("B+", -1) & FormattaPunti(Math.Abs(P))
					Else
						minore = D("White wins by ", -1)
						If AggiornaDettagli And String.IsNullOrEmpty(cboEsito.Text) Then cboEsito.Text = D("W+", -1) & FormattaPunti(Math.Abs(P))
					End If
					minore = minore & FormattaPunti(Math.Abs(P))
					' The singular form is used only when the margin is exactly 1.
					If Math.Abs(P) <> 1 Then minore = minore & D(" points", -1) Else minore = minore & D(" point", -1)
			End Select
			Esito = D("The estimated result of the game is: ", -1) & minore & vbCrLf
			If Regole.ConteggioTerritorio Then Esito = Esito & D("(territory scoring", -1) Else Esito = Esito & D("(area scoring", -1)
			If Not String.IsNullOrEmpty(cboKomi.Text) Then
				Esito += D("; komi: ", -1) & FormattaPunti(Val(cboKomi.Text)) & ")"
			Else
				Esito += D("; default komi: ", -1) & FormattaPunti(Komi) & ")"
			End If
		Catch ex As Exception
			' Any exception from scoring or formatting leaves "?" in an empty result box and
			' returns a fixed message.
			If AggiornaDettagli And String.IsNullOrEmpty(cboEsito.Text) Then cboEsito.Text = D("?", -1)
			Esito = D("The result of the game can not be estimated!", -1)
		End Try
		Return Esito
	End Function
#End Region
#Region "Calculations.SGF"
	''' <summary>
	''' Builds SGF text and returns {file name, text}. With SoloCalcoloPerVKTV, ranks, rules, komi,
	''' handicap and result come from VKTVstrings (1, 0, 5, 3, 4, 2) and no file is written.
	''' </summary>
	Private Function CalcolaFileSGF(SoloCalcoloPerVKTV As Boolean, Optional VKTVoffset As Integer = 0) As String()
		Dim bw As StreamWriter
		Dim Posizione As String
		Dim i, PosizioneSeparatore As Integer
		Dim Stampa As String
		Dim rigaGIB As String() = Lista2SGFRuotato()
		Dim NomeFile As String
		' Only the first line gets the VKTVoffset indent here. The other lines are indented during
		' the final <br> conversion.
		Dim SGFin As String = Space(VKTVoffset) & "(;FF[4]GM[1]SZ[" & Format(DG) & "]CA[ISO-8859-1]" &
		"AP[VideoKifu:" & Versione & "forWindows]" & vbCrLf &
		"SO[https://www.kifu-archive.example/VideoKifu.html]" & vbCrLf
		If Not String.IsNullOrEmpty(VKTV.FTPAlias) Then SGFin += "US[" & VKTV.FTPAlias & "]" & vbCrLf
		' A demo version string gets a hyphen before "forWindows".
		If Versione.EndsWith("demo") Then SGFin = SGFin.Replace("demoforWindows", "demo-forWindows")
		SGFin += vbCrLf
		If Not String.IsNullOrEmpty(txtTitolo.Text) Then SGFin = SGFin & "GN[" & txtTitolo.Text & "]" & vbCrLf
		Dim Valore As String
		If SoloCalcoloPerVKTV Then Valore = VKTVstrings(0) Else Valore = cboRankBianco.Text
		If Not String.IsNullOrEmpty(txtBianco.Text) Or Not String.IsNullOrEmpty(Valore) Or Not String.IsNullOrEmpty(txtTeamBianco.Text) Then
			If Not String.IsNullOrEmpty(txtBianco.Text) Then SGFin = SGFin & "PW[" & txtBianco.Text & "]"
			If Not String.IsNullOrEmpty(Valore) Then SGFin = SGFin & "WR[" & Valore & "]"
			If Not String.IsNullOrEmpty(txtTeamBianco.Text) Then SGFin = SGFin & "WT[" & txtTeamBianco.Text & "]"
			SGFin += vbCrLf
		End If
		If SoloCalcoloPerVKTV Then Valore = VKTVstrings(1) Else Valore = cboRankNero.Text
		If Not String.IsNullOrEmpty(txtNero.Text) Or Not String.IsNullOrEmpty(Valore) Or Not String.IsNullOrEmpty(txtTeamNero.Text) Then
			If Not String.IsNullOrEmpty(txtNero.Text) Then SGFin = SGFin & "PB[" & txtNero.Text & "]"
			If Not String.IsNullOrEmpty(Valore) Then SGFin = SGFin & "BR[" & Valore & "]"
			If Not String.IsNullOrEmpty(txtTeamNero.Text) Then SGFin = SGFin & "BT[" & txtTeamNero.Text & "]"
			SGFin += vbCrLf
		End If
		If SoloCalcoloPerVKTV Then
			Valore = VKTVstrings(5)
		Else
			If cboRegoleV.SelectedIndex <> R_Personalizzato Then
				Valore = D(DKey(cboRegoleV.Text, L), 0) & "]"
			Else
				Valore = Regole.Nome & "]"
			End If
		End If
		' Valore already carries the closing bracket of RU.
		Stampa = "RU[" & Valore
		If SoloCalcoloPerVKTV Then
			Valore = VKTVstrings(3)
		Else
			Valore = cboKomi.Text
		End If
		If Not String.IsNullOrEmpty(Valore) Then Stampa += "KM[" & Valore & "]"
		If SoloCalcoloPerVKTV Then
			Valore = VKTVstrings(4)
		Else
			' The handicap is written as SelectedIndex+1, so index 0 writes no HA and index 1
			' writes HA[2].
			If cboHandicap.SelectedIndex > 0 Then Valore = Format(cboHandicap.SelectedIndex + 1) Else Valore = ""
		End If
		If Not String.IsNullOrEmpty(Valore) Then Stampa += "HA[" & Valore & "]"
		If Not String.IsNullOrEmpty(txtTempo.Text) Then Stampa += "TM[" & txtTempo.Text & "]"
		If Not String.IsNullOrEmpty(txtByoyomi.Text) Then Stampa += "OT[" & txtByoyomi.Text & "]"
		SGFin += Stampa & vbCrLf
		If Not String.IsNullOrEmpty(txtLuogo.Text) Or Not String.IsNullOrEmpty(txtData.Text) Or Not String.IsNullOrEmpty(txtEvento.Text) Or Not String.IsNullOrEmpty(txtTurno.Text) Then
			If Not String.IsNullOrEmpty(txtLuogo.Text) Then SGFin = SGFin & "PC[" & txtLuogo.Text & "]"
			If Not String.IsNullOrEmpty(txtData.Text) Then SGFin = SGFin & "DT[" & txtData.Text & "]"
			If Not String.IsNullOrEmpty(txtEvento.Text) Then SGFin = SGFin & "EV[" & txtEvento.Text & "]"
			If Not String.IsNullOrEmpty(txtTurno.Text) Then SGFin = SGFin & "RO[" & txtTurno.Text & "]"
			SGFin += vbCrLf
		End If

		If SoloCalcoloPerVKTV Then
			Valore = VKTVstrings(2)
		Else
			Valore = cboEsito.Text
		End If
		If Not String.IsNullOrEmpty(Valore) Then
			' A value found among the cboEsito items is written through DKey. Other text keeps
			' everything after its first character, with a literal W or B put in front when that
			' character matches D("W") or D("B").
			If IndiceElemento(cboEsito, Valore) >= 0 Then
				SGFin += "RE[" & D(DKey(Valore, L), 0) & "]" & vbCrLf
			Else
				Select Case Strings.Left(Valore, 1)
					Case D("W", -1) : SGFin += "RE[W" & Strings.Right(Valore, Len(Valore) - 1) & "]" & vbCrLf
					Case D("B", -1) : SGFin += "RE[B" & Strings.Right(Valore, Len(Valore) - 1) & "]" & vbCrLf
					Case Else : SGFin += "RE[" & Valore & "]" & vbCrLf
				End Select
			End If
		End If
		Stampa = CreazioneElencoAvvisi("")(0)
		If Not String.IsNullOrEmpty(Stampa) Then
			' Drops the text before the first line break found from the third character on and
			' keeps that break, so the warnings start on a new line.
			Stampa = Mid(Stampa, InStr(1 + Len(vbCrLf), Stampa, vbCrLf))
			' Double spaces become non-breaking entities so they survive HTML display.
			If SoloCalcoloPerVKTV Then Stampa = Stampa.Replace("  ", "&nbsp;&nbsp;")
			SGFin += "C[" & D("Warnings:", -1) & Stampa & "]" & vbCrLf
		End If
		SGFin += vbCrLf
		' Removes each 4-character setup chunk that already appears in the moves before the first
		' White move, or anywhere when there is none. With "[dd][pp]" and ";B[dd];W[..", "[dd]" is
		' found at 3, before 7, and only AB[pp] stays.
		Dim IndiceDelPrimoW As Integer = InStr(rigaGIB(1), ";W[")
		' Walks from the last chunk back so that removing one leaves the positions of the earlier
		' chunks unchanged.
		For i = Len(rigaGIB(0)) \ 4 To 1 Step -1
			Dim Trovato As Integer = InStr(rigaGIB(1), Mid(rigaGIB(0), i * 4 - 3, 4))
			If Trovato > 0 And (Trovato < IndiceDelPrimoW Or IndiceDelPrimoW = 0) And Not String.IsNullOrEmpty(rigaGIB(0)) Then rigaGIB(0) = rigaGIB(0).Replace(Mid(rigaGIB(0), i * 4 - 3, 4), "")
		Next
		If Not String.IsNullOrEmpty(rigaGIB(0)) Then SGFin += "AB" & rigaGIB(0) & vbCrLf
		' The closing parenthesis is appended before splitting so that it lands at the end of the
		' last move line.
		rigaGIB(1) += ")"
		Do While Not String.IsNullOrEmpty(rigaGIB(1))
			PosizioneSeparatore = 0
			' This finds the 11th ';', so each line holds 10 moves; a
			' remainder with fewer semicolons, including the closing ')', goes out whole. 25 moves
			' give lines of 10, 10 and 5.
			For i = 0 To 10
				If InStr(PosizioneSeparatore + 1, rigaGIB(1), ";") > 0 Then PosizioneSeparatore = InStr(PosizioneSeparatore + 1, rigaGIB(1), ";") Else PosizioneSeparatore = -1 : Exit For
			Next
			If PosizioneSeparatore > 0 Then
				Posizione = Strings.Left(rigaGIB(1), PosizioneSeparatore - 1)
			Else
				Posizione = rigaGIB(1)
			End If
			' Cuts off the part just emitted. The loop ends when nothing is left.
			rigaGIB(1) = Strings.Right(rigaGIB(1), Len(rigaGIB(1)) - Len(Posizione))
			SGFin += Posizione & vbCrLf
		Loop
		' The file name carries the move number padded to three digits.
		NomeFile = NomeFileCompleto("." & D("Move", -1) & Format(NumeroMossa(-1), "000") & ".sgf", True)
		If SoloCalcoloPerVKTV Then
			' Drops the trailing line break so that no empty <br> line is added at the end.
			SGFin = Strings.Left(SGFin, Len(SGFin) - Len(vbCrLf))
			SGFin = SGFin.Replace(vbCrLf, "<br>" & vbCrLf & Space(VKTVoffset)) & "<br>"
		Else
			' An error while writing skips the rest, and the name comes back empty.
			On Error Resume Next
			bw = File.CreateText(NomeFile)
			bw.WriteLine(SGFin)
			bw.Flush()
			bw.Close()
			If Err.Number <> 0 Then NomeFile = ""
			On Error GoTo 0
		End If
		Return {NomeFile, SGFin}
	End Function

#End Region
#Region "Compact.Rescue"
	''' <summary>
	''' Fills GobanIO with the crossings of line GobanEstIndIO.X+i of column 0 and line
	''' GobanEstIndIO.Y+j of column 1 of GobanEstesoIO. It returns False without changing GobanIO
	''' when the window doesn't fit.
	''' </summary>
	Private Function CalcolaGobanDaEsteso(ByRef GobanIO(,) As Point, ByRef GobanEstesoIO(,) As RettaHS, ByRef GobanEstIndIO As Point, CalcolareSpaziature As Boolean, SoloVertici As Boolean, CalcolaSemiEsteso As Boolean) As Boolean
		Dim i, j, step0, UbGESt As Integer
		step0 = 1
		UbGESt = DG1
		If CalcolaSemiEsteso Then
			' Semi-extended mode covers all of GobanIO and skips the window checks. Cells whose
			' line index falls outside GobanEstesoIO are set to (-1,-1).
			UbGESt = Math.Max(UBound(GobanIO, 1), UBound(GobanIO, 2))
		Else
			' The DG1 window must fit in the line list. For example, with DG1=18, an offset of
			' (2,3) and upper bound 22, the window needs 20 and 21, which fit.
			If GobanEstIndIO.X < 0 Or GobanEstIndIO.Y < 0 Or GobanEstIndIO.X + DG1 > UBound(GobanEstesoIO, 1) _
			Or GobanEstIndIO.Y + DG1 > UBound(GobanEstesoIO, 1) Then Return False
			' All four corners must pass PuntoInterno before any cell is written.
			For i = 0 To DG1 Step DG1
				For j = 0 To DG1 Step DG1
					If Not PuntoInterno(Point.Round(DuRetteCV(GobanEstesoIO(GobanEstIndIO.X + i, 0).RH, GobanEstesoIO(GobanEstIndIO.Y + j, 1).RH))) Then Return False
				Next
			Next
			' Only vertices: the step DG1 visits just the four corners.
			If SoloVertici Then step0 = DG1
		End If
		For i = 0 To UbGESt Step step0
			For j = 0 To UbGESt Step step0
				If CalcolaSemiEsteso Then
					If GobanEstIndIO.X + i < 0 Or GobanEstIndIO.Y + j < 0 Or GobanEstIndIO.X + i > UBound(GobanEstesoIO, 1) _
					Or GobanEstIndIO.Y + j > UBound(GobanEstesoIO, 1) Then GobanIO(i, j) = New Point(-1, -1) : Continue For
				End If
				GobanIO(i, j) = Point.Round(DuRetteCV(GobanEstesoIO(GobanEstIndIO.X + i, 0).RH, GobanEstesoIO(GobanEstIndIO.Y + j, 1).RH))
			Next
		Next
		' Spacings are recorded only after a full, non-semi-extended grid.
		If CalcolareSpaziature AndAlso Not SoloVertici AndAlso Not CalcolaSemiEsteso Then CalcolaSpaziHT(GobanIO)
		Return True
	End Function

	''' <summary>
	''' Rebuilds edge and, optionally, interior intersections of GobanIO from its four corners. The
	''' fixed 19-element arrays require DG1 of at most 18.
	''' </summary>
	Private Sub CalcolaGrigliaDaVertici(ByRef GobanIO(,) As Point, CalcolareInterno As Boolean, AggiornareNodiGeometrici As Boolean)
		Dim i, j As Integer
		Dim Vertici(4) As PointF
		Dim SpaziaturaOrizzontale, SpaziaturaVerticale As SizeF
		Dim Orizzonte, Primitiva As PointF
		Dim Mezzeria1, Mezzeria2 As PointF
		Dim MezzeriaOrizzontaleEsterno(18) As PointF
		Dim MezzeriaVerticaleEsterno(18) As PointF
		'Creazione delle mezzerie:
		Mezzeria1 = DuRette(GobanIO(DG1, DG1), GobanIO(0, DG1), GobanIO(DG1, 0), GobanIO(0, 0))
		' Each DuRette call takes two point pairs. Mezzeria1 pairs the j=DG1 and j=0 edges,
		' Mezzeria2 pairs the i=DG1 and i=0 edges, and Vertici(0) pairs the two diagonals.
		Mezzeria2 = DuRette(GobanIO(DG1, DG1), GobanIO(DG1, 0), GobanIO(0, DG1), GobanIO(0, 0))
		Vertici(0) = DuRette(GobanIO(DG1, DG1), GobanIO(0, 0), GobanIO(0, DG1), GobanIO(DG1, 0))
		Vertici(1) = DuRette(Vertici(0), Mezzeria2, GobanIO(0, 0), GobanIO(DG1, 0))
		Vertici(2) = DuRette(Vertici(0), Mezzeria1, GobanIO(DG1, 0), GobanIO(DG1, DG1))
		Vertici(3) = DuRette(Vertici(0), Mezzeria2, GobanIO(0, DG1), GobanIO(DG1, DG1))
		Vertici(4) = DuRette(Vertici(0), Mezzeria1, GobanIO(0, 0), GobanIO(0, DG1))
		' Stored spacings are used only when all four side totals are positive, since those totals
		' are the divisors below.
		If SpaziaturaHT And Partita.SpaziHT(DG1, 0, Numero) > 0 And Partita.SpaziHT(DG1, 1, Numero) > 0 And Partita.SpaziHT(DG1, 2, Numero) > 0 And Partita.SpaziHT(DG1, 3, Numero) > 0 Then
			For j = 0 To 3
				For i = 1 To DG1 - 1
					' Places node i of side j between that side's AMRp end nodes with weight
					' SpaziHT(i)/SpaziHT(DG1). A total of 1800 and a node value of 900 give the
					' midpoint.
					GobanIO(AMRp(i, j, 0).X, AMRp(i, j, 0).Y).X = ((Partita.SpaziHT(DG1, j, Numero) - Partita.SpaziHT(i, j, Numero)) * GobanIO(AMRp(0, j, 0).X, AMRp(0, j, 0).Y).X + Partita.SpaziHT(i, j, Numero) * GobanIO(AMRp(DG1, j, 0).X, AMRp(DG1, j, 0).Y).X) / Partita.SpaziHT(DG1, j, Numero)
					GobanIO(AMRp(i, j, 0).X, AMRp(i, j, 0).Y).Y = ((Partita.SpaziHT(DG1, j, Numero) - Partita.SpaziHT(i, j, Numero)) * GobanIO(AMRp(0, j, 0).X, AMRp(0, j, 0).Y).Y + Partita.SpaziHT(i, j, Numero) * GobanIO(AMRp(DG1, j, 0).X, AMRp(DG1, j, 0).Y).Y) / Partita.SpaziHT(DG1, j, Numero)
				Next
			Next
			If CalcolareInterno = True Then
				For i = 1 To DG1 - 1
					For j = 1 To DG1 - 1
						' Interior points come from pairing column i's edge ends with row j's edge
						' ends.
						GobanIO(i, j) = Point.Round(DuRette(GobanIO(i, 0), GobanIO(i, DG1), GobanIO(0, j), GobanIO(DG1, j)))
					Next
				Next
			End If
		Else
			' Determinazione della retta verticale passante per il vertice in alto:
			Primitiva.X = Vertici(0).X
			' This is a second point with the centre's X, giving a vertical line through
			' Vertici(0). Orizzonte below does the same for the horizontal line.
			Primitiva.Y = -1
			' Determinazione della retta orizzontale passante per il vertice in alto:
			Orizzonte.X = -1
			Orizzonte.Y = Vertici(0).Y
			' Determinazione degli estremi dei segmenti superiori
			MezzeriaOrizzontaleEsterno(0) = DuRette(Mezzeria2, GobanIO(0, DG1), Orizzonte, Vertici(0))
			MezzeriaOrizzontaleEsterno(DG1) = DuRette(Mezzeria2, GobanIO(DG1, DG1), Orizzonte, Vertici(0))
			' Vertici superiori dello schema orizzontale, definizione MezzeriaOrizzontaleEsterno
			For i = 1 To DG1 - 1
				' The ends on the centre's horizontal line are divided evenly. The perspective
				' comes from projecting these points through the mezzerie.
				MezzeriaOrizzontaleEsterno(i).X = MezzeriaOrizzontaleEsterno(0).X + i * (MezzeriaOrizzontaleEsterno(DG1).X - MezzeriaOrizzontaleEsterno(0).X) / DG1
				MezzeriaOrizzontaleEsterno(i).Y = Vertici(0).Y
			Next
			For i = 0 To DG1
				MezzeriaVerticaleEsterno(i) = DuRette(Mezzeria1, DuRette(Mezzeria2, MezzeriaOrizzontaleEsterno(i), GobanIO(0, 0), GobanIO(DG1, DG1)), Primitiva, Vertici(0))
			Next
			SpaziaturaOrizzontale = New SizeF((Goban(DG1, 0).X - Goban(0, 0).X) / DG1, (Goban(DG1, 0).Y - Goban(0, 0).Y) / DG1)
			SpaziaturaVerticale = New SizeF((Goban(0, DG1).X - Goban(0, 0).X) / DG1, (Goban(0, DG1).Y - Goban(0, 0).Y) / DG1)
			For i = 0 To DG1
				For j = 0 To DG1
					' Corners are never rewritten. Edge cells are always computed, and interior
					' cells only when CalcolareInterno is set.
					If Not ((i = 0 Or i = DG1) And (j = 0 Or j = DG1)) AndAlso (CalcolareInterno OrElse i * j = 0 OrElse i = DG1 OrElse j = DG1) Then
						If Modulo(Mezzeria2, Nothing) > 10000000000 And Modulo(Mezzeria1, Nothing) > 10000000000 Then
							'Con mezzerie lontanissime DuRette non è affidabile: si interpola linearmente dai vertici.
							GobanIO(i, j) = Goban(0, 0) + Size.Round(New SizeF(i * SpaziaturaOrizzontale.Width, i * SpaziaturaOrizzontale.Height) + New SizeF(j * SpaziaturaVerticale.Width, j * SpaziaturaVerticale.Height))
						Else
							GobanIO(i, j) = Point.Round(DuRette(Mezzeria2, MezzeriaOrizzontaleEsterno(i), Mezzeria1, MezzeriaVerticaleEsterno(j)))
						End If
					End If
				Next
			Next
			' Clearing the flag makes later calls use the perspective path until spacings are
			' enabled again.
			SpaziaturaHT = False
		End If
		If AggiornareNodiGeometrici Then
			For j = 0 To 4
				' The centre and four side points are kept in NodoGeometrico.
				NodoGeometrico(j) = Vertici(j)
			Next
		End If
	End Sub

#End Region
#Region "Compact.Save"
	''' <summary>
	''' Sets the capture crop Ritaglio and its Offset, and shows the crop size in the live-feed
	''' label.
	''' </summary>
	Private Sub CalcolaRitaglio()
		Dim RitaglioSalvato As Boolean = False
		optWebcam.Tag = ""
		If optWebcam.Checked And SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1) Then
			' A saved clipping is reused only for the same window and when it is not (-1,-1). A
			' saved Offset is kept as is.
			If LiveForm = WCD.WindowName AndAlso WCD.Clipping <> New Size(-1, -1) Then
				RitaglioSalvato = True
				Ritaglio = WCD.Clipping
				Offset = WCD.Offset
			Else
				' Clamps the window size to the range 480..LatoMax on each side. Offset holds the
				' full source size for now.
				Ritaglio = New Size(Math.Max(Math.Min(LatoMax, WinRect.Right - WinRect.Left), 480), Math.Max(Math.Min(LatoMax, WinRect.Bottom - WinRect.Top), 480))
				Offset = New Point(WinRect.Right - WinRect.Left, WinRect.Bottom - WinRect.Top)
			End If
			If hWnd = IntPtr.Zero Then
				optWebcam.Tag = ":"
			End If
		Else
			If CaptureZ IsNot Nothing Then
				Ritaglio = New Size(Math.Min(LatoMax, CInt(CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameWidth))), Math.Min(LatoMax, CInt(CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameHeight))))
				Offset = New Point(CInt(CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameWidth)), CInt(CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameHeight)))
			End If
		End If
		If Not RitaglioSalvato Then
			' Turns the source size into a centring offset. For example, a 1920×1080 window with
			' LatoMax 1000 gives a 1000×1000 crop at (460,40), while a 400×300 window gives
			' 480×480 at (-40,-90).
			Offset = New Point((Offset.X - Ritaglio.Width) \ 2, (Offset.Y - Ritaglio.Height) \ 2)
		End If
		If optWebcam.Checked And String.IsNullOrEmpty(CStr(optWebcam.Tag)) Then
			optWebcam.Tag = " (" & Format(Ritaglio.Width) & "×" & Format(Ritaglio.Height) & "):"
		Else
			optWebcam.Tag = ":"
		End If
		' Replace swaps every colon in the label for the tag, whether that is the size text or a
		' plain colon.
		optWebcam.Text = D("&Live feed:", -1).Replace(":", CStr(optWebcam.Tag))
	End Sub
#End Region
#Region "Compact.Spacing"
	''' <summary>
	''' Stores each side's distances from its first node, times 100 as integers, for move Numero,
	''' and copies them to every move up to 999.
	''' </summary>
	Private Sub CalcolaSpaziHT(ByRef GobanIO(,) As Point)
		Dim Lato, Nodo As Integer
		For Mossa As Integer = Numero To 999
			For Lato = 0 To 3
				For Nodo = 0 To DG1
					If Mossa = Numero Then
						' Node 0 gets 0, and a node 36.2 px away gets 3620. The value at DG1 is
						' the divisor used in CalcolaGrigliaDaVertici.
						Partita.SpaziHT(Nodo, Lato, Mossa) = CInt(Modulo(GobanIO(AMRp(0, Lato, 0).X, AMRp(0, Lato, 0).Y), GobanIO(AMRp(Nodo, Lato, 0).X, AMRp(Nodo, Lato, 0).Y)) * 100)
					Else
						' Later moves inherit this move's spacings until they are recalculated.
						Partita.SpaziHT(Nodo, Lato, Mossa) = Partita.SpaziHT(Nodo, Lato, Mossa - 1)
					End If
				Next
				' Slots above the board size are zeroed so that no spacing from a larger board
				' stays behind.
				For Nodo = DG To 18
					Partita.SpaziHT(Nodo, Lato, Mossa) = 0
				Next
			Next
		Next
	End Sub
#End Region
End Class
