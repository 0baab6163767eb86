' Imports people-counter passages for the tills in a date range the user picks, then copies each
' till's total into the shop's statistics row. Process fills the shared _magDict with the type 2
' suppliers and asks for the dates and whether to overwrite. For each matching till it calls
' BuildFileName, which deletes the local CSV and fetches it through GetFTPFile. It then calls
' RecordFile, which parses the file and replaces the till's passage rows, and finally
' UpdateStatMag. Each helper opens its own data context, so UpdateStatMag sums the rows that
' RecordFile has committed, and all messages end up in one report.
Imports Syvoza.slTools
Imports Syvoza.slConnect.defs
Imports System.IO

Public Class cImportPassages

    ''' <summary>
    ''' Shop id to name for suppliers of type 2, filled by Process and read by the helpers for their
    ''' messages. Process skips a till whose shop is not in it.
    ''' </summary>
    Private Shared _magDict As Dictionary(Of Integer, String)

    ''' <summary>
    ''' _magDict is refilled here on every call before any helper reads it, so the helpers must only
    ''' be called from inside this loop.
    ''' </summary>
    Public Shared Sub Process()

        ' Recuperation de la caisse à traiter
        Dim lReport As New frmExtendedMessage
        ' Starts true, so only an explicit No to the question below turns overwrite off.
        Dim lOverWrite As Boolean = True

        Using lContext As New dcSolrenexDataContext(gDBConfigMgr.cxString)

            ' lecture des fournisseurs repris (type = 2)
            _magDict = (From m In lContext.FournMag Where m.type = 2 Select New With {.id = m.id, .raison_sociale = m.raison_sociale}).ToDictionary(Function(x) x.id, Function(x) x.raison_sociale)

            Dim lsdStart As Date
            Dim lsdEnd As Date
            Using lDialog As New frmEnterDates
                If lDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                    lsdStart = lDialog.StartDate
                    lsdEnd = lDialog.EndDate
                Else
                    ' Cancelling leaves before anything is imported and before any report is
                    ' shown, and the Using blocks dispose the dialog and the context on the way
                    ' out.
                    Exit Sub
                End If

            End Using
            If SyvozaMessage.Show("Voulez-vous aussi écraser les données existantes ?",
                                  "Écraser les données existantes", SyvozaMessageBoxButtons.YesNo,
                                  MessageBoxIcon.Question) = DialogResult.No Then
                lOverWrite = False
            End If

            Using lstatus As New frmStatus
                lstatus.DisplayImage = frmStatus.StatusImageEnum.Solrenex
                lstatus.Show("Recuperation des caisses")
                ' The upper bound is the day after lsdEnd and is exclusive, so a till stamped at
                ' any time on the end day is kept: an end of day 10 keeps everything before
                ' midnight starting day 11.
                Dim lColCaisses As List(Of Caisse) = (From c In lContext.Caisse Where c.date >= lsdStart And c.date < lsdEnd.AddDays(1)).ToList
                For Each lCaisse In lColCaisses

                    ' Only the tills of the shops read above are imported. Without overwrite, a
                    ' till that already has any passage row is skipped, even one imported only partly.
                    If _magDict.ContainsKey(lCaisse.idMag) AndAlso (lOverWrite OrElse Not lContext.Passages.Any(Function(x) x.idCaisse = lCaisse.id)) Then
                        Dim lMagName As String = _magDict.Item(lCaisse.idMag)
                        lstatus.Message = $"Passages de {lMagName} du {lCaisse.date:d}"
                        ' Lets the status form repaint its message while this loop keeps the UI
                        ' thread busy.
                        Application.DoEvents()

                        ' build file name
                        Dim lError As String = ""
                        Dim lfile As String = BuildFileName(lCaisse, lError)
                        If lfile Is Nothing Then
                            lReport.AddLine(lError, frmExtendedMessage.MessageLevel.Warning)
                            ' A file that cannot be fetched stops the whole run, not just this
                            ' till, and tills already handled keep the rows they imported.
                            Exit For
                        Else
                            ' import passages
                            Dim lTrace As String = RecordFile(lCaisse, lfile)
                            If lTrace Is Nothing Then
                                lReport.AddLine($"ajout des passages du {lCaisse.date} pour le magasin {lMagName}",
                                                frmExtendedMessage.MessageLevel.Normal)

                            Else
                                lReport.AddLine(lTrace, frmExtendedMessage.MessageLevel.Warning)
                            End If

                            ' Runs whether or not RecordFile succeeded, so after a failure it sums
                            ' whatever passage rows the till still has.
                            UpdateStatMag(lCaisse)

                        End If
                    End If
                Next
            End Using
        End Using

        ' Shown after both Using blocks have closed, whether or not any till matched the filter.
        lReport.ShowDialog("Integration compteurs de passage", "Résultat de l'opération")

    End Sub

    ''' <summary>
    ''' Returns the local path of the downloaded CSV for the till's date, or Nothing with strError
    ''' set to the reason. The local name depends only on the date, so shops with tills on the same
    ''' day share one path, and each download replaces the previous one.
    ''' </summary>
    Private Shared Function BuildFileName(aCaisse As Caisse, ByRef strError As String) As String
        strError = ""

        Dim lFileName As String = $"c:\Tandem\{aCaisse.date:yyyyMMdd}.csv"

        ' Deleting first means the existence check below can only pass on a file this download
        ' wrote, never on one left behind by an earlier till.
        If File.Exists(lFileName) Then
            File.Delete(lFileName)
        End If

        If Not GetFTPFile(Path.GetFileName(lFileName), aCaisse.idMag) Then
            strError = $"Le fichier de passage {Path.GetFileName(lFileName)} n'a pas pu être téléchargé pour {_magDict.Item(aCaisse.idMag)} ({aCaisse.idMag})."

            Return Nothing
        End If

        ' Catches a download that reported success but left no file.
        If Not File.Exists(lFileName) Then
            strError = $"Le fichier de passage {lFileName} n'existe pas."

            Return Nothing
        End If

        Return lFileName

    End Function


    ''' <summary>
    ''' Downloads one file from the shop's folder on the FTP server into the local folder. Any
    ''' connection or transfer error is logged and becomes False instead of being thrown.
    ''' </summary>
    Private Shared Function GetFTPFile(fileName As String, idMag As Integer) As Boolean

        Using ftpClient As EnterpriseDT.Net.Ftp.ExFTPConnection = New EnterpriseDT.Net.Ftp.ExFTPConnection()

            ftpClient.ServerAddress = "ftp.passages.example"
            ftpClient.ServerPort = 21
            ftpClient.UserName = "<FTP_USER>"
            ftpClient.Password = "<FTP_PASSWORD>"
            ftpClient.Timeout = 5000
            ftpClient.LicenseOwner = "<LICENSE_OWNER>"
            ftpClient.LicenseKey = "<LICENSE_KEY>"

            Try
                ftpClient.Connect()

                ftpClient.DownloadFile($"c:\Tandem\{fileName}", $"/Tandem/{idMag}/{fileName}")

                Return True

            Catch exc As Exception
                cTools.LogSyvozaException("Exception FTP", exc, "slsException.log")
                Return False
            Finally
                ' Closes only a connection that is open, on both success and failure, and the
                ' Using block then disposes the client.
                If ftpClient.IsConnected Then ftpClient.Close()
            End Try

        End Using

    End Function

    ''' <summary>
    ''' Returns Nothing on success, or a message naming the file and the shop. Every exception is
    ''' caught and turned into that message.
    ''' </summary>
    Private Shared Function RecordFile(aCaisse As Caisse, fileName As String) As String
        Dim lTotalCount As Integer

        Try
            Using parser As FileIO.TextFieldParser = New FileIO.TextFieldParser(fileName)
                Dim currentRow As String()
                Dim currentLine As String
                parser.TextFieldType = FileIO.FieldType.Delimited
                parser.TrimWhiteSpace = True

                ' Skips the preamble up to and including the line that starts with Date, read as
                ' raw lines because no delimiter is set yet. If the file has no such line,
                ' ReadLine gives Nothing at the end and StartsWith throws into the catch below.
                Do
                    currentLine = parser.ReadLine()
                    If currentLine.StartsWith("Date") Then Exit Do
                Loop While True

                parser.Delimiters = {","}
                Using lContext As New dcSolrenexDataContext(gDBConfigMgr.cxString)
                    While Not parser.EndOfData
                        'Reading the contents of one record into an array
                        currentRow = parser.ReadFields()

                        ' Counts sit in every other field from index 2 on, since fields 0 and 1
                        ' hold the date and the time. A row with 3 at index 2 and 5 at index 4
                        ' gives lCnt = 8, and a non-numeric count makes CInt throw into the catch.
                        Dim lCnt As Integer = 0
                        For lIdx = 2 To currentRow.GetLength(0) - 1 Step 2
                            lCnt += CInt(currentRow(lIdx))
                        Next

                        ' Rows whose counts add up to zero are not stored, so a time slot with no
                        ' passages has no row.
                        If lCnt <> 0 Then
                            ' The time field is cut to its first five characters and appended to
                            ' the dd/MM/yyyy date with no separator, matching the pattern: a time
                            ' of 09:30:00 becomes 09:30.
                            lContext.Passages.InsertOnSubmit(New Passage With {.idCaisse = aCaisse.id,
                                                             .heure = Date.ParseExact(currentRow(0) & currentRow(1).Substring(0, 5), "dd/MM/yyyyHH:mm",
                                                             Nothing),
                                                             .cnt = lCnt})
                            lTotalCount += lCnt
                        End If
                    End While

                    ' ExecuteCommand runs at once, outside SubmitChanges, so the till's rows are
                    ' deleted only once the whole file is read: a read error leaves them in place.
                    lContext.ExecuteCommand("delete from passage where idCaisse = {0}", aCaisse.id)
                    lContext.SubmitChanges()
                End Using
            End Using
            Return Nothing
        Catch exc As Exception
            Return $"Erreur lors de la lecture du fichier de passages {fileName} pour {_magDict.Item(aCaisse.idMag)} ({aCaisse.idMag})."
        End Try

    End Function

    ''' <summary>
    ''' Writes the till's summed passage count into the shop's statistics row for the same date, and
    ''' does nothing if that row does not exist.
    ''' </summary>
    Private Shared Sub UpdateStatMag(aCaisse As Caisse)
        Dim pendingStat As StatMag

        Using lcontext As New dcSolrenexDataContext(gDBConfigMgr.cxString)
            ' Summing as Integer? lets an empty set come back as Nothing instead of throwing, and
            ' GetValueOrDefault turns that into 0.
            Dim nbrPassage As Integer = (From p In lcontext.Passages
                            Where p.idCaisse = aCaisse.id
                            Select CType(p.cnt, Integer?)).Sum.GetValueOrDefault
            pendingStat = (From sm In lcontext.StatMags
                            Where sm.idmag = aCaisse.idMag AndAlso sm.date = aCaisse.date).FirstOrDefault
            If pendingStat IsNot Nothing Then
                pendingStat.nbrPassage = nbrPassage
                lcontext.SubmitChanges()
            End If

        End Using

    End Sub

End Class
