Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit
Imports LIMAksDokGenkendelseAdmin

''' <summary>
''' Form1's jobs under Xvfb, shown as the program shows it, so that Load runs: the first run's
''' database prompts, the folder boxes, Afslut and the status line.
''' </summary>
Public Class AdminTests
    ''' <summary>
    ''' Each test starts from emptied LIMA and LEC keys, so folders or a database choice saved by an
    ''' earlier test can't change what Form1's Load does.
    ''' </summary>
    Public Sub New()
        NulstilRegistrering()
    End Sub

    ''' <summary>
    ''' Returns Nothing when the value or its key doesn't exist, which the tests use to show that
    ''' nothing was saved.
    ''' </summary>
    Private Shared Function Vaerdi(ByVal navn As String) As Object
        Return Registry.GetValue(LIMA, navn, Nothing)
    End Function

    <Fact>
    Public Sub ForsteStartGemmerOdbcNavnetFoerstNaarDetKanAabnes()
        ' The answers are used in order: "1" picks ODBC, "FINDESIKKE" goes to the first DSN
        ' prompt, and "MIAMYSQL_3" goes to the repeated prompt. The message box has no text field,
        ' so it takes no answer.
        Using svarer As New Svarer("1", "FINDESIKKE", "MIAMYSQL_3"), form As New Form1()
            form.Show()
            ' The unreachable DSN gives a message box, then the prompt again.
            Assert.Equal(4, svarer.Sete.Count)
            ' The message box is recorded by its type name because none of its direct controls is
            ' a Label.
            Assert.Equal("MessageBoxForm", svarer.Sete(2))
            ' The saved value carries the "DSN=" prefix in front of the typed name.
            Assert.Equal("DSN=MIAMYSQL_3", Vaerdi("MIA3ApplikationDB"))
        End Using
    End Sub

    <Fact>
    Public Sub ForsteStartUdenOdbcNavnAfslutterProgrammet()
        ' An empty DSN answer ends the program during Load, so the form is already disposed and no
        ' database value is written.
        Using svarer As New Svarer("1", ""), form As New Form1()
            form.Show()
            Assert.True(form.IsDisposed)
            Assert.Null(Vaerdi("MIA3ApplikationDB"))
        End Using
    End Sub

    <Fact>
    Public Sub ForsteStartGemmerAccessFilenFraMIA3EllerFilvalget()
        Dim mappe As String = NyMappe()
        ' The file is left empty, and the test checks only the path that is saved.
        File.WriteAllText(Path.Combine(mappe, "MIAApplikationDB_3.mdb"), "")
        ' Without DatabaseFolder the file dialog asks.
        Using svarer As New Svarer("2", mappe & "/MIAApplikationDB_3.mdb"), form As New Form1()
            form.Show()
            Assert.Equal(mappe & "/MIAApplikationDB_3.mdb", Vaerdi("MIA3ApplikationDB"))
        End Using

        ' Clearing the keys makes Form1 ask again instead of reusing the path saved above.
        NulstilRegistrering()
        ' With DatabaseFolder set under LEC\MIA3, no file dialog opens, so only the choice prompt
        ' is seen. The path is built with a backslash, unlike the slash typed in the first round.
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\LEC\MIA3", "DatabaseFolder", mappe)
        Using svarer As New Svarer("2"), form As New Form1()
            form.Show()
            Assert.Equal(1, svarer.Sete.Count)
            Assert.Equal(mappe & "\MIAApplikationDB_3.mdb", Vaerdi("MIA3ApplikationDB"))
        End Using
    End Sub

    <Fact>
    Public Sub GemteMapperVisesVedStart()
        ' Each path ends with "\", which is the form Form1 itself saves (see the ScandokSti check
        ' below).
        Dim mapper() As String = {NyMappe() & "\", NyMappe() & "\", NyMappe() & "\", NyMappe() & "\"}
        Registry.SetValue(LIMA, "MIA3ApplikationDB", "DSN=MIAMYSQL_3")
        Registry.SetValue(LIMA, "ScandokSti", mapper(0))
        Registry.SetValue(LIMA, "ScandokStiEjStregkode", mapper(1))
        Registry.SetValue(LIMA, "ScandokStiLogfil", mapper(2))
        Registry.SetValue(LIMA, "ScandokStiMIA3CommonFolder", mapper(3))
        Using form As New Form1()
            form.Show()
            Assert.Equal(mapper, {form.tbScandoksti.Text, form.tbEjstregkodemappe.Text, form.tbLogfilsti.Text, form.tbMIA3CommonFolder.Text})
        End Using
    End Sub

    <Fact>
    Public Sub MappefelterGemmesOgAfslutKraeverDeTreMapper()
        Dim scan As String = NyMappe(), ej As String = NyMappe(), log As String = NyMappe()
        Registry.SetValue(LIMA, "MIA3ApplikationDB", "DSN=MIAMYSQL_3")
        Using form As New Form1()
            form.Show()
            ' A folder that doesn't exist is not saved and keeps Afslut disabled.
            form.tbScandoksti.Text = scan & "/findes-ikke"
            Assert.False(form.btnAfslut.Enabled)
            Assert.Null(Vaerdi("ScandokSti"))

            ' A doubled trailing separator is saved with a single backslash: scan & "\\" becomes
            ' scan & "\".
            form.tbScandoksti.Text = scan & "\\"
            Assert.Equal(scan & "\", Vaerdi("ScandokSti"))
            Assert.False(form.btnAfslut.Enabled)

            ' A Svarer with no answers only clicks accept, so the folder dialog returns this
            ' preset path. The box shows it bare, and the registry gets a trailing backslash.
            form.FolderBrowserDialog1.SelectedPath = ej
            Using svarer As New Svarer()
                form.btnVaelgSti2.PerformClick()
            End Using
            Assert.Equal(ej, form.tbEjstregkodemappe.Text)
            Assert.Equal(ej & "\", Vaerdi("ScandokStiEjStregkode"))
            Assert.False(form.btnAfslut.Enabled)

            form.tbLogfilsti.Text = log
            ' Afslut turns on once the scan, no-barcode and log boxes all hold existing folders.
            ' The common folder box is still empty at this point.
            Assert.True(form.btnAfslut.Enabled)
            form.btnAfslut.PerformClick()
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub StatuslinjenViserServicensStatusHvertSekund()
        Registry.SetValue(LIMA, "MIA3ApplikationDB", "DSN=MIAMYSQL_3")
        Using form As New Form1()
            form.Show()
            ' Waits up to three seconds, pumping messages so the form's timer can tick and rewrite
            ' the label. The 50 ms sleep keeps the loop from spinning.
            Dim slut As DateTime = DateTime.Now.AddSeconds(3)
            Do While DateTime.Now < slut AndAlso form.labelStatus.Text = "Status på servicen:"
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            ' Mono's ServiceController can't read the status, so the catch branch shows.
            Assert.StartsWith("Status på servicen: ", form.labelStatus.Text)
            Assert.EndsWith(" - kør evt. setup.cmd", form.labelStatus.Text)
        End Using
    End Sub

End Class

''' <summary>
''' Answers the modal dialogs that Form1 opens, from a WinForms timer on the test's own thread: the
''' first text field of an InputBox or a file dialog gets the next answer, then the dialog's
''' accept button is clicked. Sete keeps each dialog's prompt, or its type where it has no label.
''' </summary>
Class Svarer
    Implements IDisposable

    ''' <summary>
    ''' The timer ticks on the test's UI thread while a modal dialog pumps messages. That is how
    ''' answers reach dialogs that Form1 opens synchronously inside Show.
    ''' </summary>
    Private WithEvents ur As New Timer With {.Interval = 100}
    Private ReadOnly svar As Queue(Of String)
    Public ReadOnly Sete As New List(Of String)

    Public Sub New(ByVal ParamArray svar() As String)
        Me.svar = New Queue(Of String)(svar)
        ur.Start()
    End Sub

    Private Sub ur_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ur.Tick
        ' Only a modal form counts, so Form1 itself is never treated as a dialog.
        Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal)
        If dialog Is Nothing Then Return
        Dim felter = dialog.Controls.Cast(Of Control)()
        Dim prompt As Control = felter.FirstOrDefault(Function(c) TypeOf c Is Label)
        Sete.Add(If(prompt Is Nothing, dialog.GetType().Name, prompt.Text))
        ' An editable ComboBox is accepted as well as a TextBox, for dialogs whose name field is a
        ' combo box.
        Dim felt As Control = felter.FirstOrDefault(Function(c) TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown))
        ' An answer is taken only when a field exists, so dialogs without one leave the queue for
        ' the next prompt.
        If felt IsNot Nothing AndAlso svar.Count > 0 Then felt.Text = svar.Dequeue()
        dialog.AcceptButton.PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the timer stops any further answers once the Using block ends.
        ur.Dispose()
    End Sub

End Class
