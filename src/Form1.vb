' Collects facts about the local Windows setup, shows them line by line in lstTest, and appends
' that list to a Shift_JIS text report beside the executable. GetEnvironmentInfo drives the run:
' it writes the report header, then calls the user, OS, database-engine, .NET, IME and FTP checks
' in that order, and each check adds its own separator block to the list. The FTP checks and the
' menu actions all go through FtpDownload and FtpUpload. Each transfer is tried in active mode
' first and is called again in passive mode when that fails, and the transferred file is echoed
' into the list through TypeFile. A command-line argument read at load swaps the menus to an
' FTP-only mode, in which the automatic check on first show is skipped.
Imports System.Runtime.InteropServices

Public Class Form1
    '------------------------------------------------------------------------------
    ' ftp関連の定数
    ' The server's address is the FtpUrl setting of the program's config file.
    Private url As String = System.Configuration.ConfigurationManager.AppSettings("FtpUrl")
    ''' <summary>
    ''' Account name and password given as a NetworkCredential to the requests built in both
    ''' FtpDownload and FtpUpload.
    ''' </summary>
    Private Const id As String = "FTP_USER"
    Private Const pw As String = "FTP_PASSWORD"
    ''' <summary>
    ''' Report file name, relative to the executable's folder: GetEnvironmentInfo writes it there,
    ''' Report uploads it, and mnDownload_Click replaces it with the server's copy.
    ''' </summary>
    Private Const ReportFile As String = "TestReport.txt"
    '------------------------------------------------------------------------------
    ' その他定数
    Private bline As String = New String("-"c, 60)
    ''' <summary>
    ''' Folder of the executable with a trailing backslash, so a bare file name can be appended; the
    ''' FTP test files are created, read and deleted here. bline (60 dashes) separates the list
    ''' blocks and also sets the width of the file banners in FtpDownload and FtpUpload.
    ''' </summary>
    Private strPath As String = My.Application.Info.DirectoryPath & "\"
    '------------------------------------------------------------------------------
    Public Const OSVERSIONINFOEX_SIZE As Short = 156
    Public Const OSVERSIONINFO_SIZE As Short = 148

    ''' <summary>
    ''' Values of dwPlatformId; GetOsVersion branches only on the value 1 (95/98/Me names) and the
    ''' value 2 (NT family).
    ''' </summary>
    Public Const VER_PLATFORM_WIN32s As Byte = 0
    Public Const VER_PLATFORM_WIN32_WINDOWS As Byte = 1
    Public Const VER_PLATFORM_WIN32_NT As Byte = 2

    ''' <summary>
    ''' Compared with wProductType; only the Windows 2000 branch uses it.
    ''' </summary>
    Public Const VER_NT_WORKSTATION As Byte = 1

    ''' <summary>
    ''' Bit flags tested against wSuiteMask with And: PERSONAL separates XP Home, and the others
    ''' choose the server edition names.
    ''' </summary>
    Public Const VER_SUITE_PERSONAL As Short = &H200S

    Public Const VER_SUITE_DATACENTER As Short = &H80
    Public Const VER_SUITE_ENTERPRISE As Short = &H2
    Public Const VER_SUITE_BLADE As Short = &H400


    ''' <summary>
    ''' Product type codes that GetProductInfo writes to its last argument; they are used only to
    ''' name Vista editions, and any other value, including 0, becomes Unknown Edition.
    ''' </summary>
    Public Const PRODUCT_BUSINESS As UInteger = &H6UI
    Public Const PRODUCT_ENTERPRISE As UInteger = &H4UI
    Public Const PRODUCT_HOME_BASIC As UInteger = &H2UI
    Public Const PRODUCT_HOME_PREMIUM As UInteger = &H3UI
    Public Const PRODUCT_ULTIMATE As UInteger = &H1UI
    Public Const PRODUCT_UNDEFINED As UInteger = &H0UI

    ''' <summary>
    ''' Sequential ANSI layout, so the marshaller passes the fields in declaration order with
    ''' szCSDVersion as a fixed 128-byte buffer, matching the ANSI entry point GetVersionExA
    ''' declared below, which fills the structure in place through ByRef.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> Public Structure OSVERSIONINFOEX
        Public dwOSVersionInfoSize As Integer
        Public dwMajorVersion As Integer
        Public dwMinorVersion As Integer
        Public dwBuildNumber As Integer
        Public dwPlatformId As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)> Public szCSDVersion As String
        Public wServicePackMajor As Short
        Public wServicePackMinor As Short
        Public wSuiteMask As Short

        Public wProductType As Byte
        Public wReserved As Byte
    End Structure

    ''' <summary>
    ''' Returns 0 on failure, which GetOsVersion uses to retry with the shorter size.
    ''' </summary>
    Public Declare Function GetVersionEx Lib "Kernel32.dll" Alias "GetVersionExA" (ByRef o As OSVERSIONINFOEX) As Integer

    ''' <summary>
    ''' Called only for major version 6, minor 0; its Boolean result decides whether an edition
    ''' suffix is added.
    ''' </summary>
    Public Declare Function GetProductInfo Lib "Kernel32.dll" (dwOSMajorVersion As Integer, dwOSMinorVersion As Integer, dwSpMajorVersion As Integer, dwSpMinorVersion As Integer, <Out> ByRef pdwReturnedProductType As UInteger) As Boolean

    '------------------------------------------------------------------------------
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    '------------------------------------------------------------------------------
    Private Sub GetOsVersion()
        Dim os As OperatingSystem
        Dim osvInfo As OSVERSIONINFOEX

        ' Environment.OSVersion is only printed as its ToString text; the friendly name below
        ' comes from the native GetVersionEx data.
        os = Environment.OSVersion


        osvInfo = New OSVERSIONINFOEX()
        ' The size field has to be set before the call so the API knows which layout it is
        ' filling.
        osvInfo.dwOSVersionInfoSize = OSVERSIONINFOEX_SIZE

        ' If the extended size is rejected, the call is repeated with the OSVERSIONINFO size. The
        ' second result is not checked, so if it also fails the fields stay zero, dwPlatformId 0
        ' matches no case below and the name stays 不明.
        If GetVersionEx(osvInfo) = 0 Then

            osvInfo.dwOSVersionInfoSize = OSVERSIONINFO_SIZE
            GetVersionEx(osvInfo)

        End If

        lstTest.Items.Add(bline)
        lstTest.Items.Add("■OS")
        ' Starts as the unknown label and is overwritten only by a matched platform and version
        ' pair; the bitness suffix is appended in every case.
        Dim winver As String = "不明"

        Select Case osvInfo.dwPlatformId
            Case VER_PLATFORM_WIN32_WINDOWS

                ' Under major 4, minor 0, 10 and 90 tell the three releases apart; other minors
                ' keep the unknown label.
                If osvInfo.dwMajorVersion = 4 Then

                    Select Case osvInfo.dwMinorVersion
                        Case 0
                            winver = "Windows 95"
                        Case 10
                            ' Second Edition is chosen only when szCSDVersion with spaces removed
                            ' is exactly A. For example, " A " gives Second Edition, while an
                            ' empty string or any other text gives Windows 98.
                            If osvInfo.szCSDVersion.Length <= 0 Or osvInfo.szCSDVersion.Replace(" ", "") <> "A" Then
                                winver = "Windows 98"
                            Else
                                winver = "Windows 98 Second Edition"
                            End If

                        Case 90 : winver = "Windows Me"

                    End Select


                End If

            Case VER_PLATFORM_WIN32_NT

                ' The NT family branches on the major and then the minor version; a pair not
                ' listed keeps the unknown label.
                Select Case osvInfo.dwMajorVersion

                    Case 6

                        Select Case osvInfo.dwMinorVersion
                            Case 3
                                winver = "Windows 8.1"
                            Case 2
                                winver = "Windows 8"
                            Case 1
                                winver = "Windows 7"
                            Case 0

                                ' Only Vista asks GetProductInfo for the edition, passing on the
                                ' service pack numbers from GetVersionEx.
                                winver = "Windows Vista"

                                Dim dwType As UInteger = 0

                                If GetProductInfo(osvInfo.dwMajorVersion, osvInfo.dwMinorVersion, osvInfo.wServicePackMajor, osvInfo.wServicePackMinor, dwType) Then

                                    ' Example: a returned type of &H3 appends Home Premium
                                    ' Edition, while a False return from GetProductInfo leaves
                                    ' plain Windows Vista.
                                    Select Case dwType

                                        Case PRODUCT_ENTERPRISE : winver += " Enterprise Edition"
                                        Case PRODUCT_ULTIMATE : winver += " Ultimate Edition"
                                        Case PRODUCT_BUSINESS : winver += " Business Edition"
                                        Case PRODUCT_HOME_PREMIUM : winver += " Home Premium Edition"
                                        Case PRODUCT_HOME_BASIC : winver += " Home Basic Edition"
                                        Case Else : winver += " Unknown Edition"

                                    End Select

                                End If

                        End Select


                    ' Major 5 covers 2000, XP and Server 2003 by minor 0, 1 and 2.
                    Case 5

                        Select Case osvInfo.dwMinorVersion
                            Case 0

                                winver = "Windows 2000"

                                ' A workstation is Professional. On a server, Datacenter is tested
                                ' before Enterprise, so a mask with both bits reports Datacenter.
                                If osvInfo.wProductType = VER_NT_WORKSTATION Then
                                    winver += " Professional"
                                ElseIf (osvInfo.wSuiteMask And VER_SUITE_DATACENTER) = VER_SUITE_DATACENTER Then
                                    winver += " Datacenter Server"
                                ElseIf (osvInfo.wSuiteMask And VER_SUITE_ENTERPRISE) = VER_SUITE_ENTERPRISE Then
                                    winver += " Advanced Server"
                                Else
                                    winver += " Server"
                                End If


                            Case 1
                                winver = "Windows XP"

                                ' Any mask with the PERSONAL bit set means Home; every other XP
                                ' mask, including 0, is reported as Professional.
                                If (osvInfo.wSuiteMask And VER_SUITE_PERSONAL) = VER_SUITE_PERSONAL Then
                                    winver += " Home Edition"
                                Else
                                    winver += " Professional"
                                End If

                            Case 2
                                winver = "Windows Server 2003"

                                ' Checked in the order Datacenter, Enterprise, Web. Web needs the
                                ' whole mask to equal the BLADE value, so BLADE combined with any
                                ' other bit falls through to Standard Edition.
                                If (osvInfo.wSuiteMask And VER_SUITE_DATACENTER) = VER_SUITE_DATACENTER Then
                                    winver += " Datacenter Edition"
                                ElseIf (osvInfo.wSuiteMask And VER_SUITE_ENTERPRISE) = VER_SUITE_ENTERPRISE Then
                                    winver += " Enterprise Edition"
                                ElseIf osvInfo.wSuiteMask = VER_SUITE_BLADE Then
                                    winver += " Web Edition"
                                Else
                                    winver += " Standard Edition"
                                End If

                        End Select

                    Case 4
                        winver = "Windows NT 4.0"
                    ' Major 10 is matched without looking at the minor version.
                    Case 10
                        winver = "Windows 10"

                End Select

        End Select

        lstTest.Items.Add("   " & os.ToString)
        ' IntPtr.Size is the pointer size of this process, so the suffix describes how the program
        ' runs: 4 bytes gives 32ビット and 8 gives 64ビット.
        If IntPtr.Size = 4 Then
            winver += " 32ビット"
        ElseIf IntPtr.Size = 8 Then
            winver += " 64ビット"
        Else
            winver += " 動作ビット不明"
        End If
        lstTest.Items.Add("   " & winver)

    End Sub

    ''' <summary>
    ''' Opens the system About Windows dialog through the shell and blocks until the user closes it;
    ''' this is the OS version menu's action.
    ''' </summary>
    Private Sub RunWinver()

        lstTest.Items.Add(bline)
        lstTest.Items.Add("■OSバージョン情報確認")

        'MSDOSで記述するコマンドを設定する
        Dim p As ProcessStartInfo = New ProcessStartInfo()
        '起動するファイルのパスを指定する
        p.FileName = "Winver"

        'コマンドライン引数を指定する
        p.Arguments = ""

        p.CreateNoWindow = False

        'シェルを使うようにする（ShellExecute使用）
        p.UseShellExecute = True
        ' With shell execute, a launch failure shows the system's error dialog and also throws;
        ' the exception is then caught and dropped by the empty Catch.
        p.ErrorDialog = True

        Try
            '起動する
            Me.Visible = False
            ' The form is hidden while the dialog is open, and WaitForExit keeps this handler
            ' blocked until the dialog closes; DoEvents then lets pending messages run before the
            ' form is shown again and the line is logged.
            Process.Start(p).WaitForExit()
            Application.DoEvents()
            Me.Visible = True
            lstTest.Items.Add("  Winver 実行しました。")
        Catch ex As Exception
            '例外が発生したときの処理
        End Try

    End Sub


    ''' <summary>
    ''' Looks for the DAO library of the Access database engine in each Office shared folder, newest
    ''' (OFFICE16) first down to DAO360, and lists every copy found with its product name, bitness
    ''' label and version. Each candidate is tried under Program Files (x86) first, then under
    ''' Program Files.
    ''' </summary>
    Private Sub GetDBEInfo()
        lstTest.Items.Add(bline)
        lstTest.Items.Add("■Microsoft Access database engine ")
        Dim fvi As FileVersionInfo = Nothing
        Dim sFile As String = ""
        Dim sDir As String = ""
        Dim sBit As String = ""
        '--------------------
        Dim found As Boolean = False
        ' Stays True only while no candidate has been found, so NOT FOUND appears once at the end
        ' rather than once per path.
        Dim notFound As Boolean = True
        '--------------------
        For i As Integer = 7 To 0 Step -1
            found = False
            fvi = Nothing
            ' Default label for a hit under Program Files (x86); it is replaced only when the
            ' check moves on to Program Files.
            sBit = " 32ビット"
            Select Case i
                Case 7
                    sFile = "\Common Files\microsoft shared\OFFICE16\ACEDAO.DLL"
                Case 6
                    sFile = "\Common Files\microsoft shared\OFFICE15\ACEDAO.DLL"
                Case 5
                    sFile = "\Common Files\microsoft shared\OFFICE14\ACEDAO.DLL"
                Case 4
                    sFile = "\Common Files\microsoft shared\OFFICE13\ACEDAO.DLL"
                Case 3
                    sFile = "\Common Files\microsoft shared\OFFICE12\ACEDAO.DLL"
                Case 2
                    sFile = "\Common Files\microsoft shared\OFFICE11\ACEDAO.DLL"
                Case 1
                    sFile = "\Common Files\microsoft shared\OFFICE10\ACEDAO.DLL"
                Case 0
                    sFile = "\Common Files\microsoft shared\DAO\DAO360.DLL"
            End Select
            '--------------------
            sDir = "C:\Program Files (x86)"
            If System.IO.File.Exists(sDir & sFile) Then
                found = True
            Else
                sDir = "C:\Program Files"
                If System.IO.File.Exists(sDir & sFile) Then
                    found = True
                End If
                ' Under Program Files the label follows this process's pointer size, so a 32-bit
                ' process keeps 32ビット. The label is set even when the file is absent there, but
                ' then nothing is printed.
                If IntPtr.Size <> 4 Then
                    If IntPtr.Size = 8 Then
                        sBit = "64ビット"
                    Else
                        sBit = "動作ビット不明"
                    End If
                End If
            End If
            If found Then
                notFound = False
                lstTest.Items.Add("   " & sDir & sFile)
                ' ProductName and ProductVersion come from the file's version resource.
                fvi = System.Diagnostics.FileVersionInfo.GetVersionInfo(sDir & sFile)
                lstTest.Items.Add("   " & fvi.ProductName)
                lstTest.Items.Add("   " & sBit)
                lstTest.Items.Add("   " & fvi.ProductVersion)
                lstTest.Items.Add("   ----------")
            End If
        Next
        '--------------------
        If notFound Then
            lstTest.Items.Add("   NOT FOUND ")
        End If

    End Sub


    ''' <summary>
    ''' Lists the running CLR version, then every NDP registry key whose name starts with v, and
    ''' finally the 4.5-or-later label derived from the v4\Full Release value.
    ''' </summary>
    Private Sub GetFrameWorkInfo()

        lstTest.Items.Add(bline)
        lstTest.Items.Add("■Microsoft .NET Framework")
        lstTest.Items.Add("  現在のVersion :" & Environment.Version.ToString)

        lstTest.Items.Add("  インストールされている Version ")

        ' Registry.LocalMachine is the local registry.
        Using rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\")

            Dim versionKeyName As String
            Dim fw As Microsoft.Win32.RegistryKey

            Dim subKeyName As String
            Dim fw2 As Microsoft.Win32.RegistryKey
            Dim version As String
            Dim sp As String
            Dim install As String


            For Each versionKeyName In rk.GetSubKeyNames()
                ' バージョンのキーの時だけ手に入れる
                If versionKeyName.StartsWith("v") Then
                    fw = rk.OpenSubKey(versionKeyName)
                    '.NET Frameworkのバージョンを取得
                    version = DirectCast(fw.GetValue("Version", ""), String)
                    sp = fw.GetValue("SP", "").ToString
                    install = fw.GetValue("Install", "").ToString

                    '-------
                    If install = "" Then
                        'Install キーが存在しない場合、Nothing が返ります。
                        ' SP2 なんかもこっち
                        lstTest.Items.Add("   versionKeyName=" & versionKeyName & "  " & version)
                    Else
                        ' When Install is present, the key is listed only if it also has an SP
                        ' value and Install is 1; a key with Install but no SP is not printed at
                        ' this level.
                        If sp <> "" AndAlso install = "1" Then
                            lstTest.Items.Add("   versionKeyName=" & versionKeyName & "  " & version & "  SP" & sp)
                        End If
                    End If


                    'もしかして追加された場合（SP１とか）を考慮
                    If version = "" Then
                        ' A key without its own Version, such as v4 holding Full, has its subkeys
                        ' listed instead under the same Install rules; a separator closes that
                        ' group.
                        For Each subKeyName In fw.GetSubKeyNames()
                            fw2 = fw.OpenSubKey(subKeyName)
                            '.NET Frameworkのバージョンを取得
                            version = DirectCast(fw2.GetValue("Version", ""), String)
                            If version <> "" Then
                                ' SP is refreshed only when the subkey has a Version, so a subkey
                                ' without one keeps the SP value read before it.
                                sp = fw2.GetValue("SP", "").ToString
                            End If
                            install = fw2.GetValue("Install", "").ToString

                            If install = "" Then
                                'Install キーが存在しない場合、Nothing が返ります。
                                ' SP2 なんかもこっち
                                lstTest.Items.Add("          SubKeyName=" & subKeyName & "  " & version)
                            Else
                                ' Unlike the top level, a subkey with Install 1 and no SP is still
                                ' printed, just without the SP part.
                                If sp <> "" AndAlso install = "1" Then
                                    lstTest.Items.Add("          SubKeyName=" & subKeyName & "  " & version & "  SP" & sp)
                                ElseIf install = "1" Then
                                    lstTest.Items.Add("          SubKeyName=" & subKeyName & "  " & version)
                                End If
                            End If
                            ' Each opened subkey is closed here because only rk is held by Using;
                            ' fw is closed the same way below.
                            fw2.Close()

                        Next
                        lstTest.Items.Add("   ----------")
                    End If
                    fw.Close()
                End If
            Next
        End Using

        ' .NET Framework 4.5 は以下で調べられます。
        Using installKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")
            ' Release is read from v4\Full; a missing key or value gives the not-detected line,
            ' otherwise the number is turned into a label by CheckFor45DotVersion.
            If Not installKey Is Nothing AndAlso Not installKey.GetValue("Release") Is Nothing Then
                lstTest.Items.Add("   Version " & CheckFor45DotVersion(CType(installKey.GetValue("Release"), Integer)))
            Else
                lstTest.Items.Add("   Version 4.5 or later is not detected.")
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Finds registry classes whose default value names the Japanese Microsoft IME and lists their
    ''' subkeys. Distinct subkey values containing MSIME.Japan are collected as ProgIDs. A sample
    ''' text and each collected ProgID are then passed to GetYomi, and the results are listed.
    ''' </summary>
    Private Sub GetIMEInfo()
        ' Starts with one empty slot. Each new ProgID is written into the last slot, and then the
        ' array is grown by one, so after every addition the last slot is Nothing. Example: after
        ' two ProgIDs it holds {first, second, Nothing}.
        Dim progList() As String = {""}

        lstTest.Items.Add(bline)
        lstTest.Items.Add("■Microsoft IME (Japanese) ")

        lstTest.Items.Add("  インストールされている Version ")

        Using keyClsid As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Classes\CLSID\")
            Dim clsidKeyName As String
            Dim clsidKey As Microsoft.Win32.RegistryKey
            Dim subKeyName As String
            Dim Value As String

            ' Every CLSID under HKLM\SOFTWARE\Classes is opened and its default value searched, so
            ' this loop walks the whole class list.
            For Each clsidKeyName In keyClsid.GetSubKeyNames()
                clsidKey = keyClsid.OpenSubKey(clsidKeyName)

                ' GetValue with the name "" reads the key's default value; the fallback "" keeps
                ' ToString from being called on Nothing.
                Value = clsidKey.GetValue("", "").ToString

                If 0 <= Value.IndexOf("Microsoft IME (Japanese)") Then
                    ' The Trace lines repeat what goes to the list, for any attached trace
                    ' listener.
                    Trace.WriteLine("clsidKeyName=" & clsidKeyName)
                    Trace.WriteLine("Value=" & Value)
                    lstTest.Items.Add(" CLSID=" & clsidKeyName & "  ﾃﾞｰﾀ=" & Value)

                    For Each subKeyName In clsidKey.GetSubKeyNames()

                        Trace.WriteLine("subKeyName=" & subKeyName)
                        ' Only the default value is needed from each subkey, so Using closes it at
                        ' once.
                        Using subKey As Microsoft.Win32.RegistryKey = clsidKey.OpenSubKey(subKeyName)
                            Value = subKey.GetValue("", "").ToString
                        End Using
                        Trace.WriteLine("Value=" & Value)
                        lstTest.Items.Add("          SubKeyName=" & subKeyName & "  ﾃﾞｰﾀ=" & Value)

                        ' A value containing MSIME.Japan is treated as a ProgID and added only if
                        ' it is not already in progList.
                        If 0 <= Value.IndexOf("MSIME.Japan") Then
                            Dim check As Boolean = True
                            For Each pl As String In progList
                                If Value = pl Then
                                    check = False
                                    Exit For
                                End If
                            Next
                            If check Then
                                progList(progList.Length - 1) = Value
                                ' ReDim Preserve with the current Length as the new upper bound
                                ' adds exactly one element and keeps the existing ones.
                                ReDim Preserve progList(progList.Length)
                            End If
                        End If

                    Next
                    lstTest.Items.Add("   ----------")
                End If
                ' clsidKey is not in a Using block, so it is closed explicitly for every class
                ' visited, whether it matched or not.
                clsidKey.Close()
            Next
        End Using

        ' Declared As Object, so GetYomi and Dispose are bound by name at run time.
        Dim imeClass As Object
        Dim testText As String

        imeClass = New nmImeLanguage.ImeLanguage
        testText = "garritor株式会社"
        lstTest.Items.Add(" かな変換のテスト｢" & testText & "｣")

        For Each progID As String In progList
            ' Skips the trailing Nothing slot left by the array growth above.
            If Not progID Is Nothing Then
                Dim yomi As String
                ' Concatenating with "" turns a Nothing result into an empty string before it is
                ' shown.
                yomi = "" & imeClass.GetYomi(testText, progID)
                lstTest.Items.Add(" ProgID=" & progID & "  変換結果=｢" & yomi & "｣")
            End If
        Next
        imeClass.Dispose()

    End Sub

    ''' <summary>
    ''' Maps a v4\Full Release number to a label by testing thresholds from highest to lowest, so
    ''' the first match wins. Example: 379893 fails the 393295 test and returns 4.5.2 or later;
    ''' 378500 returns 4.5 or later; anything below 378389 returns the not-detected text.
    ''' </summary>
    Private Shared Function CheckFor45DotVersion(ByVal releaseKey As Integer) As String
        If releaseKey >= 393295 Then
            Return "4.6 or later"
        End If
        If releaseKey >= 379893 Then
            Return "4.5.2 or later"
        End If
        If releaseKey >= 378675 Then
            Return "4.5.1 or later"
        End If
        If releaseKey >= 378389 Then
            Return "4.5 or later"
        End If
        Return "No 4.5 or later version detected"
    End Function

    ''' <summary>
    ''' Lists the local machine's addresses with their reverse-lookup names, then the Windows
    ''' account running the program and whether it is in the built-in Administrators and Users
    ''' roles.
    ''' </summary>
    Private Sub GetUserInfo()
        lstTest.Items.Add(bline)
        lstTest.Items.Add("■DNS")

        ' Counter for the address lines, starting at 1 in AddressList order.
        Dim Count As Short = 1
        ' Each local address is looked up in reverse. An address that has no name is shown as
        ' it is, and the later checks go on.
        For Each HostAddress As System.Net.IPAddress In System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName()).AddressList
            Dim HostName As String = HostAddress.ToString
            Try
                ' Only SocketException, which a failed lookup raises, is caught here; any other
                ' exception goes up to GetEnvironmentInfo and skips the remaining checks.
                HostName = System.Net.Dns.GetHostEntry(HostAddress).HostName
            Catch ex As System.Net.Sockets.SocketException
            End Try
            lstTest.Items.Add("IPアドレス" & Count.ToString & " DNS=" & HostName)
            Count += 1
        Next

        Dim currentUser As System.Security.Principal.WindowsIdentity
        ' The principal wraps the current process identity, so IsInRole checks its group
        ' membership.
        currentUser = System.Security.Principal.WindowsIdentity.GetCurrent()

        Dim currentPrincipal As System.Security.Principal.WindowsPrincipal
        currentPrincipal = _
            New System.Security.Principal.WindowsPrincipal(currentUser)

        lstTest.Items.Add("        ユーザー名 :" & currentPrincipal.Identity.Name)

        '管理者権限を持っているか調べる
        'http://msdn2.microsoft.com/ja-jp/library/system.security.principal.windowsprincipal.isinrole.aspx
        If currentPrincipal.IsInRole( _
            System.Security.Principal.WindowsBuiltInRole.Administrator) Then
            lstTest.Items.Add("Administrators権限 :有")
        Else
            lstTest.Items.Add("Administrators権限 :無")
        End If

        If currentPrincipal.IsInRole( _
            System.Security.Principal.WindowsBuiltInRole.User) Then
            lstTest.Items.Add("         Users権限 :有")
        Else
            lstTest.Items.Add("         Users権限 :無")
        End If

    End Sub


    ''' <summary>
    ''' Runs the FTP round trip: it downloads the server's GetTest.txt, then creates and uploads
    ''' PutTest.txt. Each transfer is tried in active mode and repeated in passive mode only if that
    ''' fails. The report upload controls are hidden at the start and shown again only after an
    ''' upload succeeds.
    ''' </summary>
    Private Sub CheckFTP()


        lstTest.Items.Add(bline)


        btnReport.Visible = False
        mnReport.Visible = False

        Try
            ' Removing any earlier copy means TypeFile can show only what this download wrote;
            ' File.Delete does not fail when the file is absent.
            System.IO.File.Delete(strPath & "GetTest.txt")

            If Not FtpDownload("GetTest.txt", "■Ftp通信 Downloadのテスト　") Then
                FtpDownload("GetTest.txt", "■Ftp通信 Downloadのテスト　", True)
            End If

            System.IO.File.Delete(strPath & "PutTest.txt")

            ' Shift_JIS matches the encoding TypeFile uses to read the file back into the list
            ' after the upload.
            Using sw As New System.IO.StreamWriter(strPath & "PutTest.txt", False, System.Text.Encoding.GetEncoding("shift_jis"))

                sw.WriteLine(" garritor株式会社 Ftp通信テスト")
                sw.WriteLine(" 検証PG Version :" & My.Application.Info.AssemblyName & " " & My.Application.Info.Version.ToString)
                sw.WriteLine(" Upload Machine :" & System.Environment.MachineName)
                sw.WriteLine(" Upload    Date :" & Now.ToString("yyyy/MM/dd HH:mm:ss"))

            End Using


            ' btnReport and mnReport call Report, which uploads the report file, so they are
            ' offered only once an upload has worked.
            If FtpUpload("PutTest.txt", "■Ftp通信 Uploadのテスト  　") Then
                btnReport.Visible = True
                mnReport.Visible = True
            Else
                If FtpUpload("PutTest.txt", "■Ftp通信 Uploadのテスト  　", True) Then
                    btnReport.Visible = True
                    mnReport.Visible = True
                End If
            End If

        Catch ex As Exception
            lstTest.Items.Add("   通信エラー発生")
            lstTest.Items.Add(ex.Message)
        Finally
            ' Both local test files are removed whether the transfers worked or not; the report
            ' file is left in place.
            System.IO.File.Delete(strPath & "GetTest.txt")
            System.IO.File.Delete(strPath & "PutTest.txt")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the report. It first writes a header (program name and version, machine name, FQDN,
    ''' time) to a new report file. It then runs every check into lstTest and appends the list
    ''' contents to the same file.
    ''' </summary>
    Private Sub GetEnvironmentInfo()
        Dim wFileName As String
        Dim item As String

        Cursor.Current = Cursors.WaitCursor
        COMMENT.Text = "検証中です。･･･"

        ' Same folder as strPath, so Report and mnDownload_Click work on this same file.
        wFileName = My.Application.Info.DirectoryPath & "\" & ReportFile

        ' False overwrites any earlier report; the results are appended later with True.
        Using sw As New System.IO.StreamWriter(wFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))

            sw.WriteLine(" 検証PG Version :" & My.Application.Info.AssemblyName & " " & My.Application.Info.Version.ToString)
            sw.WriteLine(" Target Machine :" & System.Environment.MachineName)

            Dim ipEntry As System.Net.IPHostEntry

            ' An exception here leaves GetEnvironmentInfo before any check runs, since the Try
            ' starts further down.
            ipEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName())
            sw.WriteLine("           FQDN :" & ipEntry.HostName)

            sw.WriteLine("           Date :" & Now.ToString("yyyy/MM/dd HH:mm:ss"))
            sw.WriteLine(bline)
        End Using


        ' Clearing first makes the list hold only this run, which is what gets appended to the
        ' report.
        lstTest.Items.Clear()
        Try

            lstTest.Items.Add("▼検証開始 ")


            ' The checks run in this order. An exception that escapes one skips the rest and has
            ' its message added, and the Finally still writes the report.
            GetUserInfo()

            GetOsVersion()

            GetDBEInfo()

            GetFrameWorkInfo()

            GetIMEInfo()

            CheckFTP()

        Catch ex As Exception
            lstTest.Items.Add(ex.Message)
        Finally
            lstTest.Items.Add("▲検証終了 ")
            ' DoEvents lets the list repaint with the end marker before the file is written.
            Application.DoEvents()

            Using sw As New System.IO.StreamWriter(wFileName, True, System.Text.Encoding.GetEncoding("shift_jis"))
                ' Each item is converted to String, so StatusCode entries appear as numbers.
                For Each item In lstTest.Items
                    sw.WriteLine(item)
                Next
            End Using


            COMMENT.Text = "検証結果を出力しました。"
            Cursor.Current = Cursors.Arrow

        End Try

    End Sub

    ''' <summary>
    ''' A specific command-line argument switches to FTP-only mode: the main processing and OS
    ''' version menus are hidden and the FTP test menu is shown. The whole argument array is
    ''' scanned, including element 0, the program path.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim s As String()
        mnSyori.Visible = True
        mnFtpTest.Visible = False

        s = Environment.GetCommandLineArgs()

        For i As Integer = 0 To s.Length - 1
            If s(i) = "$$TORTAREN$$" Then
                mnSyori.Visible = False
                mnFtpTest.Visible = True
                mnGetOsVersion.Visible = False
                Exit For
            End If
        Next
    End Sub

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Static keeps the flag across calls, so the prompt can appear only on the first Shown
        ' event.
        Static isShown As Boolean = False

        If Not isShown Then
            isShown = True

            ' In FTP-only mode nothing runs automatically; otherwise the user is asked, and only
            ' Yes starts the full check.
            If mnFtpTest.Visible = False Then
                If MsgBox("オカケンメイトの導入環境を確認する為の情報を収集します。" & vbCrLf & vbCrLf & " 処理を開始してもよろしいですか？", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.MsgBoxSetForeground, "確認入力") = MsgBoxResult.Yes Then

                    GetEnvironmentInfo()
                End If
            End If


        End If

    End Sub

    ''' <summary>
    ''' Creates GetTest.txt locally and uploads it, putting on the server the file that CheckFTP's
    ''' download test fetches. Active mode is tried first and passive on failure, with the outcome
    ''' shown in COMMENT.
    ''' </summary>
    Private Sub mnUpload_Click(sender As Object, e As EventArgs) Handles mnUpload.Click
        Dim file As String = "GetTest.txt"

        System.IO.File.Delete(strPath & file)

        Using sw As New System.IO.StreamWriter(strPath & file, False, System.Text.Encoding.GetEncoding("shift_jis"))

            sw.WriteLine(" garritor株式会社 Ftp通信テスト")
            sw.WriteLine(" Upload Machine :" & System.Environment.MachineName)
            sw.WriteLine(" Upload    Date :" & Now.ToString("yyyy/MM/dd HH:mm:ss"))

        End Using

        ' The list is cleared so it shows only this upload, and DoEvents repaints the status text
        ' before the blocking transfer.
        lstTest.Items.Clear()
        COMMENT.Text = "Ftp通信 ダウンロードテストFile の Upload中です。･･･"
        Application.DoEvents()

        If FtpUpload(file, "■Ftp通信 ダウンロードテストFile の Upload　") Then
            COMMENT.Text = "Ftp通信 ダウンロードテストFile の Upload が終わりました。"
        Else
            If FtpUpload(file, "■Ftp通信 ダウンロードテストFile の Upload　", True) Then
                COMMENT.Text = "Ftp通信 ダウンロードテストFile の Upload が終わりました。"
            Else
                COMMENT.Text = "Ftp通信 ダウンロードテストFile の Upload に失敗しました。"
            End If
        End If

        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Fetches the report file from the server into the program folder, replacing the local copy,
    ''' and shows its lines in the list through FtpDownload.
    ''' </summary>
    Private Sub mnDownload_Click(sender As Object, e As EventArgs) Handles mnDownload.Click

        Dim ret As Boolean = False

        Try
            System.IO.File.Delete(strPath & ReportFile)
            lstTest.Items.Clear()
            COMMENT.Text = "検証結果の ダウンロード中です。･･･"
            Application.DoEvents()

            ' FtpDownload handles its own errors and returns False, so the outer Catch deals
            ' mainly with a failure to delete the local file.
            ret = FtpDownload(ReportFile, "検証結果(レポートファイル) の Download　")

            If Not ret Then
                ret = FtpDownload(ReportFile, "検証結果(レポートファイル) の Download　", True)
            End If

        Catch ex As Exception
            lstTest.Items.Add("   通信エラー発生")
            lstTest.Items.Add(ex.Message)
        Finally
            ' ret stays False if an exception was caught, so the failure text is shown in that
            ' case too.
            If ret Then
                COMMENT.Text = "検証結果の ダウンロードが終わりました。"
            Else
                COMMENT.Text = "検証結果の ダウンロードに失敗しました。"
            End If
            Application.DoEvents()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the full check again without the confirmation prompt.
    ''' </summary>
    Private Sub mnuRetry_Click(sender As Object, e As EventArgs) Handles mnuRetry.Click
        GetEnvironmentInfo()

    End Sub

    Private Sub mnReport_Click(sender As Object, e As EventArgs) Handles mnReport.Click
        Report()
    End Sub

    ''' <summary>
    ''' Uploads the report file written by GetEnvironmentInfo, retrying in passive mode, and puts
    ''' the outcome in COMMENT; reached from the button and menu item that CheckFTP shows after a
    ''' successful upload.
    ''' </summary>
    Private Sub Report()
        lstTest.Items.Clear()
        COMMENT.Text = "検証結果のUpload中です。･･･"
        Application.DoEvents()

        If FtpUpload(ReportFile, "■検証結果のUpload　") Then
            COMMENT.Text = "検証結果のUploadが終わりました。"
        Else
            If FtpUpload(ReportFile, "■検証結果のUpload　", True) Then
                COMMENT.Text = "検証結果のUploadが終わりました。"
            Else
                COMMENT.Text = "検証結果のUploadに失敗しました。"
            End If
        End If


        Application.DoEvents()

    End Sub

    '--------------------------------------------------------------------
    Private Function FtpDownload(
                                p_getFile As String,
                                p_Msg As String,
                                Optional p_Passive As Boolean = False
                                ) As Boolean

        ' ok starts True and is cleared by either Catch, so a run with no exception counts as
        ' success and the Finally reports on it; mode is used only in the messages.
        Dim ok As Boolean = True
        Dim mode As String = ""
        If p_Passive Then
            mode = " PASSIVE MODE "
        Else
            mode = " ACTIVE MODE "
        End If

        Try

            lstTest.Items.Add(bline)

            ' The request URL is FtpUrl with the file name appended directly, so the setting has
            ' to end with a path separator for the name to become a file in that folder.
            lstTest.Items.Add(p_Msg & "開始")
            Application.DoEvents()

            'FtpWebRequestオブジェクトの作成
            'URLは、ftp://ftp.example.com/responses.txt　など\が入ってたらだめ
            Dim ftpReq As System.Net.FtpWebRequest = _
                CType(System.Net.WebRequest.Create(url & p_getFile), _
                     System.Net.FtpWebRequest)
            'ログインユーザー名とパスワードを設定
            ftpReq.Credentials = New System.Net.NetworkCredential(id, pw)
            'ダウンロード要求をする
            ftpReq.Method = System.Net.WebRequestMethods.Ftp.DownloadFile

            ' UseBinary False selects the ASCII transfer type rather than binary.
            ftpReq.UseBinary = False

            '-------------------------
            '＜PassiveMode>
            ftpReq.UsePassive = p_Passive

            ' タイムアウト時間設定 10秒
            ftpReq.Timeout = 10000

            '-------------------------

            'FtpWebResponseを取得する
            Using ftpRes As System.Net.FtpWebResponse = _
                CType(ftpReq.GetResponse(), _
                System.Net.FtpWebResponse)

                'ダウンロードを開始
                Try
                    ' StatusCode is added as the enum value itself, not as text.
                    lstTest.Items.Add(ftpRes.StatusCode)
                    lstTest.Items.Add(ftpRes.StatusDescription)
                    Using resStrm As System.IO.Stream = ftpRes.GetResponseStream()
                        'ダウンロードしてファイルに保存
                        Using fs As New System.IO.FileStream(
                                                          strPath & p_getFile,
                                                          System.IO.FileMode.Create
                                                          )
                            ' b(1024) declares indices 0 to 1024, a 1025-byte buffer. Reading
                            ' continues until Read returns 0, and that last pass writes zero
                            ' bytes.
                            Dim b(1024) As Byte
                            Dim n As Integer = 0
                            Do
                                n = resStrm.Read(b, 0, b.Length)
                                fs.Write(b, 0, n)
                            Loop While (n <> 0)
                        End Using
                    End Using
                Catch ex As System.Net.WebException
                    ' Errors while reading the response stream land here; errors from GetResponse
                    ' itself are outside this Try and go to the outer Catch.
                    ok = False
                    lstTest.Items.Add("   通信エラー発生(WebException)" & mode)
                    lstTest.Items.Add(ex.Message)
                End Try

            End Using
        Catch ex As Exception
            ok = False
            lstTest.Items.Add("   通信エラー発生" & mode)
            lstTest.Items.Add(ex.Message)
        Finally
            If ok Then
                lstTest.Items.Add(p_Msg & "正常終了 " & mode)
                Dim s As String
                ' The dash padding makes the banner lines one shorter than bline. Example: for
                ' GetTest.txt the Eof banner text is 18 + 11 + 6 = 35 characters, so s has 60 - 35
                ' - 1 = 24 dashes and both banners come to 59.
                s = New String("-"c, bline.Length - (" △ Download File (" & p_getFile & ") Eof ").Length - 1)
                lstTest.Items.Add(" ▽ Download File (" & p_getFile & ") ----" & s)
                ' The downloaded file is echoed between the banners; TypeFile adds nothing if the
                ' file was not created.
                TypeFile(p_getFile)
                lstTest.Items.Add(" △ Download File (" & p_getFile & ") Eof " & s)
            Else
                lstTest.Items.Add(p_Msg & "異常終了 ")
            End If

            lstTest.Items.Add(bline)
        End Try

        Return ok
    End Function

    '---------------------------------------------------------------------------------------------------------
    Private Function FtpUpload(
                                p_putFile As String,
                                p_Msg As String,
                                Optional p_Passive As Boolean = False
                                ) As Boolean

        ' Works like FtpDownload: ok starts True and either Catch clears it. The Finally then logs
        ' either success, with the local file echoed between banners, or failure.
        Dim ok As Boolean = True
        Dim mode As String = ""
        If p_Passive Then
            mode = " PASSIVE MODE "
        Else
            mode = " ACTIVE MODE "
        End If


        Try

            lstTest.Items.Add(bline)

            lstTest.Items.Add(p_Msg & "開始")
            Application.DoEvents()

            'FtpWebRequestオブジェクトの作成
            'URLは、ftp://ftp.example.com/responses.txt　など\が入ってたらだめ
            Dim ftpReq As System.Net.FtpWebRequest = _
                CType(System.Net.WebRequest.Create(url & p_putFile), _
                System.Net.FtpWebRequest)
            'ログインユーザー名とパスワードを設定
            ftpReq.Credentials = New System.Net.NetworkCredential(id, pw)
            'アップロード要求をする
            ftpReq.Method = System.Net.WebRequestMethods.Ftp.UploadFile
            ftpReq.UseBinary = False

            '-------------------------
            '＜PassiveMode>
            ftpReq.UsePassive = p_Passive

            ' タイムアウト時間設定 10秒
            ftpReq.Timeout = 10000

            '-------------------------

            ' The file is written to the request stream first; the response is taken after
            ' the stream is closed.
            Try
                ' A missing local file raises an IO exception that is not a WebException, so the
                ' outer Catch gets it. WebExceptions from opening the request stream or getting
                ' the response are caught by the inner one.
                Using reqStrm As System.IO.Stream = ftpReq.GetRequestStream()
                    'アップロードするファイルを開く
                    Using fs As New System.IO.FileStream(strPath & p_putFile, _
                           System.IO.FileMode.Open, System.IO.FileAccess.Read)
                        'ストリームに書き込み
                        Dim b(1024) As Byte
                        ' Sends 1025-byte chunks and stops at the first zero-length read, so an
                        ' empty file sends no data but still gets a response.
                        Dim n As Integer = fs.Read(b, 0, b.Length)
                        While n > 0
                            reqStrm.Write(b, 0, n)
                            n = fs.Read(b, 0, b.Length)
                        End While
                    End Using
                End Using

                'FtpWebResponseを取得する
                Using ftpRes As System.Net.FtpWebResponse = _
                    CType(ftpReq.GetResponse(), _
                    System.Net.FtpWebResponse)
                    ' The server's status is logged only after the request stream has been closed
                    ' and the upload finished.
                    lstTest.Items.Add(ftpRes.StatusCode)
                    lstTest.Items.Add(ftpRes.StatusDescription)
                End Using
            Catch ex As System.Net.WebException
                ok = False
                lstTest.Items.Add("   通信エラー発生(WebException)" & mode)
                lstTest.Items.Add(ex.Message)
            End Try
        Catch ex As Exception
            ok = False
            lstTest.Items.Add("   通信エラー発生" & mode)
            lstTest.Items.Add(ex.Message)
        Finally
            If ok Then
                lstTest.Items.Add(p_Msg & "正常終了 " & mode)
                Dim s As String
                ' Same banner sizing as the download: for PutTest.txt the text is 16 + 11 + 6 = 33
                ' characters, s has 60 - 33 - 1 = 26 dashes, and each banner comes to 59.
                s = New String("-"c, bline.Length - (" ▽ Upload File (" & p_putFile & ") Eof ").Length - 1)
                lstTest.Items.Add(" ▽ Upload File (" & p_putFile & ") ----" & s)
                TypeFile(p_putFile)
                lstTest.Items.Add(" △ Upload File (" & p_putFile & ") Eof " & s)
            Else
                lstTest.Items.Add(p_Msg & "異常終了 ")
            End If

            lstTest.Items.Add(bline)
        End Try

        Return ok
    End Function


    ''' <summary>
    ''' Adds each line of a Shift_JIS file in strPath to the list, and adds nothing if the file is
    ''' missing. Each line is added only after Peek shows more data, and the last one read is added
    ''' after the loop. Example with lines A and B: A is read, Peek sees B, A is added and B read,
    ''' then Peek returns -1 and B is added after the loop.
    ''' </summary>
    Private Sub TypeFile(p_File As String)
        If System.IO.File.Exists(strPath & p_File) Then
            Using reader As New System.IO.StreamReader(strPath & p_File, System.Text.Encoding.GetEncoding("shift_jis"))
                Dim s As String
                s = reader.ReadLine()
                While reader.Peek() >= 0
                    lstTest.Items.Add(s)
                    s = reader.ReadLine()
                End While
                ' An empty file has no line to add.
                If s IsNot Nothing Then lstTest.Items.Add(s)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Same action as the Report menu item.
    ''' </summary>
    Private Sub btnReport_Click(sender As Object, e As EventArgs) Handles btnReport.Click
        Report()

    End Sub


    ''' <summary>
    ''' Only reachable in normal mode, since Form1_Load hides this menu item in FTP-only mode.
    ''' </summary>
    Private Sub mnGetOsVersion_Click(sender As Object, e As EventArgs) Handles mnGetOsVersion.Click
        RunWinver()

    End Sub

End Class
