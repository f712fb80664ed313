''' <summary>
''' The shared library's jobs that the parts rest on: texts by language, registry values, keyed
''' collections.
''' </summary>
Public Class PWUtilTests

    <Fact>
    Public Sub LanguageFallsBackToBuiltInAndReadsFile()
        Dim strOld As String = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, "Software\PACTware\PACTware 3.0", "", "PATH", ""))
        Dim strPath As String = NewTempFolder()
        Try
            clsRegistry.SetRegValue(Registry.LocalMachine, "Software\PACTware\PACTware 3.0", "", "PATH", strPath & "/")
            Dim lang As New clsLanguage(New clsPACTware, "TESTLNG", "", "GER", "Deutsch", 1031)
            Assert.Equal(1, lang.LanguageCount)
            Assert.Equal("Vorgabe", lang.GetString("Sect", "Key", "Vorgabe"))

            IO.Directory.CreateDirectory(strPath & "/LANGUAGE")
            IO.File.WriteAllLines(strPath & "/LANGUAGE/TESTLNG.ENG", {"[Main]", "Language=English", "File=TESTLNG.ENG", "LCID=409", "[Sect]", "Key=Text"})
            lang = New clsLanguage(New clsPACTware, "TESTLNG", "", "GER", "Deutsch", 1031)
            Assert.Equal(2, lang.LanguageCount)
            Assert.True(lang.SetLanguageLcid(1033, False))
            Assert.Equal("Text", lang.GetString("Sect", "Key", "Vorgabe"))
            Assert.Equal("Vorgabe", lang.GetString("Sect", "Missing", "Vorgabe"))
        Finally
            clsRegistry.SetRegValue(Registry.LocalMachine, "Software\PACTware\PACTware 3.0", "", "PATH", strOld)
        End Try
    End Sub

    <Fact>
    Public Sub RegistryWritesAndReadsBack()
        Assert.True(clsRegistry.SetRegValue(Registry.CurrentUser, "Software\PWTests\", "Sub", "Value", "42"))
        Assert.Equal("42", CStr(clsRegistry.GetRegValue(Registry.CurrentUser, "Software\PWTests\", "Sub", "Value", "")))
        Assert.Equal("none", CStr(clsRegistry.GetRegValue(Registry.CurrentUser, "Software\PWTests\", "Sub", "Missing", "none")))
        Registry.CurrentUser.DeleteSubKeyTree("Software\PWTests")
    End Sub

    <Fact>
    Public Sub CollectionReturnsDefaultsInsteadOfThrowing()
        Dim col As New clsCollection
        Assert.True(col.Add("a", "k1"))
        Assert.False(col.Add("b", "k1"))
        Assert.Equal("a", col.Item("k1", "none"))
        Assert.Equal("none", col.Item("k2", "none"))
        Assert.Equal("none", col.Item(5, "none"))
        Assert.False(col.Remove("k2"))
        Assert.True(col.Remove("k1"))
        Assert.Equal(0L, col.Count)
    End Sub
End Class
