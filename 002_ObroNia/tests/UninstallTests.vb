Imports System.IO
Imports System.Net
Imports System.Text
Imports Xunit

''' <summary>Runs ObroNia.exe on a site of its own: registry (MONO_REGISTRY_PATH of the runs), install folder, WMI
''' repository, SQL Server and two report servers (stubs/), each read back after the run.</summary>
Public Class UninstallTests
    Implements IDisposable

    Private ReadOnly msDir As String = Path.Combine(Path.GetTempPath(), "obronia-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly msInst As String = Path.Combine(msDir, "inst")
    Private ReadOnly msSite As String = Path.Combine(msDir, "wmi", "root", "sms", "site_T01")
    Private ReadOnly moServers As New List(Of Process)
    Private ReadOnly msStubs As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs")

    Private Shared ReadOnly masClasses() As String = {"ESP_CM12Application", "ESP_CM12Package", "ESP_Database", "RALSAZO", "ESP_LocalGroup",
        "ESP_LocalUser", "ESP_UserDrive", "ESP_UserPrinter", "MIR_v5", "MIR_Res_v5", "ESP_NIC", "ESP_Proxy", "ES_SERVICES", "ESP_Share",
        "ESP_SharePerm", "ESP_SQL", "ESP_UserArp", "ESP_Volume", "ES_DotNETFrameworks", "ES_TLS"}

    ''' <summary>Writes values of an HKLM key in Mono's registry file form.</summary>
    Private Sub SetRegistry(sKey As String, ParamArray aValues() As Object)
        Dim sFolder = Path.Combine(msDir, "registry", "LocalMachine", sKey.ToLower().Replace("\", "/"))
        Directory.CreateDirectory(sFolder)
        Dim sb As New StringBuilder("<values>")
        For i = 0 To aValues.Length - 1 Step 2
            sb.AppendFormat("<value name=""{0}"" type=""{1}"">{2}</value>", aValues(i), If(TypeOf aValues(i + 1) Is Integer, "int", "string"), Global.System.Security.SecurityElement.Escape(aValues(i + 1).ToString()))
        Next
        File.WriteAllText(Path.Combine(sFolder, "values.xml"), sb.Append("</values>").ToString())
    End Sub

    Private Shared Sub WriteFile(sFile As String, sText As String)
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        File.WriteAllText(sFile, sText)
    End Sub

    ''' <summary>Starts a stand-in server on a free port; returns the port once it listens.</summary>
    Private Function StartServer(sExe As String, sData As String) As Integer
        Dim oListener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        Dim iPort = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
        Dim p = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(msStubs, sExe) & """ " & iPort & " """ & sData & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        moServers.Add(p)
        p.StandardOutput.ReadLine()
        Return iPort
    End Function

    Private Sub SeedSite(iType As Integer)
        Directory.CreateDirectory(Path.Combine(msDir, "logs"))
        SetRegistry("Software\Microsoft\SMS\Client\Configuration\Client Properties", "Local SMS Path", msDir & "/")
        SetRegistry("SOFTWARE\Microsoft\SMS\Setup", "Type", iType)
        SetRegistry("SOFTWARE\Ralrato\MidaTia", "Path", msInst)
        SetRegistry("SOFTWARE\Microsoft\SMS\SRSRP", "InstallDIR", msDir & "/srsrp/")
        WriteFile(Path.Combine(msInst, "Reports", "XML", "ER.xml"), "<EWR><Reports>" &
            "<Report><Name>R1</Name><NumSQL>2</NumSQL><SQLName1>rpt_A</SQLName1><SQLType1>P</SQLType1><SQLName2>rpt_B</SQLName2><SQLType2>P</SQLType2></Report>" &
            "<Report><Name>R2</Name><NumSQL>0</NumSQL></Report>" &
            "<Report><Name>R3</Name><NumSQL>1</NumSQL><SQLName1>rpt_C</SQLName1><SQLType1>P</SQLType1></Report></Reports></EWR>")
        WriteFile(Path.Combine(msInst, "Reports", "RDL", "R1.rdl"), "<Report/>")
        WriteFile(Path.Combine(msInst, "Reports", "ER.zip"), "zip")
        WriteFile(Path.Combine(msInst, "MOF", "ERConfig1.mof"), "mof")
        WriteFile(Path.Combine(msInst, "MOF", "notes.txt"), "kept")
        ' the RDLs the setup copies to the local reporting point, beside a folder of another product
        WriteFile(Path.Combine(msDir, "srsrp", "Reports", "MidaTia", "Computer Details", "Summary.rdl"), "<Report/>")
        WriteFile(Path.Combine(msDir, "srsrp", "Reports", "Other", "Keep.rdl"), "<Report/>")

        ' SQL Server (port other than 1433), two reporting points, each with the add-on's folder, and this
        ' machine's own reporting point, which does not answer
        WriteFile(Path.Combine(msDir, "sql", "catalog.txt"), "database" & vbTab & "master" & vbLf & "database" & vbTab & "CM_T01" & vbLf &
            String.Concat({"rpt_A", "rpt_B", "rpt_C", "rpt_Keep"}.Select(Function(n) "object" & vbTab & "CM_T01" & vbTab & n & vbTab & "P" & vbLf)))
        WriteFile(Path.Combine(msDir, "ntlm"), "DOMAIN:user:password")
        Dim iSQL = StartServer("sqlserver/bin/Debug/SqlServerStandIn.exe", Path.Combine(msDir, "sql"))
        Dim sRSProps = ""
        For i = 1 To 2
            WriteFile(Path.Combine(msDir, "rs" & i, "catalog.xml"), "<Catalog><Item Path=""/ConfigMgr_T01""/><Item Path=""/ConfigMgr_T01/MidaTia""/>" &
                "<Item Path=""/ConfigMgr_T01/MidaTia/Computer Details""/><Item Path=""/ConfigMgr_T01/MidaTia/Computer Details/R1"" Type=""Report""/></Catalog>")
            Dim iRS = StartServer("reportserver/bin/Debug/ReportServer.exe", Path.Combine(msDir, "rs" & i))
            sRSProps &= "  Props[] = {" & vbLf & "    PropertyName = ReportServerUri" & vbLf & "    Value2 = http://127.0.0.1:" & iRS & "/ReportServer" & vbLf & "  }" & vbLf
        Next
        sRSProps &= "  Props[] = {" & vbLf & "    PropertyName = ReportServerUri" & vbLf & "    Value2 = http://" & Environment.MachineName & "/ReportServer" & vbLf & "  }" & vbLf

        WriteFile(Path.Combine(msDir, "wmi", "root", "sms", "SMS_ProviderLocation.txt"), "class SMS_ProviderLocation" & vbLf & "  Machine : string key" & vbLf &
            "  SiteCode : string" & vbLf & "  ProviderForLocalSite : boolean" & vbLf & "instance" & vbLf & "  Machine = " & Environment.MachineName & vbLf & "  SiteCode = T01" & vbLf & "  ProviderForLocalSite = True" & vbLf)
        WriteFile(Path.Combine(msSite, "SMS_Site.txt"), "class SMS_Site" & vbLf & "  SiteCode : string key" & vbLf & "  Version : string" & vbLf & "  BuildNumber : uint32" & vbLf &
            "instance" & vbLf & "  SiteCode = T01" & vbLf & "  Version = 5.00.8790.1000" & vbLf & "  BuildNumber = 8790" & vbLf)
        WriteFile(Path.Combine(msSite, "SMS_SiteSystemSummarizer.txt"), "class SMS_SiteSystemSummarizer" & vbLf & "  SiteObject : string key" & vbLf & "  Role : string" & vbLf &
            "  ObjectType : uint32" & vbLf & "  SiteCode : string" & vbLf & "  SiteSystem : string" & vbLf & "instance" & vbLf &
            "  SiteObject = [""Display=\\127.0.0.1\""]MSWNET:[""SMS_SITE=T01""]\\127.0.0.1\CM_T01" & vbLf & "  Role = SMS SQL Server" & vbLf & "  ObjectType = 1" & vbLf & "  SiteCode = T01" & vbLf)
        WriteFile(Path.Combine(msSite, "SMS_CMSiteConfiguration.txt"), "class SMS_CMSiteConfiguration" & vbLf & "  SiteCode : string key" & vbLf & "  RoleID : uint32 key" & vbLf &
            "  Configuration : string" & vbLf & "instance" & vbLf & "  SiteCode = T01" & vbLf & "  RoleID = 3" & vbLf & "  Configuration = " & iSQL & vbLf)
        WriteFile(Path.Combine(msSite, "SMS_SCI_SysResUse.txt"), "class SMS_SCI_SysResUse" & vbLf & "  RoleName : string key" & vbLf & "  SiteCode : string" & vbLf &
            "  Props : object[]" & vbLf & "instance" & vbLf & "  RoleName = SMS SRS Reporting Point" & vbLf & "  SiteCode = T01" & vbLf &
            "  Props[] = {" & vbLf & "    PropertyName = RootFolder" & vbLf & "    Value2 = ConfigMgr_T01" & vbLf & "  }" & vbLf & sRSProps)
        WriteFile(Path.Combine(msSite, "SMS_InventoryClass.txt"), "class SMS_InventoryClass" & vbLf & "  SMSClassID : string key" & vbLf &
            String.Concat(masClasses.Concat({"Other"}).Select(Function(c) "instance" & vbLf & "  SMSClassID = Ralrato|" & c & "|1.0" & vbLf)).Replace("Ralrato|Other", "Microsoft|Other"))
        WriteFile(Path.Combine(msSite, "SMS_Package.txt"), "class SMS_Package" & vbLf & "  PackageID : string key" & vbLf & "  Name : string" & vbLf &
            "instance" & vbLf & "  PackageID = T0100001" & vbLf & "  Name = MidaTia -MIR" & vbLf & "instance" & vbLf & "  PackageID = T0100002" & vbLf & "  Name = MidaTia -ER" & vbLf &
            "instance" & vbLf & "  PackageID = T0100003" & vbLf & "  Name = Other" & vbLf)
    End Sub

    ''' <summary>Runs the program (or the form driver with the boxes to tick) on this site; returns its log.</summary>
    Private Function RunUninstall(sExe As String, sArgs As String) As String
        Dim oStart As New ProcessStartInfo("xvfb-run", "-a mono """ & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sExe) & """ " & sArgs) With {.UseShellExecute = False}
        oStart.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(msDir, "registry")
        oStart.EnvironmentVariables("WMI_REPOSITORY") = Path.Combine(msDir, "wmi")
        oStart.EnvironmentVariables("MONO_IOMAP") = "all"
        oStart.EnvironmentVariables("NTLM_USER_FILE") = Path.Combine(msDir, "ntlm")
        Using p = Process.Start(oStart)
            If Not p.WaitForExit(120000) Then p.Kill()
        End Using
        Return File.ReadAllText(Path.Combine(msDir, "logs", "ER_Uninstall.log"))
    End Function

    Private Function SiteText(sClass As String) As String
        Return File.ReadAllText(Path.Combine(msSite, sClass & ".txt"))
    End Function

    <Fact>
    Public Sub SilentRemovesProceduresReportFoldersInventoryClassesAndFiles()
        SeedSite(1)
        Dim sLog = RunUninstall("ObroNia.exe", "/SILENT")
        Assert.Contains("Uninstall completed.", sLog)
        ' the report procedures named in the XML dropped, another kept
        Dim sSQL = File.ReadAllText(Path.Combine(msDir, "sql", "catalog.txt"))
        Assert.DoesNotContain("rpt_A", sSQL)
        Assert.DoesNotContain("rpt_B", sSQL)
        Assert.DoesNotContain("rpt_C", sSQL)
        Assert.Contains("rpt_Keep", sSQL)
        ' report folder gone from both reporting points, the site's own folder kept
        For i = 1 To 2
            Dim sCatalog = File.ReadAllText(Path.Combine(msDir, "rs" & i, "catalog.xml"))
            Assert.DoesNotContain("MidaTia", sCatalog)
            Assert.Contains("/ConfigMgr_T01", sCatalog)
        Next
        ' the local reporting point's RDL tree gone, the other folder kept
        Assert.Equal({"Other"}, Directory.GetDirectories(Path.Combine(msDir, "srsrp", "Reports")).Select(AddressOf Path.GetFileName))
        ' the 20 inventory classes deleted, another kept; MOF files deleted
        Dim sInventory = SiteText("SMS_InventoryClass")
        Assert.DoesNotContain("Ralrato|", sInventory)
        Assert.Contains("Microsoft|Other|1.0", sInventory)
        Assert.Equal({"notes.txt"}, Directory.GetFiles(Path.Combine(msInst, "MOF")).Select(AddressOf Path.GetFileName))
        ' Reports: sub-folders removed, the zip renamed; packages stay without the form
        Assert.Empty(Directory.GetDirectories(Path.Combine(msInst, "Reports")))
        Assert.Equal({"ER.eis"}, Directory.GetFiles(Path.Combine(msInst, "Reports")).Select(AddressOf Path.GetFileName))
        Assert.Contains("MidaTia -MIR", SiteText("SMS_Package"))
    End Sub

    <Fact>
    Public Sub FormWithPackagesCheckedDeletesBothPackages()
        SeedSite(1)
        Dim sLog = RunUninstall("FormDriver.exe", "chkInventory chkPackages")
        Assert.Contains("Package deleted successfully", sLog)
        Dim sPackages = SiteText("SMS_Package")
        Assert.DoesNotContain("MidaTia", sPackages)
        Assert.Contains("Other", sPackages)
    End Sub

    <Fact>
    Public Sub NotASiteServerRemovesNothing()
        SeedSite(2)
        Dim sLog = RunUninstall("ObroNia.exe", "/SILENT")
        Assert.Contains("Not a SMS site Server", sLog)
        Assert.DoesNotContain("Uninstalling", sLog)
        Assert.Contains("MidaTia", File.ReadAllText(Path.Combine(msDir, "rs1", "catalog.xml")))
        Assert.Contains("rpt_A", File.ReadAllText(Path.Combine(msDir, "sql", "catalog.txt")))
        Assert.Contains("Ralrato|ES_TLS|1.0", SiteText("SMS_InventoryClass"))
        Assert.True(File.Exists(Path.Combine(msInst, "MOF", "ERConfig1.mof")))
        Assert.True(Directory.Exists(Path.Combine(msInst, "Reports", "RDL")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In moServers
            p.Kill()
            p.WaitForExit()
            p.Dispose()
        Next
        Directory.Delete(msDir, True)
    End Sub

End Class
