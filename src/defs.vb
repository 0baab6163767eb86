' Shared extraction settings used across the program: selected stores, supplier and category
' filters, the analysis period, template workbook paths beside the executable, and the exclusion
' switches. StartOfWeek moves a date back to the most recent given weekday.
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports slBaseGrid
Imports Syvoza.slCommun
Imports Syvoza.slCommun.defs
Imports Syvoza.slConnect.connect
Imports Syvoza.slTools.cTools
Imports Syvoza.slTools.JSON

Imports Syvoza.slBases.extensions
Imports Syvoza.slTools.IniFileParser
Imports Syvoza.slTools
Imports Syvoza.slBons.defs
Imports C1.Win.C1FlexGrid
Imports DataTable = System.Data.DataTable
Imports Syvoza.slBases.extensions.dtExtensions

Module defs
    Public MagList As List(Of ListItem)
    Public MaxMag As Integer
    ''' <summary>
    ''' A filter whose ID is -1 means no restriction, as the extraction code reads it.
    ''' </summary>
    Public FournFilter, SCatFilter, CatFilter As ListItem
    ''' <summary>
    ''' Both bounds default to today at midnight, evaluated when the module is first used.
    ''' </summary>
    Public AnalysisStartDate As Date = Now.Date
    Public AnalysisEndDate As Date = Now.Date
    Public ModelFileAnalyse4S As String = Application.StartupPath + "\Model4S.xlsx"
    Public ModelFileAnalyse4S_V4 As String = Application.StartupPath + "\Model4S_V4.xlsx"
    Public ModelFileExtractReassort As String = Application.StartupPath + "\ModelExtractReassort.xlsx"
    Public ModelFileExtractReassortDates As String = Application.StartupPath + "\ModelExtractReassortDates.xlsx"
    Public FournEntrepotList As List(Of ListItem)
    Public FournStartExclam As Boolean
    Public HasDateMinEntreeEntrepot As Boolean
    Public DateMinEntreeEntrepot As Date
    Public ExcludeStockEntrepot0 As Boolean
    Public ExcludeVentes0 As Boolean
    Public maxSemStock As Integer
    Public minStock As Integer
    Public Function StartOfWeek(dt As Date, firstWeekDay As DayOfWeek) As Date
        ' Adding 7 keeps the difference non-negative before Mod. For a Sunday with Monday as first
        ' day, (7 + (0 - 1)) Mod 7 = 6 days back; a Monday gives 0.
        Dim daysToRemove = (7 + (dt.DayOfWeek - firstWeekDay)) Mod 7
        ' Date drops the time of day, so the result is midnight.
        Return dt.AddDays(-1 * daysToRemove).Date
    End Function

End Module
