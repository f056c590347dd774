Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>The wizard's steps touch its form, so the tests of this part run one after another on a display of their
''' own (Xvfb). Every message box the code shows is answered No and its caption noted.</summary>
Public Class DisplayFixture
    Implements IDisposable
    Private ReadOnly moXvfb As Process
    ''' <summary>The environment the tests change (display, WMI repository, NTLM account), set back when they end.</summary>
    Private ReadOnly moOldEnvironment As Dictionary(Of String, String) = {"DISPLAY", "WMI_REPOSITORY", "NTLM_USER_FILE"}.ToDictionary(Function(n) n, Function(n) Environment.GetEnvironmentVariable(n))
    Public Shared ReadOnly Boxes As New List(Of String)

    Public Sub New()
        moXvfb = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1 -nolisten tcp -noreset") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        moXvfb.BeginErrorReadLine()
        Environment.SetEnvironmentVariable("DISPLAY", ":" & moXvfb.StandardOutput.ReadLine())
        Dim t As New Thread(AddressOf AnswerBoxes) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub AnswerBoxes()
        Do
            Thread.Sleep(300)
            Try
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                        SyncLock Boxes
                            Boxes.Add(f.Text)
                        End SyncLock
                        f.BeginInvoke(New Action(Sub() f.DialogResult = DialogResult.No))
                    End If
                Next
            Catch
            End Try
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each kvp In moOldEnvironment
            Environment.SetEnvironmentVariable(kvp.Key, kvp.Value)
        Next
        moXvfb.Kill()
    End Sub
End Class

<CollectionDefinition("MidaTia")>
Public Class MidaTiaCollection
    Implements ICollectionFixture(Of DisplayFixture)
End Class

