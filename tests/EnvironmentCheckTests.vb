Public Class EnvironmentCheckTests

    ''' <summary>
    ''' Returns the lines strictly between the first line starting with first and the next line
    ''' starting with last; if first is missing, FindIndex gives -1, so the scan starts at the top.
    ''' </summary>
    Private Shared Function Between(lines As List(Of String), first As String, last As String) As List(Of String)
        Dim from As Integer = lines.FindIndex(Function(l) l.StartsWith(first))
        Return lines.Skip(from + 1).TakeWhile(Function(l) Not l.StartsWith(last)).ToList()
    End Function

    <Fact>
    Public Sub YesRunsEveryCheckAndWritesTheReport()
        ' Removed first, so the later comparison proves this run uploaded it; File.Delete does not
        ' throw when the file is absent.
        IO.File.Delete(OnServer("PutTest.txt"))
        Using form As Form1 = ShowForm(DialogResult.Yes)
            Dim list As List(Of String) = Lines(form)
            Assert.Equal("▼検証開始 ", list.First())
            Assert.Equal("▲検証終了 ", list.Last())
            Dim sections As String() = {"■DNS", "■OS", "■Microsoft Access database engine ", "■Microsoft .NET Framework",
                                        "■Microsoft IME (Japanese) ", "■Ftp通信 Downloadのテスト　正常終了  ACTIVE MODE ",
                                        "■Ftp通信 Uploadのテスト  　正常終了  ACTIVE MODE "}
            ' Sequence equality: each section heading must appear exactly once and in this order,
            ' trailing spaces included.
            Assert.Equal(sections, list.Where(Function(l) sections.Contains(l)))
            Assert.Contains("   NOT FOUND ", list)
            Assert.Contains(list, Function(l) l.StartsWith("        ユーザー名 :"))
            Assert.Equal(IO.File.ReadAllLines(OnServer("GetTest.txt"), ShiftJis),
                         Between(list, " ▽ Download File (GetTest.txt)", " △ Download File (GetTest.txt)"))
            Assert.Equal(Between(list, " ▽ Upload File (PutTest.txt)", " △ Upload File (PutTest.txt)"),
                         IO.File.ReadAllLines(OnServer("PutTest.txt"), ShiftJis))
            Assert.True(form.Controls("btnReport").Visible)
            Assert.Equal("検証結果を出力しました。", Status(form))

            Dim report As String() = IO.File.ReadAllLines(InProgramFolder("TestReport.txt"), ShiftJis)
            Assert.StartsWith(" 検証PG Version :part ", report(0))
            Assert.Equal(" Target Machine :" & Environment.MachineName, report(1))
            Assert.StartsWith("           FQDN :", report(2))
            Assert.StartsWith("           Date :" & Now.ToString("yyyy/MM/dd"), report(3))
            ' The report holds each item as CStr gives it, after the header and a rule.
            Dim items As ListBox.ObjectCollection = CType(form.Controls("lstTest"), ListBox).Items
            ' The report ends with every list item followed by a newline, so the header lines
            ' before them don't break EndsWith.
            Assert.EndsWith(String.Concat(items.Cast(Of Object).Select(Function(o) CStr(o) & Environment.NewLine)),
                            IO.File.ReadAllText(InProgramFolder("TestReport.txt"), ShiftJis))
        End Using
    End Sub

    ''' <summary>
    ''' No leaves the list empty, so the lines copied here come only from the checks that mnuRetry
    ''' runs.
    ''' </summary>
    Private Shared Function Retest() As List(Of String)
        Using form As Form1 = ShowForm(DialogResult.No)
            Click(form, "mnuRetry")
            Return Lines(form)
        End Using
    End Function

    ' The stand-in's version is platform, major, minor, build, suite mask, product type, CSD text.
    <Theory>
    <InlineData(Nothing, "Windows 10")>
    <InlineData("2,5,1,2600,512,1,Service Pack 3", "Windows XP Home Edition")>
    <InlineData("2,5,0,2195,130,3,Service Pack 4", "Windows 2000 Datacenter Server")>
    <InlineData("2,6,0,6002,0,6,Service Pack 2", "Windows Vista Business Edition")>
    <InlineData("1,4,10,2222,0,0, A ", "Windows 98 Second Edition")>
    Public Sub OsSectionNamesTheWindowsVersion(version As String, expected As String)
        ' Set before the form runs its checks; per the InlineData pairs, platform 2, version 5.1,
        ' build 2600, suite mask 512 and product type 1 give Windows XP Home Edition.
        Environment.SetEnvironmentVariable("STANDIN_WINVER", version)
        Try
            Dim list As List(Of String) = Retest()
            Dim os As Integer = list.IndexOf("■OS")
            Assert.Equal("   " & Environment.OSVersion.ToString(), list(os + 1))
            ' The line after the heading is OSVersion's own text; the next adds 64ビット when
            ' pointers are 8 bytes, else 32ビット.
            Assert.Equal("   " & expected & If(IntPtr.Size = 8, " 64ビット", " 32ビット"), list(os + 2))
        Finally
            ' Nothing removes the variable, so later tests get the default, Windows 10.
            Environment.SetEnvironmentVariable("STANDIN_WINVER", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub FrameworkSectionListsTheRegistrysVersions()
        Dim list As List(Of String) = Retest()
        For Each line As String In {"   versionKeyName=v2.0.50727  2.0.50727.4927  SP2", "   versionKeyName=v3.5  3.5.30729.4926  SP1",
                                    "   versionKeyName=v4  ", "          SubKeyName=client  4.8.04084", "          SubKeyName=full  4.8.04084"}
            Assert.Contains(line, list)
        Next
        Assert.Contains("   Version 4.6 or later", list)
    End Sub

    <Fact>
    Public Sub AccessEngineSectionListsAFileAtAListedPath()
        Dim dll As String = "C:\Program Files (x86)\Common Files\microsoft shared\OFFICE16\ACEDAO.DLL"
        Dim pe As String = GetType(Form1).Assembly.Location
        ' Here File.Exists takes the path as one file name in the working folder, while under
        ' MONO_IOMAP FileVersionInfo takes "\" as a folder separator; the file stands at both.
        Dim mapped As String = dll.Replace("\", "/")
        IO.File.Copy(pe, "ACEDAO.tmp", True)
        ' File.Move throws if the target exists; the Finally deletes both copies so a later run
        ' can place them again.
        IO.File.Move("ACEDAO.tmp", dll)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(mapped))
        IO.File.Copy(pe, mapped, True)
        Try
            Dim list As List(Of String) = Retest()
            Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(pe)
            ' The first five lines after the heading: the path, part, bitness, the copied
            ' assembly's ProductVersion and a rule; TakeWhile stops at a line starting with ---,
            ' which the indented rule does not.
            Assert.Equal({"   " & dll, "   part", "    32ビット", "   " & info.ProductVersion, "   ----------"},
                         Between(list, "■Microsoft Access database engine", "---").Take(5))
            Assert.DoesNotContain("   NOT FOUND ", list)
        Finally
            IO.File.Delete(dll)
            IO.File.Delete(mapped)
        End Try
    End Sub

    <Fact>
    Public Sub ImeSectionConvertsThroughEachProgIdItFinds()
        Dim list As List(Of String) = Retest()
        Assert.Contains(" CLSID={03b5835f-f03c-411b-9ce2-aa23e1171e36}  ﾃﾞｰﾀ=Microsoft IME (Japanese)", list)
        Assert.Contains("          SubKeyName=progid  ﾃﾞｰﾀ=MSIME.Japan.10", list)
        Assert.Contains("          SubKeyName=versionindependentprogid  ﾃﾞｰﾀ=MSIME.Japan", list)
        ' MSIME.Japan resolves to the stub class, so the bracketed text is kakasi's reading.
        Assert.Contains(" ProgID=MSIME.Japan  変換結果=｢garritorかぶしきがいしゃ｣", list)
        ' No class answers MSIME.Japan.10: its result is empty and the check goes on.
        Assert.Contains(" ProgID=MSIME.Japan.10  変換結果=｢｣", list)
        Assert.Equal("▲検証終了 ", list.Last())
    End Sub

End Class
