Namespace SocketServer
''' <summary>
''' Texts of the M-Bus master: "it-IT" gives Italian, "de-DE" German, any other culture English.
''' SetLabels fills the text members for Language; GetString returns a message by its number.
''' </summary>
Public Class UserMessages

    ''' <summary>
    ''' Holds the culture name that Pick compares against. It stays Nothing until Language is set. A
    ''' Nothing string compares equal to "" in Visual Basic, so it matches neither case in Pick, and
    ''' English is used until then.
    ''' </summary>
    Private _Language As String

    ' Window, tabs and controls
    Public Title, tabCounters, tabReadings, tabConfig, tabCommand, tabMonitor, tabStorage As String
    ''' <summary>
    ''' These public text fields are Nothing until SetLabels runs. Each SetLabels call writes them
    ''' once from the Language current at that moment, so they do not follow later Language changes
    ''' until SetLabels is called again.
    ''' </summary>
    Public lblCounterList, lblAliasName, lblPrimaryAdr, lblInterfaceID, lblSearchTesting As String
    Public lblDetails, lblManuf, lblStatus, lblVersion, lblMedium, lblRepeat, lblEvery As String
    Public lblCOMPort, lblCOMBaudRate, lblCfgCurInfo As String
    Public lblSetPrimaryAdr, lblSetSecondaryAdr, lblSetBaudRate, lblSetDateTime, lblSetManufacturer As String
    Public lblCField, lblAField, lblCIField, lblDataField, lblActiveEnergy, lblReactiveEnergy As String
    Public lblCmdDetails, lblInit, lblStartStorage, lblStopStorage, lblDecSeparator As String
    Public boxManagement, boxCountersList, boxSearch, boxCounterSettings, boxPCCom As String
    Public boxEnergy, boxMaintenance, boxMBusCommand, boxParameterSet, boxAdvancedSettings As String
    ''' <summary>
    ''' The button caption fields are assigned together with all the other fields in SetLabels. No
    ''' other code here writes them.
    ''' </summary>
    Public btnImport, btnExport, btnStart, btnStop, btnAdd, btnContinue, btnNew, btnChange As String
    Public btnRemove, btnCancel, btnConfirm, btnRead, btnSend, btnStore, btnReset, btnInit As String
    Public btnParConfig, btnEnable As String
    Public chkParEnergy, chkParPower, chkParAll, rbtnComma, rbtnDot As String
    ''' <summary>
    ''' sStorageInactive and sStorageActive are a pair of state texts. sSelect is a prompt text.
    ''' Like the other fields, they are filled only by SetLabels.
    ''' </summary>
    Public sSelect, sStorageInactive, sStorageActive As String

    ''' <summary>
    ''' Messages by number, in the same order in the three arrays; 0 and 25 are not used.
    ''' </summary>
    Private msgEngArray() As String = { _
        "", _
        "Command sent successfully.", _
        "The data field is empty.", _
        "Invalid secondary address: 8 digits are required.", _
        "Invalid primary address (A field).", _
        "Invalid CI field.", _
        "Invalid C field.", _
        "The counter has no primary address.", _
        "Setting sent successfully.", _
        "Error while saving the counters file.", _
        "Counter changed.", _
        "Enter an alias.", _
        "This alias is already present.", _
        "Counter added.", _
        "Remove the selected counter?", _
        "Counters file exported to:", _
        "Counters file imported.", _
        "The counters file (counters.xml) was not found.", _
        "Manufacturer stored.", _
        "Error while saving the settings.", _
        "Invalid repeat interval: enter 1 to 3600 seconds.", _
        "Initialise the counter (SND_NKE)?", _
        "Reset the selected energies?", _
        "Invalid data field: one or two hex digits per byte.", _
        "The counters file could not be read.", _
        "", _
        "Counter found.", _
        "Counter added to the counter list.", _
        "This primary address is already present.", _
        "Select at least one energy type.", _
        "Command executed successfully.", _
        "Send the parameter set to the counter?", _
        "Set the interface type?", _
        "Status: phase L1 missing", _
        "Status: phase L2 missing", _
        "Status: phase L3 missing", _
        "Status: phase L1 reversed", _
        "Status: phase L2 reversed", _
        "Status: phase L3 reversed", _
        "The data path in the registry is wrong."}

    ''' <summary>
    ''' The Italian array must stay index-aligned with msgEngArray and msgDeArray. Each array has 40
    ''' entries, so valid message numbers run from 0 to 39. A text added to only one array would
    ''' shift or break lookups in the other languages.
    ''' </summary>
    Private msgItaArray() As String = { _
        "", _
        "Comando inviato con successo.", _
        "Il campo dati è vuoto.", _
        "Indirizzo secondario non valido: sono richieste 8 cifre.", _
        "Indirizzo primario (campo A) non valido.", _
        "Campo CI non valido.", _
        "Campo C non valido.", _
        "Il contatore non ha un indirizzo primario.", _
        "Impostazione inviata con successo.", _
        "Errore nel salvataggio del file dei contatori.", _
        "Contatore modificato.", _
        "Inserire un alias.", _
        "Alias già presente.", _
        "Contatore aggiunto.", _
        "Rimuovere il contatore selezionato?", _
        "File dei contatori esportato in:", _
        "File dei contatori importato.", _
        "File dei contatori (counters.xml) non trovato.", _
        "Costruttore memorizzato.", _
        "Errore nel salvataggio delle impostazioni.", _
        "Intervallo di ripetizione non valido: inserire da 1 a 3600 secondi.", _
        "Inizializzare il contatore (SND_NKE)?", _
        "Azzerare le energie selezionate?", _
        "Campo dati non valido: una o due cifre esadecimali per byte.", _
        "Impossibile leggere il file dei contatori.", _
        "", _
        "Contatore trovato.", _
        "Contatore aggiunto alla lista.", _
        "Indirizzo primario già presente.", _
        "Selezionare almeno un tipo di energia.", _
        "Comando eseguito con successo.", _
        "Inviare il set di parametri al contatore?", _
        "Impostare il tipo di interfaccia?", _
        "Stato: fase L1 mancante", _
        "Stato: fase L2 mancante", _
        "Stato: fase L3 mancante", _
        "Stato: fase L1 invertita", _
        "Stato: fase L2 invertita", _
        "Stato: fase L3 invertita", _
        "Il percorso dei dati nel registro è errato."}

    ''' <summary>
    ''' The German array follows the same numbering as the English and Italian arrays. Entry 20 in
    ''' every array is the repeat-interval message, and entries 33 to 38 are the six phase status
    ''' texts.
    ''' </summary>
    Private msgDeArray() As String = { _
        "", _
        "Befehl erfolgreich gesendet.", _
        "Das Datenfeld ist leer.", _
        "Ungültige Sekundäradresse: 8 Ziffern erforderlich.", _
        "Ungültige Primäradresse (A-Feld).", _
        "Ungültiges CI-Feld.", _
        "Ungültiges C-Feld.", _
        "Der Zähler hat keine Primäradresse.", _
        "Einstellung erfolgreich gesendet.", _
        "Fehler beim Speichern der Zählerdatei.", _
        "Zähler geändert.", _
        "Bitte einen Alias eingeben.", _
        "Dieser Alias ist bereits vorhanden.", _
        "Zähler hinzugefügt.", _
        "Ausgewählten Zähler entfernen?", _
        "Zählerdatei exportiert nach:", _
        "Zählerdatei importiert.", _
        "Die Zählerdatei (counters.xml) wurde nicht gefunden.", _
        "Hersteller gespeichert.", _
        "Fehler beim Speichern der Einstellungen.", _
        "Ungültiges Intervall: 1 bis 3600 Sekunden eingeben.", _
        "Zähler initialisieren (SND_NKE)?", _
        "Ausgewählte Energien zurücksetzen?", _
        "Ungültiges Datenfeld: eine oder zwei Hexziffern je Byte.", _
        "Die Zählerdatei konnte nicht gelesen werden.", _
        "", _
        "Zähler gefunden.", _
        "Zähler zur Zählerliste hinzugefügt.", _
        "Diese Primäradresse ist bereits vorhanden.", _
        "Mindestens eine Energieart auswählen.", _
        "Befehl erfolgreich ausgeführt.", _
        "Parametersatz an den Zähler senden?", _
        "Schnittstellentyp einstellen?", _
        "Status: Phase L1 fehlt", _
        "Status: Phase L2 fehlt", _
        "Status: Phase L3 fehlt", _
        "Status: Phase L1 vertauscht", _
        "Status: Phase L2 vertauscht", _
        "Status: Phase L3 vertauscht", _
        "Der Datenpfad in der Registry ist falsch."}

    ''' <summary>
    ''' Looks up a message by number in the current language. Unlike the label fields, the result
    ''' depends on Language at call time, so no SetLabels call is needed first. For example,
    ''' GetString(12) with Language "de-DE" returns the German duplicate-alias text.
    ''' </summary>
    Public Function GetString(ByVal nIndex As Integer) As String
        ' All three arrays are indexed before Pick chooses one. A number outside 0 to 39 therefore
        ' raises an IndexOutOfRangeException in every language, not only in the selected one.
        ' Numbers 0 and 25 return an empty string in all three languages.
        Return Pick(msgEngArray(nIndex), msgItaArray(nIndex), msgDeArray(nIndex))
    End Function

    ' Picks the text of the current language
    Private Function Pick(ByVal sEng As String, ByVal sIta As String, ByVal sDe As String) As String
        ' Matching is by exact culture name. "it-IT" yields the Italian argument and "de-DE" the
        ' German one. A neutral name such as "it", another region such as "de-AT", or Nothing
        ' falls through to English.
        Select Case _Language
            Case "it-IT"
                Return sIta
            Case "de-DE"
                Return sDe
            ' English is the fallback for every unrecognised culture. This means the English array
            ' and the English arguments are the ones returned when the language is unknown or
            ' unset.
            Case Else
                Return sEng
        End Select
    End Function

    ''' <summary>
    ''' Assigns every text field from Language, mostly through Pick with an English, Italian and
    ''' German argument in that order. It must run after Language is set. Calling it again after a
    ''' language change overwrites every field, so callers that switch languages must call it again.
    ''' </summary>
    Public Sub SetLabels()
        ' Title is assigned directly rather than through Pick, so it reads the same in all three
        ' languages. tabMonitor and lblAliasName below are handled the same way.
        Title = "M-Bus Master"
        tabCounters = Pick("Counters", "Contatori", "Zähler")
        tabReadings = Pick("Readings", "Letture", "Auslesen")
        tabConfig = Pick("Config", "Configurazione", "Konfiguration")
        tabCommand = Pick("Command", "Comandi", "Befehle")
        tabMonitor = "Monitor"
        tabStorage = Pick("Storage", "Memorizzazione", "Speicherung")

        lblCounterList = Pick("Counter list", "Lista contatori", "Zählerliste")
        lblAliasName = "Alias"
        lblPrimaryAdr = Pick("Primary address", "Indirizzo primario", "Primäradresse")
        ' lblInterfaceID carries the secondary-address text, despite what its name suggests. Code
        ' that reads the field gets "Secondary address" or its translation.
        lblInterfaceID = Pick("Secondary address", "Indirizzo secondario", "Sekundäradresse")
        lblSearchTesting = Pick("Testing address", "Indirizzo in prova", "Geprüfte Adresse")
        ' Pick is still called here even though the English and German strings are identical. With
        ' Language "de-DE", "Details" is returned unchanged, and the Italian argument is used only
        ' for "it-IT". The same holds for lblStatus and lblVersion.
        lblDetails = Pick("Details", "Dettagli", "Details")
        lblManuf = Pick("Manufacturer", "Costruttore", "Hersteller")
        lblStatus = Pick("Status", "Stato", "Status")
        lblVersion = Pick("Version", "Versione", "Version")
        lblMedium = Pick("Medium", "Mezzo", "Medium")
        lblRepeat = Pick("Repeat", "Ripeti", "Wiederholen")
        lblEvery = Pick("every", "ogni", "alle")
        lblCOMPort = Pick("COM port", "Porta COM", "COM-Port")
        lblCOMBaudRate = Pick("Baud rate", "Velocità", "Baudrate")
        lblCfgCurInfo = Pick("Current addresses", "Indirizzi attuali", "Aktuelle Adressen")
        lblSetPrimaryAdr = Pick("New primary address", "Nuovo indirizzo primario", "Neue Primäradresse")
        lblSetSecondaryAdr = Pick("New secondary address", "Nuovo indirizzo secondario", "Neue Sekundäradresse")
        lblSetBaudRate = Pick("New baud rate", "Nuova velocità", "Neue Baudrate")
        lblSetDateTime = Pick("Date and time", "Data e ora", "Datum und Uhrzeit")
        lblSetManufacturer = Pick("Manufacturer", "Costruttore", "Hersteller")
        lblCField = Pick("C field", "Campo C", "C-Feld")
        lblAField = Pick("A field", "Campo A", "A-Feld")
        lblCIField = Pick("CI field", "Campo CI", "CI-Feld")
        lblDataField = Pick("Data field (hex bytes)", "Campo dati (byte esadecimali)", "Datenfeld (Hex-Bytes)")
        lblActiveEnergy = Pick("Active energy", "Energia attiva", "Wirkenergie")
        lblReactiveEnergy = Pick("Reactive energy", "Energia reattiva", "Blindenergie")
        lblCmdDetails = Pick("Addresses", "Indirizzi", "Adressen")
        ' The SND_NKE label repeats the wording of message 21. A change to one text may need the
        ' matching change in all three message arrays to keep the two consistent.
        lblInit = Pick("Initialise the counter (SND_NKE)", "Inizializza il contatore (SND_NKE)", "Zähler initialisieren (SND_NKE)")
        lblStartStorage = Pick("Start time", "Ora di inizio", "Startzeit")
        lblStopStorage = Pick("Stop time", "Ora di fine", "Stoppzeit")
        lblDecSeparator = Pick("Decimal separator", "Separatore decimale", "Dezimaltrennzeichen")

        boxManagement = Pick("Management", "Gestione", "Verwaltung")
        boxCountersList = Pick("Counters", "Contatori", "Zähler")
        boxSearch = Pick("Search", "Ricerca", "Suche")
        boxCounterSettings = Pick("Counter settings", "Impostazioni contatore", "Zählereinstellungen")
        boxPCCom = Pick("PC port", "Porta del PC", "PC-Schnittstelle")
        ' boxEnergy is the energy-reset group title. Its wording pairs with message 22 and with
        ' the Energy, Power and All check box texts assigned below.
        boxEnergy = Pick("Energy reset", "Azzeramento energia", "Energie zurücksetzen")
        boxMaintenance = Pick("Maintenance", "Manutenzione", "Wartung")
        boxMBusCommand = Pick("M-Bus command", "Comando M-Bus", "M-Bus-Befehl")
        boxParameterSet = Pick("Parameter set", "Set di parametri", "Parametersatz")
        boxAdvancedSettings = Pick("Advanced settings", "Impostazioni avanzate", "Erweiterte Einstellungen")

        btnImport = Pick("Import", "Importa", "Importieren")
        btnExport = Pick("Export", "Esporta", "Exportieren")
        btnStart = Pick("Start", "Avvia", "Start")
        btnStop = Pick("Stop", "Ferma", "Stopp")
        btnAdd = Pick("Add", "Aggiungi", "Hinzufügen")
        btnContinue = Pick("Continue", "Continua", "Weiter")
        btnNew = Pick("New", "Nuovo", "Neu")
        btnChange = Pick("Change", "Modifica", "Ändern")
        btnRemove = Pick("Remove", "Rimuovi", "Entfernen")
        btnCancel = Pick("Cancel", "Annulla", "Abbrechen")
        btnConfirm = Pick("Confirm", "Conferma", "Bestätigen")
        btnRead = Pick("Read", "Leggi", "Auslesen")
        btnSend = Pick("Send", "Invia", "Senden")
        btnStore = Pick("Store", "Memorizza", "Speichern")
        btnReset = Pick("Reset", "Azzera", "Zurücksetzen")
        btnInit = Pick("Initialise", "Inizializza", "Initialisieren")
        btnParConfig = Pick("Set", "Imposta", "Einstellen")
        ' btnEnable reads as a condition rather than an action. Its text refers to the start and
        ' stop times labelled by lblStartStorage and lblStopStorage.
        btnEnable = Pick("Between start and stop time", "Tra ora di inizio e di fine", "Zwischen Start- und Stoppzeit")

        chkParEnergy = Pick("Energy", "Energia", "Energie")
        chkParPower = Pick("Power", "Potenza", "Leistung")
        chkParAll = Pick("All", "Tutti", "Alle")
        ' The two radio button texts show the separator character in parentheses. The character is
        ' the same in every language; only the word before it is translated.
        rbtnComma = Pick("Comma (,)", "Virgola (,)", "Komma (,)")
        rbtnDot = Pick("Dot (.)", "Punto (.)", "Punkt (.)")

        ' The last three fields are assigned in the same pass as all the others. A language change
        ' leaves even these status strings unchanged until SetLabels is called again.
        sSelect = Pick("Select...", "Seleziona...", "Auswählen...")
        sStorageInactive = Pick("Storage inactive", "Memorizzazione non attiva", "Speicherung inaktiv")
        sStorageActive = Pick("Storage active", "Memorizzazione attiva", "Speicherung aktiv")
    End Sub

    ''' <summary>
    ''' Setting Language only stores the value. GetString follows a new value immediately, because
    ''' it calls Pick on every lookup. The label fields keep their old texts until SetLabels is
    ''' called again.
    ''' </summary>
    Public Property Language() As String
        Get
            ' Returns the stored culture name exactly as it was set, or Nothing before the first
            ' assignment. It is not normalised to the language actually in use, so reading it back
            ' can give "en-US" even though English texts are produced for it only as the fallback.
            Return _Language
        End Get
        Set(ByVal Value As String)
            ' "it-IT" and "de-DE" select Italian and German; any other value selects English.
            _Language = Value
        End Set
    End Property

End Class
End Namespace
