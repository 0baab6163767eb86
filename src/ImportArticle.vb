' Imports a semicolon-separated article file into the PS_Model and PS_Article extension records
' attached to each Article and its Model. Start asks for the file and loads every Article with its
' Model and their current extension rows into one dictionary. It then walks the lines after the
' header, updating or creating extension rows, and saves every hundred lines and once more at the
' end. Unknown article ids are gathered as warnings in one message form, which is shown after the
' import while a progress form runs during the loop.
Imports System.IO
Imports Syvoza
Imports Syvoza.slTools
Imports Syvoza.slConnect
Imports Syvoza.slTools.frmExtendedMessage.MessageLevel

Public Class ImportArticle
    ''' <summary>
    ''' Each member's position is the zero-based column index in a split line, so idArt is column 0
    ''' and dateRepriseTempo is column 12; a line with fewer than 13 fields throws as soon as a
    ''' later column is read.
    ''' </summary>
    Private Enum colDef
        idArt
        fourn
        designation
        miniVisu
        RetraitC4
        RetraitC3
        RetraitC2
        condExt
        colis
        arretReassort
        arretReassortTempo
        dateArretTempo
        dateRepriseTempo
    End Enum

    Public Shared Sub Start()
        Dim notice As New frmExtendedMessage
        Dim status As New frmStatus With {.ShowProgress = True}
        Dim sFilename As String = Nothing
        sFilename = cTools.GetOpenFileName("Nom du fichier de données", "Fichier csv (*.csv)|*.csv", System.IO.Path.Combine(Application.StartupPath, "Data"))
        If sFilename Is Nothing Then Return
        Using dc As New dcSolrenexDataContext(slConnect.defs.gDBConfigMgr.cxString)
            'Je change le timeout par défaut car sur un mac ça prend beaucoup trop de temps et provoque un timeout exception
            dc.CommandTimeout = 0
            status.Show("Importation des données")
            ' Keyed by article id; this snapshot is taken once, so an extension row created during
            ' the loop never appears in it and has to be found through lModeles or lArticle
            ' instead.
            Dim laCorrespondance = dc.Article.Join(dc.Model, Function(a) a.idMod, Function(m) m.id, Function(a, m) New With {.idArt = a.id, a.PS_Article, .idMod = m.id, m.PS_Model}).ToDictionary(Function(x) x.idArt, Function(y) y)

            Dim sAllLines() As String = File.ReadAllLines(sFilename, Text.Encoding.Default)
            Dim iIndex As Integer = 0
            ' Extension rows inserted during this run, so several articles sharing one model reuse
            ' a single new PS_Model instead of inserting it twice.
            Dim lModeles As New List(Of PS_Model)
            Dim lArticle As New List(Of PS_Article)
            Try
                ' Starting at 1 skips the header line.
                For iIndex = 1 To sAllLines.Length - 1
                    System.Windows.Forms.Application.DoEvents()
                    status.Progress = CInt(iIndex / sAllLines.Length * 100)
                    Dim line = sAllLines(iIndex).Split(";"c)
                    ' An empty first field ends the import, so anything below a blank line is
                    ' ignored.
                    If String.IsNullOrEmpty(line(0)) Then
                        Exit For
                    End If
                    ' CLng throws on a non-numeric id, which aborts the whole import through the
                    ' Catch.
                    If Not laCorrespondance.ContainsKey(CLng(line(0))) Then
                        notice.AddLineFormat(frmExtendedMessage.MessageLevel.Warning, "Article {0} introuvable", line(0))
                        Continue For
                    Else
                        Dim laLigneCorrespondance = laCorrespondance(CLng(line(0)))
                        Dim currentModele As PS_Model = Nothing
                        ' A missing model extension is created only when the condExt column has a
                        ' value.
                        If laLigneCorrespondance.PS_Model Is Nothing Then
                            If Not String.IsNullOrEmpty(line(colDef.condExt)) Then
                                currentModele = lModeles.FirstOrDefault(Function(x) x.idMod = laLigneCorrespondance.idMod)
                                If currentModele Is Nothing Then
                                    currentModele = New PS_Model With {.idMod = laLigneCorrespondance.idMod}
                                    dc.PS_Models.InsertOnSubmit(currentModele)
                                    lModeles.Add(currentModele)
                                End If
                            End If
                        Else
                            currentModele = laLigneCorrespondance.PS_Model
                        End If
                        If currentModele IsNot Nothing Then
                            ' An empty condExt can only reach here when the model already had an
                            ' extension row, which then falls back to 1.
                            If String.IsNullOrEmpty(line(colDef.condExt)) Then
                                currentModele.condExt = 1
                            Else
                                currentModele.condExt = Integer.Parse(line(colDef.condExt))
                            End If
                            If String.IsNullOrEmpty(line(colDef.miniVisu)) Then
                                currentModele.minVisu = 0
                            Else
                                currentModele.minVisu = Integer.Parse(line(colDef.miniVisu))
                            End If
                            ' Any non-empty text, even "0", counts as true.
                            currentModele.retraitC4 = Not String.IsNullOrEmpty(line(colDef.RetraitC4))
                            currentModele.retraitC3 = Not String.IsNullOrEmpty(line(colDef.RetraitC3))
                            currentModele.retraitC2 = Not String.IsNullOrEmpty(line(colDef.RetraitC2))
                        End If
                        Dim currentArticle As PS_Article = Nothing
                        If laLigneCorrespondance.PS_Article Is Nothing Then
                            ' A missing article extension is created only when the colis or
                            ' arretReassort column has a value.
                            If Not String.IsNullOrEmpty(line(colDef.colis)) OrElse Not String.IsNullOrEmpty(line(colDef.arretReassort)) Then
                                currentArticle = lArticle.FirstOrDefault(Function(x) x.idArt = laLigneCorrespondance.idArt)
                                If currentArticle Is Nothing Then
                                    currentArticle = New PS_Article With {.idArt = laLigneCorrespondance.idArt}
                                    dc.PS_Articles.InsertOnSubmit(currentArticle)
                                    lArticle.Add(currentArticle)
                                End If
                            End If
                        Else
                            currentArticle = laLigneCorrespondance.PS_Article
                        End If
                        If currentArticle IsNot Nothing Then
                            currentArticle.colis = line(colDef.colis)
                            currentArticle.arretReassort = Not String.IsNullOrEmpty(line(colDef.arretReassort).Trim)
                            currentArticle.arretReassortTempo = Not String.IsNullOrEmpty(line(colDef.arretReassortTempo).Trim)
                            ' Dates are parsed with the current culture and kept only while the
                            ' temporary stop is flagged; otherwise both are cleared.
                            If currentArticle.arretReassortTempo Then
                                If String.IsNullOrEmpty(line(colDef.dateArretTempo)) Then
                                    currentArticle.dateArretTempo = Nothing
                                Else
                                    currentArticle.dateArretTempo = Date.Parse(line(colDef.dateArretTempo))
                                End If
                                If String.IsNullOrEmpty(line(colDef.dateRepriseTempo)) Then
                                    currentArticle.dateRepriseTempo = Nothing
                                Else
                                    currentArticle.dateRepriseTempo = Date.Parse(line(colDef.dateRepriseTempo))
                                End If
                            Else
                                currentArticle.dateArretTempo = Nothing
                                currentArticle.dateRepriseTempo = Nothing
                            End If
                        End If
                        ' Intermediate save at iIndex 100, 200 and so on; a line skipped as
                        ' unknown by Continue For also skips this check, and batches saved before
                        ' a failure stay in the database.
                        If iIndex Mod 100 = 0 Then
                            dc.SubmitChanges()
                        End If
                    End If
                Next
                dc.SubmitChanges()
                status.Hide()
                If notice.HasMessage() Then
                    notice.ShowDialog()
                End If

            Catch ex As Exception
                status.Hide()
                ' Wraps any failure, such as a bad number or date or a short line, after hiding
                ' the progress form.
                Throw New cTools.SyvozaException("Erreur d'import des données", ex)
            End Try

        End Using
    End Sub

End Class
