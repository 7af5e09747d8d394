' Holds the settings a summary report needs: database connection details (source, type, user,
' password, name), a language code and language file, a table prefix, a font name and size, and an
' output file destination. Each diprop_ property passes straight through to one private field,
' with no validation, conversion or side effect. An unset String property therefore returns
' Nothing, except user and password, which start as empty strings. The class also declares Win32
' functions that can find a top-level window, get the process that owns it, then open, terminate
' and release that process, plus a public event typed by the DI_ProcessCompleted delegate.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Imports DI5_DB

Partial Public Class DI5_DB_SummaryReport

    ''' <summary>
    ''' Backing fields, one per diprop_ property; the String fields without an initializer stay
    ''' Nothing until their property is assigned.
    ''' </summary>
    Private msDBSource As String
    Private meDBType As DBType
    Private msDBUser As String = ""
    Private msDBPassword As String = ""
    Private msDBName As String
    Private msDBLngCode As String
    Private msLngFile As String
    Private msDBPrefix As String
    Private msFontName As String
    ''' <summary>
    ''' Integer defaults to 0, and the FontSize setter stores any value unchanged, including 0 or
    ''' negative sizes.
    ''' </summary>
    Private miFontSize As Integer
    Private msFileDestination As String

    '------------------------------------------------------------------
    ' Property: Database_Source
    '------------------------------------------------------------------
    Public Property diprop_DatabaseSource() As String
        Get
            ' Assigning to the property name sets the value the Get returns, the older VB style
            ' every getter here uses.
            diprop_DatabaseSource = msDBSource
        End Get
        Set(ByVal value As String)
            msDBSource = value
        End Set
    End Property
    '------------------------------------------------------------------
    ' Property: Database_type
    '------------------------------------------------------------------
    Public Property diprop_Database_type() As DBType
        Get
            diprop_Database_type = meDBType
        End Get
        Set(ByVal value As DBType)
            ' As a value-type field, meDBType holds the DBType value 0 until this setter runs.
            meDBType = value
        End Set
    End Property
    '------------------------------------------------------------------
    ' Property: Database_User
    '------------------------------------------------------------------
    Public Property diprop_Database_User() As String
        Get
            diprop_Database_User = msDBUser
        End Get
        Set(ByVal value As String)
            msDBUser = value
        End Set
    End Property
    '------------------------------------------------------------------
    ' Property: Database_Password
    '------------------------------------------------------------------
    Public Property diprop_Database_Password() As String
        Get
            diprop_Database_Password = msDBPassword
        End Get
        Set(ByVal value As String)
            ' The password is kept as a plain String and returned unchanged by the getter.
            msDBPassword = value
        End Set
    End Property
    '------------------------------------------------------------------
    ' Property: Database_Name
    '------------------------------------------------------------------
    Public Property diprop_Database_Name() As String
        Get
            diprop_Database_Name = msDBName
        End Get
        Set(ByVal value As String)
            msDBName = value
        End Set
    End Property
    '------------------------------------------------------------------
    ' Property: Database_Language_code
    '------------------------------------------------------------------
    Public Property diprop_Database_Language_code() As String
        Get
            diprop_Database_Language_code = msDBLngCode
        End Get
        Set(ByVal value As String)
            msDBLngCode = value
        End Set
    End Property
    '------------------------------------------------------------------
    ' Property: LanguageFile
    '------------------------------------------------------------------
    Public Property diprop_LanguageFile() As String
        Get
            diprop_LanguageFile = msLngFile
        End Get
        Set(ByVal value As String)
            msLngFile = value
        End Set
    End Property
    '------------------------------------------------------------------
    ' Property: Database_Prefix
    '------------------------------------------------------------------
    Public Property diprop_Database_Prefix() As String
        Get
            diprop_Database_Prefix = msDBPrefix
        End Get
        Set(ByVal value As String)
            msDBPrefix = value
        End Set
    End Property
    '------------------------------------------------------------------
    ' Property: FontName
    '------------------------------------------------------------------
    Public Property diprop_FontName() As String
        Get
            diprop_FontName = msFontName
        End Get
        Set(ByVal value As String)
            msFontName = value
        End Set
    End Property
    '------------------------------------------------------------------
    ' Property: FontSize
    '------------------------------------------------------------------
    Public Property diprop_FontSize() As Integer
        Get
            diprop_FontSize = miFontSize
        End Get
        Set(ByVal value As Integer)
            miFontSize = value
        End Set
    End Property
    '------------------------------------------------------------------
    ' Property: FileDestination
    '------------------------------------------------------------------
    Public Property diprop_FileDestination() As String
        Get
            diprop_FileDestination = msFileDestination
        End Get
        Set(ByVal value As String)
            msFileDestination = value
        End Set
    End Property
    '------------------------------------------------------------------
    ' The declaration for the Windows API Function.
    '------------------------------------------------------------------
    Private Declare Function GetWindowThreadProcessId Lib "user32" _
          (ByVal hWnd As Integer, ByRef lpdwProcessId As Integer) As Integer

    ''' <summary>
    ''' Returns a handle to the process with the given id, carrying the requested access rights, or
    ''' 0 if the process cannot be opened.
    ''' </summary>
    Private Declare Function OpenProcess Lib "kernel32" _
           (ByVal dwDesiredAccess As Integer, _
            ByVal bInheritHandle As Integer, _
            ByVal dwProcessId As Integer) As Integer
    ''' <summary>
    ''' Ends the process behind a handle that was opened with terminate access, giving it uExitCode
    ''' as its exit code; a nonzero return means success.
    ''' </summary>
    Private Declare Function TerminateProcess Lib "kernel32" _
          (ByVal hProcess As Integer, _
           ByVal uExitCode As Integer) As Integer

    ''' <summary>
    ''' Releases a handle obtained from OpenProcess; each successful OpenProcess needs one matching
    ''' CloseHandle, or the handle stays open.
    ''' </summary>
    Private Declare Function CloseHandle Lib "kernel32" _
        (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' The alias binds the ANSI FindWindowA export, which matches top-level windows by class name
    ''' and title; passing Nothing for either argument drops that criterion, and the result is 0
    ''' when nothing matches. A nonzero result can be passed to GetWindowThreadProcessId, which
    ''' writes the owning process id into its ByRef argument for use with OpenProcess.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" _
    (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    '* End of Windows API declaration *********************************************************************************'

    Public Event DI_ProcessAt As DI_ProcessCompleted
End Class
