''' <summary>
''' Exercises the installer's download path against one DownloadServer, which the xUnit class
''' fixture shares across every test in this class and ends after the last one. Each test drives
''' frmInstaller through its own FormDriver, so it starts in a fresh temporary current folder with
''' its own message box answers queued in order. The first test checks a full install: the settings
''' file, the protocol handler in the registry, the downloaded files and the desktop shortcut. The
''' others check how existing files get replaced and how an app the server lacks is reported.
''' </summary>
Public Class DownloadTests
    Implements IClassFixture(Of DownloadServer)

    Private ReadOnly server As DownloadServer

    Sub New(server As DownloadServer)
        Me.server = server
    End Sub

    ''' <summary>
    ''' When InstallDir is relative (under Mono), this path resolves against the temporary folder of
    ''' the current FormDriver.
    ''' </summary>
    Private Shared Function Installed(strName As String) As String
        Return Path.Combine(FormDriver.InstallDir, strName)
    End Function

    <Fact>
    Sub InstallWritesSettingsRegistersDownloadsAndMakesShortcut()
        ' The answers are No to the restore prompt, then OK to the success box, matching the
        ' captions asserted below.
        Using drv As New FormDriver(DialogResult.No, DialogResult.OK)
            ' Removes any earlier handler so the registry check sees only what this install
            ' writes. False means no error if the key is absent.
            Registry.ClassesRoot.DeleteSubKeyTree("stapps", False)
            drv.Form.Show()
            CType(drv.Ctl("chkTLS12"), CheckBox).Checked = True
            drv.Ctl("txtFeatures").Text = "F1"
            drv.Click("btnInstall")

            Assert.Equal({"Restore current settings", "Installation Successful"}, drv.Captions)
            Assert.True(drv.Form.IsDisposed)
            Dim strSettings As String = File.ReadAllText(Installed("Settings.ini"))
            For Each strPart As String In {"<STServer>A:mt01.zennovel.example,B:mt01.zennovel.example</STServer>", "<STPort>A:8501,B:8501</STPort>",
                                 "<HTTPResLocation>https://www.zennovel.example/res/</HTTPResLocation>",
                                 "<HTTPWebLocation>https://www.zennovel.example/stw/</HTTPWebLocation>", "<Features>F1</Features>",
                                 "<DownloadLocation>" & server.Url & "STN/Apps/</DownloadLocation>"}
                Assert.Contains(strPart, strSettings)
            Next
            Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey("stapps\shell\open\command")
                ' The command key's default value must be the quoted exe path followed by a quoted
                ' %1.
                Assert.Equal("""" & Installed("STApps.exe") & """ ""%1""", key.GetValue(""))
            End Using
            ' Counts every served file at any depth (exactly 20). Each one is then looked up by
            ' bare name in the install folder, so names must be unique across subfolders.
            Dim strServed As String() = Directory.GetFiles(server.Folder, "*.*", SearchOption.AllDirectories)
            Assert.Equal(20, strServed.Length)
            For Each strFile As String In strServed
                Assert.Equal(File.ReadAllBytes(strFile), File.ReadAllBytes(Installed(Path.GetFileName(strFile))))
            Next
            Dim strShortcut As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory), "TaldabexNet Apps.url")
            Assert.Contains("URL=file:///" & Installed("STApps.exe"), File.ReadAllText(strShortcut))
        End Using
    End Sub

    <Fact>
    Sub InstallOverAnInstallKeepsOldVersionsAndSkipsTodays()
        Using drv As New FormDriver(DialogResult.No, DialogResult.OK)
            ' The folder is filled before Show, so the install finds existing files to back up or
            ' keep.
            Directory.CreateDirectory(FormDriver.InstallDir)
            File.WriteAllText(Installed("STApps.exe"), "old exe")
            File.WriteAllText(Installed("STMain.dll"), "written today")
            File.WriteAllText(Installed("STOps.dll"), "written days ago")
            ' Dated three days back, so the installer treats STOps.dll as not written today and
            ' renames it to a backup before downloading.
            File.SetLastWriteTime(Installed("STOps.dll"), Date.Now.AddDays(-3))
            File.WriteAllText(Installed("STOps_Old_201901010000.dll"), "older than 7 days")
            ' This ten-day-old backup must disappear: the check below expects exactly one
            ' STOps_Old_ file, the new backup.
            File.SetLastWriteTime(Installed("STOps_Old_201901010000.dll"), Date.Now.AddDays(-10))
            drv.Form.Show()
            drv.Click("btnInstall")

            Dim strOldExe As String = Directory.GetFiles(FormDriver.InstallDir, "STApps_OLD_*").Single()
            ' The backup name ends in twelve digits before the extension, like the seeded
            ' STOps_Old_201901010000.dll.
            Assert.Matches("STApps_OLD_\d{12}\.exe$", strOldExe)
            Assert.Equal("old exe", File.ReadAllText(strOldExe))
            ' STMain.dll was written today, so it is skipped and keeps its content.
            Assert.Equal("written today", File.ReadAllText(Installed("STMain.dll")))
            Dim strOldApp As String = Directory.GetFiles(FormDriver.InstallDir, "STOps_Old_*").Single()
            Assert.Matches("STOps_Old_\d{12}\.dll$", strOldApp)
            Assert.Equal("written days ago", File.ReadAllText(strOldApp))
            Assert.Equal(File.ReadAllText(Path.Combine(server.Folder, "STN", "Apps", "STOps.dll")), File.ReadAllText(Installed("STOps.dll")))
        End Using
    End Sub

    <Fact>
    Sub DownloadAppOfAnAppTheServerLacksSaysSoAndThrows()
        ' No answers are queued because DownloadApp is called directly without showing the form.
        Using drv As New FormDriver()
            Directory.CreateDirectory(FormDriver.InstallDir)
            ' A minimal Settings.ini that only points DownloadLocation at the test server.
            File.WriteAllText(Installed("Settings.ini"), "<Settings><DownloadLocation>" & server.Url & "STN/Apps/</DownloadLocation></Settings>")
            Assert.ThrowsAny(Of Exception)(Sub() drv.Form.DownloadApp("Missing.dll"))
            Assert.StartsWith("Could not download app Missing.dll", drv.Ctl("lblStatus").Text)
            ' A failed download must leave no file behind.
            Assert.False(File.Exists(Installed("Missing.dll")))
        End Using
    End Sub

End Class
