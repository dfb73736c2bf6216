''' <summary>
''' The kinds of registo, distribuição e autuação that TrnMagRDAManager writes a text for.
''' </summary>
Public Enum RDAType
    None
    Inquerito
    CartaPrecatoria
    CartaRogatoria
    AcaoPrevencaoEconomica
    AcaoPrevencaoArmas
    AutosNoticia
    Denuncias
    MedidasPoliciaCorrespondencia
    MedidasPoliciaSuspeito
    MedidasPoliciaArmas
    MedidasPoliciaMetais
    MedidasPoliciaLocalizacao
    MedidasPoliciaOutras
    MedidasPoliciaRevista
    MDEAudicao
    ObitosDispensa
    PessoasDesaparecidas
    LiquidacaoBens
    ProcessoSumario
End Enum
