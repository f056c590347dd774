Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>The edit of the site's inventory MOF files in RunSetup.</summary>
<Collection("MidaTia")>
Public Class MofTests

    <Fact>
    Public Sub ConfigurationMofThatCannotBeCopiedIsLeftAsItWas()
        Dim sDir = NewSite()
        Dim sLive = Path.Combine(sDir, "hinv", "Configuration.mof")
        Directory.CreateDirectory(Path.GetDirectoryName(sLive))
        File.WriteAllText(sLive, "// site configuration" & vbCrLf)
        MakePackage(sDir, "Reports/XML/Volumes.xml", "<EWR><Category>Volumes</Category>" &
            "<ConfigurationMof><NumEdits>1</NumEdits><Mof1>Class ESP_Volume_Config {};</Mof1></ConfigurationMof>" &
            "<smsdefMof><NumEdits>1</NumEdits><Mof1><ViewName>v_GS_ESP_Volume0</ViewName><MOF_Edit>Class ESP_Volume {};</MOF_Edit></Mof1></smsdefMof></EWR>")
        gsSCCMVer = "CM12" : gsSiteCode = "ABC" : gbConfigMOFExists = True
        gsSMSDefMof = sDir & "\hinv\configuration.mof"
        ReadNewXMLFileFormat()
        gsReports.Add("Volumes-Summary")

        ' Held open without sharing, as by another program, so that it cannot be copied.
        Using oLock As New FileStream(sLive, FileMode.Open, FileAccess.Read, FileShare.None)
            GetType(SetupModule).GetMethod("EditSMSDefMof", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Nothing, Nothing)
        End Using

        Assert.Equal("// site configuration" & vbCrLf, File.ReadAllText(sLive))
        Assert.Contains("Error handler triggered in BackupMOF.", Log())
    End Sub

End Class
