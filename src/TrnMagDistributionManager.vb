''' <summary>
''' Maps two-letter codes to Portuguese category descriptions and turns the chosen code into a
''' one-sentence classification text for listeners. The constructor builds the table once.
''' SetDistributionCode is the only way to change the current code: it checks the code against the
''' table, stores it, builds the text through GenerateDistributionText, raises
''' DistributionTextUpdated and logs. Unknown codes are ignored without any event or log. The
''' DistributionCodes property hands out the same dictionary instance, so changes made through it
''' affect every later lookup.
''' </summary>
Public Class TrnMagDistributionManager
    Private ReadOnly _logger As TrnMagLogger
    Private ReadOnly _distributionCodes As Dictionary(Of String, String)
    ''' <summary>
    ''' Starts empty, which GenerateDistributionText treats as no code being set.
    ''' </summary>
    Private _currentCode As String = String.Empty

    ''' <summary>
    ''' Raised synchronously from SetDistributionCode, before the success log line.
    ''' </summary>
    Public Event DistributionTextUpdated(text As String)

    Public Sub New(logger As TrnMagLogger)
        _logger = logger
        _distributionCodes = InitializeDistributionCodes()
    End Sub

    ''' <summary>
    ''' Keys are matched with the dictionary's default case-sensitive comparer, so "cq" is ignored
    ''' like any unknown code. A Nothing code makes ContainsKey throw, and the Catch logs that
    ''' instead of letting it propagate.
    ''' </summary>
    Public Sub SetDistributionCode(code As String)
        Try
            If Not _distributionCodes.ContainsKey(code) Then
                Return
            End If

            ' The code must be stored first because GenerateDistributionText reads _currentCode
            ' rather than taking a parameter.
            _currentCode = code
            Dim distributionText = GenerateDistributionText()
            ' An exception thrown by a handler lands in the Catch below, so the success message is
            ' not logged.
            RaiseEvent DistributionTextUpdated(distributionText)
            _logger.LogMessage($"Distribution code set to: {code}")
        Catch ex As Exception
            _logger.LogError("SetDistributionCode", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike SetDistributionCode, this does not catch exceptions, so a Nothing code throws to the
    ''' caller. For example, "CQ" gives "Cheques" and "ZZ" gives String.Empty.
    ''' </summary>
    Public Function GetCodeDescription(code As String) As String
        If _distributionCodes.ContainsKey(code) Then
            Return _distributionCodes(code)
        End If
        Return String.Empty
    End Function

    Public ReadOnly Property DistributionCodes As Dictionary(Of String, String)
        Get
            Return _distributionCodes
        End Get
    End Property
    ''' <summary>
    ''' Checks the table again because an entry can be removed through DistributionCodes after the
    ''' code was set.
    ''' </summary>
    Private Function GenerateDistributionText() As String
        If String.IsNullOrEmpty(_currentCode) OrElse Not _distributionCodes.ContainsKey(_currentCode) Then
            Return String.Empty
        End If
        ' For example, code "CQ" yields "Classifico como CQ - Cheques."
        Return $"Classifico como {_currentCode} - {_distributionCodes(_currentCode)}."
    End Function

    ''' <summary>
    ''' Each key must be unique, because a repeated key in the From initializer throws when the
    ''' constructor runs.
    ''' </summary>
    Private Function InitializeDistributionCodes() As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {"AA", "Crimes contra direitos de autor"},
            {"AE", "Crimes antieconómicos"},
            {"AF", "Acidentes de viação sem morte"},
            {"AG", "Acidentes de viação com morte"},
            {"AI", "Crimes contra a propriedade industrial"},
            {"AP", "Violência por agente de autoridade"},
            {"AV", "Violência contra agente de autoridade"},
            {"BD", "Burla e afins - desconhecidos"},
            {"BG", "Burla e afins -complexos/graves"},
            {"BJ", "Burla e afins - Polícia judiciária"},
            {"BO", "Burla e afins - genéricos"},
            {"BP", "Burla e afins - presos"},
            {"CF", "Crimes de mercado financeiro"},
            {"CG", "Corrupção e afins - complexos/graves"},
            {"CO", "Corrupção e afins - genéricos"},
            {"CP", "Corrupção e afins - presos"},
            {"CQ", "Cheques"},
            {"DE", "Distribuição específica"},
            {"DO", "Desconhecidos - genéricos"},
            {"EC", "Droga - muito complexos ou graves"},
            {"EJ", "Droga - Polícia Judiciária"},
            {"EO", "Droga - genéricos"},
            {"EP", "Droga - presos"},
            {"FG", "Fiscais - muitos complexos ou graves"},
            {"FO", "Fiscais"},
            {"HO", "Homicídio - genéricos"},
            {"HP", "Homicídio - Presos"},
            {"IJ", "Comuns - Polícia Judiciária"},
            {"IO", "Comuns - genéricos"},
            {"IP", "Comuns - presos"},
            {"JO", "Abusos liberdade de imprensa"},
            {"JP", "Comuns - Presos - Policia Judiciária"},
            {"LG", "Sexuais - Menores - presos"},
            {"LJ", "Sexuais - Menores - Policia Judiciária"},
            {"LM", "Sexuais - Menores"},
            {"LO", "Sexuais - Genéricos"},
            {"LP", "Sexuais - Presos"},
            {"MI", "Crimes militares"},
            {"NM", "Homicídios/of.ensa Int. fís. Viol.'legis artis'"},
            {"OB", "Óbitos com realização de autópsia"},
            {"PE", "Criminalidade em comunidade escolar"},
            {"PR", "Procurador da República"},
            {"PS", "Criminalidade contra profissionais de saúde"},
            {"PV", "Criminalidade contra pessoas vulneráveis"},
            {"QG", "Informáticos -Complexos ou graves"},
            {"QO", "Informáticos - Genéricos"},
            {"QP", "Informáticos - Presos"},
            {"RD", "Roubos - Desconhecidos"},
            {"RG", "Roubos e outra criminalidade violenta"},
            {"RO", "Roubos - Genéricos"},
            {"RP", "Roubos - Presos"},
            {"SD", "Simplificados - Diversos"},
            {"SO", "Simplificados - Rodoviários"},
            {"TO", "Turno - secção central"},
            {"UJ", "Imigração Ilegal - Policia Judiciária"},
            {"UO", "Imigração Ilegal - Genéricos"},
            {"UP", "Imigração Ilegal - Presos"},
            {"VG", "Violência doméstica e de género"},
            {"VO", "Violência doméstica - outros"}
        }
    End Function
End Class
