Module VarGlobali
    ' Lingua dei messaggi: "ITA" se l'interfaccia del sistema è in italiano, altrimenti "ENG"
    Public language As String = If(Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName = "it", "ITA", "ENG")
End Module
