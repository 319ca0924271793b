' Runs as a Windows service that, once a minute, looks for PDF files in a folder named in the
' registry, reads a DataMatrix barcode from each file's first page, and files copies of the PDF
' under a case folder found by a database lookup. The timer handler calls KoerOvervaagning, which
' hands each PDF to ScanDokument. ScanDokument runs an external converter to make a TIFF of the
' first page, decodes it, queries the case database over ODBC or an Access file, copies and
' deletes the PDF, and removes the TIFF. Folders and the connection string come from values under
' one registry key, and LogfilBesked appends each outcome to a log in a folder read from that key.
Imports System
Imports System.Data
Imports System.ServiceProcess
Imports System.IO
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Diagnostics
Imports Aspose.BarCode
Imports System.Timers

Public Class LIMAksDokGenkendelseService
    Inherits System.ServiceProcess.ServiceBase

    Public Declare Function ShowWindow Lib "user32" Alias "ShowWindow" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    Const SW_SHOWNORMAL = 1

    ''' <summary>
    ''' Drives all work: each Elapsed event runs one full pass over the scan folder.
    ''' </summary>
    Friend WithEvents Timer1 As Timers.Timer
    ''' <summary>
    ''' Kept for the object's lifetime and reused by every lookup, so each lookup opens it and
    ''' closes it again on both the success and the failure path.
    ''' </summary>
    Dim MIA3ODBCConn As New OdbcConnection
    Dim aktuelBesked As String
    ''' <summary>
    ''' Re-read from the registry on every pass, so a changed folder takes effect on the next tick
    ''' without a restart.
    ''' </summary>
    Dim scandoksti As String


    ''' <summary>
    ''' Only InitializeComponents runs here, which sets the 60-second interval; InitializeComponent
    ''' further down is not called from this class.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponents()


    End Sub

    Private Sub InitializeComponents()
        Me.ServiceName = "LIMAksDokGenkendelse"
        Me.AutoLog = True
        Me.CanStop = True

        Me.Timer1 = New System.Timers.Timer()
        Me.Timer1.Interval = 60000
        Me.Timer1.Enabled = True

    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()


        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one user Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New LIMAksDokGenkendelseService()}

        ' Blocks until the service control manager stops every service in the array.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' Clean up any resources being used.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    ' Start this service.
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' A System.Timers.Timer fires its first Elapsed only after a full interval, so the first
        ' scan comes a minute after start.
        Timer1.Enabled = True
    End Sub

    ' Stop this service.
    Protected Overrides Sub OnStop()
        Timer1.Enabled = False
    End Sub

    Private Sub InitializeComponent()
        Me.Timer1 = New Timers.Timer
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Timer1.Enabled = True
        Me.CanStop = False
        Me.ServiceName = "LIMAksDokGenkendelse"
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        ' Turning the timer off during the pass stops a second pass from starting while a slow
        ' scan still runs past the one-minute interval.
        Timer1.Enabled = False
        Try
            KoerOvervaagning()
        Finally
            ' Runs even when the pass throws, so one failing file does not stop all later passes.
            Timer1.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only after at least one copy has been written to a case folder. In every case
    ''' where the PDF is neither copied nor moved, it stays in the scan folder and is tried again on
    ''' the next tick.
    ''' </summary>
    Private Function ScanDokument(ByVal filnavn As String) As Boolean
        Dim AktFilnavn As String
        Dim DokOK As Boolean = False
        Dim tiffFilnavn As String
        Dim exepath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim NewProc As Process
        Dim strmFiler1 As StreamWriter
        Dim exception1 As System.Exception
        Dim reader As BarCodeReader
        Dim barcodeInfos() As BarCodeInfo
        Dim ErNumerisk As Boolean
        Dim StregkodeTekst() As String
        Dim TaleElement As String
        Dim ValidStregkode As Boolean
        Dim DataSti As Data.DataSet
        Dim MIA3ApplikationDB As String


        Dim ODBCdataadapt1 As Odbc.OdbcDataAdapter
        Dim exception2 As System.Exception
        Dim OleDBdataadapt1 As OleDbDataAdapter
        Dim exception3 As System.Exception
        Dim Importeringssti As String
        Dim exception5 As System.Exception
        Dim LogfilUdtr As String
        Dim dokteller As Integer
        Dim KodeSagsIdent As String
        Dim KodeAndenIdent As String
        Dim KodeNrIdent As String
        Dim Teller As Integer
        Dim exception6 As System.Exception

        Dim KopiFilnavn As String

        Try
            ' ********* Konverterer til Tiff-fil *********************

            NewProc = New Process()
            NewProc.StartInfo.FileName = exepath & "\pdftoimage.exe"
            ' Requests only the first page and writes the image into the executable's folder,
            ' where the TIFF name built below expects to find it.
            NewProc.StartInfo.Arguments = "-i """ & filnavn & """ FIRST_PAGE -o """ & exepath & """ -t 6 -x 300 -y 300"

            ' Written to a fixed log on the C: root, apart from the log whose folder LogfilBesked
            ' reads from the registry.
            strmFiler1 = New StreamWriter("c:\LIMAksDokGenkendelse.log", True)
            strmFiler1.WriteLine(DateTime.Now.ToString & ": " & NewProc.StartInfo.Arguments)
            strmFiler1.Close()

            NewProc.Start()
            ' Waiting makes sure the TIFF exists before decoding; there is no timeout, so a
            ' converter that never exits holds up the whole pass.
            NewProc.WaitForExit()
            NewProc.Dispose()
            '********* /Konverterer til Tiff-fil (pdftoimage.exe) *********************
        Catch exception1
            LogfilBesked(filnavn & ": Konvertering til tiff-fil mislykkedes med fejlen: " & exception1.Message)
            ' Leaves before the TIFF clean-up at the end, and the PDF stays for the next tick.
            Exit Function
        End Try


        AktFilnavn = filnavn.Substring(filnavn.LastIndexOf("\") + 1).ToLower
        ' Must match the name the converter gives the page. For example, "C:\Scan\Brev.PDF" gives
        ' "brev00001.tif" in the executable's folder.
        tiffFilnavn = exepath & "\" & AktFilnavn.Remove(AktFilnavn.IndexOf(".pdf")) & "00001.tif"

        Try
            reader = New BarCodeReader(tiffFilnavn)

            'DataMatrix = 16777216
            reader.SymbologyType = Aspose.BarCode.Symbology.DataMatrix

            ' Perform Decode
            barcodeInfos = reader.Read()
            reader.Dispose()
            If barcodeInfos.Length > 0 Then

                ' Only the first decoded code is used. For example, "123-4-5-6-7" splits into five
                ' parts: the case ident 123, then the pairs 4/5 and 6/7.
                StregkodeTekst = barcodeInfos(0).CodeText.Split("-"c)
                ErNumerisk = True

                For Each TaleElement In StregkodeTekst
                    If Not IsNumeric(TaleElement) Then
                        ErNumerisk = False
                    End If
                Next

                ' Demands an odd count of at least three numeric parts, meaning one case ident
                ' followed by whole pairs; "123-4" or "123-x-5" is rejected and only logged.
                If StregkodeTekst.Length > 1 And StregkodeTekst.Length Mod 2 = 1 And ErNumerisk = True Then
                    ValidStregkode = False
                    DataSti = New Data.DataSet("abc")

                    ' A value that contains "DSN=" is used as an ODBC connection string, and one
                    ' that contains ".mdb" is used as the path of an Access file.
                    MIA3ApplikationDB = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "MIA3ApplikationDB", Nothing)

                    If MIA3ApplikationDB.IndexOf("DSN=") > -1 Then
                        Try
                            MIA3ODBCConn.ConnectionString = MIA3ApplikationDB
                            MIA3ODBCConn.Open()

                            ODBCdataadapt1 = New Odbc.OdbcDataAdapter("SELECT MLSPSag.sagsnummer, MLSPFirma.firmanummer FROM ((MLSPSag INNER JOIN MFirmaForhold ON MLSPSag.firmaforholdID = MFirmaForhold.ID) INNER JOIN MLSPPersonale ON MFirmaForhold.sagsansvarligID = MLSPPersonale.ID) INNER JOIN MLSPFirma ON MLSPPersonale.firmaID = MLSPFirma.ID where MLSPSag.SagsIdent=?", MIA3ODBCConn)
                            ' The "?" placeholder is positional, so only the order of the
                            ' parameters matters; the ident is sent as a Double.
                            ODBCdataadapt1.SelectCommand.Parameters.AddWithValue("SagsIdent", CDbl(StregkodeTekst(0)))

                            ODBCdataadapt1.Fill(DataSti)
                            ' Set only after Fill succeeds, so the later read of Tables(0) happens
                            ' only when a query has filled the DataSet.
                            ValidStregkode = True
                            MIA3ODBCConn.Close()
                        Catch exception2
                            MIA3ODBCConn.Close()
                            LogfilBesked(filnavn & ": Kunne ikke forbinde til ODBC-link " & MIA3ApplikationDB)
                            LogfilBesked(exception2.Message)
                        End Try
                    End If

                    If MIA3ApplikationDB.IndexOf(".mdb") > -1 Then
                        Dim MIA3OleDbConn As OleDbConnection = Nothing
                        Try
                            MIA3OleDbConn = New OleDbConnection
                            MIA3OleDbConn.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & MIA3ApplikationDB
                            MIA3OleDbConn.Open()

                            OleDBdataadapt1 = New OleDbDataAdapter("SELECT MLSPSag.sagsnummer, MLSPFirma.firmanummer FROM ((MLSPSag INNER JOIN MFirmaForhold ON MLSPSag.firmaforholdID = MFirmaForhold.ID) INNER JOIN MLSPPersonale ON MFirmaForhold.sagsansvarligID = MLSPPersonale.ID) INNER JOIN MLSPFirma ON MLSPPersonale.firmaID = MLSPFirma.ID where MLSPSag.SagsIdent=?", MIA3OleDbConn)
                            OleDBdataadapt1.SelectCommand.Parameters.AddWithValue("SagsIdent", CDbl(StregkodeTekst(0)))
                            OleDBdataadapt1.Fill(DataSti)
                            ValidStregkode = True
                            MIA3OleDbConn.Close()

                        Catch exception3
                            If MIA3OleDbConn IsNot Nothing Then MIA3OleDbConn.Close()
                            LogfilBesked(filnavn & ": Kunne ikke forbinde til Access-filen " & MIA3ApplikationDB)

                        End Try
                    End If

                    If Not ValidStregkode Then
                        ' Jumps past the rest of the block to the TIFF deletion, leaving the PDF
                        ' in place.
                        Exit Try
                    End If

                    ' When the ident matches several rows, only the first row's firm and case
                    ' numbers are used.
                    If DataSti.Tables(0).Rows.Count <> 0 Then
                        If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiMIA3CommonFolder", Nothing) Is Nothing Then
                            ' Without the common folder the path would be relative to the working folder.
                            LogfilBesked(filnavn & ": ScandokStiMIA3CommonFolder mangler i registry.")
                            Exit Try
                        End If
                        ' The registry value is joined without a separator, so it must end with
                        ' one. Firm "7" and case "45/3" give "<common>sager for 7\sag
                        ' 45+3\Importerede dokumenter"; "/" is replaced because it is not allowed
                        ' in a folder name.
                        Importeringssti = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiMIA3CommonFolder", Nothing) & "sager for " & DataSti.Tables(0).Rows(0)("firmanummer").ToString.Trim(" "c) & "\sag " & DataSti.Tables(0).Rows(0)("sagsnummer").ToString.Trim(" "c).Replace("/", "+") & "\Importerede dokumenter"

                        Try
                            ' A failure here is ignored on purpose; the Exists check below decides
                            ' whether to go on.
                            IO.Directory.CreateDirectory(Importeringssti)
                        Catch exception5
                        End Try

                        If IO.Directory.Exists(Importeringssti) Then
                            LogfilUdtr = filnavn & " flyttet til " & Importeringssti & "\"

                            ' Steps through the pairs. With five parts Teller takes the values 1
                            ' and 3, giving SagID123-4-5 and SagID123-6-7.
                            For Teller = 1 To StregkodeTekst.Length - 2 Step 2
                                KodeSagsIdent = StregkodeTekst(0)

                                KodeAndenIdent = StregkodeTekst(Teller)
                                KodeNrIdent = StregkodeTekst(Teller + 1)

                                KopiFilnavn = "SagID" & KodeSagsIdent & "-" & KodeAndenIdent & "-" & KodeNrIdent & ".pdf"

                                dokteller = 1
                                ' Picks the first free numeric suffix, so when SagID123-4-5-1.pdf
                                ' already exists the copy becomes SagID123-4-5-2.pdf.
                                Do While IO.File.Exists(Importeringssti & "\" & KopiFilnavn.Replace(".pdf", "-" & dokteller.ToString & ".pdf"))
                                    dokteller += 1
                                Loop

                                IO.File.Copy(filnavn, Importeringssti & "\" & KopiFilnavn.Replace(".pdf", "-" & dokteller.ToString & ".pdf"))
                                DokOK = True

                                If Teller > 1 Then
                                    LogfilUdtr = LogfilUdtr & ","
                                End If
                                LogfilUdtr = LogfilUdtr & KopiFilnavn.Replace(".pdf", "-" & dokteller.ToString & ".pdf")
                            Next

                            LogfilBesked(LogfilUdtr)

                            ' The original is deleted only after every copy has succeeded; a
                            ' failed copy jumps to the outer handler and leaves it in place.
                            IO.File.Delete(filnavn)
                        Else
                            LogfilBesked(filnavn & ": Mappen " & Importeringssti & " ikke fundet.")
                        End If
                    Else
                        LogfilBesked(filnavn & ": Fandt ikke MLSPFirma.firmanummer og MLSPSag.sagsnummer i MIA3 databasen ud fra skannet SagsIdent " & StregkodeTekst(0))
                    End If

                    DataSti.Dispose()
                Else
                    ' MIA3 stregkodefejl-rutine
                    LogfilBesked(filnavn & ": Stregkode ikke godkendt. Aflæst stregkode: " & barcodeInfos(0).CodeText)
                End If

            Else
                ' MIA3 stregkodefejl-rutine - Stregkode ikke fundet
                If Not (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiEjStregkode", Nothing) Is Nothing) Then
                    Dim scandokStiEjStregkode As String
                    scandokStiEjStregkode = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiEjStregkode", Nothing)

                    LogfilBesked(filnavn & ": Stregkode ikke fundet/genkendt. Fil flyttet til " & scandokStiEjStregkode)
                    ' Joined without a separator, so the folder value must end with one; the moved
                    ' file keeps its name in lower case.
                    System.IO.File.Move(filnavn, scandokStiEjStregkode & AktFilnavn)

                End If

            End If

        Catch exception6
            ' Catches any failure after the conversion, including a failed copy or move, so the
            ' pass goes on with the next file.
            LogfilBesked(filnavn & ": Modul til stregkodegenkendelse fejlede med beskeden: " & exception6.Message)
            DokOK = False
        End Try


        ' Reached on every path except a failed conversion; File.Delete does not throw when the
        ' TIFF was never created.
        IO.File.Delete(tiffFilnavn)

        Return DokOK
    End Function

    Private Sub LogfilBesked(ByVal Besked As String)
        ' With no log folder in the registry, messages are silently dropped.
        If Not (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiLogfil", Nothing) Is Nothing) Then
            Dim strmFiler As StreamWriter
            strmFiler = New StreamWriter(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiLogfil", Nothing) & "LIMAksDokGenkendelse.log", True)
            strmFiler.WriteLine(DateTime.Now.ToString & ": " & Besked)
            strmFiler.Close()
        End If
    End Sub

    Private Sub KoerOvervaagning()
        Dim strScanDok As String

        If Not (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokSti", Nothing) Is Nothing) Then
            scandoksti = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokSti", Nothing)

            ' Only PDFs directly in the folder are taken. Files that were copied or moved are gone
            ' by the next tick, so only the ones left behind are tried again.
            For Each strScanDok In IO.Directory.GetFiles(scandoksti, "*.pdf")
                ScanDokument(strScanDok)
            Next
        End If

    End Sub

End Class
