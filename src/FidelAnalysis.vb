' Builds a per-store CSV report on loyalty activity over a chosen period. Start asks the user for
' stores and a date range, then runs two grouped queries on one data context: one counts tickets
' per store and how many carry a loyalty id, the other counts loyalty cards created per store and
' how many have each contact field filled in. Rows follow the sales results, sorted by loyalty
' share, with card figures matched by store id or filled with zeros. The text goes to a
' timestamped file under the application's Data folder, and the user can choose to open it.
Imports Syvoza.slCommun
Imports Syvoza.slTools
Imports Syvoza.slConnect
Imports Syvoza.slCommun.CV
Public Class FidelAnalysis
    Public Shared Sub Start()
        ' Nothing runs unless the selection is confirmed, and the selected ids then filter both
        ' queries through Contains.
        If Syvoza.slCommun.defs.gMagSelector.SelectMultiElem("Magasins d'analyse") Then
            Dim mags As List(Of Integer) = Syvoza.slCommun.defs.gMagSelector.SelectedElemListOfInt
            Dim dateRange As New frmEnterDates
            dateRange.Text = "Période de vente"
            If dateRange.ShowDialog = DialogResult.OK Then
                ' The name carries the time to the minute, so two runs in the same minute write to
                ' the same file.
                Dim filename As String = $"{Application.StartupPath}\Data\CreationFidelite_{Now:yyyyMMdd_HHmm}.csv"
                Using dc As New dcFidelAnalysisDataContext(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
                    ' Joins each cash record to its tickets and store and counts tickets per
                    ' store, where a ticket counts as loyalty when idFidel is non-zero. A store
                    ' with no ticket in the range gets no row, even if it created cards.
                    Dim ventes = (From c In dc.Caisse
                                  Join t In dc.Ticket
                                  On c.id Equals t.idCaisse
                                  Join m In dc.FournMag
                                  On c.idMag Equals m.id
                                  Where c.date >= dateRange.StartDate And c.date <= dateRange.EndDate And mags.Contains(c.idMag)
                                  Group By c.idMag, m.raison_sociale Into Group
                                  Select idMag, nomMag = raison_sociale, nbrVentes = Group.Count,
                                      nbrVentesFidel = Group.Count(Function(x) x.t.idFidel <> 0)).ToDictionary(Function(x) x.idMag, Function(y) y)
                    ' The upper bound here is EndDate plus one day, while the sales query stops at
                    ' EndDate. A card counts as complete when it has an opted-in mail or SMS
                    ' contact plus a birth month, a mobile number and a postal code.
                    Dim creas = (From cf In dc.CarteFidel
                                 Where cf.dateCreation >= dateRange.StartDate And cf.dateCreation <= dateRange.EndDate.AddDays(1) And mags.Contains(cf.idMag)
                                 Group By cf.idMag Into Group
                                 Select idMag,
                                     nbrCrea = Group.Count,
                                     nbrCreaAvecMail = Group.Count(Function(x) x.email.Trim.Length <> 0),
                                     nbrCreaOptIn = Group.Count(Function(x) Not x.isMailOptOut And x.email.Trim.Length <> 0),
                                     nbrCreaOptInSMS = Group.Count(Function(x) Not x.isOptOut And x.mobile.Trim.Length <> 0 And x.mobile.Trim <> "0"),
                                     nbrAvecNaissance = Group.Count(Function(x) x.moisNaiss.HasValue),
                                     nbrAvecMobile = Group.Count(Function(x) x.mobile.Trim.Length <> 0),
                                     nbrAvecCP = Group.Count(Function(x) x.cp.Length <> 0),
                                     nbrComplete = Group.Count(Function(x) ((Not x.isMailOptOut And x.email.Trim.Length <> 0) Or (Not x.isOptOut And x.mobile.Trim.Length <> 0 And x.mobile.Trim <> "0")) And x.moisNaiss.HasValue And x.mobile.Length <> 0 And x.cp.Length <> 0)).ToDictionary(Function(x) x.idMag, Function(y) y)
                    Dim csvContent As New Text.StringBuilder
                    csvContent.AppendLine("Magasin;Nbr ventes;Nbr ventes fidélité;Ratio;Nbr créations;Avec mail; Avec OptIn mail; % mail avec OptIn; Avec OptIn SMS; Avec mois de naissance; Avec téléphone; Avec code postal; Fiche complète")
                    ' Each group holds at least one joined ticket, so the divisor is never zero.
                    For Each kvp In ventes.OrderByDescending(Function(x) x.Value.nbrVentesFidel / x.Value.nbrVentes)
                        Dim s As New cStringSeparator(";")
                        s.AddElement(kvp.Value.nomMag)
                        s.AddElement(kvp.Value.nbrVentes)
                        s.AddElement(kvp.Value.nbrVentesFidel)
                        ' The ratio stays a fraction: 30 loyalty tickets out of 120 gives 0.25,
                        ' while the mail opt-in column below is scaled to a percentage.
                        s.AddElement(CMoney(kvp.Value.nbrVentesFidel / kvp.Value.nbrVentes))
                        If creas.ContainsKey(kvp.Key) Then
                            s.AddElement(creas(kvp.Key).nbrCrea)
                            s.AddElement(creas(kvp.Key).nbrCreaAvecMail)
                            s.AddElement(creas(kvp.Key).nbrCreaOptIn)
                            ' Covers stores whose new cards have no email, for example 8 opt-ins
                            ' out of 10 mails gives 80.
                            If creas(kvp.Key).nbrCreaAvecMail <> 0 Then
                                s.AddElement(CMoney(creas(kvp.Key).nbrCreaOptIn / creas(kvp.Key).nbrCreaAvecMail * 100))
                            Else
                                s.AddElement(0)
                            End If
                            s.AddElement(creas(kvp.Key).nbrCreaOptInSMS)
                            s.AddElement(creas(kvp.Key).nbrAvecNaissance)
                            s.AddElement(creas(kvp.Key).nbrAvecMobile)
                            s.AddElement(creas(kvp.Key).nbrAvecCP)
                            s.AddElement(creas(kvp.Key).nbrComplete)
                        Else
                            ' The nine zeros match the nine card columns, so every line keeps the
                            ' header's thirteen fields.
                            s.AddElement(0)
                            s.AddElement(0)
                            s.AddElement(0)
                            s.AddElement(0)
                            s.AddElement(0)
                            s.AddElement(0)
                            s.AddElement(0)
                            s.AddElement(0)
                            s.AddElement(0)
                        End If
                        csvContent.AppendLine(s.Build)
                    Next
                    ' Passing False overwrites any existing file instead of appending to it.
                    My.Computer.FileSystem.WriteAllText(filename, csvContent.ToString, False)
                    If SyvozaMessage.Show($"Le fichier {filename} a été généré", "Voulez-vous l'ouvrir ?", "Analyse ventes fidélité", SyvozaMessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        ' Opens the file with whatever program is associated with .csv.
                        Process.Start(filename)
                    End If
                End Using
            End If
        End If

    End Sub
End Class
