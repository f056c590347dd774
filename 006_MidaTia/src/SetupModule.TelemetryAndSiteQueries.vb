' Collects facts about a Configuration Manager site through its WMI provider and sends a summary
' of them to a web service. ConnectToWMI finds the provider for the local site, sets gsSiteCode
' and returns a connection to the site namespace. The query routines run against goWQLConnection,
' which must already point at that namespace. DetermineSCCMVersion fills gsSCCMVer and gbRBA, and
' GetDatabaseName fills gsServer, gsDB, gsPort and the SQL connection; SendTrackerData reads these
' globals, so it reports complete data only after they have run. Failures are logged through
' AddLine rather than thrown.
Imports System.DirectoryServices
Imports System.IO
Imports MidaTia.com.ralratodownloads
Imports System.Management
Imports System.Security.Permissions
Imports System.Security
Imports System.Net
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.DirectoryServices.AccountManagement
Partial Module SetupModule

    Public Sub SendTrackerData()

        Dim sRetVal As String

        AddLine("Sending telemetry", BASIC)

        msTracking = New TrackerData
        Try
            msTracking.sCompany = gsCompanyName
            msTracking.sLK = gsLicenseKey
            msTracking.sProduct = "ER"
            msTracking.sSCCMVer = gsSCCMVer
            ' The SQL version is cut just after its first dash, so "11.0-Standard" becomes
            ' "11.0-". With no dash, IndexOf gives -1 and Substring(0, 0) yields an empty string.
            Dim iLen = gsSQLVer.IndexOf("-")
            msTracking.sSQLVer = gsSQLVer.Substring(0, iLen + 1)
            msTracking.sOSVer = System.Environment.OSVersion.ToString
            ' Only CM12 and CM07 report "False"; every other value, including CM12R2, CM16 and an
            ' unset version, reports "True".
            If gsSCCMVer = "CM12" Or gsSCCMVer = "CM07" Then
                msTracking.sRBA = "False"
            Else
                msTracking.sRBA = "True"
            End If
            msTracking.sErrors = gbError.ToString
            ' These are plain string comparisons against the resolved local host name, so a short
            ' name, a different domain suffix or different letter case all count as remote.
            Dim sLocal As String = Dns.GetHostEntry("localhost").HostName
            If sLocal <> gsSRSServer(1) Then
                msTracking.sRemoteSSrs = "True"
            Else
                msTracking.sRemoteSSrs = "False"
            End If
            If sLocal <> gsServer Then
                msTracking.sRemoteSQL = "True"
            Else
                msTracking.sRemoteSQL = "False"
            End If
            msTrackerWeb = New Tracker_Service

            sRetVal = msTrackerWeb.AddSetupData(msTracking)

            AddLine("Telemetry: " & sRetVal, BASIC)
        Catch ex As Exception
            ' Any failure in this block, including the web service call, skips sending entirely,
            ' and setup carries on.
            AddLine("Telemetry_Data not collected: " & ex.Message, CRITICAL)

        End Try

    End Sub

    Public Function ConnectToWMI(server, userName, userPassword)
        ' With errors suppressed, each connect is followed by an Err.Number check. The function
        ' returns "" on failure and an SWbemServices object on success.
        On Error Resume Next
        Dim objLocator
        Dim objNetwork

        objLocator = CreateObject("WbemScripting.SWbemLocator")

        ' Level 6 is packet privacy, so WMI traffic is signed and encrypted.
        objLocator.Security_.AuthenticationLevel = 6

        objNetwork = CreateObject("WScript.NetWork")

        ' The local machine is connected to as itself (".") and without credentials: a local
        ' connection runs as the current user, and WMI refuses a user name and password for it.
        If UCase(objNetwork.ComputerName) = UCase(server) Then

            userName = ""
            userPassword = ""
            server = "."

        End If
        ' The first connection goes to root\sms only to discover where the site provider lives;
        ' the real connection is made below.
        Dim oService = objLocator.ConnectServer(server, "root\sms", userName, userPassword)
        If Err.Number <> 0 Then
            AddLine("Couldn't connect: " & Err.Description, BASIC)

            ConnectToWMI = ""
            Exit Function
        End If
        Dim oInst, oSite
        oInst = oService.InstancesOf("SMS_ProviderLocation")
        For Each oSite In oInst
            If oSite.ProviderForLocalSite = True Then
                ' The provider flagged for the local site may be on another machine, which is
                ' reached with the same credentials in its root\sms\site_<code> namespace.
                oService = objLocator.ConnectServer(oSite.Machine, "root\sms\site_" + oSite.SiteCode, userName, userPassword)
                ' gsSiteCode is set before the error check, so it keeps its value even if this
                ' second connection fails.
                gsSiteCode = oSite.sitecode
                AddLine("Site Code: " & gsSiteCode, BASIC)
                If Err.Number <> 0 Then
                    AddLine("Couldn't connect:" & Err.Description, BASIC)
                    ConnectToWMI = ""
                    Exit Function
                End If
                ConnectToWMI = oService
                Exit Function
            End If
        Next
        ' Reached when no provider reports ProviderForLocalSite, for example on a server with no
        ' site.
        ConnectToWMI = ""
    End Function
    Public Sub DetermineSCCMVersion()

        Dim sQuery As String = ""
        Dim oProvider As Object = Nothing
        Dim sVersion As String = ""

        Try

            sQuery = "Select Version from sms_site"

            oProvider = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)

            ' If several rows come back, the last one's version wins. An empty result falls
            ' through to the sms_siteandsubsites query.
            For Each instance In oProvider
                sVersion = instance.version
            Next
            If sVersion = "" Then
                sQuery = "Select version from sms_siteandsubsites"

                oProvider = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)

                For Each instance In oProvider
                    sVersion = instance.version
                Next
            End If

            AddLine("Version of CM: " & sVersion, BASIC)
            ' The leading digit picks the family. An empty version makes Substring throw, which is
            ' caught below and leaves gsSCCMVer unchanged. Any other digit matches no case and
            ' also leaves it unchanged.
            Select Case sVersion.Substring(0, 1)
                Case "4"
                    gsSCCMVer = "CM07"
                    gbRBA = False
                Case "5"
                    gsSCCMVer = "CM12"
                    gbRBA = False

                    sQuery = "Select BuildNumber from sms_site"

                    oProvider = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)

                    For Each instance In oProvider
                        sVersion = instance.buildnumber
                    Next
                    Dim iInt As Integer
                    ' A non-numeric build number leaves iInt at 0, which later selects the lower
                    ' branch.
                    If IsNumeric(sVersion) Then iInt = sVersion
                    If WMIClassExists("SMS_FeatureExtension") Then
                        sQuery = "SELECT * FROM SMS_FeatureExtension WHERE FeatureId='1D4E9459-1A0C-4A8F-8F47-4010AAA8F9FC' AND IsExposed='1'"
                        oProvider = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)

                        ' The loop body runs only if the feature is exposed; with no rows the
                        ' result stays CM12 with gbRBA False. For example, build 8325 gives CM16
                        ' and build 8324 gives CM12R2.
                        For Each instance2 In oProvider
                            If iInt > 8324 Then
                                gsSCCMVer = "CM16"
                                gbRBA = True
                            Else
                                gsSCCMVer = "CM12R2"

                                gbRBA = True
                            End If
                        Next

                    Else
                        sQuery = "Select BuildNumber from sms_site"

                        oProvider = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)

                        For Each instance In oProvider
                            sVersion = instance.buildnumber
                        Next
                        If IsNumeric(sVersion) Then
                            iInt = sVersion
                            ' Without the feature-extension class, build 7958 gives CM12R2 and
                            ' build 7804 gives CM12. A non-numeric build leaves CM12 with gbRBA
                            ' False.
                            If iInt > 7804 Then
                                gsSCCMVer = "CM12R2"
                                gbRBA = True
                            Else
                                gsSCCMVer = "CM12"
                                gbRBA = True
                            End If
                        End If
                    End If
            End Select
            AddLine("This is:" & gsSCCMVer, BASIC)

            If gsSCCMVer = "CM16" Then
                GetCBVersion()
            End If
        Catch ex As Exception
            AddLine("Error in DetermineSCCMVersion: " & ex.Message, CRITICAL)
        End Try

    End Sub
    ''' <summary>
    ''' Returns False when no class path contains sName. Errors from the enumeration are not caught
    ''' here and reach the caller's handler.
    ''' </summary>
    Private Function WMIClassExists(ByVal sName As String) As Boolean

        Dim AllClasses
        Dim oClass

        WMIClassExists = False
        ' The class list comes from the site namespace that goWQLConnection holds, on the site's
        ' provider machine. InStr also matches any class whose path merely contains sName.
        AllClasses = goWQLConnection.subclassesof()
        For Each oClass In AllClasses
            If InStr(oClass.path_.Path, sName) <> 0 Then
                WMIClassExists = True
                Exit For
            End If
        Next
        AllClasses = Nothing
    End Function
    Public Function CheckForSRS() As Boolean

        Dim sQuery As String
        Dim oResults As Object

        Try

            ' gsSiteCode is placed straight into the WQL text, so it must be set by ConnectToWMI
            ' before this call.
            sQuery = "Select Props from SMS_SCI_SysResUse where sitecode='" & gsSiteCode & "' and rolename='SMS SRS Reporting Point'"

            oResults = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)


            For Each instance In oResults
                AddLine("SRS exists.", BASIC)

                Return True
            Next

            Return False


        Catch ex As Exception
            ' A failed query is reported and treated the same as finding no reporting point.
            AddLine("SRS does not exist on this system.", CRITICAL)

            Return False
        End Try

    End Function
    Public Sub GetDatabaseName()

        Dim sQuery As Object
        Dim oResults As Object

        Dim sServer As String = Nothing
        Try


            sQuery = "Select SiteSystem, SiteObject from SMS_SiteSystemSummarizer where role = 'SMS SQL Server' and objecttype = '1' and sitecode = '" & gsSiteCode & _
                "'"

            oResults = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)

            Dim sChar As String
            Dim iU As Integer
            Dim sTemp As String
            For Each instance In oResults
                sTemp = instance.siteobject
                Dim iLen As Integer = sTemp.Length
                Dim scase As String = "End"


                ' Walks siteobject backwards. The last backslash-delimited segment becomes gsDB.
                ' After that, backslashes are skipped until the server name starts, and the name
                ' is gathered up to a closing bracket. For "[a]\\SRV\DB1\", the trailing "\" is
                ' skipped, "DB1" becomes gsDB, then "\\SRV" is gathered until "]" and trimmed to
                ' "SRV".
                For iU = iLen - 1 To 0 Step -1

                    sChar = sTemp.Substring(iU, 1)
                    ' In the Bracket state backslashes are kept, so the leading ones are stripped
                    ' afterwards. Without a "]", gsServer is never assigned for that row.
                    If (sChar <> "\") Or (scase = "Bracket") Then
                        If scase = "End" Then
                            scase = "DB"
                            sServer = sChar
                        ElseIf scase = "DB" Then

                            sServer = sChar & sServer
                        ElseIf scase = "Middle" Then
                            scase = "Bracket"
                            sServer = sChar
                        ElseIf scase = "Bracket" Then
                            If sChar = "]" Then

                                iLen = 0
                                For i As Integer = 0 To sServer.Length - 1
                                    sChar = sServer.Substring(i, 1)
                                    If sChar <> "\" Then Exit For
                                    iLen = iLen + 1
                                Next
                                gsServer = sServer.Substring(iLen)
                                AddLine("Report Server: " & gsServer, BASIC)

                                Exit For
                            Else
                                sServer = sChar & sServer

                            End If
                        End If


                    ElseIf scase = "DB" Then
                        gsDB = sServer

                        AddLine("Report DB: " & gsDB, BASIC)

                        sServer = ""
                        scase = "Middle"
                    End If

                Next

            Next

            CleanServer()

            Try


                ' A failure of this port query is ignored, so gsPort keeps whatever value it had
                ' before.
                sQuery = "Select * from SMS_CMSiteConfiguration where RoleID = '3'  and sitecode = '" & _
                            gsSiteCode & "'"

                oResults = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)

                For Each oResult In oResults

                    gsPort = oResult.configuration
                    AddLine("SQL Port: " & gsPort, BASIC)

                Next


            Catch

            End Try
            ' A non-default port is appended after a comma, so "4022" gives
            ' "Server=SRV,4022;Database=...". The connection is only constructed here and is not
            ' opened.
            If gsPort <> "1433" Then
                msSQLConnectionString = "Server=" & gsServer & "," & gsPort & ";Database=" & gsDB & "; Trusted_Connection=True;"
            Else
                msSQLConnectionString = "Server=" & gsServer & ";Database=" & gsDB & "; Trusted_Connection=True;"

            End If
            AddLine("Connection string: " & msSQLConnectionString, BASIC)
            moSQLConn = New SqlConnection(msSQLConnectionString)

        Catch ex As Exception

            AddLine("Error in GetDatabaseName: " & ex.Message, CRITICAL)
        End Try

    End Sub
End Module
