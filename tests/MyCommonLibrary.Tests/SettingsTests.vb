Imports System.IO
Imports Xunit
Imports MyCommonLibrary

Public Class SettingsTests

    <Fact>
    Public Sub AddinSettingsAreReadAndWrittenInTheCurrentFolder()
        ' A copy keeps the written setting out of the shared test folder.
        Dim mFolder As String = CopyOfFolder()
        ' The program's config is reused with its settings section renamed for the add-in, which
        ' reads it from the current folder.
        Dim mConfig As String = File.ReadAllText(Path.Combine(mFolder, "EntryProgram.exe.config")).Replace("EntryProgram.My", "JALVITROAddin.My")
        File.WriteAllText(Path.Combine(mFolder, "JalvitroAddin.exe.config"), mConfig)
        ' On Windows the two spellings are one file.
        Process.Start("ln", "-s JalvitroAddin.exe.config " & Path.Combine(mFolder, "JALVITROAddin.exe.config")).WaitForExit()
        Dim mCurrent As String = Environment.CurrentDirectory
        ' The current folder is switched for the reads and restored in Finally, so other tests
        ' keep theirs.
        Environment.CurrentDirectory = mFolder
        Try
            Assert.Equal("red", ClassConfiguration.ReadUserSetting("Color"))
            Assert.Equal("db1", ClassConfiguration.ReadApplicationSetting("Server"))
            ' Writing returns True only for a setting that already exists, and the new value reads
            ' back.
            Assert.True(ClassConfiguration.WriteApplicationSetting("Server", "db2"))
            Assert.False(ClassConfiguration.WriteApplicationSetting("Missing", "x"))
            Assert.Equal("db2", ClassConfiguration.ReadApplicationSetting("Server"))
        Finally
            Environment.CurrentDirectory = mCurrent
            Directory.Delete(mFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub ProgramSettingsAreReadAndWrittenBesideTheProgram()
        Dim mFolder As String = CopyOfFolder()
        ' The program prints its settings, then three write results, then the settings again.
        Assert.Equal({"red,db1", "True,True,False", "blue,db2"}, RunEntry(mFolder, "config"))
        Directory.Delete(mFolder, True)
    End Sub

    <Fact>
    Public Sub LocalStringsComeFromTheProgramsResourcesWithParameters()
        Assert.Equal({"Hello Ann, today is Monday."}, RunEntry(Folder, "resource Ann Monday"))
    End Sub

    <Fact>
    Public Sub MacAddressIsListedAndCheckedAgainstThisMachine()
        ' This is the machine's first address that is not all zeros, read from Linux sysfs and
        ' written upper case with dashes.
        Dim mMac As String = Directory.GetDirectories("/sys/class/net").Select(Function(d) File.ReadAllText(Path.Combine(d, "address")).Trim.ToUpper.Replace(":", "-")).First(Function(a) a.Trim("0"c, "-"c) <> "")
        Dim mLines As String() = RunEntry(Folder, "mac " & mMac & " 00-11-22-33-44-55 """"")
        Assert.Contains(" " & mMac & ";", mLines(0))
        ' Only this machine's address passes the three checks. A foreign address and an empty
        ' argument fail them all.
        Assert.Equal({"True,True,True", "False,False,False", "False,False,False"}, mLines.Skip(1))
    End Sub
End Class
