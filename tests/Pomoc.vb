<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Pomoc
    Public ReadOnly Dane As String = Path.Combine(Path.GetTempPath(), "glowna_dane")
    Public Const Pola As String = "MAG C 1|INDEKS C 15|NAZWA C 20|ILOSC N 10|CENA N 10|CENA2 N 10|KOD13 C 13"

    ' Creates glowna as the program does, started from its own folder, and shows it so that
    ' glowna_Shown runs. CSV files left by an earlier test are removed first.
    Function Uruchom() As glowna
        Directory.SetCurrentDirectory(Application.StartupPath)
        For Each plik In Directory.GetFiles(Application.StartupPath, "*_eksport_2017.csv")
            File.Delete(plik)
        Next
        Dim okno As New glowna
        okno.Show()
        Application.DoEvents()
        Return okno
    End Function

    ' Starts glowna on the data folder for the company firma and the exe name exe.
    Function Uruchom(firma As String, Optional exe As String = "") As glowna
        Dim okno = Uruchom()
        okno.sciezka = Dane & "\"
        okno.firma_nazwa = firma
        okno.nazwa_exe = exe
        Return okno
    End Function

    Function Wpis(okno As glowna) As String
        Return okno.DataGridView1.Rows(0).Cells(1).Value
    End Function

    Function Csv(firma As String) As String
        Return File.ReadAllText(Path.Combine(Application.StartupPath, firma & "_eksport_2017.csv"))
    End Function

    Sub CzasZa(minuty As Integer, tekst As String)
        Assert.Contains(tekst, Enumerable.Range(0, 10).Select(Function(s) Format(Now.AddMinutes(minuty).AddSeconds(-s), "HH:mm:ss")))
    End Sub

    ' Lays firma.dbf (bmr "03/17") and 17/03/as.dbf with the given rows in a new data folder.
    Sub Przygotuj(pola As String, ParamArray wiersze As String())
        If Directory.Exists(Dane) Then Directory.Delete(Dane, True)
        ZapiszDbf(Path.Combine(Dane, "firma.dbf"), "BMR C 5", "03/17")
        ZapiszDbf(Path.Combine(Dane, "17", "03", "as.dbf"), pola, wiersze)
    End Sub

    ' Writes a dBase III table: fields "NAME TYPE LENGTH" and rows of values, both split by "|".
    Sub ZapiszDbf(plik As String, pola As String, ParamArray wiersze As String())
        Dim opis = pola.Split("|"c).Select(Function(p) p.Split(" "c)).ToArray
        Directory.CreateDirectory(Path.GetDirectoryName(plik))
        Using w As New BinaryWriter(File.Create(plik))
            w.Write(New Byte() {3, 117, 1, 1})
            w.Write(wiersze.Length)
            w.Write(CShort(33 + 32 * opis.Length))
            w.Write(CShort(1 + opis.Sum(Function(p) CInt(p(2)))))
            w.Write(New Byte(19) {})
            For Each p In opis
                w.Write(Text.Encoding.ASCII.GetBytes(p(0).PadRight(11, ChrW(0)) & p(1)))
                w.Write(New Byte(3) {})
                w.Write(CByte(p(2)))
                w.Write(New Byte(14) {})
            Next
            w.Write(CByte(13))
            For Each wiersz In wiersze
                Dim rekord = " " & String.Concat(wiersz.Split("|"c).Zip(opis, Function(v, p) If(p(1) = "N", v.PadLeft(CInt(p(2))), v.PadRight(CInt(p(2))))))
                w.Write(Text.Encoding.ASCII.GetBytes(rekord))
            Next
        End Using
    End Sub
End Module
