Imports Microsoft.Win32
Imports System.Net
Imports System.IO
Imports System.Globalization

Public Class frmInstaller

    ''' <summary>
    ''' Captured once when the form is created, so every DLL backup made in one run gets the same
    ''' _Old_ timestamp. The two exe backups use Date.Now instead.
    ''' </summary>
    Dim datStart As Date = Date.Now
    ''' <summary>
    ''' The trailing separator lets every later path be built by appending a bare file name, as in
    ''' strSTAppsDirectory &amp; "Settings.ini".
    ''' </summary>
    Dim strSTAppsDirectory As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "TaldabexNet", "STApps") & Path.DirectorySeparatorChar
    ''' <summary>
    ''' An STAPPS_DOWNLOAD_SERVER environment variable overrides the built-in base address. The
    ''' value is joined directly to relative paths such as "stn/STApps.exe", so it must end with a
    ''' slash.
    ''' </summary>
    Dim strDownloadServer As String = If(Environment.GetEnvironmentVariable("STAPPS_DOWNLOAD_SERVER"), "https://download.taldabex.example/download/")
    ''' <summary>
    ''' Cached text of Settings.ini, where an empty string means not loaded yet. GetSetting fills it
    ''' on demand, and btnInstall_Click replaces it with the newly built settings, so later
    ''' GetSetting calls in DownloadApps and DownloadApp read the new values without rereading the
    ''' file.
    ''' </summary>
    Dim strSettings As String = ""

    Private Sub frmInstaller_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Yes copies values from the existing Settings.ini into the fields. If the file is
        ' missing, each GetSetting returns "" and the fields are blanked. No keeps the values the
        ' form already holds.
        If MessageBox.Show("Do you want to use current settings, or overwrite them with defaults? " & vbNewLine _
                           & "Press ""Yes"" to use your current settings, or ""No"" to use default settings.", "Restore current settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            txtResUrl.Text = GetSetting("HTTPResLocation")
            txtWebUrl.Text = GetSetting("HTTPWebLocation")
            txtServerAddress.Text = GetSetting("STServer")
            txtServerPort.Text = GetSetting("STPort")
            txtFeatures.Text = GetSetting("Features")
        End If
    End Sub

    ''' <summary>
    ''' The install runs in a fixed order: validate input, create the folder, write settings,
    ''' register the protocol, download the exe and the installer, download the apps, create the
    ''' shortcut. Settings must be written first because DownloadApps reads the Apps list and
    ''' DownloadLocation from them. Any exception stops the remaining steps.
    ''' </summary>
    Private Sub btnInstall_Click(sender As Object, e As EventArgs) Handles btnInstall.Click

        Try

            ' SetStatus and GetFile call Application.DoEvents, which processes queued clicks.
            ' Disabling the button keeps a second install from starting while the first is still
            ' running.
            btnInstall.Enabled = False
            prg.Style = ProgressBarStyle.Marquee
            'Read settings from user entries
            Dim strResUrl As String = txtResUrl.Text.Trim()
            Dim strWebUrl As String = txtWebUrl.Text.Trim()
            Dim strServerAddress As String = txtServerAddress.Text.Trim()
            Dim strServerPort As String = txtServerPort.Text.Trim()
            Dim strFeatures As String = txtFeatures.Text.Trim()

            ' Features is the only field that is not required, so an empty Features element is
            ' written when it is blank.
            If strResUrl = "" Then
                Throw New Exception("No Res URL specified - Please fill in your Res URL and try again.")
            End If

            If strWebUrl = "" Then
                Throw New Exception("No Web URL specified - Please fill in your Web URL and try again.")
            End If

            If strServerAddress = "" Then
                Throw New Exception("No Server Address specified - Please fill in your Server Address and try again.")
            End If

            If strServerPort = "" Then
                Throw New Exception("No Server Port specified - Please fill in your Server Port and try again.")
            End If

            'Build the settings file - rebuild from scratch because when running the installer on an existing installation, the existing settings will be present.
            Dim strSettingsTemplate As String = "<Settings>
  <STServer>[STSERVERADDRESS]</STServer>
  <STPort>[STSERVERPORT]</STPort>
            
  <UseHTTP>Y</UseHTTP>
            
  <HTTPResLocation>[RESURL]</HTTPResLocation>
  <HTTPWebLocation>[WEBURL]</HTTPWebLocation>
            
  <Features>[FEATURES]</Features>
            
  <DownloadLocation>[DOWNLOADSERVER]STN/Apps/</DownloadLocation>
  <Apps>
		<App>STMain.dll</App>
		<App>STOps.dll</App>
		<App>STProduct.dll</App>
		<App>STMark.dll</App>
		<App>STAcct.dll</App>
		<App>STProdAir.dll</App>
		<App>STCGDS.dll</App>
		<App>STReports.dll</App>
		<App>STSec.dll</App>
		<App>frmImageControl.dll</App>
		<App>Interop.VBIDE.dll</App>
		<App>Microsoft.mshtml.dll</App>
		<App>Microsoft.ReportingServices.ProcessingObjectModel.dll</App>
		<App>Microsoft.ReportViewer.Common.dll</App>
		<App>Microsoft.ReportViewer.WinForms.dll</App>
		<App>NetSpell.SpellChecker.dll</App>
		<App>STComponents.dll</App>
		<App>STHTMLEditor.dll</App>
  </Apps>
</Settings>"

            'Install/update
            'Create/update configuration file
            SetStatus("Creating Installation Directory...")
            ' CreateDirectory also creates any missing parent folders, so the whole path under
            ' Program Files appears in one call.
            If Not Directory.Exists(strSTAppsDirectory) Then
                Directory.CreateDirectory(strSTAppsDirectory)
            End If

            SetStatus("Saving Settings...")
            ' The cache is cleared and then replaced, so values loaded at form start never mix
            ' with the new settings.
            strSettings = ""
            Dim strNewSettings As String = strSettingsTemplate
            strNewSettings = strNewSettings.Replace("[STSERVERADDRESS]", strServerAddress)
            strNewSettings = strNewSettings.Replace("[STSERVERPORT]", strServerPort)
            strNewSettings = strNewSettings.Replace("[RESURL]", strResUrl)
            strNewSettings = strNewSettings.Replace("[WEBURL]", strWebUrl)
            strNewSettings = strNewSettings.Replace("[FEATURES]", strFeatures)
            ' The server base also fills the DownloadLocation element, so DLLs come from
            ' <server>STN/Apps/.
            strNewSettings = strNewSettings.Replace("[DOWNLOADSERVER]", strDownloadServer)
            strSettings = strNewSettings
            ' WriteAllText replaces the whole file, so any keys outside the template are dropped.
            System.IO.File.WriteAllText(strSTAppsDirectory & "Settings.ini", strSettings)

            'Register custom protocol
            SetStatus("Registering Custom Protocol...")
            ' Registering the protocol depends only on the install path, so it can come before any
            ' download.
            RegisterProtocol()

            'Download standalone exe
            SetStatus("Downloading Executable...")
            Dim strUrl As String = strDownloadServer & "stn/STApps.exe"
            ' The whole file is downloaded into memory before the disk is touched, so a failed
            ' download leaves the installed exe as it was.
            Dim binNewFile As Byte() = GetFile(strUrl, chkTLS12.Checked)
            ' The backup name carries the current minute, giving STApps_OLD_yyyyMMddHHmm.exe. If a
            ' backup with that name already exists, from a rerun in the same minute, nothing is
            ' moved and WriteAllBytes below overwrites the current exe.
            If File.Exists(strSTAppsDirectory & "STApps.exe") AndAlso Not File.Exists(strSTAppsDirectory & "STApps_OLD_" & Date.Now.ToString("yyyyMMddHHmm") & ".exe") Then
                File.Move(strSTAppsDirectory & "STApps.exe", strSTAppsDirectory & "STApps_OLD_" & Date.Now.ToString("yyyyMMddHHmm") & ".exe")
            End If
            File.WriteAllBytes(strSTAppsDirectory & "STApps.exe", binNewFile)

            'Load the latest copy of the installer
            SetStatus("Downloading Installer/Updater...")
            strUrl = strDownloadServer & "stn/STAppsStandaloneInstaller.exe"
            ' The installer itself is refreshed with the same download, back-up and write pattern
            ' as STApps.exe.
            binNewFile = GetFile(strUrl, chkTLS12.Checked)
            If File.Exists(strSTAppsDirectory & "STAppsStandaloneInstaller.exe") AndAlso Not File.Exists(strSTAppsDirectory & "STAppsStandaloneInstaller_OLD_" & Date.Now.ToString("yyyyMMddHHmm") & ".exe") Then
                File.Move(strSTAppsDirectory & "STAppsStandaloneInstaller.exe", strSTAppsDirectory & "STAppsStandaloneInstaller_OLD_" & Date.Now.ToString("yyyyMMddHHmm") & ".exe")
            End If
            File.WriteAllBytes(strSTAppsDirectory & "STAppsStandaloneInstaller.exe", binNewFile)

            'Download apps
            SetStatus("Downloading Apps...")
            ' DownloadApps reads the Apps list from the just-built strSettings, not from what was
            ' on disk before.
            DownloadApps()

            'Then create the desktop shortcut
            SetStatus("Creating Desktop Shortcut...")
            CreateDesktopShortcut()

            MessageBox.Show("STApps installed successfully!" & vbNewLine & vbNewLine & "To run TaldabexNet, please run the shortcut ""TaldabexNet Apps"" on your desktop", "Installation Successful", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' The form closes only on success. On failure it stays open with the error text in the
            ' status label.
            Me.Close()

        Catch ex As Exception
            MessageBox.Show("Error installing TaldabexNet Standalone: " & vbNewLine & ex.ToString)
            SetStatus(ex.ToString)
            ' The progress bar is reset here, but the Finally block runs after this and sets it to
            ' continuous at 100 on both paths.
            prg.Style = ProgressBarStyle.Continuous
            prg.Maximum = 100
            prg.Value = 0
        Finally
            btnInstall.Enabled = True
            prg.Style = ProgressBarStyle.Continuous
            prg.Maximum = 100
            prg.Value = 100
        End Try
    End Sub

    ''' <summary>
    ''' Walks the Apps setting one "&lt;App&gt;" at a time. intIndex is the offset of the current
    ''' opening tag and is passed to GetItem as its start, so GetItem returns that entry's file
    ''' name. A file whose last write was today is skipped. A missing file, or one written before
    ''' midnight today, is downloaded. Any DownloadApp failure is rethrown and ends the loop.
    ''' </summary>
    Private Sub DownloadApps()
        Dim strApps As String = GetSetting("Apps")
        Dim intIndex As Integer = strApps.IndexOf("<App>")
        Do While intIndex > -1
            'check if the file exists. If it does exist, check the last modified date. If it is today, skip update
            If File.Exists(strSTAppsDirectory & GetItem(strApps, "App", , intIndex)) Then
                Dim objFileInfo As New FileInfo(strSTAppsDirectory & GetItem(strApps, "App", "", intIndex))
                ' Date.Today is midnight of the current day, so a file written yesterday at 23:00
                ' is older and gets downloaded again.
                If objFileInfo.LastWriteTime < Date.Today Then
                    DownloadApp(GetItem(strApps, "App", , intIndex))
                Else
                    SetStatus("App " & GetItem(strApps, "App", "", intIndex) & " is already up to date")
                End If
            Else
                DownloadApp(GetItem(strApps, "App", , intIndex))
            End If
            ' Skipping the five characters of "<App>" makes the next search find the following
            ' entry. IndexOf returns -1 after the last one, which ends the loop.
            intIndex = strApps.IndexOf("<App>", intIndex + 5)
        Loop
    End Sub

    Sub RegisterProtocol()
        ' Creates or opens a "stapps" key under HKEY_CLASSES_ROOT. The empty "URL Protocol" value
        ' marks it as a URL scheme, and the unnamed value holds its display name.
        Dim key As RegistryKey = My.Computer.Registry.ClassesRoot.CreateSubKey("stapps")
        key.SetValue("URL Protocol", "")
        key.SetValue("", "URL: TaldabexNet Protocol")
        Dim skey As RegistryKey = key.CreateSubKey("shell\open\command")
        ' The exe path is quoted because Program Files contains a space. The quoted "%1" passes
        ' the whole launched URL to STApps.exe as one argument.
        skey.SetValue("", """" & strSTAppsDirectory & "STApps.exe" & """ ""%1""")
        skey.Close()
        key.Close()
    End Sub

    Sub CreateDesktopShortcut()
        Dim strShortcutTarget As String = ""
        ' CommonDesktopDirectory is the desktop shared by all users, so the shortcut appears for
        ' every account on the machine.
        Dim strDesktop As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory)
        strShortcutTarget = "[InternetShortcut]" & vbNewLine
        strShortcutTarget = strShortcutTarget & "URL=file:///" & strSTAppsDirectory & "STApps.exe" & vbNewLine
        File.WriteAllText(Path.Combine(strDesktop, "TaldabexNet Apps.url"), strShortcutTarget)
    End Sub

    Sub SetStatus(strMessage As String)
        lblStatus.Text = strMessage
        ' DoEvents lets the label repaint while the long, synchronous install holds the UI thread.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Downloads the whole response body with a GET and returns it as a byte array. Any failure is
    ''' rethrown wrapped with the URL. blnTLS12 changes the process-wide ServicePointManager
    ''' setting, so it affects every later request. False leaves the current setting alone.
    ''' </summary>
    Shared Function GetFile(ByVal strUrl As String, Optional blnTLS12 As Boolean = True) As Byte()

        Dim objRequest As HttpWebRequest = CType(System.Net.WebRequest.Create(strUrl), HttpWebRequest)
        objRequest.Method = "GET"
        Dim intByteCount As Integer = 0
        Dim objResponse As WebResponse = Nothing
        Dim objResponseStream As Stream = Nothing
        Dim objMemoryStream As MemoryStream = Nothing
        Try
            If blnTLS12 Then ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            objResponse = objRequest.GetResponse()

            If Not objResponse Is Nothing Then
                objResponseStream = objResponse.GetResponseStream()
                objMemoryStream = New System.IO.MemoryStream()
                ' In VB the bound 1024 gives 1025 elements. Only the first 1024 are filled per
                ' Read.
                Dim binBuffer(1024) As Byte
                Dim intNumBytesReceived As Integer = objResponseStream.Read(binBuffer, 0, 1024)

                ' Read returns 0 only at the end of the stream, so the loop copies every chunk.
                ' The memory stream grows to the full file size.
                Do While intNumBytesReceived > 0
                    Application.DoEvents()
                    objMemoryStream.Write(binBuffer, 0, intNumBytesReceived)
                    intByteCount += intNumBytesReceived
                    intNumBytesReceived = objResponseStream.Read(binBuffer, 0, 1024)
                Loop
                ' ToArray copies the data out before the Finally block closes the streams, so the
                ' returned array is still valid.
                Return objMemoryStream.ToArray()
            Else
                Throw New Exception("Could not get response")
            End If
        Catch ex As Exception
            Throw New Exception("UpdateSTApps.GetFile(" & strUrl & ") Failed: " & vbNewLine & ex.ToString)
        Finally
            If Not objMemoryStream Is Nothing Then
                objMemoryStream.Close()
                objMemoryStream.Dispose()
            End If
            If Not objResponseStream Is Nothing Then
                objResponseStream.Close()
                objResponseStream.Dispose()
            End If
            If Not objResponse Is Nothing Then
                objResponse.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Downloads one module into the app folder. The order is fetch to memory, prune old copies,
    ''' rename the current file to an _Old_ backup, then write the new bytes. If the download fails,
    ''' nothing on disk changes. Errors are shown in the status label and rethrown so the whole
    ''' install stops.
    ''' </summary>
    Sub DownloadApp(strApp As String)
        Dim strUrl As String = ""
        Try
            ' The URL is the DownloadLocation setting, a backslash, then the file name, as in
            ' <server>STN/Apps/\STMain.dll.
            strUrl = GetSetting("DownloadLocation") & "\" & strApp
            SetStatus("Downloading Module """ & strApp & """ from " & strUrl)

            Dim binNewFile As Byte() = GetFile(strUrl, chkTLS12.Checked)

            'delete old versions
            DeleteOldVersions(strApp)

            'if a current version exists rename to _old
            If File.Exists(strSTAppsDirectory & strApp) Then
                ' STMain.dll becomes STMain_Old_yyyyMMddHHmm.dll, using the run's start time held
                ' in datStart.
                SetStatus("    Renaming " & strApp & " to " & strApp.Replace(".dll", "_Old_" & datStart.ToString("yyyyMMddHHmm") & ".dll"))
                ' If that backup name is already taken, the current file stays where it is and is
                ' overwritten by WriteAllBytes below.
                If Not File.Exists(strSTAppsDirectory & strApp.Replace(".dll", "_Old_" & datStart.ToString("yyyyMMddHHmm") & ".dll")) Then
                    File.Move(strSTAppsDirectory & strApp, strSTAppsDirectory & strApp.Replace(".dll", "_Old_" & datStart.ToString("yyyyMMddHHmm") & ".dll"))
                End If
            End If

            'save the new version from stweb
            If Not Directory.Exists(strSTAppsDirectory) Then
                Directory.CreateDirectory(strSTAppsDirectory)
            End If
            Application.DoEvents()

            SetStatus("      Saving to " & strSTAppsDirectory & strApp)
            File.WriteAllBytes(strSTAppsDirectory & strApp, binNewFile)

        Catch ex As Exception
            SetStatus("Could not download app " & strApp & " from " & strUrl & ": " & vbNewLine & ex.ToString)
            Throw
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Deletes any file in the app folder that matches the module name with anything before ".dll"
    ''' and was last written more than seven days ago. Errors are rethrown with only the inner
    ''' message.
    ''' </summary>
    Sub DeleteOldVersions(strApp As String)
        Try

            SetStatus("    Deleting old versions of " & strApp)
            Application.DoEvents()

            Dim objDirInfo As New DirectoryInfo(strSTAppsDirectory)
            Dim objFilesInfo As FileInfo() = objDirInfo.GetFiles()
            Dim objFileInfo As FileInfo

            For intFile As Integer = objFilesInfo.Length - 1 To 0 Step -1
                Application.DoEvents()
                objFileInfo = objFilesInfo(intFile)
                ' STMain.dll becomes the pattern STMain*.dll, which matches the current file and
                ' its _Old_ backups alike. So a current copy older than seven days is deleted
                ' here, and DownloadApp then finds nothing to rename.
                If objFileInfo.Name Like strApp.Replace(".dll", "*.dll") Then
                    ' Both sides are converted to UTC file times, so the seven-day cutoff is not
                    ' affected by time zones.
                    If objFileInfo.LastWriteTimeUtc.ToFileTimeUtc < Date.Now.AddDays(-7).ToFileTimeUtc Then
                        SetStatus("        Deleting old version of " & strApp & ": " & objFileInfo.Name)
                        File.Delete(objFileInfo.FullName)
                    End If
                End If
            Next

        Catch ex As Exception
            Throw New Exception("UpdateSTApps.DeleteOldVersions(" & strApp & ") Failed: " & vbNewLine & ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed text of the first &lt;strKey&gt; element in the cached settings. If
    ''' Settings.ini does not exist, the cache stays empty, "" is returned, and the file is checked
    ''' again on the next call.
    ''' </summary>
    Public Function GetSetting(strKey As String) As String
        Dim strReturn As String = ""
        Try
            If strSettings = "" Then
                If File.Exists(strSTAppsDirectory & "Settings.ini") Then
                    strSettings = File.ReadAllText(strSTAppsDirectory & "Settings.ini")
                End If
            End If
            strReturn = GetItem(strSettings, strKey)
            Return strReturn.Trim
        Catch ex As Exception
            Throw New Exception("STApps.GetSetting(" & strKey & ") Failed: " & vbNewLine & ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns the text between the first &lt;strTag&gt; found at or after intStart and its
    ''' matching closing tag, using a case-insensitive search in the current culture. If the element
    ''' is absent or empty, strDefault is returned. With blnCheckSpace set, which is forced for
    ''' REQUEST, an opening tag with attributes such as "&lt;tag " is accepted and the content
    ''' starts after its "&gt;".
    ''' </summary>
    Public Function GetItem(ByRef strIn As String, ByRef strTag As String, Optional ByRef strDefault As String = "", Optional ByVal intStart As Integer = 0, Optional ByRef blnCheckSpace As Boolean = False) As String
        Dim intIndex As Integer
        Dim intEndIndex As Integer
        Dim strReturn As String

        If strTag.ToUpper = "REQUEST" Then blnCheckSpace = True
        If intStart < 0 Then intStart = 0

        ' A missing tag gives -1, so intIndex becomes strTag.Length + 1. For "App" that is 4, and
        ' the next line treats 4 as not found. A match at 10 gives 15, the first character after
        ' "<App>".
        intIndex = CultureInfo.CurrentCulture.CompareInfo.IndexOf(strIn, "<" & strTag & ">", intStart, CompareOptions.IgnoreCase) + strTag.Length + 2
        If Not intIndex > strTag.Length + 1 Then
            If blnCheckSpace Then
                intIndex = CultureInfo.CurrentCulture.CompareInfo.IndexOf(strIn, "<" & strTag & " ", intStart, CompareOptions.IgnoreCase)
                If Not intIndex > intStart Then
                    Return strDefault
                Else
                    intIndex = strIn.IndexOf(">", intIndex) + 1
                End If
            Else
                Return strDefault
            End If
        End If
        intEndIndex = CultureInfo.CurrentCulture.CompareInfo.IndexOf(strIn, "</" & strTag & ">", intIndex, CompareOptions.IgnoreCase)
        If intEndIndex > intIndex Then
            strReturn = strIn.Substring(intIndex, intEndIndex - intIndex)
            If strReturn = "" Then
                Return strDefault
            Else
                ' Handles nested elements of the same name. For "<A>x<A>y</A>z</A>" the first
                ' capture is "x<A>y", with one opening tag and no closing tag. It is extended to
                ' the next "</A>", giving "x<A>y</A>z", which is balanced.
                Do While GetOccurrences(strReturn, "<" & strTag & ">") > GetOccurrences(strReturn, "</" & strTag & ">")
                    intEndIndex = CultureInfo.CurrentCulture.CompareInfo.IndexOf(strIn, "</" & strTag & ">", intEndIndex + strTag.Length, CompareOptions.IgnoreCase)
                    If Not intIndex < intEndIndex Then
                        Return strDefault
                    Else
                        strReturn = strIn.Substring(intIndex, intEndIndex - intIndex)
                    End If
                Loop
                Return strReturn
            End If
        Else
            Return strDefault
        End If
    End Function

    ''' <summary>
    ''' Counts non-overlapping matches from the length lost when they are removed. For "abab" and
    ''' "ab", removal leaves "", so (4 - 0) / 2 = 2. Empty input on either side returns 0.
    ''' </summary>
    Public Function GetOccurrences(ByVal strSearch As String,
                                       ByVal strSought As String,
                                       Optional ByVal blnCaseSensitive As Boolean = True) _
          As Integer
        Try
            If strSearch = "" OrElse strSought = "" Then Return 0
            If blnCaseSensitive Then
                Return CInt((strSearch.Length - strSearch.Replace(strSought, "").Length) / strSought.Length)
            Else
                Dim strTemp As String
                ' VB's Replace with CompareMethod.Text removes matches regardless of case, which
                ' supports the case-insensitive count.
                strTemp = Replace(strSearch, strSought, "",
                  Compare:=CompareMethod.Text)
                Return CInt((strSearch.Length - strTemp.Length) / strSought.Length)
            End If

        Catch ex As Exception
            Throw New Exception("modUtils.GetOccurrences() Failed: " & vbNewLine &
                ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Scans character by character over upper-cased copies and counts only opening tags whose name
    ''' is followed by "&gt;" or a space. It returns the original-case text of the nth match up to
    ''' the next closing tag. n starts at 1, so n of zero or less never reaches zero and gives
    ''' strDefault.
    ''' </summary>
    Public Function GetNthItem(strIn As String, strTag As String, ByVal n As Integer, Optional ByVal strDefault As String = "") As String
        If (strIn Is Nothing OrElse strTag Is Nothing) Then
            Return strDefault
        End If


        Dim intIndex As Integer = 0
        Dim intTagIndex As Integer = 0
        Dim intLength As Integer = strIn.Length
        Dim intTagLength As Integer = strTag.Length
        Dim blnTagMatched As Boolean = False
        Dim intStart As Integer = 0
        Dim intEnd As Integer = 0
        Dim upperIn As String = strIn.ToUpper
        Dim upperTag As String = strTag.ToUpper
        While intIndex < intLength
            If blnTagMatched Then
                If intTagIndex = intTagLength Then
                    ' This check makes the tag name match exactly. For tag "App", "<APPS>" fails
                    ' here because "S" follows, so it is not counted.
                    If upperIn.Chars(intIndex) = ">" OrElse upperIn.Chars(intIndex) = " " Then
                        n = n - 1
                        If n = 0 Then
                            If upperIn.Chars(intIndex) = ">" Then
                                If upperIn.Chars(intIndex - 1) = "/" Then
                                    'this is an empty tag or has invalid spacing; return the default
                                    Return strDefault
                                End If
                                intStart = intIndex + 1
                            Else
                                ' A space followed by "/" marks a self-closing tag such as "<tag
                                ' />", which has no content to return.
                                If upperIn.Chars(intIndex + 1) = "/" Then
                                    'this is a closing tag or an empty tag; return the default
                                    Return strDefault
                                End If
                                intStart = upperIn.IndexOf(">", intIndex) + 1
                            End If
                            ' The closing tag is searched in the upper-cased copy, so the match
                            ' ignores case. The text itself is cut from strIn to keep its original
                            ' case.
                            intEnd = upperIn.IndexOf("</" & upperTag & ">", intStart)
                            If intEnd > intStart Then
                                Return strIn.Substring(intStart, intEnd - intStart)
                            Else
                                Return strDefault
                            End If
                        Else
                            blnTagMatched = False
                        End If
                    Else
                        blnTagMatched = False
                    End If
                ElseIf Not upperIn.Chars(intIndex) = upperTag.Chars(intTagIndex) Then
                    blnTagMatched = False
                Else
                    intTagIndex = intTagIndex + 1
                End If
            Else
                ' Only "<" not followed by "/" starts a candidate, so closing tags are never
                ' counted toward n.
                If upperIn.Chars(intIndex) = "<" AndAlso Not upperIn.Chars(intIndex + 1) = "/" Then
                    blnTagMatched = True
                    intTagIndex = 0
                End If
            End If
            intIndex = intIndex + 1
        End While

        Return strDefault
    End Function

End Class
