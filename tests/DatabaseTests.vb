Imports extSolreNex

''' <summary>The SQL Server Compact stand-in over MariaDB, through the project's data context.</summary>
Public Class DatabaseTests
    Inherits TestBase

    <Fact>
    Public Sub OrderWithLinesIsInsertedReadGroupedAndUpdated()
        Sql("INSERT INTO FournMag (id, type, raison_sociale, initiales) VALUES (1, 2, 'Magasin A', 'MA'), (2, 1, 'Fourn', 'F')")
        Sql("INSERT INTO StockMag (idMag, idArt, quantite, prixVente, prixAchatMoy) VALUES (1, 10, 5, 20, 8), (1, 11, 1, 30, 9), (2, 10, 3, 20, 8)")
        Dim idCom As Integer
        Using db As New dcSolrenexDataContext(Cx)
            Dim com As New Commande With {.idMag = 1, .idFourn = 2, .dateCom = New Date(2026, 3, 2), .numero = "BC1"}
            com.LigneComs.Add(New LigneCom With {.idArt = 10, .quantiteCom = 4, .quantiteRest = 4, .prixAchat = 8, .prixVente = 20})
            com.LigneComs.Add(New LigneCom With {.idArt = 11, .quantiteCom = 2, .quantiteRest = 0, .prixAchat = 9, .prixVente = 30})
            db.Commande.InsertOnSubmit(com)
            db.SubmitChanges()
            idCom = com.id
            ' After SubmitChanges the order carries its generated id, and each added line has
            ' received that id as idCom.
            Assert.NotEqual(0, idCom)
            Assert.All(com.LigneComs, Sub(l) Assert.Equal(idCom, l.idCom))
        End Using
        ' A second context holds none of the first one's tracked objects, so what it reads comes
        ' from the stored rows.
        Using db As New dcSolrenexDataContext(Cx)
            Dim totals = (From lc In db.LigneComs
                          Join c In db.Commande On lc.idCom Equals c.id
                          Where c.idMag = 1
                          Group By c.id Into qtt = Sum(lc.quantiteCom), prix = Max(lc.prixVente), restants = Count(lc.quantiteRest <> 0)).Single
            ' Quantities 4 + 2 give 6, and the highest sale price of 20 and 30 is 30. Only the
            ' line with quantiteRest 4 is counted, giving 1.
            Assert.Equal(idCom, totals.id)
            Assert.Equal(6D, totals.qtt)
            Assert.Equal(30D, totals.prix)
            Assert.Equal(1, totals.restants)
            ' The order's FournMag yields "Magasin A", the row of idMag 1, not "Fourn" of idFourn
            ' 2.
            Assert.Equal("Magasin A", db.Commande.Single(Function(c) c.id = idCom).FournMag.raison_sociale)

            db.FournMag.Single(Function(f) f.id = 2).email = "f@example.org"
            db.SubmitChanges()
            ' {0} and {1} are passed as parameters. Both rows of article 10 get 20 × 0.8 = 16, and
            ' article 11 keeps a null pvSolde.
            db.ExecuteCommand("UPDATE stockMag SET pvSolde = prixVente * {0} WHERE idArt = {1}", 0.8, 10L)
        End Using
        Assert.Equal("f@example.org", Scalar("SELECT email FROM FournMag WHERE id = 2"))
        ' Ordered by idMag and then idArt, the rows are (1,10), (1,11) and (2,10), hence 16,
        ' Nothing, 16.
        Assert.Equal({16D, Nothing, 16D}, Query("SELECT pvSolde FROM StockMag ORDER BY idMag, idArt").Select(Function(r) If(IsDBNull(r(0)), Nothing, CType(r(0), Decimal?))).ToArray)
    End Sub

    <Fact>
    Public Sub FirstOrDefaultWithoutRowGivesNothing()
        Using db As New dcSolrenexDataContext(Cx)
            ' No row is inserted in this test, so the query finds nothing and FirstOrDefault gives
            ' Nothing rather than throwing.
            Assert.Null(db.StockMag.FirstOrDefault(Function(s) s.idArt = 99))
        End Using
    End Sub
End Class
