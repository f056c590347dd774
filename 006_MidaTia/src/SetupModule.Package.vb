' Creates a package object through the shared goWQLConnection, fills in its fixed settings and
' saves it. It then reads the package back by querying on the name and timestamped description to
' learn the PackageID the server assigned. The connection must be open before CreatePackage is
' called, and progress and failures are reported through AddLine.
Imports System.DirectoryServices
Imports System.Management
Imports System.Security.Cryptography
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Web

Partial Module SetupModule

#Region "Package Functions"
    Private Function CreatePackage(ByVal newPackageName, ByVal newPackageDescription, ByVal newPackageSourceFlag, ByVal newPackageSourcePath)

        Try
            Dim objPackage = goWQLConnection.Get("SMS_Package").SpawnInstance_()

            objPackage.Name = newPackageName
            Dim dDateTest As Date = Now
            Dim strDateTest As String = dDateTest.ToString
            objPackage.Description = newPackageDescription + " - Created: " + strDateTest
            objPackage.PkgSourceFlag = newPackageSourceFlag
            objPackage.PkgSourcePath = newPackageSourcePath
            objPackage.Version = "6.xx"
            objPackage.Language = "English"
            objPackage.ForcedDisconnectDelay = 5
            objPackage.ForcedDisconnectEnabled = True
            objPackage.ForcedDisconnectNumRetries = 7
            objPackage.manufacturer = "Ralrato"
            objPackage.priority = 2
            objPackage.Sharetype = 1
            ' Put_ saves the instance, and the PackageID is only read afterward, which is why the
            ' lookup query follows.
            objPackage.Put_()

            AddLine("Completed Packaging", BASIC)

            ' The description and timestamp string are reused so the description matched here is the
            ' same text stored on the package. Backslashes and quotes are escaped for the WQL literals.
            Dim Query As String = "Select * from sms_package where Name = '" + Replace(Replace(newPackageName, "\", "\\"), "'", "\'") + "' and Description = '" + Replace(Replace(newPackageDescription + " - Created: " + strDateTest, "\", "\\"), "'", "\'") + "'"
            Dim queryResults = goWQLConnection.ExecQuery(Query, , wbemFlagReturnImmediately)

            Dim queryObj As Object = Nothing
            ' If several packages match, the last one returned wins; if none match, CreatePackage
            ' stays Nothing and the following log line shows an empty ID.
            For Each queryObj In queryResults
                CreatePackage = queryObj.PackageID
            Next

            AddLine("Package ID " & CreatePackage, BASIC)

        Catch Exception As System.Exception

            ' Any failure, including a failed save or query, is logged here and the function
            ' returns Nothing, so callers must check for that.
            AddLine("Error handler triggered in CreatePackage: " & Exception.Message, CRITICAL)

        End Try

    End Function

#End Region

End Module
