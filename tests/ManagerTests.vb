Imports DrataRel

''' <summary>
''' This class is not in the ui collection. Each instance gets its own GUID-named temp folder, and
''' xUnit makes one instance per fact.
''' </summary>
Public Class ManagerTests
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "trnmag_" & Guid.NewGuid().ToString("N"))

    <Fact>
    Public Sub RDA_text_names_the_type_and_for_an_inquerito_the_crime_read_from_crimes_txt()
        Directory.CreateDirectory(folder)
        ' The file holds a leading space, a blank line and a duplicate. GetCrimeTypes must give
        ' Furto, Roubo: trimmed, without blanks or repeats, and sorted.
        File.WriteAllLines(Path.Combine(folder, "crimes.txt"), {" Roubo", "Furto", "", "Roubo"})
        Dim logger As New TrnMagLogger(Path.Combine(folder, "log"))
        Dim manager As New TrnMagRDAManager(folder, logger)
        Dim texts As New List(Of String)
        AddHandler manager.RDATextUpdated, Sub(text) texts.Add(text)

        Assert.Equal({"Furto", "Roubo"}, manager.GetCrimeTypes())
        manager.SetRDAType(RDAType.Inquerito, "Furto")
        ' The crime name goes into the text only for Inquerito; CartaPrecatoria leaves it out.
        manager.SetRDAType(RDAType.CartaPrecatoria, "Furto")
        Assert.Equal({"Registe, Distribua e Autue como Inquérito - Crime - (Furto).",
                      "Registe, Distribua e Autue como Carta Precatória."}, texts)
        ' The log file is named by today's date.
        Dim log = File.ReadAllText(Path.Combine(folder, "log", $"TurnoMag_{DateTime.Now:yyyy-MM-dd}.log"))
        Assert.Contains("RDA Type set to Inquerito, Crime Type: Furto", log)
    End Sub

    <Fact>
    Public Sub Distribution_code_gives_its_text_and_description_and_unknown_codes_are_ignored()
        Dim manager As New TrnMagDistributionManager(New TrnMagLogger(folder))
        Dim texts As New List(Of String)
        AddHandler manager.DistributionTextUpdated, Sub(text) texts.Add(text)

        Assert.Equal("Violência doméstica e de género", manager.GetCodeDescription("VG"))
        ' Lookup is case-sensitive: vg gives an empty description.
        Assert.Equal("", manager.GetCodeDescription("vg"))
        ' An unknown code raises no DistributionTextUpdated event, so only TO's text arrives.
        manager.SetDistributionCode("ZZ")
        manager.SetDistributionCode("TO")
        Assert.Equal({"Classifico como TO - Turno - secção central."}, texts)
    End Sub
End Class
