' Stand-in for the content server's deployment object (ProgId CmsDeployServer.CmsDeployImport.1).
' Import makes the package it reads the content that the content-server stand-in serves: the
' repository file that the setting CMS_REPOSITORY names.
Imports System.Runtime.InteropServices
Imports System.Xml

<ProgId("CmsDeployServer.CmsDeployImport.1")> _
Public Class CmsDeployImport

    Private m_oOptions As New CmsDeployImportOptions()

    Public ReadOnly Property Options() As CmsDeployImportOptions
        Get
            Return m_oOptions
        End Get
    End Property

    ''' <summary>A plain sign-in stand-in: refuses an empty user name or password, accepts the rest.</summary>
    Public Sub AuthenticateAsUser(ByVal strUser As String, ByVal strPassword As String)
        If strUser.Substring(strUser.LastIndexOf("/"c) + 1) = "" Or strPassword = "" Then
            Throw New UnauthorizedAccessException("Access denied for " & strUser)
        End If
    End Sub

    ''' <summary>Reads the package at a Windows-style path and makes it the served content.</summary>
    Public Function Import(ByVal strPackagePath As String) As String
        Dim doc As New XmlDocument()
        doc.Load(strPackagePath.Replace("\"c, "/"c))
        doc.Save(Environment.GetEnvironmentVariable("CMS_REPOSITORY"))
        Return "Imported " & doc.SelectNodes("//channel").Count & " channels and " & doc.SelectNodes("//posting").Count & " postings"
    End Function

End Class

Public Class CmsDeployImportOptions
    Public IncludeRightsGroups As Integer
    Public RightsOnAdd As Integer
    Public RightsOnReplace As Integer
    Public IncludeCreatedBy As Integer
End Class
