''' <summary>
''' Builds a fixed Portuguese registration sentence from a chosen procedure type and, for inquiries
''' only, a crime label, then publishes it through RDATextUpdated. The constructor loads the crime
''' list from crimes.txt in the config folder before any other call. SetRDAType stores the selection
''' and calls GenerateRDAText, which maps the type through GetRDATypeText. It then raises the event
''' and logs. Errors are logged and swallowed rather than thrown.
''' </summary>
Public Class TrnMagRDAManager
   Private ReadOnly _logger As TrnMagLogger
   Private ReadOnly _configPath As String
   Private _crimeTypes As List(Of String)
   Private _currentRDAType As RDAType = RDAType.None
   Private _currentCrimeType As String = String.Empty

   Public Event RDATextUpdated(text As String)

   Public Sub New(configPath As String, logger As TrnMagLogger)
      _configPath = configPath
      _logger = logger
      _crimeTypes = New List(Of String)
      InitializeCrimeTypes()
   End Sub

   Public Sub SetRDAType(type As RDAType, Optional crimeType As String = "")
      Try
         _currentRDAType = type
         ' The crime label survives only for Inquerito, so SetRDAType(CartaPrecatoria, "Furto")
         ' stores an empty crime and no stale crime reaches the text.
         _currentCrimeType = If(type = RDAType.Inquerito, crimeType, String.Empty)

         ' Gerar o texto RDA com base nas configurações atuais
         Dim rdaText = GenerateRDAText()

         ' The event fires even when generation failed and returned an empty string; the log line
         ' reports the crime argument as passed, not the stored value.
         RaiseEvent RDATextUpdated(rdaText)
         _logger.LogMessage($"RDA Type set to {type}, Crime Type: {crimeType}")
      Catch ex As Exception
         _logger.LogError("SetRDAType", ex)
      End Try
   End Sub

   ' Método público para lista de crimes
   Public Function GetCrimeTypes() As List(Of String)
      ' A copy is returned so callers cannot alter the internal list.
      Return New List(Of String)(_crimeTypes)
   End Function

   ' Método privado para gerar o texto RDA
   Private Function GenerateRDAText() As String
      Try
         Dim rdaText = "Registe, Distribua e Autue como "
         rdaText += GetRDATypeText(_currentRDAType)

         ' For Inquerito with crime "Furto" the result is "Registe, Distribua e Autue como
         ' Inquérito - Crime - (Furto)."; a blank or whitespace crime omits the suffix.
         If _currentRDAType = RDAType.Inquerito AndAlso
       Not String.IsNullOrWhiteSpace(_currentCrimeType) Then
            rdaText += $" - Crime - ({_currentCrimeType})"
         End If

         rdaText += "."
         Return rdaText
      Catch ex As Exception
         _logger.LogError("GenerateRDAText", ex)
         Return String.Empty
      End Try
   End Function

   Private Sub InitializeCrimeTypes()
      Try
         Dim crimesFile = IO.Path.Combine(_configPath, "crimes.txt")

         ' The folder is created if missing, but the file is only read when present; without it
         ' the list stays empty from the constructor.
         If Not IO.Directory.Exists(_configPath) Then
            IO.Directory.CreateDirectory(_configPath)
         End If

         If IO.File.Exists(crimesFile) Then
            ' Blank lines are dropped and the rest trimmed before Distinct, so " Furto" and
            ' "Furto" collapse into one entry, then sorted with the default string comparer.
            _crimeTypes = IO.File.ReadAllLines(crimesFile).
               Where(Function(line) Not String.IsNullOrWhiteSpace(line)).
               Select(Function(line) line.Trim()).
               Distinct().
               OrderBy(Function(x) x).
               ToList()
         End If
         _logger.LogMessage("Crime types initialized")
      Catch ex As Exception
         _logger.LogError("InitializeCrimeTypes", ex)
         ' Any read failure resets to an empty list, so GetCrimeTypes never returns a partial one.
         _crimeTypes = New List(Of String)
      End Try
   End Sub

   Private Function GetRDATypeText(rdaType As RDAType) As String
      Select Case rdaType
         Case RDAType.Inquerito : Return "Inquérito"
         Case RDAType.CartaPrecatoria : Return "Carta Precatória"
         Case RDAType.CartaRogatoria : Return "Carta Rogatória"
         Case RDAType.AcaoPrevencaoEconomica : Return "Ação de Prevenção - Criminalidade económico-financeira"
         Case RDAType.AcaoPrevencaoArmas : Return "Ação de Prevenção - Lei das Armas (Lei 5/2006 de 23/02)"
         Case RDAType.AutosNoticia : Return "Autos de notícia/Participação sem queixa"
         Case RDAType.Denuncias : Return "Denúncias anónimas"
         Case RDAType.MedidasPoliciaCorrespondencia : Return "Medidas de Polícia - Apreensão de correspondência"
         Case RDAType.MedidasPoliciaSuspeito : Return "Medidas de Polícia - Identificação de suspeito"
         Case RDAType.MedidasPoliciaArmas : Return "Medidas de Polícia - Lei das Armas (Lei 5/2006 de 23/02)"
         Case RDAType.MedidasPoliciaMetais : Return "Medidas de Polícia - Metais não preciosos (Lei 54/2012 de 06/09)"
         Case RDAType.MedidasPoliciaLocalizacao : Return "Medidas de Polícia - Localização celular"
         Case RDAType.MedidasPoliciaOutras : Return "Medidas de Polícia - Outras"
         Case RDAType.MedidasPoliciaRevista : Return "Medidas de Polícia - Revista a pessoas"
         Case RDAType.MDEAudicao : Return "MDE- Audição de detido (artª.19º Lei 65/2003-23/08)"
         Case RDAType.ObitosDispensa : Return "Óbitos - Dispensa de Autópsia"
         Case RDAType.PessoasDesaparecidas : Return "Pessoas desaparecidas"
         Case RDAType.LiquidacaoBens : Return "Liquidação para perda de bens (Lei 5/20025 de 11/01)"
         Case RDAType.ProcessoSumario : Return "Processo sumário - Fase preliminar"
         ' None or any unmapped value yields an empty label, giving "Registe, Distribua e Autue
         ' como ."
         Case Else : Return String.Empty
      End Select
   End Function

End Class
