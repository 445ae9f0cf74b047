' Stand-in for the Microsoft IME (Japanese): CreateObject("MSIME.Japan") finds this class in the
' program's folder. Readings come from Debian's kakasi, in hiragana.
Imports System.Runtime.InteropServices
Imports 導入環境検証.nmImeLanguage

<ProgId("MSIME.Japan")>
Public Class MsImeJapan
    Implements IFELanguage

    ''' <summary>
    ''' Empty here; the Microsoft IME's Open readies its engine.
    ''' </summary>
    Public Sub Open() Implements IFELanguage.Open
    End Sub

    Public Sub Close() Implements IFELanguage.Close
    End Sub

    Public Sub GetJMorphResult(dwRequest As UInteger, dwCMode As UInteger, cwchInput As Integer, pwchInput As String, ByRef pfCInfo As IntPtr, ByRef ppResult As IntPtr) Implements IFELanguage.GetJMorphResult
        ' Throws, unlike the Microsoft IME, which returns a morphological result.
        Throw New NotImplementedException()
    End Sub

    Public Sub GetConversionModeCaps(ByRef pdwCaps As UInteger) Implements IFELanguage.GetConversionModeCaps
        Throw New NotImplementedException()
    End Sub

    Public Sub GetPhonetic(text As String, start As Integer, length As Integer, ByRef result As String) Implements IFELanguage.GetPhonetic
        Dim part As String = If(length < 0, Mid(text, start), Mid(text, start, length))
        Dim info As New ProcessStartInfo("kakasi", "-JH -KH -i utf8 -o utf8") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True,
            .StandardOutputEncoding = New System.Text.UTF8Encoding(False)}
        Using kakasi As Process = Process.Start(info)
            Dim input As New System.IO.StreamWriter(kakasi.StandardInput.BaseStream, New System.Text.UTF8Encoding(False))
            input.Write(part)
            input.Close()
            result = kakasi.StandardOutput.ReadToEnd().TrimEnd(ControlChars.Cr, ControlChars.Lf)
            kakasi.WaitForExit()
        End Using
    End Sub

End Class
