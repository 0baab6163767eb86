' Turns a semicolon-separated CSV order sheet into purchase orders. The file name, at most 10
' characters, becomes the order number, and the user also supplies a delivery date. The header row
' maps store columns to store ids, and each later row gives an article id, a supplier name and a
' quantity for each store. One order is built in memory for each store and supplier pair, and all
' orders are inserted with a single SubmitChanges. Then, for each supplier, the orders are printed
' to PDF and merged into one file under the BC folder.
Imports Syvoza.slTools
Imports Syvoza.slCommun

Public Class ImportBC

    ''' <summary>
    ''' Holds one supplier row, keyed by raison sociale in the dictionary below; the same instance
    ''' is reused for every row, so an email entered once is seen by later rows of that supplier.
    ''' </summary>
    Private Class FournInfo
        Public Property Id As Integer
        Public Property RaisonSociale As String
        Public Property Remise As Decimal?
        Public Property Email As String
    End Class

    Public Shared Sub Start()
        Dim filePath As String = Nothing
        Dim numBC As String = Nothing

        Dim frmStatus As New frmStatus

        ' Asks again until the name fits in 10 characters; cancelling returns Nothing and ends the
        ' import. For example, CMD123.csv gives the order number CMD123.
        While True
            filePath = cTools.GetOpenFileName("Nom du fichier de création de commandes (= numéro de bon)", "Fichier csv (*.csv)|*.csv", IO.Path.Combine(Application.StartupPath, "Data"))
            If filePath Is Nothing Then Return
            numBC = IO.Path.GetFileNameWithoutExtension(filePath)
            If numBC.Length > 10 Then
                SyvozaMessage.Show("Le nom de fichier ne doit pas excéder 10 caractères car il est utilisé en tant que numéro de bon", "", "Création BC")
            Else
                Exit While
            End If
        End While

        ' The default delivery date is eight days from now; if EnterDate returns False the import
        ' stops before anything is read.
        Dim dateLiv As Date = Now.AddDays(8)
        If Not cTools.EnterDate("Entrez la date de livraison", dateLiv) Then Return

        Using ctx As New dcSolrenexDataContext(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
            ' Rows of type 2 are used as stores; the header is resolved by initials, so duplicate
            ' initials stop the import before any order is built.
            Dim dicMag As New Dictionary(Of String, Integer)
            Dim LinqMag = From m In ctx.FournMag _
                  Where m.type = 2 _
                  Select New With {.id = m.id, .initiales = m.initiales}
            For Each mag In LinqMag
                If dicMag.ContainsKey(mag.initiales) Then
                    SyvozaMessage.Show(String.Format("les initiales {0} sont associées à deux magasins.", mag.initiales), "Veuillez corriger cela afin que chaque magasin ait ses propres initiales", "Création BC")
                    Return
                End If

                dicMag.Add(mag.initiales, mag.id)
            Next

            frmStatus.Show("Génération des bons")

            ' Rows of type 1 are used as suppliers; ToDictionary throws on a duplicate
            ' raison_sociale, and since this runs outside the Try below, that exception is not
            ' wrapped.
            Dim fournisseurs As Dictionary(Of String, FournInfo) = ( _
                From f In ctx.FournMag _
                Where f.type = 1 _
                Select New With {.raison_sociale = f.raison_sociale, .id = f.id, .remise = f.remise, .email = f.email}
             ).ToDictionary(Function(x) x.raison_sociale, Function(y) New FournInfo With {.Id = y.id, .RaisonSociale = y.raison_sociale, .Remise = y.remise, .Email = y.email})

            Using srCSV As IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(filePath, System.Text.Encoding.Default)

                Dim infoFourn As FournInfo
                Dim linCount As Integer = 0
                ' Maps a header column index to a store id; only the header row fills it, and
                ' quantity cells are looked up through it.
                Dim magIds As New Dictionary(Of Integer, Integer)

                Dim lstCom As New List(Of Commande)

                Try
                    ' This query is deferred: each lookup further down adds a store and article
                    ' filter and then runs against the database.
                    Dim qArts = From s In ctx.StockMag _
                                         Join a In ctx.Article On s.idArt Equals a.id _
                                         Select New With {.idA = s.idArt, .idMg = s.idMag, .pa = a.dernierPA, .prixVente = s.prixVente}

                    Dim idA As Long
                    Dim idMag As Integer
                    Dim checkedCells As String()

                    While Not srCSV.EndOfStream
                        linCount += 1
                        If linCount = 1 Then
                            ' etape 1 : récupère les magasins
                            ' si un nom de magasin est inconnu : gestion des erreur

                            checkedCells = srCSV.ReadLine.Split(";"c)
                            Dim countCellsLine1 As Integer = checkedCells.Count - 1
                            ' Store columns are indexes 4, 6, 8 and so on; the odd columns between
                            ' them are skipped. Each header cell is reduced by
                            ' SubstringBeforeFirst with a space separator before the initials
                            ' lookup.
                            For colIdx As Integer = 4 To countCellsLine1 Step 2
                                Dim mag As String = cTools.SubstringBeforeFirst(checkedCells(colIdx), " ")
                                If dicMag.ContainsKey(mag) Then
                                    magIds.Add(colIdx, dicMag(mag))
                                Else
                                    frmStatus.Hide()
                                    SyvozaMessage.Show(String.Format("Erreur colonne {0}", colIdx + 1), String.Format("Les initiales <{0}> ne correspondent à aucun magasin", mag), "Création BC")
                                    Return
                                End If
                            Next
                        Else
                            ' Data rows are read until the first row whose column 0 is empty, so
                            ' any rows after it are ignored.
                            checkedCells = srCSV.ReadLine.Split(";"c)

                            ' Stop si la cellule de la colonne 0 est vide
                            If String.IsNullOrEmpty(checkedCells(0)) Then
                                Exit While
                            End If

                            ' etape 2 : récupère les fournisseurs ( colonne B )
                            ' si un nom de fournisseur est inconnu : gestion des erreur

                            If Not fournisseurs.ContainsKey(checkedCells(1)) Then
                                frmStatus.Hide()
                                SyvozaMessage.Show(String.Format("Ligne {0}", linCount), String.Format("Le fournisseur {0} est introuvable", checkedCells(1)), "Création BC")
                                Return
                            End If

                            ' CLng throws on a non-numeric article id; the Catch below wraps that
                            ' error and no order is saved.
                            idA = CLng(checkedCells(0))
                            infoFourn = fournisseurs.Item(checkedCells(1))
                            ' A supplier without an email is prompted for one, which is saved at
                            ' once on the same context; cancelling the prompt ends the import, but
                            ' an email already saved stays in the database.
                            If String.IsNullOrEmpty(infoFourn.Email) Then
                                ' gestion de l'erreur
                                frmStatus.Hide()
                                ' mise à jour de l'email

                                infoFourn.Email = cTools.GetInput(String.Format("Email du fournisseur {0}", checkedCells(1)), 256)
                                If String.IsNullOrEmpty(infoFourn.Email) Then Return

                                Dim f = ( _
                                    From x In ctx.FournMag _
                                    Where x.id = infoFourn.Id _
                                    Select x).First()

                                f.email = infoFourn.Email

                                ctx.SubmitChanges()

                                frmStatus.Show()
                            End If

                            ' Quantity cells use the same even indexes as the header. Blank and
                            ' zero cells are skipped, and a non-integer cell stops the import. A
                            ' data column not present in the header raises KeyNotFoundException at
                            ' the magIds lookup.
                            For colIdx As Integer = 4 To checkedCells.Count - 1 Step 2
                                If String.IsNullOrEmpty(checkedCells(colIdx)) Then Continue For
                                If Not cTools.IsInteger(checkedCells(colIdx)) Then
                                    frmStatus.Hide()
                                    SyvozaMessage.Show(String.Format("Line {0} colonne {1}", linCount, colIdx), "Les cases des quantités doivent être des nombres entiers.", "Création BC")
                                    Return
                                End If
                                Dim qte As Integer = CInt(checkedCells(colIdx))
                                If qte = 0 Then Continue For
                                ' si la quantité commandée est supérieur à zéro, enregistre la ligne

                                idMag = magIds(colIdx)

                                ' etape 3 : créer le bon de commande
                                Dim com = lstCom.FirstOrDefault(Function(x) x.idMag = idMag AndAlso x.idFourn = infoFourn.Id)
                                ' Orders are grouped by store and supplier. For example, two
                                ' articles of one supplier for store AB go into one order, while
                                ' one article for stores AB and CD makes two orders.
                                If com Is Nothing Then

                                    ' The payment date is set to the delivery date, and both
                                    ' numero and obs carry the file name.
                                    com = New Commande() With _
                                         {.idMag = idMag, _
                                          .idFourn = infoFourn.Id, _
                                          .dateCom = Now, _
                                          .dateLiv = dateLiv, _
                                          .dateRegl = dateLiv, _
                                          .numero = numBC, _
                                          .obs = numBC, _
                                          .remise = infoFourn.Remise, _
                                          .etat = 0, _
                                          .comRetro = 1}

                                    lstCom.Add(com)

                                End If

                                ' The purchase price is the article's dernierPA and the sale price
                                ' comes from the store's stock row. If no stock row exists,
                                ' ligneStock is Nothing, the property access throws, and the error
                                ' is wrapped below before any order is saved.
                                Dim ligneStock = (From a In qArts _
                                                  Where a.idMg = idMag AndAlso a.idA = idA _
                                                  ).FirstOrDefault

                                com.LigneComs.Add(New LigneCom() With {.idArt = idA, _
                                                                       .quantiteCom = qte, _
                                                                       .quantiteRest = qte, _
                                                                       .prixAchat = ligneStock.pa, _
                                                                       .prixVente = ligneStock.prixVente, _
                                                                       .prixAchatExpediteur = ligneStock.pa})


                            Next
                        End If

                    End While

                    ' Orders are inserted only after the whole file has been read, so an earlier
                    ' stop saves no orders. The insert also gives each order the id used for
                    ' printing.
                    frmStatus.Show(String.Format("Sauvegarde des {0} bons de commande", lstCom.Count))
                    ctx.Commande.InsertAllOnSubmit(lstCom)
                    ctx.SubmitChanges()

                    ' <path>/BC/fournisseur_date.pdf
                    Dim bcPath As String = Application.StartupPath + "\BC"
                    IO.Directory.CreateDirectory(bcPath)

                    Dim pdfs As New Dictionary(Of String, String)
                    Dim frmComm As New Syvoza.slBons.frmDetailBC()

                    ' Each supplier gets one merged PDF covering all of its orders in this import.
                    For Each FournId As Integer In (lstCom.Select(Function(x) x.idFourn).Distinct())

                        infoFourn = fournisseurs.Values.First(Function(x) x.Id = FournId)

                        frmStatus.Show(String.Format("Création d'un pdf de commande fournisseur {0}", infoFourn.RaisonSociale))

                        pdfs.Clear()

                        For Each com As Commande In lstCom.Where(Function(x) x.idFourn = FournId)
                            ' OutputFile is cleared so that the path read after ShowDialog comes
                            ' from this print.
                            frmComm.OutputFile = Nothing
                            frmComm.ShowDialog(com.id, Syvoza.slBaseGrid.defs.AutoPrintMode.AutoPrint)
                            pdfs.Add(com.FournMag.raison_sociale, frmComm.OutputFile)
                        Next

                        ' <folder>/BC/fourn_date*.pdf
                        Dim pdfPath As String = IO.Path.Combine(bcPath, String.Format("{0}_{1:yyyyMMdd}", infoFourn.RaisonSociale, Now.Date))

                        ' get number of bill for the day for the current supplier
                        Dim num As String = ""
                        ' Finds a free file name: if FournX_yyyyMMdd.pdf exists,
                        ' FournX_yyyyMMdd_1.pdf is tried, then _2, and so on.
                        Dim p As Integer = 0
                        While IO.File.Exists(pdfPath & num & ".pdf")
                            p += 1
                            num = "_" & p
                        End While

                        pdfPath = pdfPath & num & ".pdf"

                        ' The per-order PDFs are merged first and deleted only afterwards, so a
                        ' failed merge leaves them on disk.
                        cPDFTools.MergeFiles(pdfs, pdfPath)

                        For Each fichier As String In pdfs.Values
                            IO.File.Delete(fichier)
                        Next
                    Next
                    ' A single detail form is reused for every print and disposed once all
                    ' suppliers are done.
                    frmComm.Dispose()

                    frmStatus.Hide()

                Catch ex As Exception
                    ' Any error inside the Try is rethrown as a SyvozaException, with the status
                    ' window hidden first; the early Returns inside the Try leave without an
                    ' exception, and the Using blocks still close the reader and the context.
                    frmStatus.Hide()
                    Throw New cTools.SyvozaException("Erreur de création des bons", ex)
                End Try

            End Using

        End Using
    End Sub

End Class
