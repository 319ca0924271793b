' Stand-in for the PDF converter that the service starts from its own folder as
'   pdftoimage.exe -i "<pdf>" FIRST_PAGE -o "<folder>" -t 6 -x 300 -y 300
' It writes the first page as a TIFF named as the service expects ("Brev.PDF" gives
' "brev00001.tif"), handing the work on to pdftoppm (poppler-utils).
Module pdftoimage

    Function Main(ByVal args() As String) As Integer
        Dim pdf As String = args(Array.IndexOf(args, "-i") + 1).Replace("\", "/")
        Dim mappe As String = args(Array.IndexOf(args, "-o") + 1).Replace("\", "/")
        Dim navn As String = IO.Path.GetFileName(pdf).ToLower
        Dim tiff As String = mappe & "/" & navn.Remove(navn.IndexOf(".pdf")) & "00001"
        Dim proc As Process = Process.Start("pdftoppm", "-tiff -f 1 -l 1 -singlefile -rx " & args(Array.IndexOf(args, "-x") + 1) &
                                            " -ry " & args(Array.IndexOf(args, "-y") + 1) & " """ & pdf & """ """ & tiff & """")
        proc.WaitForExit()
        Return proc.ExitCode
    End Function

End Module
