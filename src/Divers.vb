Imports System.Text
Imports System.Windows.Forms
''' <summary>
''' Wraps a system-wide named mutex. A caller learns whether another process holds the mutex by
''' trying to take it without waiting; the name string is what links the two processes.
''' </summary>
Public Class ClsGestionProcessus
    Implements IDisposable

    Private _siMutex As Threading.Mutex
    Private _siMutexOwned As Boolean

    Public Sub New(ByVal name As String)
        ' With initiallyOwned False, constructing the object never takes ownership.
        _siMutex = New Threading.Mutex(False, name)
        _siMutexOwned = False
    End Sub

    Function IsRunning() As Boolean
        ' WaitOne(0) polls without blocking. True means this process now owns the mutex because
        ' nobody else held it, so IsRunning returns False. Each call overwrites the ownership
        ' flag.
        _siMutexOwned = _siMutex.WaitOne(0, True)
        Return Not _siMutexOwned
    End Function


    ''' <summary>
    ''' The mutex is released only when the last IsRunning call acquired it, because ReleaseMutex on
    ''' an unowned mutex throws. The handle is closed in every case.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _siMutexOwned Then _siMutex.ReleaseMutex()
        _siMutex.Close()
    End Sub

End Class

Module Divers

#Region " Gestion des fichiers ini "
    Public IniFile As String
    ''' <summary>
    ''' This is the buffer size in characters passed to GetPrivateProfileString; longer values are
    ''' cut to fit.
    ''' </summary>
    Private Const MAX_ENTRY As Integer = 32768

    Private Declare Function GetPrivateProfileString Lib "kernel32" _
    Alias "GetPrivateProfileStringA" _
    (ByVal lpApplicationName As String, _
     ByVal lpKeyName As String, _
     ByVal lpDefault As String, _
     ByVal lpReturnedString As System.Text.StringBuilder, _
     ByVal nSize As Int32, _
     ByVal lpFileName As String) As Int32

    Private Declare Function WritePrivateProfileString Lib "kernel32" _
    Alias "WritePrivateProfileStringA" _
    (ByVal lpApplicationName As String, _
     ByVal lpKeyName As String, _
     ByVal lpString As String, _
     ByVal lpFileName As String) As Long

#End Region

#Region "Detection Process"
    ''' <summary>
    ''' Returns True when at least one process has that name; GetProcessesByName expects the name
    ''' without the .exe extension.
    ''' </summary>
    Public Function DetectionProcess(ByVal ProcessName As String) As Boolean
        Dim proc() As System.Diagnostics.Process
        proc = System.Diagnostics.Process.GetProcessesByName(ProcessName)
        If proc.Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

    '----------------------------------------
    '--------------- MAIN -------------------
    '----------------------------------------
    Public Version As String = "0"

    ''' <summary>
    ''' The first argument becomes Version, which the form uses for the source folder and
    ''' NumVersion; other arguments are ignored. ShowDialog blocks until the form closes.
    ''' </summary>
    Public Sub main(ByVal CmdArgs() As String)
        Dim FormMaj As FrmPrincipale

        ' Récupération de la version de la mise à jour
        If CmdArgs.Length <> 0 Then
            Version = CmdArgs(0)
        End If

        IniFile = Application.StartupPath & "\bpeuro.ini"

        Logo.gestionLogo()
        FormMaj = New FrmPrincipale()
        FormMaj.ShowDialog()

    End Sub

    ''' <summary>
    ''' The API copies StrDefault into the buffer when the section or key is missing, so the caller
    ''' gets the default in that case. The Catch only covers a failure of the call itself.
    ''' </summary>
    Public Function LireFichierINI(ByVal strCheminFichier As String, ByVal Entete As String, ByVal Variable As String, Optional ByVal StrDefault As String = "") As String
        Dim output As StringBuilder = New StringBuilder(MAX_ENTRY)

        Try
            GetPrivateProfileString(Entete, Variable, StrDefault, output, MAX_ENTRY, strCheminFichier)
            LireFichierINI = output.ToString()
        Catch ex As Exception
            LireFichierINI = StrDefault
        End Try

    End Function

    ''' <summary>
    ''' WritePrivateProfileString creates the file, section or key if it is missing, and overwrites
    ''' an existing value.
    ''' </summary>
    Public Function EcrireFichierINI(ByVal strCheminFichier As String, ByVal Entete As String, ByVal Variable As String, ByVal Valeur As String) As Long

        WritePrivateProfileString(Entete, Variable, Valeur, strCheminFichier)

    End Function
End Module
