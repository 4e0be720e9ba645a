' Installs a sample web application and then imports its content. At load, the form runs the
' application's installer and waits for it to finish, then treats the presence of a registry key
' as proof that the install succeeded. It then creates and repoints IIS virtual directories and
' asks whether to import the data. If the user agrees, the form collects domain credentials and
' imports a package file through a COM import object. File number 1 is the log that all methods
' share: Setup_Load opens it, WriteIntoLogFile writes to it, and Main closes it after the form's
' message loop ends.
Option Strict Off
Option Explicit On 
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Windows.Forms
Imports Microsoft.Win32

Module Globals

    ''' <summary>
    ''' These Win32 declarations let ExecCmd start a command line and wait until it exits, and let
    ''' ReadReg test whether a registry key exists.
    ''' </summary>
    Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
    Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer
    Declare Function CreateProcessA Lib "kernel32" (ByVal lpApplicationName As Integer, ByVal lpCommandLine As String, ByVal lpProcessAttributes As Integer, ByVal lpThreadAttributes As Integer, ByVal bInheritHandles As Integer, ByVal dwCreationFlags As Integer, ByVal lpEnvironment As Integer, ByVal lpCurrentDirectory As Integer, ByRef lpStartupInfo As STARTUPINFO, ByRef lpProcessInformation As PROCESS_INFORMATION) As Integer

    Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Int32

    Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Int32) As Int32

    Declare Function RegQueryValueEx Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
    Declare Function RegDeleteKeyA Lib "advapi32" (ByVal hKey As Integer, ByVal lpSubKey As String) As Integer
    Declare Function RegSetValueEx Lib "advapi32" Alias "RegSetValueEx" (ByVal hkey As Int32, ByVal lpValueName As String, ByVal Reserved As Int32, ByVal dwType As Int32, ByVal lpValue As String, ByVal cbData As Int32) As Int32

    ''' <summary>
    ''' CreateProcessA fills this structure, and ExecCmd then waits on the process handle and closes
    ''' both handles.
    ''' </summary>
    Public Structure PROCESS_INFORMATION
        Dim hProcess As Integer
        Dim hThread As Integer
        Dim dwProcessID As Integer
        Dim dwThreadID As Integer
    End Structure

    ''' <summary>
    ''' Only cb is set before the call, so every other field keeps its default of zero or Nothing.
    ''' </summary>
    Public Structure STARTUPINFO
        Dim cb As Integer
        Dim lpReserved As String
        Dim lpDesktop As String
        Dim lpTitle As String
        Dim dwX As Integer
        Dim dwY As Integer
        Dim dwXSize As Integer
        Dim dwYSize As Integer
        Dim dwXCountChars As Integer
        Dim dwYCountChars As Integer
        Dim dwFillAttribute As Integer
        Dim dwFlags As Integer
        Dim wShowWindow As Short
        Dim cbReserved2 As Short
        Dim lpReserved2 As Integer
        Dim hStdInput As Integer
        Dim hStdOutput As Integer
        Dim hStdError As Integer
    End Structure

    Public Const NORMAL_PRIORITY_CLASS = &H20
    Public Const STANDARD_RIGHTS_ALL As Integer = &H1F0000
    Public Const KEY_QUERY_VALUE As Integer = 1
    Public Const KEY_SET_VALUE As Integer = 2
    Public Const KEY_ENUMERATE_SUB_KEYS As Integer = 8
    Public Const KEY_NOTIFY As Integer = 16
    Public Const KEY_CREATE_LINK As Integer = 32
    Public Const KEY_CREATE_SUB_KEY As Integer = 4
    Public Const SYNCHRONIZE As Integer = &H100000
    Public Const strDLG_TITLE As String = "Microsoft Content Management Server 2002 - Import Utility"
    Public Const bENABLE_LOGGING As Boolean = True
    Public Const bDEBUG As Boolean = False
    Public Const KEY_ALL_ACCESS As Boolean = True
    Public Const REG_SZ = 1

    Public Const ERROR_SUCCESS As Short = 0
    ''' <summary>
    ''' ReadReg opens this key to decide whether the installer finished.
    ''' </summary>
    Public Const REG_SAMPLE_PATH As String = "SOFTWARE\NCompass\SampleData\WoodgroveInternational"

    ''' <summary>
    ''' Holds the result of the most recent Win32 call in ExecCmd; each call overwrites it.
    ''' </summary>
    Public intReturnValue As Short

End Module

Partial Public Class Setup

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Runs the form on an STA thread, which the COM and IIS objects used here expect, and closes
    ''' the log after the form's message loop returns.
    ''' </summary>
    <System.STAThread()> _
    Public Shared Sub Main()
        Application.Run(New Setup())
        FileClose(1)
    End Sub

    ''' <summary>
    ''' Setup_Load fills the package path and btnSubmit_Click passes it to the import.
    ''' </summary>
    Dim m_strROPPath As String
    Dim m_strUser As String
    Dim m_strPassword As String
    Dim m_strLogFilepath As String
    Const HKEY_LOCAL_MACHINE = &H80000002

    ''' <summary>
    ''' Performs the whole install sequence while the form loads, before the user sees the
    ''' credential fields.
    ''' </summary>
    Private Sub Setup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' WriteIntoLogFile needs this file open first, and Output mode replaces the log from any
        ' earlier run.
        FileOpen(1, "SetupInstall.log", OpenMode.Output)
        WriteIntoLogFile("Triggering MSI Installation")
        Dim sMSIPath As String
        Dim bSucceeded As Boolean
        sMSIPath = "WoodgroveInternational.msi"

        ' The path is quoted so that spaces are allowed, and ExecCmd returns only after msiexec
        ' exits.
        ExecCmd("msiexec -i """ & sMSIPath & """")
        ' If the installer was cancelled or failed, the key does not exist and setup stops here.
        bSucceeded = ReadReg(HKEY_LOCAL_MACHINE, REG_SAMPLE_PATH)

        Dim oParent, oCMSAdmin As Object
        Dim oVDir As Object
        If bSucceeded = False Then
            Me.Close()
            End
        End If
        WriteIntoLogFile("MSI completed")

        Dim sDir As String
        Dim sApp As String
        sApp = "WoodgroveInternational"
        sDir = "CMS"
        Err.Clear()
        ' Binds through ADSI to the root of the first IIS web site.
        oParent = GetObject("IIS://localhost/W3SVC/1/Root")
        Try
            oCMSAdmin = GetObject("IIS://localhost/W3SVC/1/Root/MCMS/CMS")
            ' Creates the nested virtual directory WoodgroveInternational\CMS and points it at the
            ' same physical folder as the existing MCMS/CMS directory.
            oVDir = oParent.Create("IISWebVirtualDir", sApp & "\" & sDir)
            oVDir.Path = oCMSAdmin.Path
            oVDir.SetInfo()
        Catch
            ' One specific error code is tolerated, so setup continues. Any other error shows a
            ' message and ends the process.
            If Err.Number <> &H800700B7 Then
                MsgBox("The setup encountered an error when trying to create a virtual directory for the application.")
                End
            End If
        End Try

        Try
            Dim oVDir1 As Object
            ' Repoints the application directory to a folder under the root's physical path. For
            ' example, a root of C:\Inetpub\wwwroot gives
            ' C:\Inetpub\wwwroot\WoodgroveInternational.
            oVDir1 = GetObject("IIS://localhost/W3SVC/1/Root/" & sApp)
            oVDir1.Path = oParent.Path & "\" & sApp
            oVDir1.SetInfo()
        Catch
            MsgBox("The setup encountered an error when seeting a virtual directory properties. Error Description is: " & Err.Description)
            End
        End Try

        If MsgBox("Would you like to import the " & sApp & " data?", MsgBoxStyle.OKCancel) = MsgBoxResult.Ok Then
            Dim oApp As Object
            Dim oROPs As Object
            Err.Clear()
            Try
                oApp = GetObject("IIS://localhost/W3SVC/1/Root")
            Catch
                MsgBox("The setup encountered an error when trying to import the data.")
                End
            End Try

            ' With that same root, the package path is
            ' C:\Inetpub\wwwroot\WoodgroveInternational\WoodgroveInternational.sdo. The import
            ' itself waits for btnSubmit_Click once the user enters credentials.
            m_strROPPath = oApp.Path & "\" & sApp & "\" & sApp & ".sdo"
            Me.tbxDomain.Focus()
        Else
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Polls with a zero timeout and calls DoEvents between polls, so the form keeps handling
    ''' messages while the child process runs.
    ''' </summary>
    Public Sub ExecCmd(ByRef cmdline As String)
        Dim proc As PROCESS_INFORMATION
        Dim start As STARTUPINFO

        ' CreateProcess needs cb to hold the structure's size.
        start.cb = Len(start)

        WriteIntoLogFile("Inside ExecCmd Procedure ")
        WriteIntoLogFile("Executing==> " & cmdline & vbCrLf)

        ' Passing 0 for the application name lets the command line decide which program runs.
        intReturnValue = CreateProcessA(0, cmdline, 0, 0, 1, NORMAL_PRIORITY_CLASS, 0, 0, start, proc)

        ' Wait for process to end.
        Do
            ' 258 is the wait-timeout result, so the loop repeats until the process ends or the
            ' wait fails.
            intReturnValue = WaitForSingleObject(proc.hProcess, 0)
            System.Windows.Forms.Application.DoEvents()
        Loop Until intReturnValue <> 258

        intReturnValue = CloseHandle(proc.hProcess)
        intReturnValue = CloseHandle(proc.hThread)

    End Sub

    ''' <summary>
    ''' Appends the message, a dashed separator and the current time from Now() as one line in log
    ''' file 1.
    ''' </summary>
    Sub WriteIntoLogFile(ByRef strMsg As String)

        Dim strlog As String
        strlog = strMsg & " ----------------------------  " & Now()
        PrintLine(1, strlog)

    End Sub

    ''' <summary>
    ''' Under On Error Resume Next a failing step only sets Err, so the nested Err.Number checks
    ''' choose between success, the authentication message and logging.
    ''' </summary>
    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmit.Click

        Dim m_objCMSAdmin, oImportOptions As Object
        Dim objSuccess As Object
        Dim m_oInstallForm As InstallationSucceded
        On Error Resume Next

        m_strUser = Trim(tbxDomain.Text) & "/" & Trim(tbxUserName.Text)
        m_strUser = "WinNT://" & m_strUser
        m_strPassword = tbxPassword.Text


        If Err.Number = 0 Then
            m_objCMSAdmin = CreateObject("CmsDeployServer.CmsDeployImport.1")

            If Err.Number = 0 Then
                m_objCMSAdmin.AuthenticateAsUser(m_strUser, m_strPassword)

                btnSubmit.Enabled = False
                btnCancel.Enabled = False

                Me.Cursor = Cursors.WaitCursor

                ' This check comes after AuthenticateAsUser, so an error raised there leads to the
                ' authentication message below.
                If Err.Number = 0 Then
                    oImportOptions = m_objCMSAdmin.Options
                    ' These option values go to the COM object unchanged.
                    oImportOptions.IncludeRightsGroups = 2
                    oImportOptions.RightsOnAdd = 3
                    oImportOptions.RightsOnReplace = 2
                    oImportOptions.IncludeCreatedBy = 1
                    objSuccess = m_objCMSAdmin.Import(m_strROPPath)

                    If Err.Number = 0 Then
                        Me.Cursor = Cursors.Arrow
                        ' On success the new form replaces this one, and its button ends the
                        ' process.
                        m_oInstallForm = New InstallationSucceded()
                        m_oInstallForm.Show()

                        Me.Hide()

                    Else
                        WriteIntoLogFile("Import Error - " & Err.Description)
                        WriteIntoLogFile("Import Error at - " & objSuccess)

                    End If
                Else

                    MsgBox("Could not authenticate the user credentials. Please check the user name and password that you have entered.")
                End If

            Else
                ' Object creation failed. Output to the log
                WriteIntoLogFile("Error creating object - " & Err.Description)
            End If


        Else

            WriteIntoLogFile("Error - " & Err.Description)

        End If
        ' Runs on every path, so the buttons come back enabled after any failure.
        m_objCMSAdmin = Nothing

        Me.Cursor = Cursors.Arrow

        btnSubmit.Enabled = True
        btnCancel.Enabled = True

    End Sub

    ''' <summary>
    ''' Opens the key under HKEY_LOCAL_MACHINE with query rights only and reads no value. It returns
    ''' True if the open succeeds, closing the handle at once.
    ''' </summary>
    Function ReadReg(ByRef hKey As Integer, ByRef strItemKey As String) As Boolean
        Dim Success As Int32
        Dim phkResult As Integer

        Success = RegOpenKeyEx(HKEY_LOCAL_MACHINE, strItemKey, 0, KEY_QUERY_VALUE, phkResult)
        If Success = ERROR_SUCCESS Then

            RegCloseKey(phkResult)
            ReadReg = True
        Else

            ReadReg = False
            Exit Function
        End If


    End Function

    ''' <summary>
    ''' Closing the form ends Application.Run, so Main then closes the log.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()

    End Sub

    Private Sub btnUnload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

End Class
