Imports extSolreNex
Imports Syvoza.slTools

Public Class ImportArticleTests
    Inherits TestBase

    Private Const Header As String = "idArt;fourn;designation;miniVisu;RetraitC4;RetraitC3;RetraitC2;condExt;colis;arretReassort;arretReassortTempo;dateArretTempo;dateRepriseTempo"

    Public Sub New()
        ' Model 10 and article 100 have no settings rows yet, while model 20 and article 200
        ' already have them.
        Sql("INSERT INTO Model (id, nom, idFourn, idCat, idSCat) VALUES (10, 'M10', 1, 1, 1), (20, 'M20', 1, 1, 1)")
        Sql("INSERT INTO Article (id, idMod, dernierPA) VALUES (100, 10, 5), (200, 20, 5)")
        Sql("INSERT INTO PS_Model (idMod, condExt, minVisu, retraitC4, retraitC3, retraitC2) VALUES (20, 4, 2, 1, 1, 1)")
        Sql("INSERT INTO PS_Article (idArt, colis, arretReassort, arretReassortTempo, dateArretTempo, dateRepriseTempo) VALUES (200, 'C1', 1, 1, '2026-01-01', '2026-01-10')")
    End Sub

    <Fact>
    Public Sub NewAndExistingSettingsAreWrittenAndUnknownArticleWarned()
        Dim messages As New List(Of String)
        ' Article 999 is unknown; article 200's stop cell holds a space, and its dates come
        ' without a temporary stop.
        Answer(WriteFile("reglages.csv", Header,
                         "100;F;Art 100;3;x;;;6;C6;x;x;01/02/2026;15/02/2026",
                         "999;F;Inconnu;1;;;;1;;;;;",
                         "200;F;Art 200;;;x;;;C12; ;;01/03/2026;05/03/2026"),
               Keep(messages))
        ImportArticle.Start()

        ' Model 10 gets the file's values, with x giving True. Model 20's empty condExt becomes 1
        ' and its empty minVisu 0, replacing 4 and 2.
        Assert.Equal({"10|6|3|True|False|False", "20|1|0|False|True|False"},
                     Query("SELECT idMod, condExt, minVisu, retraitC4, retraitC3, retraitC2 FROM PS_Model ORDER BY idMod").Select(Function(r) String.Join("|", r)))
        Dim articles = Query("SELECT idArt, colis, arretReassort, arretReassortTempo, dateArretTempo, dateRepriseTempo FROM PS_Article ORDER BY idArt")
        ' A new article row is made, with the dd/MM/yyyy dates read as 01/02 and 15/02.
        Assert.Equal({100L, "C6", True, True, New Date(2026, 2, 1), New Date(2026, 2, 15)}, articles(0))
        ' Without a temporary stop the dates are cleared, and a stop of spaces is no stop.
        Assert.Equal({200L, "C12", False, False, DBNull.Value, DBNull.Value}, articles(1))
        Assert.Single(messages)
        Assert.Contains("Article 999 introuvable", messages(0))
    End Sub

    <Fact>
    Public Sub LineWithTooFewColumnsStopsWithWhatWasCommittedKept()
        Dim lines As New List(Of String) From {Header}
        For i = 1 To 100
            lines.Add("100;F;Art 100;;;;;6;;;;;")
        Next
        ' After 100 good lines, this line of 3 fields makes the import read past the end of its
        ' fields.
        lines.Add("200;F;trop court")
        Answer(WriteFile("reglages.csv", lines.ToArray))

        Dim ex = Assert.Throws(Of cTools.SyvozaException)(Sub() ImportArticle.Start())
        Assert.IsType(Of IndexOutOfRangeException)(ex.InnerException)
        ' The error comes wrapped in SyvozaException, yet model 10's condExt of 6 from the earlier
        ' lines stays in the database.
        Assert.Equal(6, Convert.ToInt32(Scalar("SELECT condExt FROM PS_Model WHERE idMod = 10")))
    End Sub
End Class
