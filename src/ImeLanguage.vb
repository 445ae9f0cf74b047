Imports System.Runtime.InteropServices

Namespace nmImeLanguage

    ''' <summary>
    ''' Microsoft's IFELanguage COM interface, declared up to GetPhonetic in the interface's own
    ''' order; GetPhonetic is the only method that the conversion test needs besides Open and Close.
    ''' </summary>
    <ComImport, Guid("019F7152-E6DB-11d0-83C3-00C04FDDB82E"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IFELanguage
        Sub Open()
        Sub Close()
        Sub GetJMorphResult(dwRequest As UInteger, dwCMode As UInteger, cwchInput As Integer, <MarshalAs(UnmanagedType.LPWStr)> pwchInput As String, ByRef pfCInfo As IntPtr, ByRef ppResult As IntPtr)
        Sub GetConversionModeCaps(ByRef pdwCaps As UInteger)
        Sub GetPhonetic(<MarshalAs(UnmanagedType.BStr)> text As String, start As Integer, length As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef result As String)
    End Interface

    ''' <summary>
    ''' Reads text through the IME that answers a ProgID.
    ''' </summary>
    Public Class ImeLanguage
        Implements IDisposable

        ''' <summary>
        ''' The reading of the whole text, or Nothing when the IME can't be made or fails.
        ''' </summary>
        Public Function GetYomi(text As String, progID As String) As String
            Try
                Dim ime As IFELanguage = CType(CreateObject(progID), IFELanguage)
                Dim yomi As String = Nothing
                ime.Open()
                Try
                    ' start is 1-based; a length of -1 takes the rest of the text.
                    ime.GetPhonetic(text, 1, -1, yomi)
                Finally
                    ime.Close()
                End Try
                Return yomi
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Each IME is opened and closed within GetYomi, so nothing is held between calls.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
