' Stand-in for the paid Aspose.BarCode library, with only the members that the service calls.
' Read hands the decoding of DataMatrix codes on to dmtxread (dmtx-utils).

Public Enum Symbology
    DataMatrix = 16777216
End Enum

Public Class BarCodeInfo
    Public Property CodeText As String
End Class

Public Class BarCodeReader
    Implements IDisposable

    Private ReadOnly filnavn As String

    Public Property SymbologyType As Symbology

    Public Sub New(ByVal filnavn As String)
        Me.filnavn = filnavn
    End Sub

    ''' <summary>
    ''' Returns the codes that dmtxread finds in the image, an empty array when it finds none. A
    ''' file that dmtxread can't open throws, as a reader that can't read its image would.
    ''' </summary>
    Public Function Read() As BarCodeInfo()
        Dim info As New ProcessStartInfo("dmtxread", "-n -N1 """ & filnavn.Replace("\", "/") & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Using proc As Process = Process.Start(info)
            Dim linjer() As String = proc.StandardOutput.ReadToEnd().Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim fejl As String = proc.StandardError.ReadToEnd()
            proc.WaitForExit()
            If proc.ExitCode > 1 Then Throw New IO.IOException(fejl)
            Return Array.ConvertAll(linjer, Function(linje) New BarCodeInfo With {.CodeText = linje})
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
