Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Gives the test process a registry of its own: Mono reads MONO_REGISTRY_PATH at the first
''' registry call, and each test starts with the keys that the two parts read emptied.
''' </summary>
Module TestMiljoe

    Friend Const LIMA As String = "HKEY_LOCAL_MACHINE\Software\jallanix\LIMA"
    Private ReadOnly registrering As String = NyMappe()

    Function NyMappe() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    Sub NulstilRegistrering()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", registrering)
        Registry.LocalMachine.DeleteSubKeyTree("Software\jallanix", False)
        Registry.LocalMachine.DeleteSubKeyTree("Software\LEC", False)
    End Sub

End Module
