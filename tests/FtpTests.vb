Public Class FtpTests

    <Fact>
    Public Sub ReportUploadPutsTheReportOnTheServer()
        Using form As Form1 = ShowForm(DialogResult.Yes)
            IO.File.Delete(OnServer("TestReport.txt"))
            Click(form, "btnReport")
            Assert.Contains("■検証結果のUpload　正常終了  ACTIVE MODE ", Lines(form))
            Assert.Equal("検証結果のUploadが終わりました。", Status(form))
            Assert.Equal(IO.File.ReadAllLines(InProgramFolder("TestReport.txt"), ShiftJis),
                         IO.File.ReadAllLines(OnServer("TestReport.txt"), ShiftJis))
        End Using
    End Sub

    <Fact>
    Public Sub TestModeUploadsTheDownloadTestFileAndDownloadsTheReport()
        Using form As New Form1()
            IO.File.Delete(OnServer("GetTest.txt"))
            Click(form, "mnUpload")
            Assert.Equal("Ftp通信 ダウンロードテストFile の Upload が終わりました。", Status(form))
            Dim uploaded As String() = IO.File.ReadAllLines(OnServer("GetTest.txt"), ShiftJis)
            ' The second line of the uploaded file names the machine that sent it.
            Assert.Equal(" Upload Machine :" & Environment.MachineName, uploaded(1))

            ' A short report placed on the server; the download must bring it to the program
            ' folder and list its first line.
            Dim report As String() = {" 検証PG Version :part 9.9", "▲検証終了 "}
            IO.File.WriteAllLines(OnServer("TestReport.txt"), report, ShiftJis)
            Click(form, "mnDownload")
            Assert.Equal("検証結果の ダウンロードが終わりました。", Status(form))
            Assert.Equal(report, IO.File.ReadAllLines(InProgramFolder("TestReport.txt"), ShiftJis))
            Assert.Contains(report(0), Lines(form))
        End Using
    End Sub

    <Fact>
    Public Sub ATransferThatFailsEndsAbnormallyInBothModes()
        Using form As New Form1()
            IO.File.Delete(OnServer("TestReport.txt"))
            Click(form, "mnDownload")
            Dim list As List(Of String) = Lines(form)
            ' With the server file deleted, the download fails in ACTIVE and then PASSIVE mode,
            ' each failure adding this line once.
            Assert.Equal(2, list.Where(Function(l) l = "検証結果(レポートファイル) の Download　異常終了 ").Count())
            Assert.Contains(list, Function(l) l.StartsWith("   通信エラー発生") AndAlso l.EndsWith(" ACTIVE MODE "))
            Assert.Contains(list, Function(l) l.StartsWith("   通信エラー発生") AndAlso l.EndsWith(" PASSIVE MODE "))
            Assert.Equal("検証結果の ダウンロードに失敗しました。", Status(form))
        End Using
    End Sub

End Class
