Imports System.DirectoryServices.ActiveDirectory

''' <summary>
''' Domain look-ups of frmAD. Without a user name the current Windows credentials are used.
''' </summary>
Public Class ActiveDirectoryHelper

    Public Shared Function GetLocalDomainName() As String
        Return Domain.GetComputerDomain().Name
    End Function

    Public Shared Function GetDomainContext(ByVal sDomainName As String, ByVal sUsername As String, ByVal sPassword As String) As DirectoryContext
        If String.IsNullOrEmpty(sUsername) Then
            Return New DirectoryContext(DirectoryContextType.Domain, sDomainName)
        End If
        Return New DirectoryContext(DirectoryContextType.Domain, sDomainName, sUsername, sPassword)
    End Function

    Public Shared Function GetSingleDomainController(ByVal sDomainName As String, ByVal sUsername As String, ByVal sPassword As String) As String
        Return DomainController.FindOne(GetDomainContext(sDomainName, sUsername, sPassword)).Name
    End Function
End Class
