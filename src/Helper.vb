' Provides lookups for a store analysis plus conversions between Excel column letters and 1-based
' column numbers. The database methods take their date range and supplier filter from shared
' settings (AnalysisStartDate, AnalysisEndDate, FournStartExclam, FournFilter), so those must be
' set before the calls. Each opens or receives a data context and returns materialized lists.
Imports Syvoza.slConnect
Imports Syvoza.slCommun.defs
Imports System.Data.Linq
Imports System.Data.Linq.SqlClient
Imports System.Data.SqlClient
Imports System.Linq.Expressions

Class Helper

    Public Shared Function GetCaissesSansStats(magList As List(Of Integer)) As List(Of String)
        Using db As New dcSolrenexDataContext(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
            ' Ids of register days in range that have a StatMags row for the same store and date.
            Dim lCaisses As List(Of Integer) = (From c As Caisse In db.Caisse
                                                Join s As StatMag In db.StatMags On c.date Equals s.date And c.idMag Equals s.idmag
                                                Where magList.Contains(c.idMag) AndAlso
                                                    c.date >= AnalysisStartDate AndAlso
                                                    c.date <= AnalysisEndDate
                                                Select c.id).ToList

            ' All register days in range for the stores, with the store name from FournMag joined
            ' on idMag.
            Dim lSansStatsIDs = (From c As Caisse In db.Caisse
                                          Join m As FournMag In db.FournMag On c.idMag Equals m.id
                                          Where magList.Contains(c.idMag) AndAlso
                                                c.date >= AnalysisStartDate AndAlso
                                                c.date <= AnalysisEndDate
                                          Select id = c.id, [date] = c.date, raison_sociale = m.raison_sociale).ToList

            ' The difference is taken in memory: days absent from lCaisses are shown as name, " le
            ' ", then dd/MM/yy.
            Return (From x In lSansStatsIDs Where Not lCaisses.Contains(x.id) Select $"{x.raison_sociale} le {x.date:dd/MM/yy}").ToList

        End Using

    End Function

    ''' <summary>
    ''' Ids of the suppliers (FournMag type 1) that an extraction covers: those whose name starts
    ''' with "!" when FournStartExclam, else the one of FournFilter, else all.
    ''' </summary>
    Friend Shared Function GetFournIds(db As dcSolrenexDataContext) As List(Of Integer)
        ' Filters stack on the query, so one SQL query runs at ToList.
        Dim fourns = db.FournMag.Where(Function(f) f.type = 1)
        If FournStartExclam Then
            fourns = fourns.Where(Function(f) f.raison_sociale.StartsWith("!"))
        ElseIf FournFilter.ID <> -1 Then
            fourns = fourns.Where(Function(f) f.id = FournFilter.ID)
        End If
        Return fourns.Select(Function(f) f.id).ToList
    End Function

    Public Shared Function ExcelColNumberFromName(ByVal colName As String) As Integer

        Dim num As Double = 0
        colName = colName.ToUpper()

        For pos As Integer = colName.Length To 1 Step -1  ' - this is a reversed loop
            ' Base 26 with A=1, so "AB" gives 1*26 + 2 = 28.
            num += (Asc(Mid(colName, pos, 1)) - 64) * (26 ^ (Len(colName) - pos))
        Next

        Return num

    End Function

    Public Shared Function ExcelColNameFromNumber(colNumber As Integer) As String
        Dim work As Integer = colNumber
        Dim last As Integer
        Dim result As String = String.Empty
        While (work > 0)
            ' Subtracting 1 maps each digit to 0..25, as no letter stands for zero. For 28: last=1
            ' gives "B", work becomes 1, then "A", giving "AB".
            last = (work - 1) Mod 26
            result = Convert.ToChar(65 + last).ToString() & result
            work = (work - last) / 26
        End While
        Return result
    End Function

End Class
