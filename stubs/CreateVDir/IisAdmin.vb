' Stand-in for the IIS admin objects ("IIS://localhost/..." through GetObject), which don't exist off Windows.
' Being in the program's own namespace, this GetObject takes precedence over Interaction.GetObject.
' The metabase is the folder that the setting IIS_METABASE names: a folder a key (W3SVC/1/Root/...),
' the key's Path in a file "Path" inside it; a relative Path there is read from the metabase folder.
Imports System.IO
Imports System.Runtime.InteropServices

Module IisAdmin

    Function GetObject(ByVal PathName As String) As Object
        Dim entry As New IisEntry(PathName.Substring(PathName.IndexOf("/"c, "IIS://".Length)))
        If Not Directory.Exists(entry.Folder) Then
            Throw New COMException("The system cannot find the path specified: " & PathName, &H80070003)
        End If
        Return entry
    End Function

End Module

Public Class IisEntry

    Private m_strKey As String
    Private m_strPath As String

    Public Sub New(ByVal strKey As String)
        m_strKey = strKey.Replace("\"c, "/"c).Trim("/"c)
    End Sub

    Friend ReadOnly Property Folder() As String
        Get
            Return IO.Path.Combine(Environment.GetEnvironmentVariable("IIS_METABASE"), m_strKey)
        End Get
    End Property

    Public Property Path() As String
        Get
            If m_strPath Is Nothing AndAlso File.Exists(IO.Path.Combine(Folder, "Path")) Then
                m_strPath = IO.Path.GetFullPath(IO.Path.Combine(Environment.GetEnvironmentVariable("IIS_METABASE"), File.ReadAllText(IO.Path.Combine(Folder, "Path")).Trim()))
            End If
            Return m_strPath
        End Get
        Set(ByVal value As String)
            m_strPath = value
        End Set
    End Property

    ''' <summary>Makes the child key; it is stored by its SetInfo. An existing key gives ERROR_ALREADY_EXISTS.</summary>
    Public Function Create(ByVal strClassName As String, ByVal strName As String) As Object
        Dim child As New IisEntry(m_strKey & "/" & strName)
        If Directory.Exists(child.Folder) Then
            Throw New COMException("Cannot create a file when that file already exists.", &H800700B7)
        End If
        Return child
    End Function

    Public Sub SetInfo()
        Directory.CreateDirectory(Folder)
        If m_strPath IsNot Nothing Then File.WriteAllText(IO.Path.Combine(Folder, "Path"), m_strPath)
    End Sub

End Class
