Imports System.Data.Odbc
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The service's pass (KoerOvervaagning) on real PDFs in a scan folder, with the folders in the
''' test's own registry and one case in the MIA3 stand-in behind the DSN MIAMYSQL_3.
''' </summary>
Public Class ServiceTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets a fresh root folder.
    ''' </summary>
    Private ReadOnly rod As String = NyMappe()
    Private ReadOnly scan As String = Path.Combine(rod, "scan")
    Private ReadOnly ej As String = Path.Combine(rod, "ej")
    ''' <summary>
    ''' This is the expected archive folder for case 7/5 of firm 12: the slash in the case number
    ''' appears as "+".
    ''' </summary>
    Private ReadOnly sag As String = Path.Combine(rod, "common", "sager for 12", "sag 7+5", "Importerede dokumenter")
    Private ReadOnly service As New LIMAksDokGenkendelseService.LIMAksDokGenkendelseService()

    Public Sub New()
        NulstilRegistrering()
        ' The folder "c:" stands in for drive C: of the service's fixed log.
        For Each mappe As String In {"scan", "ej", "log", "common", "c:"}
            Directory.CreateDirectory(Path.Combine(rod, mappe))
        Next
        ' Relative paths, such as the "c:" log folder, resolve under the root.
        Directory.SetCurrentDirectory(rod)
        Dim lima As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\jallanix\LIMA")
        lima.SetValue("MIA3ApplikationDB", "DSN=MIAMYSQL_3")
        ' Each folder value ends with a backslash, the form that Form1 saves.
        lima.SetValue("ScandokSti", scan & "\")
        lima.SetValue("ScandokStiEjStregkode", ej & "\")
        lima.SetValue("ScandokStiLogfil", rod & "/log\")
        lima.SetValue("ScandokStiMIA3CommonFolder", rod & "/common\")
        lima.Close()

        ' Case 1234 is number 7/5 of firm 12.
        Using forbindelse As New OdbcConnection("DSN=MIAMYSQL_3")
            forbindelse.Open()
            ' Clearing the four tables first keeps rows from an earlier test from giving a second
            ' match.
            For Each tabel As String In {"MLSPSag", "MFirmaForhold", "MLSPPersonale", "MLSPFirma"}
                Sql(forbindelse, "DELETE FROM " & tabel)
            Next
            ' The chain runs SagsIdent 1234 → firmaforholdID 1 → sagsansvarligID 2 → firmaID 3 →
            ' firmanummer "12".
            Sql(forbindelse, "INSERT INTO MLSPSag (SagsIdent, sagsnummer, firmaforholdID) VALUES (?, ?, ?)", 1234, "7/5", 1)
            Sql(forbindelse, "INSERT INTO MFirmaForhold (ID, sagsansvarligID) VALUES (?, ?)", 1, 2)
            Sql(forbindelse, "INSERT INTO MLSPPersonale (ID, firmaID) VALUES (?, ?)", 2, 3)
            Sql(forbindelse, "INSERT INTO MLSPFirma (ID, firmanummer) VALUES (?, ?)", 3, "12")
        End Using
    End Sub

    ''' <summary>
    ''' ODBC binds "?" markers by position, so the parameters need no names.
    ''' </summary>
    Private Shared Sub Sql(ByVal forbindelse As OdbcConnection, ByVal tekst As String, ByVal ParamArray vaerdier() As Object)
        Using kommando As New OdbcCommand(tekst, forbindelse)
            For Each vaerdi As Object In vaerdier
                kommando.Parameters.AddWithValue("", vaerdi)
            Next
            kommando.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' A one-page PDF that holds the DataMatrix code of kode (none when kode is ""), drawn as
    ''' squares from dmtxwrite's preview.
    ''' </summary>
    Private Sub LavPdf(ByVal navn As String, ByVal kode As String)
        ' "0 g" sets black fill. Each "re" adds a 4×4 rectangle, and the final "f" fills them all.
        Dim tegning As New StringBuilder("0 g ")
        If kode <> "" Then
            Dim info As New ProcessStartInfo("dmtxwrite", "-p -o """ & Path.Combine(rod, "kode.png") & """")
            info.UseShellExecute = False
            info.RedirectStandardInput = True
            info.RedirectStandardOutput = True
            Dim dmtxwrite As Process = Process.Start(info)
            ' Closing standard input tells dmtxwrite that the text has ended.
            dmtxwrite.StandardInput.Write(kode)
            dmtxwrite.StandardInput.Close()
            ' Standard output is read before WaitForExit, so a full pipe can't stall the child.
            Dim linjer() As String = dmtxwrite.StandardOutput.ReadToEnd().Split(ControlChars.Lf)
            dmtxwrite.WaitForExit()
            For y As Integer = 0 To linjer.Length - 1
                ' Each module is two characters wide in the preview. With x*2 and y*4, every
                ' module is 4 points square: x=2 gives 404, and y=1 gives 776.
                For x As Integer = 0 To linjer(y).Length - 1 Step 2
                    If linjer(y)(x) = "X"c Then tegning.AppendFormat("{0} {1} 4 4 re ", 400 + x * 2, 780 - y * 4)
                Next
            Next
            tegning.Append("f")
        End If
        Dim objekter() As String = {"<</Type/Catalog/Pages 2 0 R>>", "<</Type/Pages/Kids[3 0 R]/Count 1>>",
            "<</Type/Page/Parent 2 0 R/MediaBox[0 0 595 842]/Contents 4 0 R>>",
            "<</Length " & tegning.Length & ">>stream" & vbLf & tegning.ToString() & vbLf & "endstream"}
        ' The content is ASCII, so pdf.Length before each object is its byte offset for the xref.
        Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
        ' Every xref entry is exactly 20 bytes: 10 digits, 5 digits, a type letter, spaces and a
        ' linefeed.
        Dim xref As New StringBuilder("0000000000 65535 f " & vbLf)
        For i As Integer = 0 To objekter.Length - 1
            xref.AppendFormat("{0:D10} 00000 n " & vbLf, pdf.Length)
            pdf.AppendFormat("{0} 0 obj" & vbLf & "{1}" & vbLf & "endobj" & vbLf, i + 1, objekter(i))
        Next
        ' "0 5" and Size 5 cover the free entry plus the four objects. startxref gets pdf.Length
        ' before the xref is appended, which is the xref's own offset.
        pdf.AppendFormat("xref" & vbLf & "0 5" & vbLf & "{0}trailer" & vbLf & "<</Size 5/Root 1 0 R>>" & vbLf & "startxref" & vbLf & "{1}" & vbLf & "%%EOF" & vbLf, xref, pdf.Length)
        File.WriteAllText(Path.Combine(scan, navn), pdf.ToString())
    End Sub

    ''' <summary>One pass of the same service, as its timer runs it.</summary>
    Private Sub KoerPass()
        Dim flag As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' Its own timer would start a pass of its own a minute later.
        service.GetType().GetProperty("Timer1", flag).GetValue(service).Enabled = False
        ' The pass runs synchronously on the test thread.
        service.GetType().GetMethod("KoerOvervaagning", flag).Invoke(service, Nothing)
    End Sub

    Private Function Log() As String
        Return File.ReadAllText(Path.Combine(rod, "log", "LIMAksDokGenkendelse.log"))
    End Function

    <Fact>
    Public Sub GyldigKodeArkiveresISagensMappe()
        ' A query that fails on an open connection must not block the passes after it.
        Registry.SetValue(LIMA, "MIA3ApplikationDB", "DSN=MIAMYSQL_3;DATABASE=information_schema")
        LavPdf("brev1.pdf", "1234-5-6-7-8")
        ' The query fails, so the file stays in the scan folder.
        KoerPass()
        Assert.True(File.Exists(Path.Combine(scan, "brev1.pdf")))
        Registry.SetValue(LIMA, "MIA3ApplikationDB", "DSN=MIAMYSQL_3")
        ' The same code a second time gets the next free suffix.
        For Each nummer As Integer In {1, 2}
            LavPdf("brev" & nummer & ".pdf", "1234-5-6-7-8")
            KoerPass()
            ' The code is the SagsIdent followed by pairs, and each pair gives its own file. The
            ' second pass with the same code gets suffix 2.
            Assert.True(File.Exists(Path.Combine(sag, "SagID1234-5-6-" & nummer & ".pdf")))
            Assert.True(File.Exists(Path.Combine(sag, "SagID1234-7-8-" & nummer & ".pdf")))
            Assert.False(File.Exists(Path.Combine(scan, "brev" & nummer & ".pdf")))
        Next
        Assert.Contains("brev1.pdf flyttet til ", Log())
    End Sub

    <Fact>
    Public Sub PdfUdenKodeFlyttesTilEjStregkodeMappen()
        LavPdf("blank.pdf", "")
        KoerPass()
        Assert.True(File.Exists(Path.Combine(ej, "blank.pdf")))
        Assert.False(File.Exists(Path.Combine(scan, "blank.pdf")))
        Assert.Contains("blank.pdf: Stregkode ikke fundet/genkendt", Log())
    End Sub

    <Fact>
    Public Sub AfvisteKoderOgUkendteSagerBliverLiggende()
        LavPdf("bogstav.pdf", "1234-5-x")
        ' An odd number of parts after the SagsIdent is rejected, as is a letter.
        LavPdf("lige.pdf", "1234-5-6-7")
        LavPdf("ukendt.pdf", "999-5-6")
        KoerPass()
        ' All three files stay in the scan folder, and no case folder is created.
        Assert.Equal(3, Directory.GetFiles(scan).Length)
        Assert.False(Directory.Exists(sag))
        Dim tekst As String = Log()
        Assert.Contains("bogstav.pdf: Stregkode ikke godkendt. Aflæst stregkode: 1234-5-x", tekst)
        Assert.Contains("lige.pdf: Stregkode ikke godkendt. Aflæst stregkode: 1234-5-6-7", tekst)
        Assert.Contains("ukendt.pdf: Fandt ikke MLSPFirma.firmanummer og MLSPSag.sagsnummer i MIA3 databasen ud fra skannet SagsIdent 999", tekst)
    End Sub

End Class
