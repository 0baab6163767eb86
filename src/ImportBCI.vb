' Builds internal purchase orders (Commande rows) from a semicolon-separated restocking file, one
' order per destination store, all issued from the current depot. Start checks that a depot is
' configured and asks for a file, whose name becomes the order number, and for a delivery date. It
' then maps store initials to ids and reads the file line by line, each line adding one LigneCom
' priced from the depot's stock. Orders are inserted and saved only after the whole file is read,
' so any rejected line leaves nothing written.
Imports System.IO
Imports Syvoza
Imports Syvoza.slTools

Friend Class ImportBCI
    Public Shared Sub Start()
        If slCommun.defs.gIdDepot = 0 Then
            slTools.SyvozaMessage.Show("Vous devez définir un dépôt dans Syvoza Admin", "Création BCI")
            Return
        End If

        Dim sFileName As String = Nothing
        Dim sNumBC As String = Nothing
        Do
            sFileName = cTools.GetOpenFileName("Nom du fichier de réassort", "Fichier csv (*.csv)|*.csv", System.IO.Path.Combine(Application.StartupPath, "Data"))
            If sFileName Is Nothing Then Return
            sNumBC = System.IO.Path.GetFileNameWithoutExtension(sFileName)
            ' The file name without extension becomes both numero and obs, e.g. "REASSORT01.csv"
            ' gives the 10-character "REASSORT01"; a longer name reopens the file dialog.
            If sNumBC.Length > 10 Then
                slTools.SyvozaMessage.Show("Le nom de fichier ne doit pas excéder 10 caractères car il est utilisé en tant que numéro de bon", "Création BCI")
            Else
                Exit Do
            End If
        Loop

        Dim dateLiv As Date = Now
        ' Cancelling the date prompt ends before the database is opened.
        If Not cTools.EnterDate("Entrez la date de livraison", dateLiv) Then Return

        Using dc As New dcSolrenexDataContext(slConnect.defs.gDBConfigMgr.cxString)
            Dim dictMagasin As New Dictionary(Of String, Integer)
            ' Only FournMag rows of type 2 are mapped; when two share the same initials, the first
            ' one read wins.
            For Each oMag In (From m As FournMag In dc.FournMag Where m.type = 2 Select New With {m.id, m.initiales})
                If Not dictMagasin.ContainsKey(oMag.initiales) Then
                    dictMagasin.Add(oMag.initiales, oMag.id)
                End If
            Next
            Using sr As StreamReader = My.Computer.FileSystem.OpenTextFileReader(sFileName, Text.Encoding.Default)
                Dim iIndexLine As Integer = 0
                Dim sLine() As String
                Dim lListCommandes As New List(Of Commande)
                Dim dictArticles As New Dictionary(Of Long, Tuple(Of Decimal, Decimal))

                Try
                    ' Deferred query over the depot's stock; it runs only when FirstOrDefault is
                    ' called below, once per distinct article thanks to dictArticles.
                    Dim qStock = (From St In dc.StockMag Where St.idMag = slCommun.defs.gIdDepot Select New With {.id = St.idArt, St.prixAchatMoy, St.prixVente})

                    Do Until sr.EndOfStream
                        'Récupération des données
                        iIndexLine += 1
                        If iIndexLine = 1 Then
                            sr.ReadLine()
                            Continue Do
                        End If
                        sLine = sr.ReadLine().Split(";"c)
                        ' Exactly three fields are expected: article id, store initials, quantity.
                        If sLine.Count <> 3 Then
                            slTools.SyvozaMessage.Show($"Erreur ligne {iIndexLine}: chaque ligne doit contenir 3 données.", "Création BCI")
                            Return
                        End If
                        If String.IsNullOrEmpty(sLine(0)) Then Exit Do
                        Dim idArt As Long = CLng(sLine(0))
                        Dim sMag As String = sLine(1)
                        Dim iQty As Integer = CInt(sLine(2))
                        If Not dictMagasin.ContainsKey(sMag) Then
                            slTools.SyvozaMessage.Show($"Erreur ligne {iIndexLine} code magasin incorrect", "Création BCI")
                            Return
                        End If
                        Dim idFournMag As Integer = dictMagasin(sMag)
                        ' Orders are grouped by store, so the final count equals the number of
                        ' distinct stores in the file.
                        Dim currentCmd = lListCommandes.FirstOrDefault(Function(x) x.idFourn = idFournMag)
                        If currentCmd Is Nothing Then
                            currentCmd = New Commande With {.idMag = slCommun.defs.gIdDepot, .idFourn = idFournMag, .dateCom = Now, .dateLiv = dateLiv, .dateRegl = Now, .numero = sNumBC, .obs = sNumBC, .remise = 0, .etat = 0, .comRetro = 1}
                            lListCommandes.Add(currentCmd)
                        End If
                        If Not dictArticles.ContainsKey(idArt) Then
                            Dim oStock = qStock.FirstOrDefault(Function(s) s.id = idArt)
                            If oStock Is Nothing Then
                                slTools.SyvozaMessage.Show($"Erreur ligne {iIndexLine} code article invalide", "Création BCI")
                                Return
                            End If
                            dictArticles.Add(oStock.id, New Tuple(Of Decimal, Decimal)(oStock.prixAchatMoy, oStock.prixVente))
                        End If
                        ' Both purchase prices take the depot's average purchase price, the
                        ' remaining quantity starts equal to the ordered one, and a repeated
                        ' article for the same store adds another line.
                        currentCmd.LigneComs.Add(New LigneCom With {.idArt = idArt, .quantiteCom = iQty, .quantiteRest = iQty, .prixAchat = dictArticles(idArt).Item1, .prixVente = dictArticles(idArt).Item2, .prixAchatExpediteur = dictArticles(idArt).Item1})
                    Loop

                    'Création des BCI
                    dc.Commande.InsertAllOnSubmit(lListCommandes)
                    dc.SubmitChanges()

                    slTools.SyvozaMessage.Show($"{lListCommandes.Count} bons de commande internes ont été créés", "Création BCI")
                Catch ex As Exception
                    Throw New cTools.SyvozaException("Erreur lors de la creation", ex)
                End Try
            End Using
        End Using
    End Sub

End Class
