' Stand-in for the host program's order form (Syvoza.slBons.frmDetailBC, whose AutoPrint mode writes
' one order to a PDF) and its PDF tools (Syvoza.slTools.cPDFTools.MergeFiles), written over PDFsharp
' with a font resolver over Debian's DejaVu fonts (fonts-dejavu-core).
Imports System.Data.Common
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Namespace Syvoza.slBons
    ''' <summary>
    ''' In AutoPrint mode, ShowDialog reads one order from the Detail database and writes it to a
    ''' PDF: the header comes from Commande, joined twice to FournMag for the store and the
    ''' supplier, and the lines come from LigneCom in id order. An id with no order throws
    ''' InvalidOperationException. Rows are drawn at x 40, 200, 320 and 440, 15 points apart, and a
    ''' new page with the column names repeated starts once y passes 800. The file gets a GUID name
    ''' in the temp folder, so each call writes a new file. Any other mode just shows the form
    ''' modally. MergeFiles copies every page of each dictionary value's PDF, in the order the
    ''' dictionary enumerates them. The font resolver maps every family to DejaVu Sans, or DejaVu
    ''' Sans Bold when bold is asked; it ignores italics and reads the .ttf files from a fixed
    ''' folder.
    ''' </summary>
    Public Class frmDetailBC
        Inherits Form

        ''' <summary>The PDF written by the last AutoPrint.</summary>
        Public Property OutputFile As String

        ''' <summary>In AutoPrint mode, writes order <paramref name="idCommande"/> to a new PDF in the
        ''' temp folder and sets OutputFile, without showing the form.</summary>
        Public Overloads Function ShowDialog(idCommande As Integer, mode As Syvoza.slBaseGrid.defs.AutoPrintMode) As DialogResult
            If mode <> Syvoza.slBaseGrid.defs.AutoPrintMode.AutoPrint Then Return MyBase.ShowDialog()

            Dim numero, magasin, fournisseur As String
            Dim dateCom, dateLiv As Object
            Dim lignes As New List(Of Object())

            Using cn As DbConnection = New System.Data.SqlServerCe.SqlCeConnection(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
                cn.Open()
                Using cmd = NewCommand(cn, "SELECT c.numero, c.dateCom, c.dateLiv, m.raison_sociale, f.raison_sociale " &
                                           "FROM Commande c JOIN FournMag m ON m.id = c.idMag JOIN FournMag f ON f.id = c.idFourn " &
                                           "WHERE c.id = @id", idCommande)
                    Using rd = cmd.ExecuteReader()
                        If Not rd.Read() Then Throw New InvalidOperationException("Commande " & idCommande & " introuvable")
                        numero = Convert.ToString(rd.GetValue(0))
                        dateCom = rd.GetValue(1)
                        dateLiv = rd.GetValue(2)
                        magasin = Convert.ToString(rd.GetValue(3))
                        fournisseur = Convert.ToString(rd.GetValue(4))
                    End Using
                End Using
                Using cmd = NewCommand(cn, "SELECT idArt, quantiteCom, prixAchat, prixVente FROM LigneCom WHERE idCom = @id ORDER BY id", idCommande)
                    Using rd = cmd.ExecuteReader()
                        While rd.Read()
                            Dim values(3) As Object
                            rd.GetValues(values)
                            lignes.Add(values)
                        End While
                    End Using
                End Using
            End Using

            Syvoza.slTools.cPDFTools.UseDejaVuFonts()
            Dim font As New XFont("DejaVu Sans", 10)
            Dim title As New XFont("DejaVu Sans", 14, XFontStyleEx.Bold)
            Dim headers() As String = {"Article", "Quantité", "Prix achat", "Prix vente"}

            Using doc As New PdfDocument()
                Dim gfx = XGraphics.FromPdfPage(doc.AddPage())
                gfx.DrawString("Bon de commande " & numero, title, XBrushes.Black, 40, 40)
                gfx.DrawString("Date de commande : " & DateText(dateCom), font, XBrushes.Black, 40, 65)
                gfx.DrawString("Date de livraison : " & DateText(dateLiv), font, XBrushes.Black, 40, 80)
                gfx.DrawString("Magasin : " & magasin, font, XBrushes.Black, 40, 95)
                gfx.DrawString("Fournisseur : " & fournisseur, font, XBrushes.Black, 40, 110)
                Dim y = DrawRow(gfx, font, headers, 135)
                For Each l In lignes
                    If y > 800 Then
                        ' A new page, headed again with the column names.
                        gfx.Dispose()
                        gfx = XGraphics.FromPdfPage(doc.AddPage())
                        y = DrawRow(gfx, font, headers, 40)
                    End If
                    y = DrawRow(gfx, font, {Convert.ToString(l(0)), Convert.ToString(l(1)), PriceText(l(2)), PriceText(l(3))}, y)
                Next
                gfx.Dispose()

                OutputFile = Path.Combine(Path.GetTempPath(), "BC_" & idCommande & "_" & Guid.NewGuid().ToString("N") & ".pdf")
                doc.Save(OutputFile)
            End Using

            Return DialogResult.OK
        End Function

        Private Shared Function NewCommand(cn As DbConnection, sql As String, id As Integer) As DbCommand
            Dim cmd = cn.CreateCommand()
            cmd.CommandText = sql
            Dim p = cmd.CreateParameter()
            p.ParameterName = "@id"
            p.Value = id
            cmd.Parameters.Add(p)
            Return cmd
        End Function

        ''' <summary>Draws one row of the lines table at height y; returns the next row's height.</summary>
        Private Shared Function DrawRow(gfx As XGraphics, font As XFont, texts() As String, y As Double) As Double
            Dim columns() As Double = {40, 200, 320, 440}
            For c = 0 To 3
                gfx.DrawString(texts(c), font, XBrushes.Black, columns(c), y)
            Next
            Return y + 15
        End Function

        Private Shared Function DateText(value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return Convert.ToDateTime(value).ToString("dd/MM/yyyy")
        End Function

        Private Shared Function PriceText(value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return Convert.ToDecimal(value).ToString("0.00")
        End Function
    End Class
End Namespace

Namespace Syvoza.slTools
    Public Module cPDFTools
        Private ReadOnly _resolver As New DejaVuFontResolver
        Private _fontsSet As Boolean

        ''' <summary>Merges the PDF files that are the values of <paramref name="files"/>, in its order,
        ''' into <paramref name="outputPath"/>.</summary>
        Public Sub MergeFiles(files As Dictionary(Of String, String), outputPath As String)
            Using output As New PdfDocument()
                For Each file In files.Values
                    Using input = PdfReader.Open(file, PdfDocumentOpenMode.Import)
                        For Each page As PdfPage In input.Pages
                            output.AddPage(page)
                        Next
                    End Using
                Next
                output.Save(outputPath)
            End Using
        End Sub

        ''' <summary>Sets the DejaVu font resolver in PDFsharp's global settings, once.</summary>
        Friend Sub UseDejaVuFonts()
            SyncLock _resolver
                If Not _fontsSet Then
                    GlobalFontSettings.FontResolver = _resolver
                    _fontsSet = True
                End If
            End SyncLock
        End Sub
    End Module

    ''' <summary>Resolves every family to DejaVu Sans (Bold when bold is asked).</summary>
    Friend Class DejaVuFontResolver
        Implements IFontResolver

        Private Const Folder As String = "/usr/share/fonts/truetype/dejavu/"

        Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo(If(isBold, "DejaVuSans-Bold", "DejaVuSans"))
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes(Folder & faceName & ".ttf")
        End Function
    End Class
End Namespace
