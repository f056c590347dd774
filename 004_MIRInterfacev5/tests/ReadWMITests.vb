Imports System.IO
Imports Xunit

' The tests share the module's globals (goMon, giMonCount, gsClient): one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ReadWMITests

    ' The string properties of class ES_MIRv5 besides its keys.
    Const csFields As String = "ActiveMonitor Year Week ManufactureID Serial_Number DeviceID Model EDIDVer MaxHoriz MaxVert MaxDiag " &
        "MaxInchHoriz MaxInchVert MaxInchDiag LowPower Standby Suspend IsOn Alt_SN1 HorizontalResolution VerticalResolution " &
        "CalculatedSerial AspectRatio ResAcronym Version"

    <Fact>
    Public Sub ReadWMIFillsMonitorsAndJoinsResolutionDataOnNameAndPNPID()
        Dim sRepo = Path.Combine(Path.GetTempPath(), "mir004-wmi-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sRepo, "root", "cimv2"))
        File.WriteAllText(Path.Combine(sRepo, "root", "cimv2", "ES_MIRv5.txt"),
            "class ES_MIRv5" & vbLf & "  ES_MonitorName : string key" & vbLf & "  PNPID : string key" & vbLf & "  Analog : boolean" & vbLf &
            String.Join("", Array.ConvertAll(csFields.Split(" "c), Function(f) "  " & f & " : string" & vbLf)) &
            "instance" & vbLf & "  ES_MonitorName = DEL4065" & vbLf & "  PNPID = 5&1234&0&UID256" & vbLf &
            "  ActiveMonitor = Active" & vbLf & "  Serial_Number = CN0ABC" & vbLf & "  Analog = True" & vbLf &
            "instance" & vbLf & "  ES_MonitorName = SAM0A7A" & vbLf & "  PNPID = 5&99&0&UID1" & vbLf &
            "  ActiveMonitor = Non-Active" & vbLf)
        File.WriteAllText(Path.Combine(sRepo, "root", "cimv2", "ES_MIRv5_CRes.txt"),
            "class ES_MIRv5_CRes" & vbLf & "  ES_MonitorName : string key" & vbLf & "  PNPID : string key" & vbLf &
            "  Primary : boolean" & vbLf & "  Cloned : boolean" & vbLf & "  Current_HorizRes : string" & vbLf &
            "  Current_VertRes : string" & vbLf & "  HorizPos : string" & vbLf & "  VertPos : string" & vbLf & "  VideoOutput : string" & vbLf &
            "instance" & vbLf & "  ES_MonitorName = DEL4065" & vbLf & "  PNPID = 5&1234&0&UID256" & vbLf & "  Primary = True" & vbLf &
            "  Cloned = False" & vbLf & "  Current_HorizRes = 1920" & vbLf & "  Current_VertRes = 1080" & vbLf &
            "  HorizPos = 0" & vbLf & "  VertPos = 0" & vbLf & "  VideoOutput = HDMI" & vbLf &
            "instance" & vbLf & "  ES_MonitorName = SAM0A7A" & vbLf & "  PNPID = 5&98&0&UID2" & vbLf & "  Primary = True" & vbLf &
            "  Current_HorizRes = 1280" & vbLf)
        Dim sOld = Environment.GetEnvironmentVariable("WMI_REPOSITORY")
        Environment.SetEnvironmentVariable("WMI_REPOSITORY", sRepo)
        Try
            gsClient = "localhost"
            giMonCount = -1
            ReadWMI()
        Finally
            Environment.SetEnvironmentVariable("WMI_REPOSITORY", sOld)
        End Try

        Assert.Equal(1, giMonCount)
        Dim oDel = goMon(0), oSam = goMon(1)
        If oDel.ES_MonitorName <> "DEL4065" Then oDel = goMon(1) : oSam = goMon(0)
        Assert.Equal({"DEL4065", "5&1234&0&UID256", "Active", "CN0ABC", "True"}, {oDel.ES_MonitorName, oDel.PNPID, oDel.ActiveMonitor, oDel.Serial_Number, oDel.Analog})
        Assert.Equal({"1920", "1080", "0", "0", "HDMI"}, {oDel.CurResX, oDel.CurResY, oDel.CurPosX, oDel.CurPosY, oDel.VideoConnection})
        Assert.True(oDel.PrimaryMonitor)
        Assert.False(oDel.ClonedMonitor)
        ' Same monitor name, other PNPID: no resolution data, so the form hides the display settings.
        Assert.Equal({"SAM0A7A", "Non-Active", ""}, {oSam.ES_MonitorName, oSam.ActiveMonitor, oSam.CurResX})
        Assert.False(oSam.PrimaryMonitor)
    End Sub

End Class
