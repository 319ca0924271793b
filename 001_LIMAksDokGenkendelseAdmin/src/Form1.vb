' Manages the settings that the Windows service LIMAksDokGenkendelse reads from one registry key
' under HKEY_LOCAL_MACHINE. On load, the form makes sure a MIA3 database location is stored, as
' either a tested ODBC connection string or an .mdb file path. It then copies the four stored
' folder paths into their text boxes and starts a timer that polls the service status. Each folder
' text box writes its value back to the registry whenever it holds an existing directory, and
' checkAfslut then enables the close button only when three of those values exist. The folder
' buttons only fill text boxes, so all registry writing goes through the TextChanged handlers.
Imports System.ServiceProcess

Public Class Form1
    Private Sub btnSeLogfil_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' The database question is asked only while MIA3ApplikationDB is missing, so after one
    ''' successful setup, later loads skip straight to reading the folder paths.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Efter load: Spørg efter MIA-sti og gem i registry, hvis ikke denne eksisterer:
        If (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "MIA3ApplikationDB", Nothing) Is Nothing) Then
            'Først, hent input om hvilken metode der vælges:
            Dim databaseValg As String
            ' Repeats until exactly "1" or "2" is typed. Any other text, an empty entry, or Cancel
            ' (which InputBox returns as an empty string) brings the prompt back.
            Do
                databaseValg = InputBox("Ønsker du at forbinde til MIA3-databasen via ODBC-link (tast 1) eller direkte til MS Access-database (tast 2)?", "MIA3 databasevalg")
            Loop Until databaseValg = "1" Or databaseValg = "2"
            'Spørg efter, om der ønskes ODBC-forbindelsesmuligheden:
            If (databaseValg = "1") Then
                'Eventuelt ODBC-linknavn:
                Dim ODBCName As String
                'Angiver, om der kan oprettes forbindelse til ODBC-link:
                Dim OKODBCName As Boolean = False
                'Så længe, der ikke er forbindelse, og Cancel ikke er valgt:
                Do
                    ' Suggests MIAMYSQL_3 as the DSN. Clearing the field or pressing Cancel gives
                    ' an empty string, which skips the test and ends the loop below.
                    ODBCName = InputBox("Indtast navn på ODBC-navnet til MIA3-databasen (DSN-navn):", "MIA3 databasevalg", "MIAMYSQL_3")
                    'Hvis der er indtastet et navn:
                    If ODBCName > "" Then
                        'Forbind til databasen via ODBC: 
                        Try
                            Dim connection As New System.Data.Odbc.OdbcConnection()
                            ' Only the DSN is given, so any driver, user and password must come
                            ' from the DSN definition. For example, entering MIAMYSQL_3 stores
                            ' DSN=MIAMYSQL_3.
                            connection.ConnectionString = "DSN=" + ODBCName
                            ' Opening and closing at once is only a connection test. The registry
                            ' value is written after Open succeeds, so a DSN that fails to open is
                            ' never stored.
                            connection.Open()
                            connection.Close()
                            OKODBCName = True
                            'Gem i registry, da forbindelsen nu er OK:
                            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "MIA3ApplikationDB", connection.ConnectionString)
                        Catch ex As Exception
                            ' Keeps the loop running so another name can be tried after the error
                            ' message.
                            OKODBCName = False
                            'Vis fejlen
                            MsgBox("Kunne ikke forbinde til MIA3-databasen via ODBC-link " + ODBCName + vbNewLine + vbNewLine + "Besked:" + vbNewLine + ex.Message)
                        End Try

                    End If
                    'Giv mulighed for at 'Cancel' med "" - stop så ved 'cancel'
                Loop Until OKODBCName Or ODBCName = ""
                'Hvis 'cancel' på ODBC-link, så stop programmet:
                If (ODBCName = "") Then
                    ' Cancel on the DSN prompt stores nothing, so MIA3ApplikationDB stays unset
                    ' and the question is asked again on the next load.
                    Application.Exit()
                End If
            ElseIf (databaseValg = "2") Then
                'Tjek om der findes en placering af MIA3Leverance i registry:
                If (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\LEC\MIA3", "DatabaseFolder", Nothing) IsNot Nothing) _
                    AndAlso IO.File.Exists(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\LEC\MIA3", "DatabaseFolder", Nothing).ToString() + "\MIAApplikationDB_3.mdb") Then
                    'Hent databasestien fra registry:
                    Dim fileName As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\LEC\MIA3", "DatabaseFolder", Nothing).ToString() + "\MIAApplikationDB_3.mdb"
                    'Gem stien i registry:
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "MIA3ApplikationDB", fileName)
                Else
                    'Iøvrigt, spørg efter databasen: 
                    Dim fDialog As Windows.Forms.OpenFileDialog
                    ' Otherwise the user picks the .mdb file, and the filter shows only .mdb
                    ' files.
                    fDialog = New Windows.Forms.OpenFileDialog
                    fDialog.DefaultExt = ".mdb"
                    fDialog.Filter = "Access-filer (*.mdb)|*.mdb"
                    fDialog.Title = "Vælg MIA3 Access-database"
                    ' Cancel in the dialog exits without storing a path.
                    If (fDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                        Dim fileName As String
                        fileName = fDialog.FileName
                        'Gem stien i registry:
                        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "MIA3ApplikationDB", fileName)
                    Else
                        'Hvis 'cancel':
                        Application.Exit()
                    End If
                End If

            End If
        End If

        'Hent de gemte mapper fra registry:
        If (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokSti", Nothing) IsNot Nothing) Then tbScandoksti.Text = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokSti", Nothing))
        ' Assigning Text fires the matching TextChanged handler, as it does for the line above.
        ' Each loaded path is therefore checked again, rewritten with one trailing backslash, and
        ' the close button state is recomputed. A stored folder that no longer exists disables the
        ' button.
        If (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiEjStregkode", Nothing) IsNot Nothing) Then tbEjstregkodemappe.Text = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiEjStregkode", Nothing))
        If (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiLogfil", Nothing) IsNot Nothing) Then tbLogfilsti.Text = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiLogfil", Nothing))
        If (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiMIA3CommonFolder", Nothing) IsNot Nothing) Then tbMIA3CommonFolder.Text = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiMIA3CommonFolder", Nothing))

        'Start timer:
        Timer1.Enabled = True

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        'Åbn logfilen:
        Dim linkCall As New System.Diagnostics.Process
        ' Trimming and then adding one backslash prevents a doubled or missing separator: D:\Log
        ' and D:\Log\ both give D:\Log\LIMAksDokGenkendelse.log.
        linkCall.StartInfo.FileName = tbLogfilsti.Text.TrimEnd("\") + "\LIMAksDokGenkendelse.log"
        linkCall.Start()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' A new controller is created and disposed on every tick, so each tick reads the current
        ' status.
        Dim sc As New ServiceController("LIMAksDokGenkendelse")
        Try
            ' Reading Status throws when no service of that name is installed. The catch shows the
            ' error text with a hint to run setup.cmd, so the timer raises no exception.
            labelStatus.Text = "Status på servicen: " + sc.Status.ToString
        Catch ex As Exception
            labelStatus.Text = "Status på servicen: " + ex.Message + " - kør evt. setup.cmd"
        End Try
        sc.Dispose()

    End Sub

    Private Sub linkLabelServiceAdmin_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkLabelServiceAdmin.LinkClicked
        Dim linkCall As New System.Diagnostics.Process
        ' Opens the Windows services console so the service can be started or stopped by hand.
        linkCall.StartInfo.FileName = "Services.msc"
        linkCall.Start()

    End Sub

    Private Sub btnAfslut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAfslut.Click
        ' Clickable only after checkAfslut has found the three required registry values.
        Close()
    End Sub

    Private Sub tbScandoksti_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbScandoksti.TextChanged
        'Hvis eksisterende sti, så opret en registry-nøgle:
        If (tbScandoksti.Text.Length > 0 AndAlso System.IO.Directory.Exists(tbScandoksti.Text)) Then
            ' Stores the path with exactly one trailing backslash, so C:\Scan and C:\Scan\\ both
            ' become C:\Scan\.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokSti", tbScandoksti.Text.TrimEnd("\") + "\")
            'Check om der er gyldige registryværdier:
            checkAfslut()
        Else
            ' An empty or half-typed path disables closing but leaves the previously stored
            ' registry value untouched, so checkAfslut can still find that value after a later
            ' valid edit.
            btnAfslut.Enabled = False
        End If
    End Sub
    Private Sub tbEjstregkodemappe_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbEjstregkodemappe.TextChanged
        'Hvis eksisterende sti, så opret en registry-nøgle:
        If (tbEjstregkodemappe.Text.Length > 0 AndAlso System.IO.Directory.Exists(tbEjstregkodemappe.Text)) Then
            ' Same rule as tbScandoksti_TextChanged, applied to the folder for documents without a
            ' barcode.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiEjStregkode", tbEjstregkodemappe.Text.TrimEnd("\") + "\")
            'Check om der er gyldige registryværdier:
            checkAfslut()
        Else
            btnAfslut.Enabled = False
        End If
    End Sub
    Private Sub tbLogfilsti_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbLogfilsti.TextChanged
        'Hvis eksisterende sti, så opret en registry-nøgle:
        If (tbLogfilsti.Text.Length > 0 AndAlso System.IO.Directory.Exists(tbLogfilsti.Text)) Then
            ' Stores the folder only; LinkLabel1 adds the log file name when opening it.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiLogfil", tbLogfilsti.Text.TrimEnd("\") + "\")
            'Check om der er gyldige registryværdier:
            checkAfslut()
        Else
            btnAfslut.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The chosen folder reaches the registry only through tbScandoksti_TextChanged, which Text
    ''' assignment triggers.
    ''' </summary>
    Private Sub btnVaelgSti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVaelgSti.Click
        'Vælg mappe:
        If (FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            tbScandoksti.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub
    Private Sub btnVaelgSti2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVaelgSti2.Click
        'Vælg mappe:
        If (FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            tbEjstregkodemappe.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub
    Private Sub btnVaelgSti3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVaelgSti3.Click
        'Vælg mappe:
        If (FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            tbLogfilsti.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Tests the registry values rather than the text boxes, so a value stored earlier still counts
    ''' even if its box now shows an invalid path. ScandokStiMIA3CommonFolder is not among the three
    ''' values tested, so closing never depends on it.
    ''' </summary>
    Private Sub checkAfslut()
        'Findes alle registry-nøgler, kan Afslut-knappen aktiveres: 
        If (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokSti", Nothing) IsNot Nothing) _
            And (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiEjStregkode", Nothing) IsNot Nothing) _
            And (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiLogfil", Nothing) IsNot Nothing) Then
            btnAfslut.Enabled = True
        Else
            btnAfslut.Enabled = False
        End If
    End Sub


    Private Sub tbMIA3CommonFolder_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbMIA3CommonFolder.TextChanged
        'Hvis eksisterende sti, så opret en registry-nøgle:
        If (tbMIA3CommonFolder.Text.Length > 0 AndAlso System.IO.Directory.Exists(tbMIA3CommonFolder.Text)) Then
            ' Writes its value like the other folders and triggers the same check, even though
            ' checkAfslut does not require this value.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\jallanix\LIMA", "ScandokStiMIA3CommonFolder", tbMIA3CommonFolder.Text.TrimEnd("\") + "\")
            'Check om der er gyldige registryværdier:
            checkAfslut()
        Else
            btnAfslut.Enabled = False
        End If
    End Sub

    Private Sub btnVaelgSti4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVaelgSti4.Click
        'Vælg mappe:
        If (FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            ' Reaches the registry through tbMIA3CommonFolder_TextChanged, like the other folder
            ' buttons.
            tbMIA3CommonFolder.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub
End Class
