''' <summary>
''' Holds a fixed, ordered list of label strings that is filled once when an instance is built and
''' handed out through GetTipoPapelList. No file or user input is read, so every instance starts
''' with the same entries in the same order. The entries are plain text, and one contains a doubled
''' space. Code that compares saved strings against this list must therefore match the exact text,
''' including accents, punctuation and spacing.
''' </summary>
Public Class TipoPapelManager
    ''' <summary>
    ''' ReadOnly fixes only the reference, not the contents. Items can still be added or removed
    ''' through the list that GetTipoPapelList returns.
    ''' </summary>
    Private ReadOnly tipoPapelList As New List(Of String)

    Public Sub New()
        ' Filling happens here, so the list is complete before any caller can reach it. Each new
        ' manager builds its own separate copy.
        InitializeTipoPapelList()
    End Sub

    ''' <summary>
    ''' Entries keep the order written below, with no sorting or duplicate check. This method is
    ''' called only from the constructor. A second call would append the whole set again and
    ''' duplicate every entry.
    ''' </summary>
    Private Sub InitializeTipoPapelList()
        ' Add all the existing items to the list
        tipoPapelList.AddRange({
            "Abertura de Instrução",
            "Aceleração Processual ou Intervenção Hierarquica",
            "Acordo de pagamento - Artº 222º F, 1 CIRE",
            "Acordo Prévio Escrito -  Artº 17º D",
            "Acordo Prévio Escrito - Artº 222º D, 5",
            "Acusação Particular",
            "Alegações",
            "Anúncio",
            "Apoio Jud.",
            "Articulado Art. 98º - J do CPT",
            "Articulado superveniente",
            "Aviso de Recepção",
            "Carta Devolvida c/AR",
            "Carta Devolvida c/PR",
            "Carta Devolvida com PD",
            "Carta Precatória",
            "Carta Rogatória",
            "Certidão",
            "Certidão de Casamento",
            "Certidão de Dívida",
            "Certidão de Nascimento",
            "Certidão de Óbito",
            "Certificado Registo Criminal",
            "Cheque",
            "Circular",
            "Conhecimento Depósito",
            "Consulta ao Registo Informático de Execuções",
            "Contestação",
            "Declaração Eletrónica de Adesão",
            "Denúncia",
            "Diário da República",
            "E-Mail - Recibos",
            "Embargo",
            "Encerramento - Artº 17º G, 1",
            "Encerramento - Artº 222º G, 1",
            "Exec. Sentença",
            "Execução - Emissão de certidão",
            "Execução - Reclamação de ato",
            "Execução - Redução/isenção da penhora",
            "Execução - Requerimento para outras questões",
            "Execução por Custas/Multa",
            "Factura",
            "Fax",
            "Ficha de Atendimento",
            "Guia",
            "Guia de Depósito",
            "Guia de Objectos",
            "Indicação de NIB a Agente de Execução",
            "Informação de Identidade Civil",
            "Justificação de Falta",
            "Lista Provisória de Credores - Artº 17º D",
            "Lista Provisória de Credores - Artº 222º D, 3",
            "Mandado",
            "Mandado de Condução",
            "Mandado de Detenção",
            "Nom. Patrono/De. Oficioso",
            "Notificação Judicial Avulsa",
            "Ofício",
            "Ofício Precatório",
            "Oposição",
            "Outros",
            "Parecer nos termos do art.º 222º G, 4 CIRE",
            "Participação",
            "Participação (Aditamento)",
            "Pedido Cível",
            "Petição",
            "Petição Inicial (117º nº 1 a) CPT)",
            "Plano de recuperação - Artº 17º F, 1 CIRE",
            "Plano de recuperação - Artº 17º F, 4 CIRE",
            "Postal/Carta Devolvida",
            "Processo",
            "Proposta em Carta Fechada",
            "Prova de Depósito-CTT",
            "Prova de Pagamento NIP/DUC",
            "Prova de Recepção",
            "Provimento",
            "Publicidade da Venda Antecipada",
            "Queixa",
            "Recibo",
            "Recibo Boletim Registo Criminal",
            "Recibo Contumácia",
            "Reclamação Créditos",
            "Recurso",
            "Recurso em separado",
            "Relatório",
            "Relatório de Autópsia",
            "Relatório Médico",
            "Réplica",
            "Requerimento",
            "Requerimento (117º nº 1 b) CPT)",
            "Requerimento (Início de Processo)",
            "Requerimento a AE - Indicação de bens à penhora",
            "Requerimento Executivo",
            "Requerimento Probatório",
            "Requisição de Processo",
            "Resposta",
            "Resposta a Quesitos",
            "Resultado da Votação - Artº 17º F, 4 CIRE",
            "Resultado da Votação - Artº 17º F, 6 CIRE",
            "Resultado da Votação - Artº 222º F, 4 CIRE",
            "Rol de Testemunhas",
            "Tréplica",
            "Vale Postal"
        })
    End Sub

    ''' <summary>
    ''' Any display or selection built from this result shows the entries in the order they were
    ''' added.
    ''' </summary>
    Public Function GetTipoPapelList() As List(Of String)
        ' Returns the live internal list, not a copy. A change made by one caller is seen by every
        ' later caller of the same instance.
        Return tipoPapelList
    End Function
End Class
