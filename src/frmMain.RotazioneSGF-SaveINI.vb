' Converts a two-letter SGF board coordinate into the coordinate seen from a chosen side of the
' board, and writes the program's settings to an INI file in the home folder. SaveINI reads form
' controls and shared fields and writes them as sections in a fixed order: general settings, then
' Kifu, Registration and VKTV.
Option Strict Off
Option Explicit On

Imports Emgu.CV
Imports Emgu.CV.Structure

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Function RotazioneSGF(ByVal SGF As String, ByVal Prospettiva As String) As String

        Dim X As Integer
        Dim Y As Integer

        ' Only a two-character string is parsed, and letters from 'a' map to 0 upward, so "cd"
        ' gives X=2 and Y=3; any other length gives -1 and is rejected below.
        If Len(SGF) = 2 Then
            X = AscW(Strings.Left(SGF, 1)) - 97
            Y = AscW(Strings.Right(SGF, 1)) - 97
        Else
            X = -1
            Y = -1
        End If
        ' A coordinate below zero or above DG1 on either axis yields an empty string.
        If X < 0 Or X > DG1 Or Y < 0 Or Y > DG1 Then
            RotazioneSGF = ""
        Else
            ' An empty perspective falls back to PosN.
            If String.IsNullOrEmpty(Prospettiva) Then Prospettiva = PosN
            Select Case Prospettiva
                Case "N"
                    ' "N" mirrors both axes: with DG1=18, "cd" becomes 16 and 15, giving "qp".
                    RotazioneSGF = ChrW(DG1 - X + 97) & ChrW(DG1 - Y + 97)
                Case "S"
                    RotazioneSGF = ChrW(X + 97) & ChrW(Y + 97)
                Case "E"
                    ' "E" swaps the axes and mirrors one: with DG1=18, "cd" gives 18-3=15 then 2,
                    ' so "pc".
                    RotazioneSGF = ChrW(DG1 - Y + 97) & ChrW(X + 97)
                Case "W"
                    RotazioneSGF = ChrW(Y + 97) & ChrW(DG1 - X + 97)
                ' Any perspective other than N, S, E or W returns an empty string.
                Case Else
                    RotazioneSGF = ""
            End Select
        End If

    End Function

    Private Sub SaveFunzione(funz As Double(,))
    End Sub

    Public Sub SaveINI()

        ' Errors are suppressed here, so a failing write is skipped and no failure reaches the
        ' caller.
        On Error Resume Next

        Dim stream As System.IO.StreamWriter
        ' CreateText replaces any existing file, so every setting is rewritten on each save.
        stream = System.IO.File.CreateText(HomePath & "VideoKifu.ini")
        stream.WriteLine("[VideoKifu v" & Versione & " by Luca Bianchi & Paolo Rossi]")
        If optIT.Checked Then
            stream.WriteLine("Language=IT")
        Else
            stream.WriteLine("Language=EN")
        End If

        stream.WriteLine("LastByoyomi=" & txtByoyomi.Text)
        stream.WriteLine("LastEvent=" & txtEvento.Text)
        stream.WriteLine("LastIPCamera=" & LiveIP)
        stream.WriteLine("LastKomi=" & cboKomi.Text)
        stream.WriteLine("LastLiveForm=" & LiveForm)
        stream.WriteLine("LastLiveFormHeight=" & Format$(WCD.Clipping.Height))
        stream.WriteLine("LastLiveFormLeft=" & Format$(WCD.Offset.X))
        stream.WriteLine("LastLiveFormTop=" & Format$(WCD.Offset.Y))
        stream.WriteLine("LastLiveFormWidth=" & Format$(WCD.Clipping.Width))
        stream.WriteLine("LastMainTime=" & txtTempo.Text)
        stream.WriteLine("LastPlace=" & txtLuogo.Text)
        ' The custom rule set, laid out as the .vk Details line and followed by its name.
        With RegolePersonalizzate
            ' Ko is padded to two digits, so 1 is written as "01" ahead of the rule name.
            stream.WriteLine("LastRuleDetails=" & Bool01(.ConteggioTerritorio) & Bool01(.SuicidioAmmesso) & Format(.Ko, "00") & Bool01(.HandicapInHoshi) & Bool01(.IllecitoSconfitta) & .Nome)
        End With
        stream.WriteLine("LastRules=" & Format$(cboRegoleV.SelectedIndex))
        stream.WriteLine("Maximise=" & Format$(chkMassimizza.Checked))
        stream.WriteLine("PlayBeep=" & Format$(chkBeep.Checked))
        stream.WriteLine("ShowCoordinates=" & Format$(chkDecorazioni.Checked))
        stream.WriteLine("ShowElaboration=" & Format$(chkMostraFotogramma.Checked))
        stream.WriteLine("ShowRectification=" & Format$(chkRettifica.Checked))
        stream.WriteLine("ShowTooltips=" & Format$(chkTooltips.Checked))
        stream.WriteLine("VFPindex=" & Format$(VFPindex))

        stream.WriteLine(vbCrLf & "[Kifu]")
        stream.WriteLine("Save=" & Format$(chkKifu.Checked))
        ' Index 0 gives cm and 2 gives px; any other index, including -1 for no selection, gives
        ' inches.
        Select Case cboLarghezza.SelectedIndex
            Case 0 'centimetri
                stream.WriteLine("Unit=cm")
            Case 2 'pixel
                stream.WriteLine("Unit=px")
            Case Else 'pollici
                stream.WriteLine("Unit=in")
        End Select

        ' Val keeps only the leading number, so text with no leading digits is saved as 0.
        stream.WriteLine("Width=" & Format$(Val(txtLarghezza.Text)))
        stream.WriteLine("DPI=" & Format$(Val(txtDPI.Text)))

        stream.WriteLine(vbCrLf & "[Registration]")
        stream.WriteLine("Name=" & UserName)
        stream.WriteLine("Address=" & UserAddress)
        stream.WriteLine("Password=" & UserPassword)

        stream.WriteLine(vbCrLf & "[VKTV]")
        stream.WriteLine("FTPAlias=" & VKTV.FTPAlias)
        stream.WriteLine("FTPDestination=" & VKTV.FTPDestination)
        stream.WriteLine("FTPEnabled=" & Format$(VKTV.FTPEnabled))
        ' The FTP password is written through Encrypt rather than as typed.
        stream.WriteLine("FTPPassword=" & Encrypt(VKTV.FTPPassword, ""))
        stream.WriteLine("FTPUsername=" & VKTV.FTPUsername)
        stream.WriteLine("OGSEnabled=" & Format$(VKTV.OGSEnabled))

        ' Flush writes any buffered text before Close releases the file.
        stream.Flush()
        stream.Close()

        ' Normal error handling is restored before the method returns.
        On Error GoTo 0

    End Sub

End Class
