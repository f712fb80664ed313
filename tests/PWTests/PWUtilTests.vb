''' <summary>
''' The shared library's jobs that the parts rest on: texts by language, registry values, keyed
''' collections.
''' </summary>
Public Class PWUtilTests

    <Fact>
    Public Sub LanguageFallsBackToBuiltInAndReadsFile()
        ' The current PATH value is read first, with an empty default, so the Finally block can
        ' write it back whatever happens in the test.
        Dim strOld As String = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, "Software\PACTware\PACTware 3.0", "", "PATH", ""))
        Dim strPath As String = NewTempFolder()
        Try
            ' Points PATH at the empty temp folder, so the first clsLanguage built below finds no
            ' language files at all.
            clsRegistry.SetRegValue(Registry.LocalMachine, "Software\PACTware\PACTware 3.0", "", "PATH", strPath & "/")
            Dim lang As New clsLanguage(New clsPACTware, "TESTLNG", "", "GER", "Deutsch", 1031)
            ' With no file, only the built-in language passed to the constructor (GER, Deutsch,
            ' 1031) is counted, and a lookup returns the default text it is given.
            Assert.Equal(1, lang.LanguageCount)
            Assert.Equal("Vorgabe", lang.GetString("Sect", "Key", "Vorgabe"))

            IO.Directory.CreateDirectory(strPath & "/LANGUAGE")
            ' The ENG file gives LCID 409; read as hexadecimal that is 1033, the value selected
            ' below, which makes the file's [Sect] texts reachable.
            IO.File.WriteAllLines(strPath & "/LANGUAGE/TESTLNG.ENG", {"[Main]", "Language=English", "File=TESTLNG.ENG", "LCID=409", "[Sect]", "Key=Text"})
            ' Built again so the new file is seen; the count is now the built-in language plus
            ' ENG.
            lang = New clsLanguage(New clsPACTware, "TESTLNG", "", "GER", "Deutsch", 1031)
            Assert.Equal(2, lang.LanguageCount)
            Assert.True(lang.SetLanguageLcid(1033, False))
            Assert.Equal("Text", lang.GetString("Sect", "Key", "Vorgabe"))
            ' A key missing from the selected file still falls back to the default text.
            Assert.Equal("Vorgabe", lang.GetString("Sect", "Missing", "Vorgabe"))

            ' A file of the default language is selected, wherever the folder lists it.
            IO.File.WriteAllLines(strPath & "/LANGUAGE/TESTLNG.GER", {"[Main]", "Language=Deutsch", "File=TESTLNG.GER", "LCID=407"})
            ' With GER and FRA files added, SelectedType still comes out as GER, the default type
            ' passed in.
            IO.File.WriteAllLines(strPath & "/LANGUAGE/TESTLNG.FRA", {"[Main]", "Language=Francais", "File=TESTLNG.FRA", "LCID=40C"})
            Assert.Equal("GER", New clsLanguage(New clsPACTware, "TESTLNG", "", "GER", "Deutsch", 1031).SelectedType)
            ' An empty key lists the section's keys.
            Assert.Equal("Language" & vbNullChar & "File" & vbNullChar & "LCID" & vbNullChar, clsInifile.GetSettingIni(strPath & "/LANGUAGE/TESTLNG.GER", "Main", "", ""))
            ' Without a language object the controls keep their own texts.
            Dim frm As New Form With {.Name = "frmTest", .Text = "Titel"}
            ' Passing Nothing as the language object leaves the form's own Text untouched.
            Dim helper As New clsControlLanguageHelper(Nothing, frm)
            Assert.Equal("Titel", frm.Text)
        Finally
            ' Restores the machine-wide PATH value read at the start.
            clsRegistry.SetRegValue(Registry.LocalMachine, "Software\PACTware\PACTware 3.0", "", "PATH", strOld)
        End Try
    End Sub

    <Fact>
    Public Sub RegistryWritesAndReadsBack()
        ' Writes under HKCU, then reads the same value back; a missing value name yields the
        ' default passed in.
        Assert.True(clsRegistry.SetRegValue(Registry.CurrentUser, "Software\PWTests\", "Sub", "Value", "42"))
        Assert.Equal("42", CStr(clsRegistry.GetRegValue(Registry.CurrentUser, "Software\PWTests\", "Sub", "Value", "")))
        Assert.Equal("none", CStr(clsRegistry.GetRegValue(Registry.CurrentUser, "Software\PWTests\", "Sub", "Missing", "none")))
        ' Removes the whole test key, so a rerun starts without it.
        Registry.CurrentUser.DeleteSubKeyTree("Software\PWTests")
    End Sub

    <Fact>
    Public Sub FileCopyRaisesFailureAndKeepsTarget()
        Dim strPath As String = NewTempFolder()
        IO.File.WriteAllText(strPath & "/target", "alt")
        ' Copying from a missing source must raise an exception, and the existing target keeps its
        ' old text "alt".
        Assert.ThrowsAny(Of Exception)(Sub() clsFile.ExtFileCopy(strPath & "/missing", strPath & "/target"))
        Assert.Equal("alt", IO.File.ReadAllText(strPath & "/target"))
    End Sub

    <Fact>
    Public Sub CollectionReturnsDefaultsInsteadOfThrowing()
        Dim col As New clsCollection
        Assert.True(col.Add("a", "k1"))
        ' A second Add with the same key is refused with False, not an exception.
        Assert.False(col.Add("b", "k1"))
        Assert.Equal("a", col.Item("k1", "none"))
        Assert.Equal("none", col.Item("k2", "none"))
        ' Index 5 on a one-item collection is out of range, so the default comes back.
        Assert.Equal("none", col.Item(5, "none"))
        Assert.False(col.Remove("k2"))
        Assert.True(col.Remove("k1"))
        ' Count is a Long, hence the 0L.
        Assert.Equal(0L, col.Count)
    End Sub
End Class