''' <summary>A fresh install folder (gsDIR) with the log in it; the run's globals set back to their start.</summary>
Friend Module Site
    Public Function NewSite() As String
        Dim sDir = Path.Combine(Path.GetTempPath(), "midatia-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sDir, "Reports"))
        gsLogFileName = Path.Combine(sDir, "MidaTia.log")
        gsDIR = sDir
        Environment.SetEnvironmentVariable("WMI_REPOSITORY", Path.Combine(sDir, "wmi"))
        giReportCount = 0 : gnTotalSQL = 0 : giMOFEdits = 0 : giValue = 0
        gsListofReports = Nothing : goSQL = Nothing
        gdViewNames.Clear() : gsReports.Clear()
        SetupField("msSQLConnectionString", Nothing)
        SyncLock DisplayFixture.Boxes
            DisplayFixture.Boxes.Clear()
        End SyncLock
        Return sDir
    End Function

    ''' <summary>Writes the package (.eis, a zip) of the given entries into Reports of the site.</summary>
    Public Sub MakePackage(sDir As String, ParamArray entries() As String)
        Using oZip = IO.Compression.ZipFile.Open(Path.Combine(sDir, "Reports", "ER.eis"), IO.Compression.ZipArchiveMode.Create)
            For i = 0 To entries.Length - 1 Step 2
                Using w As New StreamWriter(oZip.CreateEntry(entries(i)).Open())
                    w.Write(entries(i + 1))
                End Using
            Next
        End Using
    End Sub

    ''' <summary>Writes a class file (definition and instances) into the site's WMI repository.</summary>
    Public Sub SeedWmi(sNamespace As String, sClass As String, sText As String)
        Dim sFolder = Path.Combine(gsDIR, "wmi", sNamespace.Replace("\", "/"))
        Directory.CreateDirectory(sFolder)
        File.WriteAllText(Path.Combine(sFolder, sClass & ".txt"), "class " & sClass & vbLf & sText)
    End Sub

    ''' <summary>Starts the SQL Server stand-in with master and CM_ABC (role smsschm_users) and the given catalog lines, and
    ''' points the setup's connection at it as GetDatabaseName would (database CM_ABC, Windows login).</summary>
    Public Function SqlServer(ParamArray lines() As String) As StandIn
        Dim sUsers = Path.Combine(gsDIR, "ntlm-users")
        File.WriteAllText(sUsers, "SITE:setup:secret" & vbLf)
        Environment.SetEnvironmentVariable("NTLM_USER_FILE", sUsers)
        Dim oSql As New StandIn("sqlserver/bin/Debug/SqlServerStandIn.exe", {"version" & vbTab & "Microsoft SQL Server 2016 (SP2) - 13.0.5026.0 (X64)", "database" & vbTab & "master" & vbTab & "130", "database" & vbTab & "CM_ABC" & vbTab & "130",
                                "role" & vbTab & "CM_ABC" & vbTab & "smsschm_users"}.Concat(lines).ToArray())
        SetupField("msSQLConnectionString", "Server=127.0.0.1," & oSql.Port & ";Database=CM_ABC; Trusted_Connection=True;")
        Return oSql
    End Function

    ''' <summary>Seeds the site ABC in WMI: its provider, a current-branch site (build 8790) with its SQL Server on
    ''' 127.0.0.1 (database CM_ABC, port iSqlPort) and a reporting point whose report server URI is sReportServer.</summary>
    Public Sub SeedSiteWmi(iSqlPort As Integer, sReportServer As String)
        SeedWmi("root/sms", "SMS_ProviderLocation", "  Machine : string key" & vbLf & "  SiteCode : string" & vbLf & "  ProviderForLocalSite : boolean" & vbLf &
                "instance" & vbLf & "  Machine = " & Environment.MachineName & vbLf & "  SiteCode = ABC" & vbLf & "  ProviderForLocalSite = True" & vbLf)
        SeedWmi("root/sms/site_ABC", "SMS_Site", "  SiteCode : string key" & vbLf & "  Version : string" & vbLf & "  BuildNumber : uint32" & vbLf &
                "instance" & vbLf & "  SiteCode = ABC" & vbLf & "  Version = 5.00.8790.1000" & vbLf & "  BuildNumber = 8790" & vbLf)
        SeedWmi("root/sms/site_ABC", "SMS_FeatureExtension", "  FeatureId : string key" & vbLf & "  IsExposed : boolean" & vbLf &
                "instance" & vbLf & "  FeatureId = 1D4E9459-1A0C-4A8F-8F47-4010AAA8F9FC" & vbLf & "  IsExposed = True" & vbLf)
        SeedWmi("root/sms/site_ABC", "SMS_SiteSystemSummarizer", "  SiteSystem : string key" & vbLf & "  Role : string key" & vbLf & "  SiteCode : string" & vbLf &
                "  ObjectType : uint32" & vbLf & "  SiteObject : string" & vbLf & "instance" & vbLf & "  SiteSystem = [""Display=\\127.0.0.1\""]MSWNET:[""SMS_SITE=ABC""]\\127.0.0.1\" & vbLf &
                "  Role = SMS SQL Server" & vbLf & "  SiteCode = ABC" & vbLf & "  ObjectType = 1" & vbLf & "  SiteObject = [""Display=\\127.0.0.1\""]MSWNET:[""SMS_SITE=ABC""]\\127.0.0.1\CM_ABC\" & vbLf)
        SeedWmi("root/sms/site_ABC", "SMS_CMSiteConfiguration", "  RoleID : uint32 key" & vbLf & "  SiteCode : string key" & vbLf & "  Configuration : string" & vbLf &
                "instance" & vbLf & "  RoleID = 3" & vbLf & "  SiteCode = ABC" & vbLf & "  Configuration = " & iSqlPort & vbLf)
        Dim sProps = ""
        For Each p In {"ReportServerURI||" & sReportServer, "Server Remote Name|127.0.0.1|", "RootFolder||ConfigMgr_ABC", "USERNAME||SITE\svc-reports"}
            Dim f = p.Split("|"c)
            sProps &= "  Props[] = {" & vbLf & "    __class = SMS_EmbeddedProperty" & vbLf & "    PropertyName = " & f(0) & vbLf & "    Value : uint32 = 0" & vbLf &
                      "    Value1 = " & f(1) & vbLf & "    Value2 = " & f(2) & vbLf & "  }" & vbLf
        Next
        SeedWmi("root/sms/site_ABC", "SMS_SCI_SysResUse", "  NALPath : string key" & vbLf & "  RoleName : string key" & vbLf & "  SiteCode : string" & vbLf &
                "  Props : object[]" & vbLf & "instance" & vbLf & "  NALPath = [""Display=\\127.0.0.1\""]MSWNET:[""SMS_SITE=ABC""]\\127.0.0.1\" & vbLf &
                "  RoleName = SMS SRS Reporting Point" & vbLf & "  SiteCode = ABC" & vbLf & sProps)
    End Sub

    Private Sub SetupField(sName As String, oValue As Object)
        GetType(SetupModule).GetField(sName, Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).SetValue(Nothing, oValue)
    End Sub

    Public Function Log() As String
        Return File.ReadAllText(gsLogFileName)
    End Function
End Module

''' <summary>Starts a stand-in server of stubs/ on a free port of 127.0.0.1 with its own data folder.</summary>
Friend Class StandIn
    Implements IDisposable
    Public ReadOnly Port As Integer
    Public ReadOnly Data As String = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly moProcess As Process

    Public Sub New(sExe As String, Optional catalog() As String = Nothing)
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Directory.CreateDirectory(Data)
        If catalog IsNot Nothing Then File.WriteAllLines(Path.Combine(Data, "catalog.txt"), catalog)
        Dim sPath = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs", sExe))
        moProcess = Process.Start(New ProcessStartInfo("mono", """" & sPath & """ " & Port & " """ & Data & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        moProcess.StandardOutput.ReadLine()
        Call New Threading.Thread(Sub() moProcess.StandardOutput.ReadToEnd()) With {.IsBackground = True}.Start()
    End Sub

    Public Function DataFile(sName As String) As String
        Return File.ReadAllText(Path.Combine(Data, sName))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        moProcess.Kill()
    End Sub
End Class
