''' <summary>
''' Reads an .ini file: [Section] and key=value lines, the section and key matched whatever their
''' case. A missing file, section or key gives the default.
''' </summary>
Public Class Ini
    Private plik As String

    Public Sub New(ByVal sciezka As String)
        plik = sciezka
    End Sub

    Public Function Read(ByVal sekcja As String, ByVal klucz As String, ByVal domyslna As String) As String
        If IO.File.Exists(plik) = False Then Return domyslna
        Dim biezaca As String = ""
        For Each linia As String In IO.File.ReadAllLines(plik, Text.Encoding.Default)
            linia = linia.Trim
            If linia.StartsWith("[") And linia.EndsWith("]") Then
                biezaca = linia.Substring(1, linia.Length - 2).Trim
            ElseIf String.Equals(biezaca, sekcja, StringComparison.OrdinalIgnoreCase) And linia.Contains("=") Then
                If String.Equals(linia.Substring(0, linia.IndexOf("=")).Trim, klucz, StringComparison.OrdinalIgnoreCase) Then
                    Return linia.Substring(linia.IndexOf("=") + 1).Trim
                End If
            End If
        Next
        Return domyslna
    End Function
End Class
