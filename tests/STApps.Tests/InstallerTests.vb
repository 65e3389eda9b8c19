''' <summary>
''' Checks frmInstaller's start-up and validation without the download server: answering the restore
''' prompt, the default field values, restoring from an existing Settings.ini, refusing blank
''' required fields, and the tag helpers that read the settings text. Each FormDriver gives its test
''' a fresh temporary current folder, so files written by one test never reach another.
''' </summary>
Public Class InstallerTests

    <Fact>
    Sub StartAsksToRestoreAndKeepsDefaultsOnNo()
        ' A single No answers the restore prompt, so the form keeps its built-in defaults.
        Using drv As New FormDriver(DialogResult.No)
            drv.Form.Show()
            Assert.Equal({"Restore current settings"}, drv.Captions)
            Assert.Equal("TaldabexNet Apps Standalone Installer", drv.Form.Text)
            Assert.Equal("A:mt01.zennovel.example,B:mt01.zennovel.example", drv.Ctl("txtServerAddress").Text)
            Assert.Equal("A:8501,B:8501", drv.Ctl("txtServerPort").Text)
            Assert.Equal("https://www.zennovel.example/res/", drv.Ctl("txtResUrl").Text)
            Assert.Equal("https://www.zennovel.example/stw/", drv.Ctl("txtWebUrl").Text)
            Assert.Equal("", drv.Ctl("txtFeatures").Text)
        End Using
    End Sub

    <Fact>
    Sub StartRestoresSettingsIniOnYes()
        Using drv As New FormDriver(DialogResult.Yes)
            Directory.CreateDirectory(FormDriver.InstallDir)
            ' Settings.ini is written before Show, because the restore happens when the form is
            ' shown.
            File.WriteAllText(Path.Combine(FormDriver.InstallDir, "Settings.ini"), "<Settings><STServer>srv</STServer><STPort>1</STPort>" &
                "<HTTPResLocation>res</HTTPResLocation><HTTPWebLocation>web</HTTPWebLocation><Features>f</Features></Settings>")
            drv.Form.Show()
            Assert.Equal({"srv", "1", "res", "web", "f"},
                         {"txtServerAddress", "txtServerPort", "txtResUrl", "txtWebUrl", "txtFeatures"}.Select(Function(strName) drv.Ctl(strName).Text))
        End Using
    End Sub

    <Fact>
    Sub InstallRefusesEachEmptyRequiredField()
        ' Each case pairs a required field with the status text expected when it is blank.
        For Each strCase As String() In {({"txtServerAddress", "No Server Address specified"}), ({"txtServerPort", "No Server Port specified"}),
                          ({"txtResUrl", "No Res URL specified"}), ({"txtWebUrl", "No Web URL specified"})}
            Using drv As New FormDriver(DialogResult.No, DialogResult.OK)
                drv.Form.Show()
                ' Two spaces must count as empty, so the check trims or ignores whitespace.
                drv.Ctl(strCase(0)).Text = "  "
                drv.Click("btnInstall")
                ' Two captions are expected: the restore prompt, then the error box answered with
                ' OK.
                Assert.Equal(2, drv.Captions.Count)
                Assert.Contains(strCase(1), drv.Ctl("lblStatus").Text)
                ' A refused install writes no Settings.ini anywhere under the temporary folder.
                Assert.Empty(Directory.GetFiles(".", "*Settings.ini", SearchOption.AllDirectories))
                Assert.True(drv.Ctl("btnInstall").Enabled)
            End Using
        Next
    End Sub

    <Fact>
    Sub GetItemGetNthItemAndGetOccurrences()
        Using drv As New FormDriver()
            Dim frm As frmInstaller = drv.Form
            Dim strXml As String = "<Settings><STPort>8501</STPort><apps><App>A.dll</App><app>B.dll</app></apps><Box><Box>in</Box></Box></Settings>"
            Assert.Equal("none", frm.GetItem(strXml, "Missing", "none"))
            ' Tag names match regardless of case: "stport" finds STPort.
            Assert.Equal("8501", frm.GetItem(strXml, "stport"))
            Assert.Equal("<App>A.dll</App><app>B.dll</app>", frm.GetItem(strXml, "Apps"))
            ' A nested tag of the same name does not end the match early, so the outer Box returns
            ' its whole inner Box.
            Assert.Equal("<Box>in</Box>", frm.GetItem(strXml, "Box"))
            ' The fourth argument is a start index. Starting at the lowercase app tag skips A.dll.
            Assert.Equal("B.dll", frm.GetItem(strXml, "App", , strXml.IndexOf("<app>")))
            ' The count is 1-based, so 2 returns the second App element, B.dll.
            Assert.Equal("B.dll", frm.GetNthItem(strXml, "APP", 2))
            Assert.Equal("none", frm.GetNthItem(strXml, "App", 3, "none"))
            Assert.Equal(1, frm.GetOccurrences(strXml, "<App>"))
            ' By default the count is case-sensitive and finds only one match. Passing False also
            ' counts the lowercase tag, giving 2.
            Assert.Equal(2, frm.GetOccurrences(strXml, "<App>", False))
        End Using
    End Sub

End Class
