' Drives M-Bus meters over a serial port. It builds short, control and long frames, writes them,
' reads the reply and checks its link layer. For data replies it splits the variable data blocks
' into per-record arrays, which the Get methods then label, scale and format. Each of REQ_UD2,
' SendGenericFrame, SND_UD and SND_NKE opens the port with the COMPort and COMBaudRate settings,
' sends one frame, calls DoRead and closes the port again. The send methods record the target
' address in cReadAddress, which ParseDataLink compares with the reply. Errors go through
' SetErrorMessage, which keeps a code and a text in the language chosen by Language.
Namespace SocketServer
''' <summary>
''' Holds the results of the last exchange in fields, so Get methods and RecordCount describe only
''' the most recent successful REQ_UD2 or SendGenericFrame reply; a new read overwrites them record
''' by record.
''' </summary>
Public Class MBusProtocol

    ' Quick and Info Return Values

    Public Enum ErrCodes
        ''' <summary>
        ''' These values index errDeArray, errItArray and errEngArray, so a new code must be added
        ''' at the same position in all three. COMPort also rewrites the OPEN_COM_FAILED entry.
        ''' </summary>
        OK                              'Kein Fehler
        NO_ANSWER                       'Keine Antwort seitens Zähler
        DATA_LINK                       'Fehler in Antwortmeldung (DATA LINK-Ebene)
        DATA_LINK_CHECKSUM              'Fehler in Antwortmeldung (checksum)
        MBUS_DEVICE_ERROR               'Fehler in M-BUS-Einheit
        CMD_NOT_SUPPORTED               'Steuerbefehl (CI) nicht zulässig
        DIFE_SYNTAX_ERROR               'Syntaxfehler (DIFE)
        VIFE_SYNTAX_ERROR               'Syntaxfehler (VIFE)
        DATA_TOO_LONG                   'Syntaxfehler (Datenfeld zu lang)
        DATA_TYPE_NOT_SUPPORTED         'Datentyp nicht zulässig
        INDEX_OUT_OF_BOUNDARY           'Index außerhalb Gültigkeitsbereich
        UNIT_TYPE_NOT_SUPPORTED         'Meßwerteinheit nicht zulässig
        INVALID_DATE_TIME               'Feld Datum/Uhrzeit ungültig
        INVALID_DATA_FIELD_LENGTH       'Länge Datenfeld unzulässig (> 252)
        INVALID_MANUFACTURER            'String Hersteller unzulässig
        INVALID_PRIMARY_ADR             'Hauptadresse ungültig
        OPEN_COM_FAILED                 'Freischaltung COM-Port fehlgeschlagen
        INVALID_SUBSET_STRING           'String zur Selektion der Meßgrößen unzulässig
        NO_PROFILE                      'String Profil nicht vorhanden
        SET_TYPE_FAILURE                'Fehler bei Konfiguration Schnittstellentyp
        LAST
    End Enum

    ''' <summary>
    ''' Values index sItaTypeNames and sEngTypeNames through _CounterType in SetTypeName, so their
    ''' order must match those tables; _ERROR lies past the end of both.
    ''' </summary>
    Public Enum CounterTypes
        _1P             'Analizzatore monofase default
        _3P             'Analizzatore trifase default
        _1P_POWER       'Profilo potenza monofase
        _3P_POWER       'Profilo potenza trifase
        _1P_ENERGY      'Profilo energia monofase
        _3P_ENERGY      'Profilo energia trifase
        _1P_T2          'Contatore energia default monofase
        _3P_T2          'Contatore energia default trifase
        _ERROR
    End Enum

    ''' <summary>
    ''' DoRead returns these; callers test for a specific one: SND_UD and SND_NKE need PARSE_ACK,
    ''' REQ_UD2 needs PARSE_LONG_FRAME, and SendGenericFrame accepts anything but PARSE_ERROR.
    ''' </summary>
    Private Enum ParsingCodes
        'Codes of exit
        PARSE_ERROR = -1
        PARSE_ACK
        PARSE_LONG_FRAME
    End Enum

    ''' <summary>
    ''' Raised by DoRead and SetInterfaceType with the buffer taken from the port and the count of
    ''' bytes read; only the first nLength bytes belong to the reply.
    ''' </summary>
    Public Event MsgReceived(ByVal myBuffer() As Byte, ByVal nLength As Integer)
    ''' <summary>
    ''' Raised after each frame is written, with the exact bytes sent, so listeners can log both
    ''' directions.
    ''' </summary>
    Public Event MsgSent(ByVal myBuffer() As Byte)
    Public Event MsgDiagnostic(ByVal sDiagnostic As String)

    ''' <summary>
    ''' Replaced by a new instance on every OpenComPort call, so port settings never carry over from
    ''' one transaction to the next.
    ''' </summary>
    Private WithEvents moRS232 As Rs232

    ''' <summary>
    ''' Caps the records accepted from one reply; FillInVblockArray fails with INDEX_OUT_OF_BOUNDARY
    ''' when a 101st DIF would start.
    ''' </summary>
    Private Const MAX_VALUES As Integer = 100       'max values in a s rsp
    ''' <summary>
    ''' Caps the stored bytes of one record, including the length byte of variable-length data; the
    ''' parser and GetValue both check against it.
    ''' </summary>
    Private Const MAX_DATA_LENGTH As Integer = 20   'max length data field

    Private Const SINGLE_PHASE_COUNT As Integer = 11
    Private Const THREE_PHASE_COUNT As Integer = 33

    ''' <summary>
    ''' Passed to OpenComPort; the M-Bus transactions use PARITY_EVEN and SetInterfaceType uses
    ''' PARITY_NONE.
    ''' </summary>
    Public Const PARITY_NONE As Integer = 0
    Public Const PARITY_EVEN As Integer = 1

    ''' <summary>
    ''' States of the FillInVblockArray state machine, kept in nExtension; the byte being read
    ''' decides the next state through its bit 7.
    ''' </summary>
    Private Const PARSE_DIF As Integer = 0
    Private Const PARSE_DIFE As Integer = 1
    Private Const PARSE_VIF As Integer = 2
    Private Const PARSE_VIFE As Integer = 3
    Private Const PARSE_DATA As Integer = 4

    ''' <summary>
    ''' Filled by DoRead and read by ParseDataLink and FillInVblockArray, so both parsers see only
    ''' the most recent reply.
    ''' </summary>
    Private nRead As Integer
    Private myBuffer() As Byte
    ''' <summary>
    ''' Set by each Send method to the address written, then compared by ParseDataLink with byte 5
    ''' of the reply, so a reply from another address is rejected.
    ''' </summary>
    Private cReadAddress As Byte

    Private bCheckProfile As Boolean

    ''' <summary>
    ''' Fixed header of the last data reply, copied from bytes 7 to 16 of the long frame; the ID and
    ''' manufacturer are kept low byte first, as received.
    ''' </summary>
    Private fdh_IDNumber(3) As Byte
    Private fdh_Manufacturer(1) As Byte
    Private fdh_Version As Byte
    Private fdh_Medium As Byte
    Private fdh_Access_Nr As Byte
    Private fdh_Status As Byte

    ''' <summary>
    ''' One row per record across dif_array, dife_array, vif_array, vife_array and data_array; row k
    ''' of each describes the same record.
    ''' </summary>
    Private dif_array(MAX_VALUES) As Byte
    ' dife_array will step up to 10 from 01. this breaks the code below in some prog's. so change it to 11
    Private dife_array(MAX_VALUES, 10) As Byte
    Private vif_array(MAX_VALUES) As Byte
    ' vife_array will step up to 10 from 01. this breaks the code below in some prog's. so change it to 11
    Private vife_array(MAX_VALUES, 10) As Byte

    ''' <summary>
    ''' Raw data bytes of each record in received order; for DIF code D, entry 0 is the length byte
    ''' and the data starts at entry 1.
    ''' </summary>
    Private data_array(MAX_VALUES, MAX_DATA_LENGTH) As Byte

    ''' <summary>
    ''' Frame bytes checked by ParseDataLink: E5 is the single-byte acknowledge, 68 opens a long
    ''' frame, 16 closes every frame.
    ''' </summary>
    Private Const CHR_ACK = &HE5
    Private Const CHR_END_FRAME = &H16
    Private Const CHR_START_LONG_FRAME = &H68
    Private Const CHR_LONG_FRAME_RSP = &H8

    ''' <summary>
    ''' Used as the address byte when a meter is selected by its secondary address instead of its
    ''' primary one.
    ''' </summary>
    Private Const CHR_ADR_SECONDARY = &HFD
    Private Const CHR_CMD_REQ_UD2 = &H7B
    Private Const CHR_CMD_SND_UD_ALTERNATIVE = &H53
    Private Const CHR_CMD_SND_UD = &H73
    Private Const CHR_CMD_SND_NKE = &H40

    ''' <summary>
    ''' CI field values; the receive side accepts only CHR_CI_VARIABLE_DATA_RSP and reports the
    ''' error and alarm CIs as device errors.
    ''' </summary>
    Private Const CHR_CI_APPLICATION_RESET = &H50
    Private Const CHR_CI_DATA_FOR_METER = &H51
    Private Const CHR_CI_GEN_APP_ERROR = &H70
    Private Const CHR_CI_ALARM_STATUS = &H71
    Private Const CHR_CI_VARIABLE_DATA_RSP = &H72
    Private Const CHR_CI_FIXED_DATA_RSP = &H73

    ''' <summary>
    ''' CI values sent by SetBaudRate; each stands for the baud rate in its name.
    ''' </summary>
    Private Const CHR_CI_BAUD_300 = &HB8
    Private Const CHR_CI_BAUD_600 = &HB9
    Private Const CHR_CI_BAUD_1200 = &HBA
    Private Const CHR_CI_BAUD_2400 = &HBB
    Private Const CHR_CI_BAUD_4800 = &HBC
    Private Const CHR_CI_BAUD_9600 = &HBD
    Private Const CHR_CI_BAUD_19200 = &HBE
    Private Const CHR_CI_BAUD_38400 = &HBF

    ''' <summary>
    ''' Compared with vif_array after masking with &amp;H7F in GetUnit, so the extension bit does
    ''' not affect the match.
    ''' </summary>
    Private Const VIF_LINEAR_EXTENSION_1 As Integer = &H7B
    Private Const VIF_PLAIN_TEXT As Integer = &H7C
    Private Const VIF_LINEAR_EXTENSION_2 As Integer = &H7D
    Private Const VIF_READOUT_SELECTION As Integer = &H7E
    Private Const VIF_MANUFACTURER_SPECIFIC As Integer = &H7F

    ''' <summary>
    ''' Set only at the end of a complete FillInVblockArray pass; it bounds GetValue, GetUnit and
    ''' DumpVarDBlockArray.
    ''' </summary>
    Private _RecordCount As Integer
    Private _CounterType As Integer
    Private _CounterTypeName As String
    Private _ReadErrorMessage As String
    Private _ReadError As ErrCodes
    Private _COMBaudRate As String
    Private _COMPort As Integer

    ''' <summary>
    ''' "it-IT" and "de-DE" choose the Italian and German tables; any other value, including
    ''' Nothing, falls through to English.
    ''' </summary>
    Private _Language As String

    ''' <summary>
    ''' The three quantity tables hold the same 61 entries in the same order; nProfile gives the
    ''' index, which also selects the divisor in nScaleFactor.
    ''' </summary>
    Private sDeQuantities() As String = { _
        "Wirkenergie L1 T1, imp (kWh)", _
        "Wirkenergie L2 T1, imp (kWh)", _
        "Wirkenergie L3 T1, imp (kWh)", _
        "Wirkenergie Total T1, imp (kWh)", _
        "Wirkenergie L1 T2, imp (kWh)", _
        "Wirkenergie L2 T2, imp (kWh)", _
        "Wirkenergie L3 T2, imp (kWh)", _
        "Wirkenergie Total T2, imp (kWh)", _
        "Wirkleistung L1 (kW)", _
        "Wirkleistung L2 (kW)", _
        "Wirkleistung L3 (kW)", _
        "Wirkleistung Total (kW)", _
        "Wirkenergie L1 T1, exp (kWh)", _
        "Wirkenergie L2 T1, exp (kWh)", _
        "Wirkenergie L3 T1, exp (kWh)", _
        "Wirkenergie Total T1, exp (kWh)", _
        "Wirkenergie L1 T2, exp (kWh)", _
        "Wirkenergie L2 T2, exp (kWh)", _
        "Wirkenergie L3 T2, exp (kWh)", _
        "Wirkenergie Total T2, exp (kWh)", _
        "Blindenergie L1 T1, imp (kvarh)", _
        "Blindenergie L2 T1, imp (kvarh)", _
        "Blindenergie L3 T1, imp (kvarh)", _
        "Blindenergie Total T1, imp (kvarh)", _
        "Blindenergie L1 T2, imp (kvarh)", _
        "Blindenergie L2 T2, imp (kvarh)", _
        "Blindenergie L3 T2, imp (kvarh)", _
        "Blindenergie Total T2, imp (kvarh)", _
        "Blindenergie L1 T1, exp (kvarh)", _
        "Blindenergie L2 T1, exp (kvarh)", _
        "Blindenergie L3 T1, exp (kvarh)", _
        "Blindenergie Total T1, exp (kvarh)", _
        "Blindenergie L1 T2, exp (kvarh)", _
        "Blindenergie L2 T2, exp (kvarh)", _
        "Blindenergie L3 T2, exp (kvarh)", _
        "Blindenergie Total T2, exp (kvarh)", _
        "Blindleistung L1 (kvar)", _
        "Blindleistung L2 (kvar)", _
        "Blindleistung L3 (kvar)", _
        "Blindleistung Total (kvar)", _
        "Spannung L1-N (V)", _
        "Spannung L2-N (V)", _
        "Spannung L3-N (V)", _
        "Spannung L1-L2 (V)", _
        "Spannung L2-L3 (V)", _
        "Spannung L3-L1 (V)", _
        "Strom L1 (A)", _
        "Strom L2 (A)", _
        "Strom L3 (A)", _
        "Strom Total (A)", _
        "Scheinleistung L1 (kVA)", _
        "Scheinleistung L2 (kVA)", _
        "Scheinleistung L3 (kVA)", _
        "Scheinleistung Total (kVA)", _
        "Energienfaktor cos phi L1", _
        "Energienfaktor cos phi L2", _
        "Energienfaktor cos phi L3", _
        "Energienfaktor cos phi Total", _
        "Frequenz (Hz)", _
        "Status", _
        "Tarif"}

    Private sItaQuantities() As String = { _
        "Energia Attiva L1 T1, imp (kWh)", _
        "Energia Attiva L2 T1, imp (kWh)", _
        "Energia Attiva L3 T1, imp (kWh)", _
        "Energia Attiva Totale T1, imp (kWh)", _
        "Energia Attiva L1 T2, imp (kWh)", _
        "Energia Attiva L2 T2, imp (kWh)", _
        "Energia Attiva L3 T2, imp (kWh)", _
        "Energia Attiva Totale T2, imp (kWh)", _
        "Potenza Attiva L1 (kW)", _
        "Potenza Attiva L2 (kW)", _
        "Potenza Attiva L3 (kW)", _
        "Potenza Attiva Totale (kW)", _
        "Energia Attiva L1 T1, exp (kWh)", _
        "Energia Attiva L2 T1, exp (kWh)", _
        "Energia Attiva L3 T1, exp (kWh)", _
        "Energia Attiva Totale T1, exp (kWh)", _
        "Energia Attiva L1 T2, exp (kWh)", _
        "Energia Attiva L2 T2, exp (kWh)", _
        "Energia Attiva L3 T2, exp (kWh)", _
        "Energia Attiva Totale T2, exp (kWh)", _
        "Energia Reattiva L1 T1, imp (kvarh)", _
        "Energia Reattiva L2 T1, imp (kvarh)", _
        "Energia Reattiva L3 T1, imp (kvarh)", _
        "Energia Reattiva Totale T1, imp (kvarh)", _
        "Energia Reattiva L1 T2, imp (kvarh)", _
        "Energia Reattiva L2 T2, imp (kvarh)", _
        "Energia Reattiva L3 T2, imp (kvarh)", _
        "Energia Reattiva Totale T2, imp (kvarh)", _
        "Energia Reattiva L1 T1, exp (kvarh)", _
        "Energia Reattiva L2 T1, exp (kvarh)", _
        "Energia Reattiva L3 T1, exp (kvarh)", _
        "Energia Reattiva Totale T1, exp (kvarh)", _
        "Energia Reattiva L1 T2, exp (kvarh)", _
        "Energia Reattiva L2 T2, exp (kvarh)", _
        "Energia Reattiva L3 T2, exp (kvarh)", _
        "Energia Reattiva Totale T2, exp (kvarh)", _
        "Potenza Reattiva L1 (kvar)", _
        "Potenza Reattiva L2 (kvar)", _
        "Potenza Reattiva L3 (kvar)", _
        "Potenza Reattiva Totale (kvar)", _
        "Tensione L1-N (V)", _
        "Tensione L2-N (V)", _
        "Tensione L3-N (V)", _
        "Tensione L1-L2 (V)", _
        "Tensione L2-L3 (V)", _
        "Tensione L3-L1 (V)", _
        "Corrente L1 (A)", _
        "Corrente L2 (A)", _
        "Corrente L3 (A)", _
        "Corrente Totale (A)", _
        "Potenza Apparente L1 (kVA)", _
        "Potenza Apparente L2 (kVA)", _
        "Potenza Apparente L3 (kVA)", _
        "Potenza Apparente Totale (kVA)", _
        "Cos phi L1", _
        "Cos phi L2", _
        "Cos phi L3", _
        "Cos phi Totale", _
        "Frequenza (Hz)", _
        "Stato", _
        "Tariffa"}

    Private sEngQuantities() As String = { _
        "Active Energy L1 T1, imp (kWh)", _
        "Active Energy L2 T1, imp (kWh)", _
        "Active Energy L3 T1, imp (kWh)", _
        "Active Energy Total T1, imp (kWh)", _
        "Active Energy L1 T2, imp (kWh)", _
        "Active Energy L2 T2, imp (kWh)", _
        "Active Energy L3 T2, imp (kWh)", _
        "Active Energy Total T2, imp (kWh)", _
        "Active Power L1 (kW)", _
        "Active Power L2 (kW)", _
        "Active Power L3 (kW)", _
        "Active Power Total (kW)", _
        "Active Energy L1 T1, exp (kWh)", _
        "Active Energy L2 T1, exp (kWh)", _
        "Active Energy L3 T1, exp (kWh)", _
        "Active Energy Total T1, exp (kWh)", _
        "Active Energy L1 T2, exp (kWh)", _
        "Active Energy L2 T2, exp (kWh)", _
        "Active Energy L3 T2, exp (kWh)", _
        "Active Energy Total T2, exp (kWh)", _
        "Reactive Energy L1 T1, imp (kvarh)", _
        "Reactive Energy L2 T1, imp (kvarh)", _
        "Reactive Energy L3 T1, imp (kvarh)", _
        "Reactive Energy Total T1, imp (kvarh)", _
        "Reactive Energy L1 T2, imp (kvarh)", _
        "Reactive Energy L2 T2, imp (kvarh)", _
        "Reactive Energy L3 T2, imp (kvarh)", _
        "Reactive Energy Total T2, imp (kvarh)", _
        "Reactive Energy L1 T1, exp (kvarh)", _
        "Reactive Energy L2 T1, exp (kvarh)", _
        "Reactive Energy L3 T1, exp (kvarh)", _
        "Reactive Energy Total T1, exp (kvarh)", _
        "Reactive Energy L1 T2, exp (kvarh)", _
        "Reactive Energy L2 T2, exp (kvarh)", _
        "Reactive Energy L3 T2, exp (kvarh)", _
        "Reactive Energy Total T2, exp (kvarh)", _
        "Reactive Power L1 (kvar)", _
        "Reactive Power L2 (kvar)", _
        "Reactive Power L3 (kvar)", _
        "Reactive Power Total (kvar)", _
        "Voltage L1-N (V)", _
        "Voltage L2-N (V)", _
        "Voltage L3-N (V)", _
        "Voltage L1-L2 (V)", _
        "Voltage L2-L3 (V)", _
        "Voltage L3-L1 (V)", _
        "Current L1 (A)", _
        "Current L2 (A)", _
        "Current L3 (A)", _
        "Current Total (A)", _
        "Apparent Power L1 (kVA)", _
        "Apparent Power L2 (kVA)", _
        "Apparent Power L3 (kVA)", _
        "Apparent Power Total (kVA)", _
        "Power Factor cos phi L1", _
        "Power Factor cos phi L2", _
        "Power Factor cos phi L3", _
        "Power Factor cos phi Total", _
        "Frequency (Hz)", _
        "Status", _
        "Tariff"}

    ''' <summary>
    ''' Position in a profile is the record number in the reply and the value is a quantity index;
    ''' in nProfile3P, record 12 maps to 40, "Voltage L1-N (V)". Every profile ends with 60 then 59,
    ''' so the last two records are tariff and status.
    ''' </summary>
    Private nProfile3P() As Integer = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 40, 41, 42, 46, 47, 48, 49, 54, 55, 56, 57, 58, 60, 59}

    Private nProfile3P_Power() As Integer = {8, 9, 10, 11, 36, 37, 38, 39, 40, 41, 42, 43, 44, 45, 46, 47, 48, 49, 54, 55, 56, 57, 58, 60, 59}

    Private nProfile3P_Energy() As Integer = {20, 21, 22, 23, 24, 25, 26, 27, 12, 13, 14, 15, 16, 17, 18, 19, 28, 29, 30, 31, 32, 33, 34, 35, 60, 59}

    Private nProfile3P_T2() As Integer = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 60, 59}

    Private nProfile1P() As Integer = {0, 4, 8, 40, 46, 54, 58, 60, 59}
    Private nProfile1P_Power() As Integer = {8, 36, 40, 46, 54, 58, 60, 59}
    Private nProfile1P_Energy() As Integer = {20, 24, 12, 16, 28, 32, 60, 59}
    Private nProfile1P_T2() As Integer = {0, 4, 8, 60, 59}

    ''' <summary>
    ''' Divisor per quantity index, in the same order as the quantity tables: raw 2301 at index 40
    ''' becomes 230.1 V, raw 1234 at index 8 becomes 1.234 kW, and status and tariff (59, 60) stay
    ''' unscaled.
    ''' </summary>
    Private nScaleFactor() As Integer = { _
        1000, 1000, 1000, 1000, _
        1000, 1000, 1000, 1000, _
        1000, 1000, 1000, 1000, _
        1000, 1000, 1000, 1000, _
        1000, 1000, 1000, 1000, _
        1000, 1000, 1000, 1000, _
        1000, 1000, 1000, 1000, _
        1000, 1000, 1000, 1000, _
        1000, 1000, 1000, 1000, _
        1000, 1000, 1000, 1000, _
        10, 10, 10, 10, 10, 10, _
        1000, 1000, 1000, 1000, _
        100, 100, 100, 100, 100, 100, 100, 100, 10, 1, 1}

    ''' <summary>
    ''' Starts as 101 zeros, so before a profile is chosen every record maps to quantity 0;
    ''' SetProfile and FillInVblockArray then point it at one of the profile arrays, which also
    ''' changes its length.
    ''' </summary>
    Private nProfile(MAX_VALUES) As Integer

    ''' <summary>
    ''' Indexed by CounterTypes in SetTypeName; German has no table and gets the English names.
    ''' </summary>
    Private sItaTypeNames() As String = { _
        "1P Analizzatore default", _
        "3P Analizzatore default", _
        "1P Profilo potenza", _
        "3P Profilo potenza", _
        "1P Profilo energia", _
        "3P Profilo energia", _
        "1P Contatore energia default", _
        "3P Contatore energia default"}

    Private sEngTypeNames() As String = { _
        "1P Analyzer default", _
        "3P Analyzer default", _
        "1P Power profile", _
        "3P Power profile", _
        "1P Energy profile", _
        "3P Energy profile", _
        "1P E-counter default", _
        "3P E-counter default"}

    ''' <summary>
    ''' Indexed by ErrCodes in SetErrorMessage; the trailing "Last" entry matches ErrCodes.LAST.
    ''' </summary>
    Private errDeArray() As String = { _
        "kein Fehler", _
        "keine Antwort seitens Zähler", _
        "Fehler in Antwortmeldung (DATA LINK-Ebene)", _
        "Fehler in Antwortmeldung (checksum)", _
        "Fehler in M-BUS-Einheit", _
        "Steuerbefehl (CI) nicht zulässig", _
        "Syntaxfehler (DIFE)", _
        "Syntaxfehler (VIFE)", _
        "Syntaxfehler (Datenfeld zu lang)", _
        "Datentyp nicht zulässig", _
        "Index außerhalb Gültigkeitsbereich", _
        "Meßwerteinheit nicht zulässig", _
        "Feld Datum/Uhrzeit ungültig", _
        "Länge Datenfeld unzulässig (> 252)", _
        "String Hersteller unzulässig", _
        "Hauptadresse ungültig", _
        "Freischaltung COM-Port fehlgeschlagen!", _
        "String zur Selektion der Meßgrößen unzulässig", _
        "String Profil nicht vorhanden", _
        "Fehler bei Konfiguration Schnittstellentyp", _
        "Last"}

    Private errItArray() As String = { _
        "Nessun errore", _
        "Nessuna risposta dal contatore", _
        "Errore nel messaggio di risposta (livello DATA LINK)", _
        "Errore nel messaggio di risposta (checksum)", _
        "Dispositivo M-BUS in errore", _
        "Comando (CI) non supportato", _
        "Errore di sintassi (DIFE)", _
        "Errore di sintassi (VIFE)", _
        "Errore di sintassi (Campo dati troppo lungo)", _
        "Tipo di dati non supportato", _
        "Indice fuori dall'intervallo di validità", _
        "Unità di misura non supportata", _
        "Campo data/ora non valido", _
        "Lunghezza del campo dati non valida (> 252)", _
        "Stringa del costruttore non valida", _
        "L'indirizzo primario non è valido", _
        "Apertura porta COM fallita!", _
        "Stringa di selezione delle grandezze non valida", _
        "Stringa di profilo assente", _
        "Errore nella configurazione del tipo interfaccia", _
        "Last"}

    Private errEngArray() As String = { _
        "No error", _
        "No answer from the counter", _
        "Error in the response message (DATA LINK layer)", _
        "Error in the response message (checksum)", _
        "M-BUS device error", _
        "Command (CI) not supported", _
        "Syntax error (DIFE)", _
        "Syntax error (VIFE)", _
        "Syntax error (Data field too long)", _
        "Data type not supported", _
        "Index out of boundary", _
        "Unit not supported", _
        "Invalid date/time field", _
        "Invalid data field length (> 252)", _
        "Invalid manufacturer string", _
        "Invalid primary address", _
        "COM port opening failed!", _
        "Invalid quantities selection string", _
        "Missing profile string", _
        "Error in the interface type setting", _
        "Last"}

    ''' <summary>
    ''' Ends each transaction; every method that opens the port closes it again before returning,
    ''' including after a failed read.
    ''' </summary>
    Public Function CloseComPort() As Boolean

        moRS232.Close()
        RaiseEvent MsgDiagnostic("Stop Communication.")

        Return True

    End Function

    ''' <summary>
    ''' Builds a text dump of every parsed record: labelled, tab-separated two-digit hex bytes for
    ''' DIF, DIFE, VIF, VIFE and data, "**" where a record has no extension, and a carriage return
    ''' after each record.
    ''' </summary>
    Public Function DumpVarDBlockArray() As String
        Dim nA As Integer
        Dim nB As Integer
        Dim nValue As Integer
        Dim sDump As String

        For nA = 0 To _RecordCount - 1
            sDump = sDump & "DIF  "
            sDump = sDump & IIf(dif_array(nA).ToString("X").Length = 1, "0", "") & dif_array(nA).ToString("X") & Chr(9)
            sDump = sDump & "DIFE "
            If dife_array(nA, 0) <> 0 Then
                nB = 0
                ' Prints extension bytes while bit 7 is set, then the last one after the loop,
                ' which mirrors how FillInVblockArray stored the chain.
                While ((dife_array(nA, nB) And &H80) <> 0)
                    sDump = sDump & IIf(dife_array(nA, nB).ToString("X").Length = 1, "0", "") & dife_array(nA, nB).ToString("X") & Chr(9)
                    nB = nB + 1
                End While
                sDump = sDump & IIf(dife_array(nA, nB).ToString("X").Length = 1, "0", "") & dife_array(nA, nB).ToString("X") & Chr(9)
            Else
                sDump = sDump & "**"
            End If
            sDump = sDump & "VIF  "
            sDump = sDump & IIf(vif_array(nA).ToString("X").Length = 1, "0", "") & vif_array(nA).ToString("X") & Chr(9)
            sDump = sDump & "VIFE "
            If vife_array(nA, 0) <> 0 Then
                nB = 0
                While ((vife_array(nA, nB) And &H80) <> 0)
                    sDump = sDump & IIf(vife_array(nA, nB).ToString("X").Length = 1, "0", "") & vife_array(nA, nB).ToString("X") & Chr(9)
                    nB = nB + 1
                End While
                sDump = sDump & IIf(vife_array(nA, nB).ToString("X").Length = 1, "0", "") & vife_array(nA, nB).ToString("X") & Chr(9)
            Else
                sDump = sDump & "**"
            End If
            sDump = sDump & "DATI "
            ' For variable-length code D the length byte at entry 0 is skipped and at most
            ' MAX_DATA_LENGTH bytes are shown; for other codes the low nibble of the DIF is used
            ' directly as the byte count.
            nValue = dif_array(nA) And &HF
            If nValue = &HD Then
                nValue = Math.Min(data_array(nA, 0) + 1, MAX_DATA_LENGTH + 1)
                nB = 1
            Else
                nB = 0
            End If
            While nB < nValue
                sDump = sDump & IIf(data_array(nA, nB).ToString("X").Length = 1, "0", "") & data_array(nA, nB).ToString("X") & Chr(9)
                nB = nB + 1
            End While
            sDump = sDump & Chr(13)
        Next

        Return sDump

    End Function

    ''' <summary>
    ''' Decodes the two manufacturer bytes of the last reply into three letters.
    ''' </summary>
    Public Function GetManufacturer() As String
        Return ConvertManufacturer(fdh_Manufacturer)
    End Function

    ''' <summary>
    ''' Maps the medium byte of the last reply to a text by position in the table below.
    ''' </summary>
    Public Function GetMedium() As String
        Dim sMediumArray() As String = { _
            "Other", "Oil", "Electricity", "Gas", "Heat", "Steam", "Hot Water", "Water", "Heat Cost Allocator", _
            "Compressed", "Cooling load meter", "Cooling load meter", "Heat", "Heat / Cooling load meter", "Bus / System", "Unknown medium", _
            "Reserved", "Reserved", "Reserved", "Reserved", "Reserved", "Reserved", "Cold Water", _
            "Dual Water", "Pressure", "A/D Converter"}
        ' Values from 26 up have no entry and get "Unknown Medium".
        If fdh_Medium < sMediumArray.Length Then
            Return sMediumArray(fdh_Medium)
        Else
            Return "Unknown Medium"
        End If
    End Function

    ''' <summary>
    ''' Returns the label of record nIndex in the current language, padded to 41 characters so
    ''' columns line up.
    ''' </summary>
    Public Function GetQuantity(ByVal nIndex As Integer) As String
        Dim i As Integer

        ' An index past the current profile, or a -1 entry, sets INDEX_OUT_OF_BOUNDARY and yields
        ' "---".
        If nIndex < nProfile.Length Then
            i = nProfile(nIndex)
            If i <> -1 Then
                Select Case _Language
                    Case "it-IT"
                        Return sItaQuantities(i).PadRight(41)
                    Case "de-DE"
                        Return sDeQuantities(i).PadRight(41)
                    Case Else
                        Return sEngQuantities(i).PadRight(41)
                End Select
            End If
        End If

        SetErrorMessage(ErrCodes.INDEX_OUT_OF_BOUNDARY)
        Return "---"
    End Function

    ''' <summary>
    ''' Returns the ID number as eight hex digits, highest byte first; stored bytes 16 90 53 07 give
    ''' "07539016".
    ''' </summary>
    Public Function GetSecondaryAddress() As String
        Dim i As Integer
        Dim sSecondaryAddress As String

        ' Analizzatore      ID
        ' 00      07 53 90 16 00 00        IDNumber, de    manufacturer, version, medium, acc, status

        For i = 3 To 0 Step -1
            ' Pads each byte to two digits, so a byte of 7 adds "07" rather than "7".
            sSecondaryAddress = sSecondaryAddress & IIf(fdh_IDNumber(i).ToString("X").Length = 1, "0", "") & fdh_IDNumber(i).ToString("X")
        Next
        Return sSecondaryAddress
    End Function

    ''' <summary>
    ''' Returns the text for the low two bits of the status byte of the last reply.
    ''' </summary>
    Public Function GetStatus() As String
        Dim sEngStatusArray() As String = {"OK", "Application busy", "Interface application error", "Reserved", "Last"}
        Dim sItStatusArray() As String = {"OK", "Applicazione occupata", "Errore nell'applicazione sull'interfaccia", "Riservato", "Last"}

        ' Italian is chosen by the application culture, not by Language; every other culture gets
        ' the English texts in sEngStatusArray.
        If Windows.Forms.Application.CurrentCulture.Name = "it-IT" Then
            Return sItStatusArray(fdh_Status And 3)
        Else
            Return sEngStatusArray(fdh_Status And 3)
        End If
    End Function

    ''' <summary>
    ''' Only masked VIF 7C (plain text) and 7E (readout selection) return a value; for other masked
    ''' VIFs no Return runs, so the function yields Nothing.
    ''' </summary>
    Public Function GetUnit(ByVal nIndex As Integer) As String

        If nIndex < _RecordCount Then
            Select Case vif_array(nIndex) And VIF_MANUFACTURER_SPECIFIC
                Case VIF_PLAIN_TEXT
                    Return "---"        'VIF = 7C, VIFE = 15: String lungo (4 byte) testo basato su ISO 646

                Case VIF_LINEAR_EXTENSION_1

                Case VIF_LINEAR_EXTENSION_2

                Case VIF_READOUT_SELECTION
                    SetErrorMessage(ErrCodes.UNIT_TYPE_NOT_SUPPORTED)
                    Return ""

                Case VIF_MANUFACTURER_SPECIFIC

            End Select
        Else
            SetErrorMessage(ErrCodes.INDEX_OUT_OF_BOUNDARY)
            Return "---"
        End If
    End Function

    ''' <summary>
    ''' Formats the data of record nIndex by its DIF data code, dividing the integer by the scale of
    ''' the quantity the profile assigns to that record.
    ''' </summary>
    Public Function GetValue(ByVal nIndex As Integer) As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim sBuffer(8) As String
        Dim nScale As Integer

        If nIndex < _RecordCount Then
            ' VIF 109 (&H6D) marks a date and time, whose four bytes are decoded by
            ' ConvertDateTime instead of being scaled.
            If (vif_array(nIndex) = 109) Then 'time point
                Return ConvertDateTime(data_array(nIndex, 0), data_array(nIndex, 1), data_array(nIndex, 2), data_array(nIndex, 3))
            Else
                ' nProfile maps the record to a quantity index, which picks the divisor; with
                ' nProfile1P, record 2 maps to 8, so raw 1234 shows as 1.234.
                nScale = nScaleFactor(nProfile(nIndex))
                k = dif_array(nIndex) And 15

                ' Each integer case turns the stored bytes into hex text, highest byte first, and
                ' parses that text; any conversion error returns a short error string.
                Select Case k

                    Case 1
                        Try
                            '8 bit int
                            sBuffer(0) = IIf(data_array(nIndex, 0).ToString("X").Length = 1, "0", "") & data_array(nIndex, 0).ToString("X")
                            ' The last two records are shown unsigned with no decimals, matching
                            ' the tariff and status entries that close every profile.
                            If nIndex = _RecordCount - 1 Or nIndex = _RecordCount - 2 Then
                                Return Format(Convert.ToInt16(sBuffer(0), 16) / nScale, "#,##0")

                            Else
                                i = Convert.ToInt16(sBuffer(0), 16)
                                ' Sign-extends by prefixing "FF": byte FE parses to 254, becomes
                                ' "FFFE" and so -2.
                                i = Convert.ToInt16(IIf(i >= 128, "FF", "") & sBuffer(0), 16)
                                Return Format(i / nScale, "#,##0.00")
                            End If
                        Catch ex As Exception
                            Return "Error (8 bit int)!!"
                        End Try

                    Case 2
                        Try
                            '16 bit int
                            For i = 0 To 1
                                sBuffer(i) = IIf(data_array(nIndex, i).ToString("X").Length = 1, "0", "") & data_array(nIndex, i).ToString("X")
                            Next
                            ' Convert.ToInt16 on four hex digits reads them as two's complement,
                            ' so "FFFE" gives -2.
                            Return Format(Convert.ToInt16(sBuffer(1) & sBuffer(0), 16) / nScale, "#,##0.000")
                        Catch ex As Exception
                            Return "Error (16 bit int)!!"
                        End Try

                    Case 3
                        Try
                            '24 bit int
                            For i = 0 To 2
                                sBuffer(i) = IIf(data_array(nIndex, i).ToString("X").Length = 1, "0", "") & data_array(nIndex, i).ToString("X")
                            Next
                            ' The leading "0" makes seven hex digits, so 24-bit values are always
                            ' read as positive, up to 16777215.
                            Return Format(Convert.ToInt32("0" & sBuffer(2) & sBuffer(1) & sBuffer(0), 16) / nScale, "#,##0.000")
                        Catch ex As Exception
                            Return "Error (24 bit int)!!"
                        End Try

                    Case 4

                        Try
                            '32 bit int
                            For i = 0 To 3
                                sBuffer(i) = IIf(data_array(nIndex, i).ToString("X").Length = 1, "0", "") & data_array(nIndex, i).ToString("X")
                            Next
                            ' A reading of FF FF FF FF, or FD followed by FF FF FF, is replaced by
                            ' zero before it is parsed.
                            If (sBuffer(0) = "FF" Or sBuffer(0) = "FD") And sBuffer(1) = "FF" And sBuffer(2) = "FF" And sBuffer(3) = "FF" Then
                                sBuffer(0) = "00"     ' bug contatori
                                sBuffer(1) = "00"
                                sBuffer(2) = "00"
                                sBuffer(3) = "00"
                            End If
                            Return Format(Convert.ToInt32(sBuffer(3) & sBuffer(2) & sBuffer(1) & sBuffer(0), 16) / nScale, "#,##0.000")
                        Catch ex As Exception
                            Return "Error (32 bit int)!!"
                        End Try

                    Case 6
                        Try
                            '48 bit int
                            For i = 0 To 5
                                sBuffer(i) = IIf(data_array(nIndex, i).ToString("X").Length = 1, "0", "") & data_array(nIndex, i).ToString("X")
                            Next
                            ' The "00" prefix keeps 48-bit values positive inside the 64-bit
                            ' parse.
                            Return Format(Convert.ToInt64("00" & sBuffer(5) & sBuffer(4) & sBuffer(3) & sBuffer(2) & sBuffer(1) & sBuffer(0), 16) / nScale, "#,##0.000")
                        Catch ex As Exception
                            Return "Error (48 bit int)!!"
                        End Try

                    Case 7
                        Try
                            '64 bit int
                            For i = 0 To 7
                                sBuffer(i) = IIf(data_array(nIndex, i).ToString("X").Length = 1, "0", "") & data_array(nIndex, i).ToString("X")
                            Next
                            Return Format(Convert.ToInt64(sBuffer(7) & sBuffer(6) & sBuffer(5) & sBuffer(4) & sBuffer(3) & sBuffer(2) & sBuffer(1) & sBuffer(0), 16) / nScale, "#,##0.000")
                        Catch ex As Exception
                            Return "Error (64 bit int)!!"
                        End Try

                    Case &HD
                        '8 * nBytesData bit int
                        k = data_array(nIndex, 0)
                        If k > MAX_DATA_LENGTH Then
                            SetErrorMessage(ErrCodes.DATA_TOO_LONG)
                            Return ""
                        End If
                        ' Appends the decimal text of each data byte through the function-name
                        ' variable, so bytes 1 and 12 give "112".
                        For j = 1 To k
                            GetValue &= data_array(nIndex, j).ToString
                        Next

                    Case Else
                        SetErrorMessage(ErrCodes.DATA_TYPE_NOT_SUPPORTED)
                        Return ""
                End Select
            End If
        Else
            SetErrorMessage(ErrCodes.INDEX_OUT_OF_BOUNDARY)
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Hex without padding, so version 5 gives "5" and version 26 gives "1A".
    ''' </summary>
    Public Function GetVersion() As String
        Return Hex(fdh_Version)
    End Function

    ''' <summary>
    ''' Opens a new port with 8 data bits and 1 stop bit; returns False and sets OPEN_COM_FAILED if
    ''' any step throws.
    ''' </summary>
    Public Function OpenComPort(ByVal nPort As Integer, ByVal sBaudRate As String, ByVal nParity As Integer) As Boolean

        moRS232 = New Rs232

        Try
            With moRS232
                ' nPort is zero-based, so 0 opens COM1, matching the port number the COMPort
                ' setter writes into the error texts.
                .Port = nPort + 1
                .BaudRate = sBaudRate
                .DataBit = 8
                .StopBit = Rs232.DataStopBit.StopBit_1
                If nParity = PARITY_NONE Then
                    .Parity = Rs232.DataParity.Parity_None
                ElseIf nParity = PARITY_EVEN Then
                    .Parity = Rs232.DataParity.Parity_Even
                End If
                ' Slower rates get longer timeouts: 300 gets 10000, below 2400 gets 5000, below
                ' 9600 gets 2500, and anything faster 1500.
                If .BaudRate = 300 Then
                    .Timeout = 10000
                ElseIf .BaudRate < 2400 Then
                    .Timeout = 5000
                ElseIf .BaudRate < 9600 Then
                    .Timeout = 2500
                Else
                    .Timeout = 1500
                End If
            End With

            moRS232.Open()
            ' DTR and RTS are cleared once the port is open.
            moRS232.Dtr = False
            moRS232.Rts = False

            RaiseEvent MsgDiagnostic("Start Communication.")

        Catch ex As Exception
            SetErrorMessage(ErrCodes.OPEN_COM_FAILED)
            Return False
        Finally
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Requests class 2 data from one address and returns True only when a valid variable-data
    ''' reply was fully parsed into the record arrays.
    ''' </summary>
    Public Function REQ_UD2(ByVal cAddress As Byte) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False

        If OpenComPort(_COMPort, _COMBaudRate, PARITY_EVEN) Then
            SendShortFrame(CHR_CMD_REQ_UD2, cAddress)

            If DoRead(True) = ParsingCodes.PARSE_LONG_FRAME Then
                ' We must skip to add this counter to the counterlist or update it ...
                bReturnValue = True
            End If

            CloseComPort()
        End If

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Sends a short frame with any command and address; any reply that is not PARSE_ERROR counts
    ''' as success, and long frames are also parsed into the record arrays.
    ''' </summary>
    Public Function SendGenericFrame(ByVal cCmdField As Byte, ByVal cAdrField As Byte) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False

        If OpenComPort(_COMPort, _COMBaudRate, PARITY_EVEN) Then
            SendShortFrame(cCmdField, cAdrField)

            If DoRead(True) <> ParsingCodes.PARSE_ERROR Then
                bReturnValue = True
            End If

            CloseComPort()
        End If

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Same as above with a CI byte, sent as a control frame with no data.
    ''' </summary>
    Public Function SendGenericFrame(ByVal cCmdField As Byte, ByVal cAdrField As Byte, ByVal cCIField As Byte) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False

        If OpenComPort(_COMPort, _COMBaudRate, PARITY_EVEN) Then
            SendControlFrame(cCmdField, cAdrField, cCIField)

            If DoRead(True) <> ParsingCodes.PARSE_ERROR Then
                bReturnValue = True
            End If

            CloseComPort()
        End If

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Same as above with a data payload, sent as a long frame; payloads over 252 bytes are not
    ''' sent, and the read then fails as no answer.
    ''' </summary>
    Public Function SendGenericFrame(ByVal cCmdField As Byte, ByVal cAdrField As Byte, ByVal cCIField As Byte, ByVal sPayload() As Byte) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False

        If OpenComPort(_COMPort, _COMBaudRate, PARITY_EVEN) Then
            SendLongFrame(cCmdField, cAdrField, cCIField, sPayload)

            If DoRead(True) <> ParsingCodes.PARSE_ERROR Then
                bReturnValue = True
            End If

            CloseComPort()
        End If

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Sends the baud-rate CI as a data-less SND_UD; any unrecognised text, including "2400",
    ''' selects 2400. The exchange itself runs at COMBaudRate, which this method leaves unchanged.
    ''' </summary>
    Public Function SetBaudRate(ByVal cPrimaryAddress As Byte, ByVal sBaudRate As String) As Boolean
        Dim cCIField As Byte

        Select Case sBaudRate
            Case "300"
                cCIField = CHR_CI_BAUD_300
            Case "600"
                cCIField = CHR_CI_BAUD_600
            Case "1200"
                cCIField = CHR_CI_BAUD_1200
            Case "4800"
                cCIField = CHR_CI_BAUD_4800
            Case "9600"
                cCIField = CHR_CI_BAUD_9600
            Case "19200"
                cCIField = CHR_CI_BAUD_19200
            Case "38400"
                cCIField = CHR_CI_BAUD_38400
            Case Else
                cCIField = CHR_CI_BAUD_2400
        End Select

        Return SND_UD(cPrimaryAddress, cCIField, Nothing)
    End Function

    ''' <summary>
    ''' Sends a date and time record with DIF 04 and VIF 6D, the same VIF GetValue recognises as a
    ''' time point.
    ''' </summary>
    Public Function SetDateAndTime(ByVal cPrimaryAddress As Byte, ByVal sDateTime As Date) As Boolean
        Dim sPayload(5) As Byte
        Dim baDateTime(3) As Byte

        ' Packs the date in type F layout; see the Date overload of ConvertDateTime for the bit
        ' positions.
        baDateTime = ConvertDateTime(sDateTime)

        sPayload(0) = &H4       ' Length
        sPayload(1) = &H6D      ' GJ, GJ is reserved for DateTime.
        sPayload(2) = baDateTime(0)
        sPayload(3) = baDateTime(1)
        sPayload(4) = baDateTime(2)
        sPayload(5) = baDateTime(3)

        Return SND_UD(cPrimaryAddress, CHR_CI_DATA_FOR_METER, sPayload)
    End Function

    ''' <summary>
    ''' Switches the interface type with a plain ASCII command at 9600 baud and no parity, then
    ''' checks the echoed answer; the reply is read directly because DoRead would parse it as M-Bus.
    ''' </summary>
    Public Function SetInterfaceType(ByVal bAnalyzer As Boolean) As Boolean
        Dim bReturnValue As Boolean
        Dim baTx() As Byte
        Dim i As Integer
        Dim nRead As Integer
        Dim sReceiving As String
        Dim sRemote As String

        bReturnValue = False

        If OpenComPort(_COMPort, "9600", PARITY_NONE) Then
            ReDim baTx(9)
            ' Both buffers are cleared first, so only bytes sent after the command are read as its
            ' answer.
            moRS232.PurgeBuffer(Rs232.PurgeBuffers.RXClear Or Rs232.PurgeBuffers.TxClear)

            ' Sends "ovs(286)" for the analyzer and "ovs(287)" otherwise, each ending with CR LF.
            baTx(0) = &H6F  ' o
            baTx(1) = &H76  ' v
            baTx(2) = &H73  ' s
            baTx(3) = &H28  ' (
            baTx(4) = &H32  ' 2
            baTx(5) = &H38  ' 8
            If bAnalyzer Then
                baTx(6) = &H36  ' 6
            Else
                baTx(6) = &H37  ' 7
            End If
            baTx(7) = &H29  ' )
            baTx(8) = &HD   ' cr
            baTx(9) = &HA   ' nl

            moRS232.Write(baTx)

            RaiseEvent MsgSent(baTx)

            Try
                ' Here we must try to read without the callRead function
                ' because it sets automatically an MBUS parse which will be done here.
                nRead = moRS232.Read(300)
                myBuffer = moRS232.InputStream

                If nRead = 0 Then
                    SetErrorMessage(ErrCodes.NO_ANSWER)
                    CloseComPort()
                    Return False
                End If

                RaiseEvent MsgReceived(myBuffer, nRead)

                For i = 0 To nRead - 1
                    sReceiving &= ChrW(myBuffer(i))
                Next

                If bAnalyzer Then
                    sRemote = "<ovs(286)>1"
                Else
                    sRemote = "<ovs(287)>1"
                End If

                ' Only the first 11 characters are compared; a shorter reply makes Substring
                ' throw, and the Catch then sets only the message text.
                If sReceiving.Substring(0, 11) = sRemote Then ' received <ovs(XXX)>1 with xxx = our OVS
                    bReturnValue = True
                Else
                    SetErrorMessage(ErrCodes.SET_TYPE_FAILURE)
                    bReturnValue = False
                End If

            Catch ex As Exception
                _ReadErrorMessage = "Error: " & ex.Message
            End Try

            CloseComPort()

        End If

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Selects the meter by secondary ID and sends the new manufacturer code; the ID is written in
    ''' reverse array order, element 3 first, followed by the two manufacturer bytes and two FF
    ''' bytes.
    ''' </summary>
    Public Function SetManufacturer(ByVal cPrimaryAddress As Byte, ByVal cSecondaryAddress() As Byte, ByVal sManufacturer As String) As Boolean
        Dim sPayload(9) As Byte
        Dim baManufacturer(1) As Byte

        baManufacturer = ConvertManufacturer(sManufacturer)

        ' An invalid manufacturer string stops the method before any frame is sent.
        If IsNothing(baManufacturer) Then
            SetErrorMessage(ErrCodes.INVALID_MANUFACTURER)
            Return False
        End If

        sPayload(0) = &H7       ' Length
        sPayload(1) = &H79      ' FC, Select of Slave
        sPayload(2) = cSecondaryAddress(3)
        sPayload(3) = cSecondaryAddress(2)
        sPayload(4) = cSecondaryAddress(1)
        sPayload(5) = cSecondaryAddress(0)
        sPayload(6) = baManufacturer(0)
        sPayload(7) = baManufacturer(1)
        sPayload(8) = &HFF
        sPayload(9) = &HFF

        Return SND_UD(cPrimaryAddress, CHR_CI_DATA_FOR_METER, sPayload)
    End Function

    ''' <summary>
    ''' Sends a one-byte data record of 7F, addressed to the primary address.
    ''' </summary>
    Public Function SetParameterAny(ByVal cPrimaryAddress As Byte) As Boolean
        Dim sPayload(0) As Byte

        sPayload(0) = &H7F      'Manufacturer specific (for various options)

        Return SND_UD(cPrimaryAddress, CHR_CI_DATA_FOR_METER, sPayload)
    End Function

    ''' <summary>
    ''' Sends a six-byte selection of quantities; any other filter length sets INVALID_SUBSET_STRING
    ''' and nothing is sent.
    ''' </summary>
    Public Function SetParameterSubset(ByVal cPrimaryAddress As Byte, ByVal cFilter As Byte()) As Boolean
        Dim sPayload(8) As Byte

        sPayload(0) = &H6       ' Length
        sPayload(1) = &HFD      ' CR, Data Read Function
        sPayload(2) = &HB       ' DIFE
        If cFilter.Length <> 6 Then
            SetErrorMessage(ErrCodes.INVALID_SUBSET_STRING)
            Return False
        End If

        sPayload(3) = cFilter(0)
        sPayload(4) = cFilter(1)
        sPayload(5) = cFilter(2)
        sPayload(6) = cFilter(3)
        sPayload(7) = cFilter(4)
        sPayload(8) = cFilter(5)

        Return SND_UD(cPrimaryAddress, CHR_CI_DATA_FOR_METER, sPayload)
    End Function

    ''' <summary>
    ''' Changes the primary address of the meter currently at cOldAddress.
    ''' </summary>
    Public Function SetPrimaryAddress(ByVal cOldAddress As Byte, ByVal cNewAddress As Byte) As Boolean
        Dim sPayload(2) As Byte

        ' Addresses 251 to 255 are refused; 253 is the secondary-address marker
        ' (CHR_ADR_SECONDARY).
        If cNewAddress = 251 Or cNewAddress = 252 Or cNewAddress = 253 Or cNewAddress = 254 Or cNewAddress = 255 Then
            SetErrorMessage(ErrCodes.INVALID_PRIMARY_ADR)
            Return False
        End If

        sPayload(0) = &H1       ' Length
        sPayload(1) = &H7A      ' PA, Select of Slave
        sPayload(2) = cNewAddress

        Return SND_UD(cOldAddress, CHR_CI_DATA_FOR_METER, sPayload)
    End Function

    ''' <summary>
    ''' Sets the primary address of the meter matching a secondary ID, sending to address FD.
    ''' </summary>
    Public Function SetPrimaryAddress(ByVal cSecondaryAddress() As Byte, ByVal sManufacturer As String, ByVal cNewAddress As Byte) As Boolean
        Dim sPayload(10) As Byte
        Dim baManufacturer(1) As Byte

        baManufacturer = ConvertManufacturer(sManufacturer)
        If IsNothing(baManufacturer) Then
            Return False
        End If

        ' Only addresses 0 to 250 are accepted here.
        If cNewAddress > 250 Then
            SetErrorMessage(ErrCodes.INVALID_PRIMARY_ADR)
            Return False
        End If

        ' The ID goes in reverse array order, element 3 first, followed by four FF bytes and then
        ' the primary-address record.
        sPayload(0) = cSecondaryAddress(3)
        sPayload(1) = cSecondaryAddress(2)
        sPayload(2) = cSecondaryAddress(1)
        sPayload(3) = cSecondaryAddress(0)
        sPayload(4) = &HFF      ' ID
        sPayload(5) = &HFF      ' ID
        sPayload(6) = &HFF      ' ID
        sPayload(7) = &HFF      ' ID
        sPayload(8) = &H1       ' Length of Selection and set prim. Address
        sPayload(9) = &H7A      ' VIF for set prim. Address
        sPayload(10) = cNewAddress

        Return SND_UD(CHR_ADR_SECONDARY, CHR_CI_DATA_FOR_METER, sPayload)
    End Function

    ''' <summary>
    ''' Writes a new secondary ID to the meter at cPrimaryAddress, again in reverse array order.
    ''' </summary>
    Public Function SetSecondaryAddress(ByVal cPrimaryAddress As Byte, ByVal cSecondaryAddress() As Byte) As Boolean
        Dim sPayload(5) As Byte

        sPayload(0) = &HC       ' selection of slave
        sPayload(1) = &H79      ' VIF, address for slave primary + number + representation
        sPayload(2) = cSecondaryAddress(3)
        sPayload(3) = cSecondaryAddress(2)
        sPayload(4) = cSecondaryAddress(1)
        sPayload(5) = cSecondaryAddress(0)

        Return SND_UD(cPrimaryAddress, CHR_CI_DATA_FOR_METER, sPayload)
    End Function

    ''' <summary>
    ''' Chooses the record-to-quantity profile by index, in the CounterTypes order; an index outside
    ''' 0 to 7 leaves the current profile unchanged.
    ''' </summary>
    Public Function SetProfile(ByVal nIndex As Integer) As String

        ' 0 : '1P default Analyzer
        ' 1 : '3P default Analyzer
        ' 2 : '1P Profilo Potenza
        ' 3 : '3P Profilo Potenza
        ' 4 : '1P Profilo Energia
        ' 5 : '3P Profilo Energia
        ' 6 : '1P non-default
        ' 7 : '3P non-default

        Select Case nIndex
            Case 0
                nProfile = nProfile1P
            Case 1
                nProfile = nProfile3P
            Case 2
                nProfile = nProfile1P_Power
            Case 3
                nProfile = nProfile3P_Power
            Case 4
                nProfile = nProfile1P_Energy
            Case 5
                nProfile = nProfile3P_Energy
            Case 6
                nProfile = nProfile1P_T2
            Case 7
                nProfile = nProfile3P_T2
        End Select

    End Function

    ''' <summary>
    ''' Sends a SND_UD as a control frame when sPayload is Nothing and as a long frame otherwise;
    ''' success needs the single E5 acknowledge.
    ''' </summary>
    Public Function SND_UD(ByVal cAdrField As Byte, ByVal cCIField As Byte, ByVal sPayload() As Byte) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False

        If OpenComPort(_COMPort, _COMBaudRate, PARITY_EVEN) Then  'parity = even; len(vis) = 8bit
            If IsNothing(sPayload) Then
                SendControlFrame(CHR_CMD_SND_UD, cAdrField, cCIField)
            Else
                SendLongFrame(CHR_CMD_SND_UD, cAdrField, cCIField, sPayload)
            End If

            ' DoRead(False) skips the application parse, so the record arrays keep the data from
            ' the last read.
            If DoRead(False) = ParsingCodes.PARSE_ACK Then
                bReturnValue = True
            End If

            CloseComPort()
        End If

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Sends a link reset to one address; success needs the E5 acknowledge.
    ''' </summary>
    Public Function SND_NKE(ByVal cAddress As Byte) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False

        If OpenComPort(_COMPort, _COMBaudRate, PARITY_EVEN) Then
            SendShortFrame(CHR_CMD_SND_NKE, cAddress)

            If DoRead(False) = ParsingCodes.PARSE_ACK Then
                ' We must skip to add this counter to the counterlist or update it ...
                bReturnValue = True
            End If

            CloseComPort()
        End If

        Return bReturnValue
    End Function

#Region " Private Methods "

    ''' <summary>
    ''' Decodes a four-byte type F date as "dd/MM/yyyy HH:mm"; the minute and hour bytes are checked
    ''' whole, so any set flag bit fails the range test and gives INVALID_DATE_TIME.
    ''' </summary>
    Private Function ConvertDateTime(ByVal bMin As Byte, ByVal bHour As Byte, ByVal bYearDay As Byte, ByVal bYearMonth As Byte) As String
        Dim nDay As Byte
        Dim nMonth As Byte
        Dim nYear As Byte

        'type g and f
        'data type g and f have 16 bits as follows:
        ' Mn = Minute (decimal from 0 to 59)
        ' H = Hours (decimal from 0 to 23)

        If (bMin >= 0 And bMin <= 59) And (bHour >= 0 And bHour <= 23) Then
            'type f
            '     0                              1
            ' 0 1 2 3 4 5 6 7 8 9 0 1 2 3 4 5 4 5 6 7 8 9 0 1 2 3 4 5 6 7 
            '  Mn Mn Mn Mn Mn Mn     x x H H H H H     x x x x Mo Mo Mo Mo
            'Mn: Minute
            'Mo: Month
            'Y : Year (0-7)
            'H : Hours (0-23)

            nMonth = bYearMonth And 15
            ' Month 0 or above 12 fails and falls through to INVALID_DATE_TIME with an empty
            ' string.
            If nMonth > 0 And nMonth <= 12 Then
                nDay = bYearDay And 31
                ' The year's high four bits sit in the top of the month byte and its low three
                ' bits in the top of the day byte: month byte 26 and day byte EF give (20 >> 1) Or
                ' 7 = 23, so 15/06/2023.
                nYear = ((bYearMonth And (128 + 64 + 32 + 16)) >> 1) Or ((bYearDay And (128 + 64 + 32)) >> 5)
                Return Format(nDay, "00") & "/" & Format(nMonth, "00") & "/" & Format(nYear + 2000, "0000") & " " & Format(bHour, "00") & ":" & Format(bMin, "00")
            End If
        End If

        SetErrorMessage(ErrCodes.INVALID_DATE_TIME)
        Return ""

    End Function

    ''' <summary>
    ''' Encodes a date as four type F bytes: minute, hour, day with the year's low three bits, and
    ''' month with the year's high bits; only years 2000 to 2127 fit.
    ''' </summary>
    Private Function ConvertDateTime(ByVal sDate As Date) As Byte()
        Dim baDateTime(3) As Byte

        'type G is not implemented

        'type f
        '     0                              1
        ' 0 1 2 3 4 5 6 7 8 9 0 1 2 3 4 5 4 5 6 7 8 9 0 1 2 3 4 5 6 7 
        '  Mn Mn Mn Mn Mn Mn     x x H H H H H     x x x x Mo Mo Mo Mo
        'Mn: Minute
        'Mo: Month
        'Y : Year (0-7)
        'H : Hours (0-23)

        baDateTime(0) = sDate.Minute
        baDateTime(1) = sDate.Hour
        ' Year 2023 gives 23, whose low bits 111 shift to E0; day 15 makes EF.
        baDateTime(2) = ((sDate.Year - 2000) And &H7) << 5 Or sDate.Day
        ' 23 And 78 is 10, shifted to 20; month 6 makes 26, the byte pair ConvertDateTime above
        ' decodes back.
        baDateTime(3) = ((sDate.Year - 2000) And &H78) << 1 Or sDate.Month

        Return baDateTime

    End Function

    ''' <summary>
    ''' Packs three letters into two bytes, five bits each after subtracting 40 hex, so "A" becomes
    ''' 1.
    ''' </summary>
    Private Function ConvertManufacturer(ByVal sManufacturer As String) As Byte()
        Dim baManufacturer(1) As Byte
        Dim iManufacturer As Int16

        ' Anything but exactly three characters is refused with Nothing.
        If sManufacturer.Length <> 3 Then
            SetErrorMessage(ErrCodes.INVALID_MANUFACTURER)
            Return Nothing
        End If

        sManufacturer = sManufacturer.ToUpper

        Try
            ' "ABC" gives 1 * 1024 + 2 * 32 + 3 = 1091, hex 0443; a result outside Int16 throws
            ' and is refused.
            iManufacturer = (Convert.ToInt16(sManufacturer.Chars(0)) - CHR_CMD_SND_NKE) * &H20 * &H20 + _
            (Convert.ToInt16(sManufacturer.Chars(1)) - CHR_CMD_SND_NKE) * &H20 + _
            (Convert.ToInt16(sManufacturer.Chars(2)) - CHR_CMD_SND_NKE)
        Catch
            SetErrorMessage(ErrCodes.INVALID_MANUFACTURER)
            Return Nothing
        End Try

        ' Stored low byte first, so "ABC" becomes 43 then 04, the order the meter header uses.
        baManufacturer(0) = iManufacturer And &HFF
        baManufacturer(1) = iManufacturer >> 8

        Return baManufacturer

    End Function

    ''' <summary>
    ''' Reverses the packing: the top bits, the middle five bits and the low five bits each get 40
    ''' hex added back.
    ''' </summary>
    Private Function ConvertManufacturer(ByVal baManufacturer() As Byte) As String
        Dim iManufacturer As Int16

        If baManufacturer.Length <> 2 Then
            SetErrorMessage(ErrCodes.INVALID_MANUFACTURER)
            Return Nothing
        End If

        iManufacturer = baManufacturer(1)
        iManufacturer = iManufacturer << 8 Or baManufacturer(0)

        Dim sManufacturer As String
        ' Bytes 43 and 04 rebuild 0443, which splits into 1, 2 and 3 and gives "ABC".
        sManufacturer = Convert.ToChar((iManufacturer >> 10) + CHR_CMD_SND_NKE) & _
                        Convert.ToChar(((iManufacturer >> 5) And &H1F) + CHR_CMD_SND_NKE) & _
                        Convert.ToChar(((iManufacturer) And &H1F) + CHR_CMD_SND_NKE)
        Return sManufacturer

    End Function

    ''' <summary>
    ''' Reads one reply, raises MsgReceived, checks the link layer and, when asked and the reply is
    ''' a long frame, parses its data records.
    ''' </summary>
    Private Function DoRead(ByVal bParseApplicationLayer As Boolean) As ParsingCodes
        Dim pcTxCode As ParsingCodes

        Try
            ' The count returned by Read is the reply length; zero means the meter did not answer
            ' in time.
            nRead = moRS232.Read(300)
            myBuffer = moRS232.InputStream

            If nRead = 0 Then
                SetErrorMessage(ErrCodes.NO_ANSWER)
                Return ParsingCodes.PARSE_ERROR
            End If

            RaiseEvent MsgReceived(myBuffer, nRead)

            ' ParseDataLink needs nRead and myBuffer set just above, and cReadAddress from the
            ' preceding send.
            pcTxCode = ParseDataLink()

            If bParseApplicationLayer Then
                If pcTxCode = ParsingCodes.PARSE_LONG_FRAME Then
                    pcTxCode = FillInVblockArray()
                End If
            End If

            Return pcTxCode
        Catch ex As Exception
            ' An exception sets only the message text; ReadError keeps its previous code.
            _ReadErrorMessage = "Error: " & ex.Message
            Return ParsingCodes.PARSE_ERROR
        End Try
    End Function

    ''' <summary>
    ''' Copies the fixed header and walks the variable data blocks byte by byte through the DIF,
    ''' DIFE, VIF, VIFE and DATA states, filling one row of the arrays per record.
    ''' </summary>
    Private Function FillInVblockArray() As ParsingCodes
        Dim bBit8 As Boolean

        Dim i As Integer
        Dim l As Integer
        Dim k As Integer
        Dim nValue As Integer
        Dim nExtension As Integer
        Dim nDIFELen As Integer
        Dim nVIFELen As Integer

        ' Bytes 7 to 16 of the frame are the fixed header; bytes 17 and 18 are skipped and the
        ' records start at byte 19.
        fdh_IDNumber(0) = myBuffer(7)
        fdh_IDNumber(1) = myBuffer(8)
        fdh_IDNumber(2) = myBuffer(9)
        fdh_IDNumber(3) = myBuffer(10)
        fdh_Manufacturer(0) = myBuffer(11)
        fdh_Manufacturer(1) = myBuffer(12)
        fdh_Version = myBuffer(13)
        fdh_Medium = myBuffer(14)
        fdh_Access_Nr = myBuffer(15)
        fdh_Status = myBuffer(16)

        ' k counts the completed records and becomes RecordCount; the loop walks from byte 19 up
        ' to nRead - 2.
        k = 0
        ' data control word
        For i = 19 To nRead - 2   ' check padding
            Select Case nExtension
                Case PARSE_DIF
                    '0 1 2 3 4 5 6 7 
                    '              D0
                    'D0: extension bit
                    If k >= MAX_VALUES Then
                        SetErrorMessage(ErrCodes.INDEX_OUT_OF_BOUNDARY)
                        Return ParsingCodes.PARSE_ERROR
                    End If

                    ' A DIF starts a record; its bit 7 says whether DIFE bytes follow.
                    dif_array(k) = myBuffer(i)

                    If (myBuffer(i) And &H80) Then
                        nExtension = PARSE_DIFE
                        nDIFELen = 0
                    Else
                        nExtension = PARSE_VIF
                        dife_array(k, 0) = 0
                    End If

                Case PARSE_DIFE
                    '0 1 2 3 4 5 6 7 
                    'D8 657910 S G3 G2 
                    'D0:	extension bit
                    dife_array(k, nDIFELen) = myBuffer(i)

                    If (myBuffer(i) And &H80) Then
                        nExtension = PARSE_DIFE
                        nDIFELen = nDIFELen + 1

                        ' A chain of ten DIFE bytes is a syntax error, which keeps the writes
                        ' inside the 11 columns of dife_array.
                        If nDIFELen >= 10 Then
                            SetErrorMessage(ErrCodes.DIFE_SYNTAX_ERROR)
                            Return ParsingCodes.PARSE_ERROR
                        End If
                    Else
                        nExtension = PARSE_VIF
                    End If

                Case PARSE_VIF
                    vif_array(k) = myBuffer(i)

                    If (myBuffer(i) And &H80) Then
                        nExtension = PARSE_VIFE
                        nVIFELen = 0
                    Else
                        nExtension = PARSE_DATA
                        l = 0
                        vife_array(k, 0) = 0
                    End If

                Case PARSE_VIFE
                    vife_array(k, nVIFELen) = myBuffer(i)

                    If (myBuffer(i) And &H80) Then
                        nExtension = PARSE_VIFE
                        nVIFELen = nVIFELen + 1

                        If nVIFELen >= 10 Then
                            SetErrorMessage(ErrCodes.VIFE_SYNTAX_ERROR)
                            Return ParsingCodes.PARSE_ERROR
                        End If
                    Else
                        nExtension = PARSE_DATA
                        l = 0
                    End If

                Case PARSE_DATA
                    ' Within record 0 the remaining byte count identifies the counter: when nRead
                    ' - i is 181 the 3P analyzer profile is chosen. If no count matches, the
                    ' previous profile and type stay.
                    If k = 0 Then
                        'Set explicitly the profile
                        Select Case nRead - i
                            Case 47 ' contatore 1P
                                nProfile = nProfile1P
                                _CounterType = CounterTypes._1P
                            Case 52 ' 1P Profilo energia
                                nProfile = nProfile1P_Energy
                                _CounterType = CounterTypes._1P_ENERGY
                            Case 42 ' 1P Profilo potenza
                                nProfile = nProfile1P_Power
                                _CounterType = CounterTypes._1P_POWER
                            Case 27 ' contatore 1P doppia tariffa
                                nProfile = nProfile1P_T2
                                _CounterType = CounterTypes._1P_T2
                            Case 181 ' 3P Analizzatore
                                nProfile = nProfile3P
                                _CounterType = CounterTypes._3P
                            Case 224 ' 3P Profilo energia
                                nProfile = nProfile3P_Energy
                                _CounterType = CounterTypes._3P_ENERGY
                            Case 173 ' 3P Profilo potenza
                                nProfile = nProfile3P_Power
                                _CounterType = CounterTypes._3P_POWER
                            Case 103 ' contatore 3P doppia tariffa
                                nProfile = nProfile3P_T2
                                _CounterType = CounterTypes._3P_T2
                        End Select
                        SetTypeName()
                    End If

                    ' At the first data byte of a record the DIF low nibble gives the byte count:
                    ' 1 to 4 as is, 5 gives 4, 6 gives 6, 7 gives 8, BCD codes 9 to 12 and 14 drop
                    ' 8.
                    If l = 0 Then
                        nValue = dif_array(k) And &HF

                        ' For a variable-length record 0 only its first byte is stored, then the
                        ' parser goes back to the DIF state without advancing k.
                        If k = 0 And nValue = &HD Then bBit8 = True

                        Select Case nValue
                            Case 1, 2, 3, 4
                                'fixed length
                            Case 5
                                nValue = 4
                            Case 6
                                nValue = 6
                            Case 7
                                nValue = 8
                            Case 9, 10, 11, 12, 14
                                'BCDi
                                nValue = nValue - 8
                            ' The stored byte count includes the length byte, so a length of 3
                            ' reads 4 bytes.
                            Case &HD
                                ' The length byte is stored too, ahead of its data bytes
                                nValue = myBuffer(i) + 1
                            Case Else
                                SetErrorMessage(ErrCodes.DATA_TYPE_NOT_SUPPORTED)
                                Return ParsingCodes.PARSE_ERROR
                        End Select
                    End If

                    data_array(k, l) = myBuffer(i)
                    l = l + 1

                    'check is 8 bit data
                    If bBit8 Then
                        ' This is where the bBit8 flag takes effect: the stored byte ends record
                        ' 0's data, and the next byte is read as a DIF for the same row.
                        bBit8 = False
                        nExtension = PARSE_DIF
                    Else
                        ' A record is complete once nValue bytes are stored; only then does k
                        ' advance.
                        If l = nValue Then   'end dato
                            k = k + 1
                            nExtension = PARSE_DIF
                        Else
                            ' An unfinished record that reaches 20 stored bytes fails, so a
                            ' variable-length record can hold at most 19 data bytes plus its
                            ' length byte.
                            If l >= MAX_DATA_LENGTH Then
                                SetErrorMessage(ErrCodes.DATA_TOO_LONG)
                                Return ParsingCodes.PARSE_ERROR
                            End If
                        End If
                    End If

            End Select
        Next

        ' Reached only when the whole frame parsed; every error path returns before this, leaving
        ' the earlier RecordCount.
        _RecordCount = k

        Return ParsingCodes.PARSE_LONG_FRAME

    End Function

    ''' <summary>
    ''' Sums bytes nStart to nEnd modulo 256: 7B and 01 give 7C.
    ''' </summary>
    Private Function MBusCheckSum(ByVal bsBuffer() As Byte, ByVal nStart As Integer, ByVal nEnd As Integer) As Byte
        Dim i As Integer
        Dim nChkSum As Integer

        For i = nStart To nEnd
            nChkSum = (nChkSum + bsBuffer(i)) And &HFF
        Next

        Return nChkSum

    End Function

    ''' <summary>
    ''' Classifies the reply: a single E5 is an acknowledge; a long frame must pass the format,
    ''' address, checksum and CI tests; anything else is a DATA_LINK error.
    ''' </summary>
    Private Function ParseDataLink() As ParsingCodes
        'check is ther any reply ==================================
        'ack 1 computed bytes
        'reply > 7th bytes
        'reply whit not concordans frame format
        If nRead = 1 Then
            If myBuffer(0) = CHR_ACK Then
                Return ParsingCodes.PARSE_ACK      ' ACK
            Else
                Return ParsingCodes.PARSE_ERROR      ' Parse error
            End If
        ElseIf nRead > 7 Then
            ' Requires 68 L L 68 with L equal to nRead - 6, control byte 08, stop byte 16 last,
            ' and the address last sent; a 10-byte reply must carry L = 4.
            If (myBuffer(0) = CHR_START_LONG_FRAME And myBuffer(3) = CHR_START_LONG_FRAME And _
                myBuffer(1) = myBuffer(2) And myBuffer(1) = nRead - 6 And _
                myBuffer(4) = CHR_LONG_FRAME_RSP And myBuffer(nRead - 1) = CHR_END_FRAME) And _
                (myBuffer(5) = cReadAddress) Then
                Dim cChkSum As Byte

                ' check checksum
                cChkSum = MBusCheckSum(myBuffer, 4, nRead - 3)
                ' The checksum covers control, address, CI and data, bytes 4 to nRead - 3, and
                ' sits just before the stop byte.
                If myBuffer(nRead - 2) <> cChkSum Then
                    SetErrorMessage(ErrCodes.DATA_LINK_CHECKSUM)
                    Return ParsingCodes.PARSE_ERROR
                End If

                ' Error and alarm frames pass the link checks, but they report MBUS_DEVICE_ERROR
                ' and are not parsed.
                If (myBuffer(6) = CHR_CI_GEN_APP_ERROR) Or (myBuffer(6) = CHR_CI_ALARM_STATUS) Then
                    ' accept also frames with device errors
                    SetErrorMessage(ErrCodes.MBUS_DEVICE_ERROR)
                    Return ParsingCodes.PARSE_ERROR
                End If

                ' Only variable-data responses go on to FillInVblockArray.
                If (myBuffer(6) <> CHR_CI_VARIABLE_DATA_RSP) Then
                    SetErrorMessage(ErrCodes.CMD_NOT_SUPPORTED)
                    Return ParsingCodes.PARSE_ERROR
                End If

                Return ParsingCodes.PARSE_LONG_FRAME

            Else

                SetErrorMessage(ErrCodes.DATA_LINK)
                Return ParsingCodes.PARSE_ERROR

            End If
        Else

            SetErrorMessage(ErrCodes.DATA_LINK)
            Return ParsingCodes.PARSE_ERROR

        End If

    End Function

    ''' <summary>
    ''' Writes a long frame with a CI byte and no data: a SND_UD to address 1 with CI B8 goes out as
    ''' 68 03 03 68 73 01 B8 2C 16.
    ''' </summary>
    Private Function SendControlFrame(ByVal cCmdField As Byte, ByVal cAdrField As Byte, ByVal cCIField As Byte) As Boolean
        Dim sPayload(8) As Byte

        cReadAddress = cAdrField

        moRS232.PurgeBuffer(Rs232.PurgeBuffers.RXClear Or Rs232.PurgeBuffers.TxClear)

        sPayload(0) = CHR_START_LONG_FRAME
        sPayload(1) = 3
        sPayload(2) = 3
        sPayload(3) = CHR_START_LONG_FRAME
        sPayload(4) = cCmdField
        sPayload(5) = cAdrField
        sPayload(6) = cCIField

        sPayload(7) = MBusCheckSum(sPayload, 4, 6)

        sPayload(8) = CHR_END_FRAME

        moRS232.Write(sPayload)

        RaiseEvent MsgSent(sPayload)

        Return True

    End Function

    ''' <summary>
    ''' Wraps sPayload in a long frame whose L counts control, address, CI and the payload; payloads
    ''' over 252 bytes set INVALID_DATA_FIELD_LENGTH and nothing is written.
    ''' </summary>
    Private Function SendLongFrame(ByVal cCmdField As Byte, ByVal cAdrField As Byte, ByVal cCIField As Byte, ByVal sPayload() As Byte) As Boolean
        Dim i As Integer
        Dim baTx(sPayload.Length + 8) As Byte

        If sPayload.Length > 252 Then
            SetErrorMessage(ErrCodes.INVALID_DATA_FIELD_LENGTH)
            Return False
        End If

        cReadAddress = cAdrField

        moRS232.PurgeBuffer(Rs232.PurgeBuffers.RXClear Or Rs232.PurgeBuffers.TxClear)

        baTx(0) = CHR_START_LONG_FRAME
        ' The length is written twice, as the frame format requires; ParseDataLink checks the same
        ' pair on replies.
        baTx(1) = sPayload.Length + 3
        baTx(2) = sPayload.Length + 3
        baTx(3) = CHR_START_LONG_FRAME
        baTx(4) = cCmdField
        baTx(5) = cAdrField
        baTx(6) = cCIField

        For i = 0 To sPayload.Length - 1
            baTx(7 + i) = sPayload(i)
        Next

        ' The checksum runs from the control byte to the last payload byte, then the stop byte
        ' closes the frame.
        baTx(7 + sPayload.Length) = MBusCheckSum(baTx, 4, 6 + sPayload.Length)
        baTx(8 + sPayload.Length) = CHR_END_FRAME

        moRS232.Write(baTx)

        RaiseEvent MsgSent(baTx)

        Return True

    End Function

    ''' <summary>
    ''' Writes 10, control, address, checksum, 16; REQ_UD2 to address 1 goes out as 10 7B 01 7C 16.
    ''' </summary>
    Private Function SendShortFrame(ByVal cCmdField As Byte, ByVal cAdrField As Byte) As Boolean
        Dim sPayload(4) As Byte

        cReadAddress = cAdrField

        moRS232.PurgeBuffer(Rs232.PurgeBuffers.RXClear Or Rs232.PurgeBuffers.TxClear)

        sPayload(0) = &H10
        sPayload(1) = cCmdField
        sPayload(2) = cAdrField
        sPayload(3) = MBusCheckSum(sPayload, 1, 2)
        sPayload(4) = CHR_END_FRAME

        moRS232.Write(sPayload)

        RaiseEvent MsgSent(sPayload)

        Return True

    End Function

    ''' <summary>
    ''' Refreshes the type name from _CounterType; FillInVblockArray calls it while parsing record
    ''' 0.
    ''' </summary>
    Private Sub SetTypeName()

        Select Case _Language
            Case "it-IT"
                _CounterTypeName = sItaTypeNames(_CounterType)

            Case Else
                _CounterTypeName = sEngTypeNames(_CounterType)

        End Select
    End Sub

    ''' <summary>
    ''' Keeps both the code and its text; the code indexes the language table, so the tables must
    ''' stay in ErrCodes order.
    ''' </summary>
    Private Sub SetErrorMessage(ByVal idError As ErrCodes)

        _ReadError = idError

        Select Case _Language
            Case "it-IT"
                _ReadErrorMessage = errItArray(idError)

            Case "de-DE"
                _ReadErrorMessage = errDeArray(idError)

            Case Else
                _ReadErrorMessage = errEngArray(idError)

        End Select
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Set by FillInVblockArray from the reply length, or by the caller; the setter does not update
    ''' CounterTypeName.
    ''' </summary>
    Public Property CounterType() As Integer
        Get
            Return _CounterType
        End Get
        Set(ByVal Value As Integer)
            _CounterType = Value
        End Set
    End Property

    Public Property CounterTypeName() As String
        Get
            Return _CounterTypeName
        End Get
        Set(ByVal Value As String)
            _CounterTypeName = Value
        End Set

    End Property

    ''' <summary>
    ''' Number of records from the last complete parse; GetValue, GetUnit and DumpVarDBlockArray
    ''' accept indexes below it.
    ''' </summary>
    Public ReadOnly Property RecordCount() As Integer
        Get
            Return _RecordCount
        End Get
    End Property

    Public ReadOnly Property ReadErrorMessage() As String
        Get
            Return _ReadErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Returns the numeric ErrCodes value of the last error as text, such as "1" for NO_ANSWER.
    ''' </summary>
    Public ReadOnly Property ReadError() As String
        Get
            Return CType(_ReadError, Integer)
        End Get
    End Property

    ''' <summary>
    ''' Used as given by OpenComPort for every M-Bus transaction; SetBaudRate does not change it.
    ''' </summary>
    Public Property COMBaudRate() As String
        Get
            Return _COMBaudRate
        End Get
        Set(ByVal Value As String)
            _COMBaudRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero-based index; the port opened is value + 1. The German text keeps its generic wording.
    ''' </summary>
    Public Property COMPort() As Integer
        Get
            Return _COMPort
        End Get
        Set(ByVal value As Integer)
            _COMPort = value
            errItArray(ErrCodes.OPEN_COM_FAILED) = "Apertura porta COM" & CStr(value + 1) & " fallita!"
            errEngArray(ErrCodes.OPEN_COM_FAILED) = "COM" & CStr(value + 1) & " port opening failed!"
        End Set
    End Property

    ''' <summary>
    ''' Read on each message or label lookup, so changing it affects only texts produced afterwards.
    ''' </summary>
    Public Property Language() As String
        Get
            Return _Language
        End Get
        Set(ByVal Value As String)
            _Language = Value
        End Set
    End Property

#End Region

End Class
End Namespace
