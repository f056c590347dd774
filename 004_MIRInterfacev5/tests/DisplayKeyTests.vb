Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class DisplayKeyTests

    Const csDisplay As String = "SYSTEM\CurrentControlSet\Enum\DISPLAY"

    'A monitor key of its own under DISPLAY with one entry per PNPID, each with a Driver value.
    Private Shared Function SeedMonitor(ByVal ParamArray sPNPIDs() As String) As String
        Dim sMonitor As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 7).ToUpper()
        For Each sPNPID As String In sPNPIDs
            Using oKey = Registry.LocalMachine.CreateSubKey(csDisplay & "\" & sMonitor & "\" & sPNPID)
                oKey.SetValue("Driver", "{4d36e96e}\0001")
            End Using
        Next
        Return sMonitor
    End Function

    Private Shared Function Monitor(ByVal sName As String, ByVal sPNPID As String, ByVal sActive As String) As MonitorData
        Dim oMon As New MonitorData
        oMon.ES_MonitorName = sName
        oMon.PNPID = sPNPID
        oMon.ActiveMonitor = sActive
        Return oMon
    End Function

    Private Shared Function Exists(ByVal sPath As String) As Boolean
        Using oKey = Registry.LocalMachine.OpenSubKey(csDisplay & "\" & sPath)
            Return oKey IsNot Nothing
        End Using
    End Function

    <Fact>
    Public Sub ScrubRemovesEntriesOfMonitorsNotActiveAndKeepsActiveOnes()
        gsClient = "localhost"
        Dim sMonA = SeedMonitor("1&ACTIVE&0", "1&MARKED&0", "1&OLD&0")
        Dim sMonB = SeedMonitor("2&GONE&0")

        ' Nothing read yet: nothing is removed.
        giMonCount = -1
        Scrub()
        Assert.True(Exists(sMonB & "\2&GONE&0"))

        goMon = {Monitor(sMonA, "1&ACTIVE&0", "Active"), Monitor(sMonA, "1&MARKED&0", "Marked Active"), Monitor(sMonA, "1&OLD&0", "Non-Active")}
        giMonCount = 2
        Scrub()

        Assert.True(Exists(sMonA & "\1&ACTIVE&0"))
        Assert.True(Exists(sMonA & "\1&MARKED&0"))
        Assert.False(Exists(sMonA & "\1&OLD&0"))
        ' A monitor left without entries goes as a whole.
        Assert.False(Exists(sMonB))
    End Sub

    <Fact>
    Public Sub ExportDisplayKeyWritesTheKeyAndItsValuesAsRegFile()
        Dim sMon = SeedMonitor("3&EXP&0")
        Using oKey = Registry.LocalMachine.OpenSubKey(csDisplay & "\" & sMon & "\3&EXP&0", True)
            oKey.SetValue("ConfigFlags", 4, RegistryValueKind.DWord)
            oKey.SetValue("HardwareID", New String() {"MONITOR\" & sMon}, RegistryValueKind.MultiString)
            oKey.SetValue("EDID", New Byte() {0, 255, 16}, RegistryValueKind.Binary)
        End Using
        gsClient = "localhost"
        gsExportedFileName = Path.Combine(Path.GetTempPath(), "mir004-" & Guid.NewGuid().ToString("N"))

        ExportDisplayKey()

        Assert.EndsWith(".reg", gsExportedFileName)
        Dim sReg As String = File.ReadAllText(gsExportedFileName)
        Assert.StartsWith("Windows Registry Editor Version 5.00", sReg)
        Assert.Contains("[HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Enum\DISPLAY\" & sMon & "\3&EXP&0]" & vbCrLf, sReg, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("""Driver""=""{4d36e96e}\\0001""", sReg)
        Assert.Contains("""ConfigFlags""=dword:00000004", sReg)
        Assert.Contains("""HardwareID""=hex(7):" & BitConverter.ToString(Text.Encoding.Unicode.GetBytes("MONITOR\" & sMon & vbNullChar & vbNullChar)).Replace("-", ",").ToLower(), sReg, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("""EDID""=hex:00,ff,10", sReg)
        File.Delete(gsExportedFileName)
    End Sub

End Class
