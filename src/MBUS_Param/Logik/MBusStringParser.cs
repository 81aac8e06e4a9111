/*
 * Decodes a telegram string, in which each character carries one byte, into a fixed header of
 * addresses, manufacturer code, version, medium and counters, followed by a run of measurement
 * records. Each record becomes a localized label/value pair, and most decoders also update a
 * public string field. The constructor fills readoutArray with three-character record keys, each
 * tied to a decoder method. ParseString checks the header, resets the fields with clearMembers,
 * then walks the record area and calls the first decoder whose key matches at the cursor. Every
 * decoder reads at offsets from the static iPosition cursor, advances it by its record length and
 * returns at most one pair; the parameter-set decoder returns six. The walk stops once fewer than
 * four characters remain or a pass leaves the cursor where it was.
 */
using System;
using System.Collections;
using MBUS_Param;

namespace MBUS_Param.Logik
{
    /// <summary>
    /// One instance holds the decoded header values, the accumulated pair list and the latest value
    /// of each measurement. The cursor it reads with is static, so it is shared with every other
    /// instance.
    /// </summary>
    public class MBusStringParser
    {
        /// <summary>
        /// ParseString assigns these header values one by one as it reads fixed offsets. A telegram
        /// rejected at the length comparison has therefore already overwritten telegramLength,
        /// while the rest keep the values of the previous telegram.
        /// </summary>
        private int telegramLength;
        private int primarAddr;
        private int ciFeld;
        private int sekundarAddr;
        /// <summary>
        /// Three letters built from two header characters, five bits per letter; see the worked
        /// example in ParseString.
        /// </summary>
        private string herstellerKennung;
        private int firmwareVersion;
        private int medium;
        private int zugriffsZahler;
        private int mBusStatus;
        private int unterschrift;

        /// <summary>
        /// Active-energy results per phase, direction and tariff. Each holds the number formatted
        /// with three decimals and no unit, and is overwritten only when its record appears. The
        /// sign bit of the raw 32-bit value decides whether the import or the export slot is
        /// written.
        /// </summary>
        public string wirkEnergie_L1_T1_Import;
        public string wirkEnergie_L2_T1_Import;
        public string wirkEnergie_L3_T1_Import;
        public string wirkEnergie_L1_T1_Export;
        public string wirkEnergie_L2_T1_Export;
        public string wirkEnergie_L3_T1_Export;
        public string wirkEnergie_Total_T1_Import;
        public string wirkEnergie_Total_T1_Export;
        public string wirkEnergie_Total_T2_Import;
        public string wirkEnergie_Total_T2_Export;
        public string wirkEnergie_L1_T2_Import;
        public string wirkEnergie_L2_T2_Import;
        public string wirkEnergie_L3_T2_Import;
        public string wirkEnergie_L1_T2_Export;
        public string wirkEnergie_L2_T2_Export;
        public string wirkEnergie_L3_T2_Export;
        /// <summary>
        /// Reactive-energy results per phase, direction and tariff, written by the two Blindenergie
        /// decoders. The Total slots are filled from the record layout that has 0x03 at offset +3;
        /// the phase slots come from the ten-character layout.
        /// </summary>
        public string blindEnergie_L1_T1_Import;
        public string blindEnergie_L2_T1_Import;
        public string blindEnergie_L3_T1_Import;
        public string blindEnergie_Total_T1_Import;
        public string blindEnergie_L1_T1_Export;
        public string blindEnergie_L2_T1_Export;
        public string blindEnergie_L3_T1_Export;
        public string blindEnergie_Total_T1_Export;
        public string blindEnergie_L1_T2_Import;
        public string blindEnergie_L2_T2_Import;
        public string blindEnergie_L3_T2_Import;
        public string blindEnergie_Total_T2_Import;
        public string blindEnergie_L1_T2_Export;
        public string blindEnergie_L2_T2_Export;
        public string blindEnergie_L3_T2_Export;
        public string blindEnergie_Total_T2_Export;
        /// <summary>
        /// Instantaneous power readings with three decimals. Unlike the energy decoders, the power
        /// decoders make no sign-bit test, so a top raw character of 0x80 or more leaves a negative
        /// number here.
        /// </summary>
        public string aktuelleWirk_L1;
        public string aktuelleWirk_L2;
        public string aktuelleWirk_L3;
        public string aktuelleWirk_Total;
        public string aktuelleBlind_L1;
        public string aktuelleBlind_L2;
        public string aktuelleBlind_L3;
        public string aktuelleBlind_Total;
        public string aktuelleSchein_L1;
        public string aktuelleSchein_L2;
        public string aktuelleSchein_L3;
        public string aktuelleSchein_Total;
        /// <summary>
        /// Voltages with one decimal, computed as the raw 16-bit count divided by 10. The L1_L2,
        /// L2_L3 and L3_L1 slots hold line-to-line values, selected by the phase code in the same
        /// record type as the single phases.
        /// </summary>
        public string aktuelleSpannung_L1;
        public string aktuelleSpannung_L2;
        public string aktuelleSpannung_L3;
        public string aktuelleSpannung_L1_L2;
        public string aktuelleSpannung_L2_L3;
        public string aktuelleSpannung_L3_L1;
        public string aktuelleSpannung_Total;
        /// <summary>
        /// Currents with three decimals, taken from a 24-bit raw count divided by 1000.
        /// </summary>
        public string aktuellerStrom_L1;
        public string aktuellerStrom_L2;
        public string aktuellerStrom_L3;
        public string aktuellerStrom_Total;
        /// <summary>
        /// Form factors with two decimals, taken from a single raw character divided by 100; for
        /// example, raw 95 becomes "0.95". As with every formatted field here, the decimal
        /// separator follows the current culture.
        /// </summary>
        public string aktuellerFormfaktor_L1;
        public string aktuellerFormfaktor_L2;
        public string aktuellerFormfaktor_L3;
        public string aktuellerFormfaktor_Total;
        /// <summary>
        /// Mains frequency with one decimal, from a 16-bit raw count divided by 10.
        /// </summary>
        public string aktuelleNetzfrequenz;
        /// <summary>
        /// Decimal text of the raw status character, for example "3". It is not shown in hex.
        /// </summary>
        public string statusByte;
        /// <summary>
        /// Written only by WirkEnergieImportTotal and BlindEnergieImportTotal respectively, with
        /// three decimals.
        /// </summary>
        public string wirkEnergieImportTotal;
        public string blindEnergieImportTotal;
        /// <summary>
        /// Holds "1", "2", the localized text for off, or "0" when the tariff code matched none of
        /// the TARIF constants.
        /// </summary>
        public string momTarif;


        /// <summary>
        /// Builds the record table. ParseString tries the entries from first to last and uses the
        /// first whose key fits. No two entries share all three key characters, and the two entries
        /// with a zero third character use first-two pairs that no other entry has, so for now the
        /// order does not change which decoder runs. Adding a key that overlaps one of those
        /// wildcard entries would make the order matter.
        /// </summary>
        public MBusStringParser()
        {
            // data starts empty and only ever grows through ParseString; readoutArray is filled
            // below and is not changed after construction.
            readoutArray = new ArrayList();
            data = new ArrayList();

            //Parametersatz-Informationen
            MBusReadOutStruct s0 = new MBusReadOutStruct();
            // Each entry pairs three key characters, compared against sData at iPosition, +1 and
            // +2, with the method that decodes the record starting there.
            s0.c0 = (char)0x06;
            s0.c1 = (char)0xFD;
            s0.c2 = (char)0x0B;
            // The callback is a method group on this instance, taking the whole telegram string
            // and returning label/value pairs. It reads its position from iPosition, not from an
            // argument.
            s0.callback = ParametersetIdentifikation;
            readoutArray.Add(s0);

            //Aktive Energie Phase L1, L2, L3 - Tarif 1 AKTUELL
            MBusReadOutStruct wirkeng_l1_l2_l3_t1 = new MBusReadOutStruct();
            wirkeng_l1_l2_l3_t1.c0 = (char)0x84;
            wirkeng_l1_l2_l3_t1.c1 = (char)0x10;
            wirkeng_l1_l2_l3_t1.c2 = (char)0x83;
            wirkeng_l1_l2_l3_t1.callback = WirkenergiePhase_L1_L2_L3_T1;
            readoutArray.Add(wirkeng_l1_l2_l3_t1);

            //Aktive Energie Total (L1 + L2 + L3)- Tarif 1 AKTUELL
            MBusReadOutStruct wirkeng_total_t1 = new MBusReadOutStruct();
            wirkeng_total_t1.c0 = (char)0x84;
            wirkeng_total_t1.c1 = (char)0x10;
            wirkeng_total_t1.c2 = (char)0x03;
            wirkeng_total_t1.callback = WirkenergiePhase_Total_T1;
            readoutArray.Add(wirkeng_total_t1);

            //Aktive Energie Phase L1, L2, L3 - Tarif 2 AKTUELL
            MBusReadOutStruct wirkeng_l1_l2_l3_t2 = new MBusReadOutStruct();
            wirkeng_l1_l2_l3_t2.c0 = (char)0x84;
            wirkeng_l1_l2_l3_t2.c1 = (char)0x20;
            wirkeng_l1_l2_l3_t2.c2 = (char)0x83;
            wirkeng_l1_l2_l3_t2.callback = WirkenergiePhase_L1_L2_L3_T2;
            readoutArray.Add(wirkeng_l1_l2_l3_t2);

            //Aktive Energie Total (L1 + L2 + L3)- Tarif 2 AKTUELL
            MBusReadOutStruct wirkeng_total_t2 = new MBusReadOutStruct();
            wirkeng_total_t2.c0 = (char)0x84;
            wirkeng_total_t2.c1 = (char)0x20;
            wirkeng_total_t2.c2 = (char)0x03;
            wirkeng_total_t2.callback = WirkenergiePhase_Total_T2;
            readoutArray.Add(wirkeng_total_t2);

            //Blindenergie Phase L1, L2, L3, Total
            MBusReadOutStruct blindeng_l1_l2_l3_total_t1 = new MBusReadOutStruct();
            // The two reactive-energy entries differ only in the second key character, which
            // chooses the tariff 1 or the tariff 2 decoder. Both decoders accept a phase record
            // and a total record.
            blindeng_l1_l2_l3_total_t1.c0 = (char)0x84;
            blindeng_l1_l2_l3_total_t1.c1 = (char)0x90;
            blindeng_l1_l2_l3_total_t1.c2 = (char)0x40;
            blindeng_l1_l2_l3_total_t1.callback = BlindenergiePhase_L1_l2_L3_Total_T1;
            readoutArray.Add(blindeng_l1_l2_l3_total_t1);

            //Blindenergie Phase L1, L2, L3, Total
            MBusReadOutStruct blindeng_l1_l2_l3_total_t2 = new MBusReadOutStruct();
            blindeng_l1_l2_l3_total_t2.c0 = (char)0x84;
            blindeng_l1_l2_l3_total_t2.c1 = (char)0xA0;
            blindeng_l1_l2_l3_total_t2.c2 = (char)0x40;
            blindeng_l1_l2_l3_total_t2.callback = BlindenergiePhase_L1_l2_L3_Total_T2;
            readoutArray.Add(blindeng_l1_l2_l3_total_t2);

            //Wirkleistung aktuell Phase L1, L2 und L3      
            MBusReadOutStruct Wirkleistung_L1_l2_L3 = new MBusReadOutStruct();
            // The per-phase and total active-power keys differ in both the second and the third
            // character. Only the total entry uses the zero wildcard.
            Wirkleistung_L1_l2_L3.c0 = (char)0x04;
            Wirkleistung_L1_l2_L3.c1 = (char)0xAB;
            Wirkleistung_L1_l2_L3.c2 = (char)0xFF;
            Wirkleistung_L1_l2_L3.callback = AktuelleWirkleistungPhase_L1_L2_L3;
            readoutArray.Add(Wirkleistung_L1_l2_L3);

            //Wirkleistung aktuell Total     
            MBusReadOutStruct Wirkleistung_Total = new MBusReadOutStruct();
            // ParseString treats a third key character of zero as matching anything, so this entry
            // fires on every record that begins with these two characters. Its decoder then reads
            // offset +2 as the lowest value byte.
            Wirkleistung_Total.c0 = (char)0x04;
            Wirkleistung_Total.c1 = (char)0x2B;
            Wirkleistung_Total.c2 = (char)0x00;
            Wirkleistung_Total.callback = AktuelleWirkleistungPhase_Total;
            readoutArray.Add(Wirkleistung_Total);

            //Blindleistung aktuell Total
            MBusReadOutStruct Blindleistung_Total = new MBusReadOutStruct();
            // Reactive and apparent power keys share the first and third characters, so the second
            // character alone chooses between them.
            Blindleistung_Total.c0 = (char)0x84;
            Blindleistung_Total.c1 = (char)0x80;
            Blindleistung_Total.c2 = (char)0x40;
            Blindleistung_Total.callback = AktuelleBlindLeistungPhase_L1_L2_L3_Total;
            readoutArray.Add(Blindleistung_Total);

            //Scheinleistung aktuell Total
            MBusReadOutStruct Scheinleistung_Total = new MBusReadOutStruct();
            Scheinleistung_Total.c0 = (char)0x84;
            Scheinleistung_Total.c1 = (char)0xC0;
            Scheinleistung_Total.c2 = (char)0x40;
            Scheinleistung_Total.callback = AktuelleScheinLeistungPhase_L1_L2_L3_Total;
            readoutArray.Add(Scheinleistung_Total);

            //Spannung aktuell alle Werte
            MBusReadOutStruct Spannung_Other = new MBusReadOutStruct();
            // The two voltage entries share the first two characters and differ only in the third,
            // so neither one shadows the other.
            Spannung_Other.c0 = (char)0x02;
            Spannung_Other.c1 = (char)0xFD;
            Spannung_Other.c2 = (char)0xC8;
            Spannung_Other.callback = AktuelleSpannungPhase_L1_L2_L3_Other;
            readoutArray.Add(Spannung_Other);

            //Spannung aktuell Total    
            MBusReadOutStruct Spannung_Total = new MBusReadOutStruct();
            Spannung_Total.c0 = (char)0x02;
            Spannung_Total.c1 = (char)0xFD;
            Spannung_Total.c2 = (char)0x48;
            Spannung_Total.callback = AktuelleSpannungPhase_Total;
            readoutArray.Add(Spannung_Total);

            //Wirk Strom Phase L1, L2, L3           
            MBusReadOutStruct Strom = new MBusReadOutStruct();
            // The current entries follow the same scheme as the voltage entries: the per-phase and
            // total keys differ only in the third character.
            Strom.c0 = (char)0x03;
            Strom.c1 = (char)0xFD;
            Strom.c2 = (char)0xD9;
            Strom.callback = AktuellerStromPhase_L1_L2_L3;
            readoutArray.Add(Strom);

            //Strom aktuell Total     
            MBusReadOutStruct Strom_Total = new MBusReadOutStruct();
            Strom_Total.c0 = (char)0x03;
            Strom_Total.c1 = (char)0xFD;
            Strom_Total.c2 = (char)0x59;
            Strom_Total.callback = AktuellerStromPhase_Total;
            readoutArray.Add(Strom_Total);

            //Formfaktor Phase L1, L2, L3            
            MBusReadOutStruct Formfaktor = new MBusReadOutStruct();
            // The per-phase and total form-factor entries differ in the third key character, and
            // their decoders consume six and four characters respectively.
            Formfaktor.c0 = (char)0x01;
            Formfaktor.c1 = (char)0xFF;
            Formfaktor.c2 = (char)0xE1;
            Formfaktor.callback = AktuellerFormfaktor_L1_L2_L3;
            readoutArray.Add(Formfaktor);

            //Formfaktor aktuell Total         
            MBusReadOutStruct Formfaktor_Total = new MBusReadOutStruct();
            Formfaktor_Total.c0 = (char)0x01;
            Formfaktor_Total.c1 = (char)0xFF;
            Formfaktor_Total.c2 = (char)0x61;
            Formfaktor_Total.callback = AktuellerFormfaktor_Total;
            readoutArray.Add(Formfaktor_Total);

            //Netzfrequenz aktuell
            MBusReadOutStruct Netzfrequenz = new MBusReadOutStruct();
            Netzfrequenz.c0 = (char)0x02;
            Netzfrequenz.c1 = (char)0xFF;
            Netzfrequenz.c2 = (char)0x52;
            Netzfrequenz.callback = AktuelleNetzfrequenz;
            readoutArray.Add(Netzfrequenz);


            //Statusbyte
            MBusReadOutStruct Statusbyte = new MBusReadOutStruct();
            // A four-character record whose single value character sits at +3.
            Statusbyte.c0 = (char)0x01;
            Statusbyte.c1 = (char)0xFD;
            Statusbyte.c2 = (char)0x17;
            Statusbyte.callback = StatusByte;
            readoutArray.Add(Statusbyte);

            //Aktueller Tarif 1
            MBusReadOutStruct Tarif1 = new MBusReadOutStruct();
            // The two tariff keys differ in the second character but route to the same decoder,
            // which reads the tariff code at +3 and writes the same momTarif field.
            Tarif1.c0 = (char)0x01;
            Tarif1.c1 = (char)0xFD;
            Tarif1.c2 = (char)0x13;
            Tarif1.callback = MomentanAktuellerTarif;
            readoutArray.Add(Tarif1);

            //Aktueller Tarif 2
            MBusReadOutStruct Tarif2 = new MBusReadOutStruct();
            Tarif2.c0 = (char)0x01;
            Tarif2.c1 = (char)0xFF;
            Tarif2.c2 = (char)0x13;
            Tarif2.callback = MomentanAktuellerTarif;
            readoutArray.Add(Tarif2);

            //Energie importiert - Total
            MBusReadOutStruct Energieimporttotal = new MBusReadOutStruct();
            // A second wildcard entry. As with total active power, offset +2 is read as data by
            // WirkEnergieImportTotal.
            Energieimporttotal.c0 = (char)0x04;
            Energieimporttotal.c1 = (char)0x03;
            Energieimporttotal.c2 = (char)0x00;
            Energieimporttotal.callback = WirkEnergieImportTotal;
            readoutArray.Add(Energieimporttotal);




        }


        public int TelegramLength
        {
            get { return telegramLength; }
            set { telegramLength = value; }
        }
        /// <summary>
        /// The label/value pairs decoded so far. ParseString only appends to this list, so a caller
        /// that wants one telegram's pairs can set a fresh list here first.
        /// </summary>
        public ArrayList Data
        {
            get { return data; }
            set { data = value; }
        }
        public int PrimarAddr
        {
            get { return primarAddr; }
            set { primarAddr = value; }
        }
        public int CiFeld
        {
            get { return ciFeld; }
            set { ciFeld = value; }
        }
        public int SekundarAddr
        {
            get { return sekundarAddr; }
            set { sekundarAddr = value; }
        }
        public string HerstellerKennung
        {
            get { return herstellerKennung; }
            set { herstellerKennung = value; }
        }
        public int FirmwareVersion
        {
            get { return firmwareVersion; }
            set { firmwareVersion = value; }
        }
        public int Medium
        {
            get { return medium; }
            set { medium = value; }
        }
        public int ZugriffsZahler
        {
            get { return zugriffsZahler; }
            set { zugriffsZahler = value; }
        }
        public int MBusStatus
        {
            get { return mBusStatus; }
            set { mBusStatus = value; }
        }
        public int Unterschrift
        {
            get { return unterschrift; }
            set { unterschrift = value; }
        }


        /// <summary>
        /// MBusReadOutStruct entries in the order in which ParseString tests them.
        /// </summary>
        private ArrayList readoutArray;
        /// <summary>
        /// Each element is a string[2] holding a localized label and a display value with its unit.
        /// </summary>
        private ArrayList data;

        /// <summary>
        /// Returns false only when a header check fails: fewer than 19 characters, wrong marker
        /// characters at indexes 0 and 3, or different length characters at 1 and 2. Once the
        /// header passes it always returns true, even if the record walk stops early at an unknown
        /// record. Decoded pairs are appended to Data, and the public fields are set as a side
        /// effect.
        /// </summary>
        public bool ParseString(string sString)
        {
            // Indexes 0 to 18 form the fixed header read below, so records begin at index 19.
            if (sString.Length < 19) return false;

            // Fix header
            if (sString[0] != 0x68 || sString[3] != 0x68) return false;

            // Länge Telegramm
            this.TelegramLength = sString[1];
            // The two length characters must agree. The declared length is not compared with
            // sString.Length.
            if (this.TelegramLength != sString[2]) return false;

            // Primär Addresse
            this.PrimarAddr = sString[5];

            // CI-Field
            this.CiFeld = sString[6];

            // Sekundär Adresse
            this.SekundarAddr = sString[7];
            // Little-endian assembly: characters 0x78, 0x56, 0x34, 0x12 at indexes 7 to 10 give
            // 0x12345678. A top character of 0x80 or more makes the int negative.
            this.SekundarAddr += (sString[8] << 8);
            this.SekundarAddr += (sString[9] << 16);
            this.SekundarAddr += (sString[10] << 24);

            // Hersteller ID
            int toDec = sString[11] + (sString[12] * 0x100);
            // toDec packs three letters of five bits each, and each letter is its code plus 64.
            // For example, characters 0x21 and 0x04 give toDec 33 + 4*256 = 1057 = 1*1024 + 1*32 +
            // 1, so all three letters are 'A'.
            this.HerstellerKennung = "" + (char)(toDec / 1024 + 64);
            this.HerstellerKennung += (char)((toDec % 1024) / 32 + 64);
            this.HerstellerKennung += (char)(toDec % 1024 % 32 + 64);

            // Firmware Version
            this.FirmwareVersion = sString[13];

            // Medium
            this.Medium = sString[14];

            // Zugriffszähler
            this.ZugriffsZahler = sString[15];

            // M-Bus-Status
            this.MBusStatus = sString[16];

            // Unterschrift
            this.Unterschrift = sString[17] << 8;
            // Index 17 is the high byte here, the reverse of the address and manufacturer fields.
            // For example, 0x01 followed by 0x02 gives 258.
            this.Unterschrift += sString[18];
     
            // Pos
            iPosition = 19;

           

            // Used to find out whether a pass through readoutArray consumed anything.
            int iOldPosition = iPosition;

            // Runs only after the header has passed, so a rejected telegram leaves the previous
            // results in the public fields.
            clearMembers();

            // Each pass handles at most one record: the first matching decoder runs, then the loop
            // starts again at the new cursor.
            while (iPosition < sString.Length)
            {
                iOldPosition = iPosition;
                // Entries are tried in list order; the break below makes the first match the only
                // one.
                for (int i = 0; i < readoutArray.Count; i++)
                {
                    MBusReadOutStruct rdoc = (MBusReadOutStruct)readoutArray[i];

                    // This check guarantees that offsets +0 to +3 exist for every decoder. That is
                    // why the one-value decoders can read +3 after their own looser length checks.
                    // With fewer than four characters left, the walk ends and still reports
                    // success.
                    if (iPosition + 4 > sString.Length)
                        return true;
     
                    // Check Match
                    if (sString[iPosition] == rdoc.c0 && sString[iPosition + 1] == rdoc.c1 && (sString[iPosition + 2] == rdoc.c2 || rdoc.c2 == 0))
                    {
                        // The decoder reads at the static cursor and is expected to advance
                        // iPosition by its own record length.
                        string[][] ret = rdoc.callback(sString);
                        // An empty result, which a decoder returns when too few characters remain,
                        // adds nothing to data.
                        for (int j = 0; j < ret.Length; j++)
                        {
                            data.Add(ret[j]);
                        }
                        break;
                    }
                }

                // An unchanged cursor means either that no key matched or that the decoder
                // returned without advancing. Both cases end the walk, because another pass would
                // test the same position forever.
                if(iPosition == iOldPosition)
                {
                    return true;
                }
            }

            return true;
        }

        /// <summary>
        /// Nine-character record: the key at +0 to +2, then six characters at +3 to +8, each passed
        /// as a one-character string to Parse.convertToHexString and labelled S0 to S5. No public
        /// field is written.
        /// </summary>
        public string[][] ParametersetIdentifikation(string sData)
        {
            string[][] ret = new string[6][];

            // If fewer than nine characters remain, it returns nothing and leaves the cursor in
            // place, which makes ParseString stop.
            if (sData.Length < iPosition + 9)
                return new string[0][];



            ret[0] = new string[2];
            ret[0][0] = "S0";
            ret[0][1] = Parse.convertToHexString("" + sData[iPosition + 3]);

            ret[1] = new string[2];
            ret[1][0] = "S1";
            ret[1][1] = Parse.convertToHexString("" + sData[iPosition + 4]);

            ret[2] = new string[2];
            ret[2][0] = "S2";
            ret[2][1] = Parse.convertToHexString("" + sData[iPosition + 5]);

            ret[3] = new string[2];
            ret[3][0] = "S3";
            ret[3][1] = Parse.convertToHexString("" + sData[iPosition + 6]);

            ret[4] = new string[2];
            ret[4][0] = "S4";
            ret[4][1] = Parse.convertToHexString("" + sData[iPosition + 7]);

            ret[5] = new string[2];
            ret[5][0] = "S5";
            ret[5][1] = Parse.convertToHexString("" + sData[iPosition + 8]);

            // Advances past the key and all six characters so the next pass starts at the
            // following record.
            iPosition += 9;

            return ret;
        }

        /// <summary>
        /// Translates the raw phase code, compared against the PHASE constants, into a value that
        /// picks the field to write. INVALID is the starting value and means no field is written,
        /// although the pair is still returned with an empty phase label.
        /// </summary>
        private enum PHASE_ENUM
        {
            INVALID,
            L1,
            L2,
            L3,
            TOTAL,
            L1_L2,
            L2_L3,
            L3_L1
        };

        /// <summary>
        /// Nine-character record: key at +0 to +2, +3 not read, phase code at +4, and a 32-bit
        /// little-endian value at +5 to +8. The value is divided by 1000 and shown in kWh.
        /// </summary>
        public string[][] WirkenergiePhase_L1_L2_L3_T1(string sData)
        {
            string[][] ret = new string[1][];
            bool imp;

            PHASE_ENUM currentPhase = PHASE_ENUM.INVALID;
   
            // The record needs indexes up to +8. With less data it returns nothing and does not
            // move the cursor.
            if (sData.Length < iPosition + 9)
                return new string[0][];

            string val;
            string phase = "";
            // A code matching none of L1, L2 or L3 leaves phase empty and currentPhase INVALID.
            switch (sData[iPosition + 4])
            {
                case (char)PHASE.L1:
                    phase = "L1";
                    currentPhase = PHASE_ENUM.L1;
                    break;
                case (char)PHASE.L2:
                    phase = "L2";
                    currentPhase = PHASE_ENUM.L2;
                    break;
                case (char)PHASE.L3:
                    phase = "L3";
                    currentPhase = PHASE_ENUM.L3;
                    break;
            }

            // Shifting a char yields an int, so a top character of 0x80 or more makes that term
            // negative, and the long ends up holding the sign-extended 32-bit value.
            long value = sData[iPosition + 5];
            value += (sData[iPosition + 6] << 8);
            value += (sData[iPosition + 7] << 16);
            value += (sData[iPosition + 8] << 24);

            string direction;
            // A set sign bit means export, and negation gives the magnitude. For example,
            // characters 0x18, 0xFC, 0xFF, 0xFF give -1000, which becomes 1000 and is shown as
            // 1.000 kWh export. Characters 0x10, 0x27, 0x00, 0x00 give 10000, shown as 10.000 kWh
            // import.
            if ((value & 0x80000000) == 0x80000000)
            {
                value *= -1;
                direction = Language.getText((int)User.UserLanguage.strExport);
                imp = false;
            }
            else
            {
                direction = Language.getText((int)User.UserLanguage.strImport);
                imp = true;
            }

            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strWirkEnergie) + " "+ direction + " " +phase + " " + Language.getText((int)User.UserLanguage.strTarif1);
            // Rounding to three decimals matches the "0.000" format, so the display string and val
            // always show the same digits.
            double dValue = value;
            dValue /= 1000.0;
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kWh";
            // The same number without its unit, kept for the public fields.
            val = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));
            // Advancing by the full record length is what lets ParseString find the next key; a
            // smaller step would leave the cursor inside this record's value.
            iPosition += 9;


            // Only a recognised phase writes a field. The sign decided above selects the import or
            // the export slot.
            switch(currentPhase)
            {
                case PHASE_ENUM.L1:
                    if (imp)
                        wirkEnergie_L1_T1_Import = val;
                    else
                        wirkEnergie_L1_T1_Export = val;
                    break;
                case PHASE_ENUM.L2:
                    if (imp)
                        wirkEnergie_L2_T1_Import = val;
                    else
                        wirkEnergie_L2_T1_Export = val;
                    break;
                case PHASE_ENUM.L3:
                    if (imp)
                        wirkEnergie_L3_T1_Import = val;
                    else
                        wirkEnergie_L3_T1_Export = val;
                    break;
            }

            return ret;
        }
        /// <summary>
        /// The same layout and sign handling as the tariff 1 phase decoder. Only the Tarif2 label
        /// text and the T2 target fields differ.
        /// </summary>
        public string[][] WirkenergiePhase_L1_L2_L3_T2(string sData)
        {
            string[][] ret = new string[1][];
            bool imp;

            PHASE_ENUM currentPhase = PHASE_ENUM.INVALID;

            if (sData.Length < iPosition + 9)
                return new string[0][];

            string val;
            string phase = "";
            // The phase code is again at +4; +3 is not read.
            switch (sData[iPosition + 4])
            {
                case (char)PHASE.L1:
                    phase = "L1";
                    currentPhase = PHASE_ENUM.L1;
                    break;
                case (char)PHASE.L2:
                    phase = "L2";
                    currentPhase = PHASE_ENUM.L2;
                    break;
                case (char)PHASE.L3:
                    phase = "L3";
                    currentPhase = PHASE_ENUM.L3;
                    break;
            }

            long value = sData[iPosition + 5];
            value += (sData[iPosition + 6] << 8);
            value += (sData[iPosition + 7] << 16);
            value += (sData[iPosition + 8] << 24);

            string direction;
            // The same sign test as for tariff 1: a set bit 31 means export, and the value is
            // negated to its magnitude.
            if ((value & 0x80000000) == 0x80000000)
            {
                value *= -1;
                direction = Language.getText((int)User.UserLanguage.strExport);
                imp = false;
            }
            else
            {
                direction = Language.getText((int)User.UserLanguage.strImport);
                imp = true;
            }
            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strWirkEnergie) + " " + direction + " " + phase + " " + Language.getText((int)User.UserLanguage.strTarif2);
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kWh";
            val = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));
            // Nine characters consumed, as in the tariff 1 decoder.
            iPosition += 9;

            switch (currentPhase)
            {
                case PHASE_ENUM.L1:
                    if (imp)
                        wirkEnergie_L1_T2_Import = val;
                    else
                        wirkEnergie_L1_T2_Export = val;
                    break;
                case PHASE_ENUM.L2:
                    if (imp)
                        wirkEnergie_L2_T2_Import = val;
                    else
                        wirkEnergie_L2_T2_Export = val;
                    break;
                case PHASE_ENUM.L3:
                    if (imp)
                        wirkEnergie_L3_T2_Import = val;
                    else
                        wirkEnergie_L3_T2_Export = val;
                    break;
            }

            return ret;
        }
        /// <summary>
        /// Seven-character record: key at +0 to +2, and a 32-bit little-endian value at +3 to +6.
        /// There is no phase code; the label uses the localized total text.
        /// </summary>
        public string[][] WirkenergiePhase_Total_T1(string sData)
        {
            string[][] ret = new string[1][];

            if (sData.Length < iPosition + 7)
                return new string[0][];

            string val;

            // The value is an int here rather than a long. In the sign test below both operands
            // are widened to long, and the negative int sign-extends, so bit 31 is still seen as
            // set.
            int value = sData[iPosition + 3];
            value += (sData[iPosition + 4] << 8);
            value += (sData[iPosition + 5] << 16);
            value += (sData[iPosition + 6] << 24);

            bool imp;
            string direction;
            if ((value & 0x80000000) == 0x80000000)
            {
                value *= -1;
                direction = Language.getText((int)User.UserLanguage.strExport);
                imp = false;
            }
            else
            {
                direction = Language.getText((int)User.UserLanguage.strImport);
                imp = true;
            }

            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strWirkEnergie) + " " + direction + " " + Language.getText((int)User.UserLanguage.strTOTAL) + " " + Language.getText((int)User.UserLanguage.strTarif1);
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kWh";
            val = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));
            // Seven characters consumed: three key characters and four value characters.
            iPosition += 7;
            // Only the import or the export total is written, never both.
            if(imp)
                wirkEnergie_Total_T1_Import = val;
            else
                wirkEnergie_Total_T1_Export = val;

            return ret;
        }
        /// <summary>
        /// The same seven-character layout as the tariff 1 total, accumulated in a long; the label
        /// and target fields are for tariff 2.
        /// </summary>
        public string[][] WirkenergiePhase_Total_T2(string sData)
        {
            string[][] ret = new string[1][];

            if (sData.Length < iPosition + 7)
                return new string[0][];

            string val;

            // Little-endian assembly of +3 to +6, sign-extended through the int shift exactly as
            // in the phase decoders.
            long value = sData[iPosition + 3];
            value += (sData[iPosition + 4] << 8);
            value += (sData[iPosition + 5] << 16);
            value += (sData[iPosition + 6] << 24);

            bool imp;
            string direction;
            if ((value & 0x80000000) == 0x80000000)
            {
                value *= -1;
                direction = Language.getText((int)User.UserLanguage.strExport);
                imp = false;
            }
            else
            {
                direction = Language.getText((int)User.UserLanguage.strImport);
                imp = true;
            }

            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strWirkEnergie) + " " + direction + " " + Language.getText((int)User.UserLanguage.strTOTAL) + " "+Language.getText((int)User.UserLanguage.strTarif2);
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kWh";
            val = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));
            // Seven characters consumed, as in the tariff 1 total.
            iPosition += 7;
            if (imp)
                wirkEnergie_Total_T2_Import = val;
            else
                wirkEnergie_Total_T2_Export = val;

            return ret;
        }
        /// <summary>
        /// Two layouts. With 0x03 at +3 it is a total record whose value is at +4 to +7, eight
        /// characters long. Otherwise the phase code is at +5 and the value at +6 to +9, ten
        /// characters long. The value is divided by 1000 and shown in kvarh, with import or export
        /// taken from the sign bit.
        /// </summary>
        public string[][] BlindenergiePhase_L1_l2_L3_Total_T1(string sData)
        {
            string[][] ret = new string[1][];
            bool imp;

            PHASE_ENUM currentPhase = PHASE_ENUM.INVALID;

            // Eight characters is enough for the total layout only. The phase layout has its own
            // length test below.
            if (sData.Length < iPosition + 8)
                return new string[0][];

            string val;
            string phase = "";
            long value = 0;

            // The total layout advances the cursor right here, inside the branch.
            if (sData[iPosition + 3] == 0x03)
            {
                phase = Language.getText((int)User.UserLanguage.strTOTAL);
                value += sData[iPosition + 4];
                value += (sData[iPosition + 5] << 8);
                value += (sData[iPosition + 6] << 16);
                value += (sData[iPosition + 7] << 24);
                iPosition += 8;
                currentPhase = PHASE_ENUM.TOTAL;
            }
            else
            {
                // In the phase layout +3 and +4 are not read.
                switch (sData[iPosition + 5])
                {
                    case (char)PHASE.L1:
                        phase = "L1";
                        currentPhase = PHASE_ENUM.L1;
                        break;
                    case (char)PHASE.L2:
                        phase = "L2";
                        currentPhase = PHASE_ENUM.L2;
                        break;
                    case (char)PHASE.L3:
                        phase = "L3";
                        currentPhase = PHASE_ENUM.L3;
                        break;
                }

                // The value is read only when more than ten characters remain from iPosition.
                // Otherwise value stays 0 and the cursor does not move, a pair showing 0.000 is
                // still returned, and ParseString then stops because the cursor did not advance.
                if (sData.Length > iPosition + 10)
                {
                    value += sData[iPosition + 6];
                    value += (sData[iPosition + 7] << 8);
                    value += (sData[iPosition + 8] << 16);
                    value += (sData[iPosition + 9] << 24);
                    iPosition += 10;
                }
            }
            string direction;
            // Both layouts go through the same sign test, so a total can also land in either the
            // import or the export slot.
            if ((value & 0x80000000) == 0x80000000)
            {
                value *= -1;
                direction = Language.getText((int)User.UserLanguage.strExport);
                imp = false;
            }
            else
            {
                direction = Language.getText((int)User.UserLanguage.strImport);
                imp = true;
            }

            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strBlindEnergie) + " " + direction + " " + phase + " " + Language.getText((int)User.UserLanguage.strTarif1);
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kvarh";
            val = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));

            // The TOTAL case is reached only through the 0x03 layout.
            switch (currentPhase)
            {
                case PHASE_ENUM.L1:
                    if (imp)
                        blindEnergie_L1_T1_Import = val;
                    else
                        blindEnergie_L1_T1_Export = val;
                    break;
                case PHASE_ENUM.L2:
                    if (imp)
                        blindEnergie_L2_T1_Import = val;
                    else
                        blindEnergie_L2_T1_Export = val;
                    break;
                case PHASE_ENUM.L3:
                    if (imp)
                        blindEnergie_L3_T1_Import = val;
                    else
                        blindEnergie_L3_T1_Export = val;
                    break;
                case PHASE_ENUM.TOTAL:
                    if (imp)
                        blindEnergie_Total_T1_Import = val;
                    else
                        blindEnergie_Total_T1_Export = val;
                    break;
            }

            return ret;
        }
        /// <summary>
        /// The same two layouts as the tariff 1 reactive-energy decoder, writing the T2 fields with
        /// the Tarif2 label.
        /// </summary>
        public string[][] BlindenergiePhase_L1_l2_L3_Total_T2(string sData)
        {
            string[][] ret = new string[1][];
            bool imp;

            PHASE_ENUM currentPhase = PHASE_ENUM.INVALID;

            if (sData.Length < iPosition + 8)
                return new string[0][];

            string val;
            string phase = "";
            long value = 0;

            // Total layout: value at +4 to +7, eight characters consumed.
            if (sData[iPosition + 3] == 0x03)
            {
                phase = Language.getText((int)User.UserLanguage.strTOTAL);
                value += sData[iPosition + 4];
                value += (sData[iPosition + 5] << 8);
                value += (sData[iPosition + 6] << 16);
                value += (sData[iPosition + 7] << 24);
                iPosition += 8;
                currentPhase = PHASE_ENUM.TOTAL;
            }
            else
            {
                switch (sData[iPosition + 5])
                {
                    case (char)PHASE.L1:
                        phase = "L1";
                        currentPhase = PHASE_ENUM.L1;
                        break;
                    case (char)PHASE.L2:
                        phase = "L2";
                        currentPhase = PHASE_ENUM.L2;
                        break;
                    case (char)PHASE.L3:
                        phase = "L3";
                        currentPhase = PHASE_ENUM.L3;
                        break;
                }

                // The same guard as for tariff 1. Without more than ten characters remaining, the
                // pair carries 0.000 and the cursor stays put.
                if (sData.Length > iPosition + 10)
                {
                    value += sData[iPosition + 6];
                    value += (sData[iPosition + 7] << 8);
                    value += (sData[iPosition + 8] << 16);
                    value += (sData[iPosition + 9] << 24);
                    iPosition += 10;
                }
            }
            string direction;
            if ((value & 0x80000000) == 0x80000000)
            {
                value *= -1;
                direction = Language.getText((int)User.UserLanguage.strExport);
                imp = false;
            }
            else
            {
                direction = Language.getText((int)User.UserLanguage.strImport);
                imp = true;
            }

            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strBlindEnergie) + " " + direction + " " + phase + " " + Language.getText((int)User.UserLanguage.strTarif2);
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kvarh";
            val = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));

            // With an unrecognised phase code nothing is stored, although the pair has already
            // been built.
            switch (currentPhase)
            {
                case PHASE_ENUM.L1:
                    if (imp)
                        blindEnergie_L1_T2_Import = val;
                    else
                        blindEnergie_L1_T2_Export = val;
                    break;
                case PHASE_ENUM.L2:
                    if (imp)
                        blindEnergie_L2_T2_Import = val;
                    else
                        blindEnergie_L2_T2_Export = val;
                    break;
                case PHASE_ENUM.L3:
                    if (imp)
                        blindEnergie_L3_T2_Import = val;
                    else
                        blindEnergie_L3_T2_Export = val;
                    break;
                case PHASE_ENUM.TOTAL:
                    if (imp)
                        blindEnergie_Total_T2_Import = val;
                    else
                        blindEnergie_Total_T2_Export = val;
                    break;
            }

            return ret;
        }


        /// <summary>
        /// Eight-character record: phase code at +3 and a 32-bit little-endian value at +4 to +7,
        /// divided by 1000 and shown in kW. There is no direction test.
        /// </summary>
        public string[][] AktuelleWirkleistungPhase_L1_L2_L3(string sData)
        {
            string[][] ret = new string[1][];

            PHASE_ENUM currentPhase = PHASE_ENUM.INVALID;

            // The record reaches index +7, so at least eight characters must remain.
            if (sData.Length < iPosition + 8)
                return new string[0][];

            string val;
            string phase = "";
            switch (sData[iPosition + 3])
            {
                case (char)PHASE.L1:
                    phase = "L1";
                    currentPhase = PHASE_ENUM.L1;
                    break;
                case (char)PHASE.L2:
                    phase = "L2";
                    currentPhase = PHASE_ENUM.L2;
                    break;
                case (char)PHASE.L3:
                    phase = "L3";
                    currentPhase = PHASE_ENUM.L3;
                    break;
            }


            // Without a sign test, a top character of 0x80 or more produces a negative kW value
            // through the int shift.
            long value = sData[iPosition + 4];
            value += (sData[iPosition + 5] << 8);
            value += (sData[iPosition + 6] << 16);
            value += (sData[iPosition + 7] << 24);

            double dValue = value;
            dValue /= 1000.0;;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strAktuelleWirkleistung)+" " + phase;
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kW";
            val = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));
            // Eight characters consumed.
            iPosition += 8;
            switch (currentPhase)
            {
                case PHASE_ENUM.L1:
                    aktuelleWirk_L1 = val;
                    break;
                case PHASE_ENUM.L2:
                    aktuelleWirk_L2 = val;
                    break;
                case PHASE_ENUM.L3:
                    aktuelleWirk_L3 = val;
                    break;
            }

            return ret;
        }
        /// <summary>
        /// Six-character record whose entry has a zero third key character. The value is the 32-bit
        /// little-endian number at +2 to +5, so the character that the key treats as "any" is
        /// actually the low value byte.
        /// </summary>
        public string[][] AktuelleWirkleistungPhase_Total(string sData)
        {
            string[][] ret = new string[1][];

            if (sData.Length < iPosition + 6)
                return new string[0][];

            // For example, characters 0xE8, 0x03, 0x00, 0x00 give 1000, shown as 1.000 kW.
            long value = sData[iPosition + 2];
            value += (sData[iPosition + 3] << 8);
            value += (sData[iPosition + 4] << 16);
            value += (sData[iPosition + 5] << 24);

            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strAktuelleWirkleistung) +" " + Language.getText((int)User.UserLanguage.strTOTAL);
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kW";
            // Six characters consumed: two key characters and four value characters.
            iPosition += 6;
            aktuelleWirk_Total = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));

            return ret;
        }

        /// <summary>
        /// Three layouts, chosen by the character at +3. A '+' means a total value at +4 to +7,
        /// eight characters long. 0x03 hands the whole record to BlindEnergieImportTotal. Anything
        /// else means a phase code at +5 and a value at +6 to +9, ten characters long. The result
        /// is shown in kvar with no direction test.
        /// </summary>
        public string[][] AktuelleBlindLeistungPhase_L1_L2_L3_Total(string sData)
        {
            string[][] ret = new string[1][];

            PHASE_ENUM currentPhase = PHASE_ENUM.INVALID;

            if (sData.Length < iPosition + 8)
                return new string[0][];

            string val;
            string phase = "";
            long value = 0;

            // The '+' layout advances the cursor inside this branch.
            if (sData[iPosition + 3] == '+')
            {
                phase = Language.getText((int)User.UserLanguage.strTOTAL);
                value += sData[iPosition + 4];
                value += (sData[iPosition + 5] << 8);
                value += (sData[iPosition + 6] << 16);
                value += (sData[iPosition + 7] << 24);
                iPosition += 8;
                currentPhase = PHASE_ENUM.TOTAL;
            }
            else
            {
                // Delegated whole: BlindEnergieImportTotal checks this character again, advances
                // eight characters itself, and returns its own labelled pair. No aktuelleBlind
                // field is written on this path.
                if (sData[iPosition + 3] == 0x03)
                {
                    return BlindEnergieImportTotal(sData);
                }
                else
                {
                    switch (sData[iPosition + 5])
                    {
                        case (char)PHASE.L1:
                            phase = "L1";
                            currentPhase = PHASE_ENUM.L1;
                            break;
                        case (char)PHASE.L2:
                            phase = "L2";
                            currentPhase = PHASE_ENUM.L2;
                            break;
                        case (char)PHASE.L3:
                            phase = "L3";
                            currentPhase = PHASE_ENUM.L3;
                            break;
                    }

                    // As in the energy decoders, the value is read and the cursor advanced only
                    // when more than ten characters remain. Otherwise a 0.000 pair is returned
                    // with the cursor unchanged, which ends the walk.
                    if (sData.Length > iPosition + 10)
                    {
                        value += sData[iPosition + 6];
                        value += (sData[iPosition + 7] << 8);
                        value += (sData[iPosition + 8] << 16);
                        value += (sData[iPosition + 9] << 24);
                        iPosition += 10;
                    }
                }
            }
            // Divided by 1000 for kvar; for example, a raw 2500 gives 2.500.
            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strAktuelleBlindleistung) + " " + phase;
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kvar";
            val = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));

            // An unrecognised phase code in the ten-character layout leaves currentPhase INVALID,
            // so nothing is stored.
            switch (currentPhase)
            {
                case PHASE_ENUM.L1:
                    aktuelleBlind_L1 = val;
                    break;
                case PHASE_ENUM.L2:
                    aktuelleBlind_L2 = val;
                    break;
                case PHASE_ENUM.L3:
                    aktuelleBlind_L3 = val;
                    break;
                case PHASE_ENUM.TOTAL:
                    aktuelleBlind_Total = val;
                    break;
            }

            return ret;
        }
        /// <summary>
        /// Apparent power. A '+' at +3 selects total, with the value at +4..+7. Otherwise, as for
        /// reactive power, the phase code is at +5 and the value at +6..+9, ten bytes in total.
        /// </summary>
        public string[][] AktuelleScheinLeistungPhase_L1_L2_L3_Total(string sData)
        {
            string[][] ret = new string[1][];

            PHASE_ENUM currentPhase = PHASE_ENUM.INVALID;

            if (sData.Length < iPosition + 8)
                return new string[0][];

            string val;
            string phase = "";
            long value = 0;
            if (sData[iPosition + 3] == '+')
            {
                phase = Language.getText((int)User.UserLanguage.strTOTAL);
                value += sData[iPosition + 4];
                value += (sData[iPosition + 5] << 8);
                value += (sData[iPosition + 6] << 16);
                value += (sData[iPosition + 7] << 24);
                iPosition += 8;
                currentPhase = PHASE_ENUM.TOTAL;
            }
            else
            {
                switch (sData[iPosition + 5])
                {
                    case (char)PHASE.L1:
                        phase = "L1";
                        currentPhase = PHASE_ENUM.L1;
                        break;
                    case (char)PHASE.L2:
                        phase = "L2";
                        currentPhase = PHASE_ENUM.L2;
                        break;
                    case (char)PHASE.L3:
                        phase = "L3";
                        currentPhase = PHASE_ENUM.L3;
                        break;
                }

                // More than ten characters must remain before the value is read and the cursor
                // moves; otherwise the pair holds 0.000 and ParseString stops.
                if (sData.Length > iPosition + 10)
                {
                    value += sData[iPosition + 6];
                    value += (sData[iPosition + 7] << 8);
                    value += (sData[iPosition + 8] << 16);
                    value += (sData[iPosition + 9] << 24);
                    iPosition += 10;
                }
            }
            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strAktuelleScheinleistung) + " " + phase;
            // Shown in kVA; the stored val has the same digits without the unit.
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kVA";
            val = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));

            switch (currentPhase)
            {
                case PHASE_ENUM.L1:
                    aktuelleSchein_L1 = val;
                    break;
                case PHASE_ENUM.L2:
                    aktuelleSchein_L2 = val;
                    break;
                case PHASE_ENUM.L3:
                    aktuelleSchein_L3 = val;
                    break;
                case PHASE_ENUM.TOTAL:
                    aktuelleSchein_Total = val;
                    break;
            }

            return ret;
        }
        /// <summary>
        /// Seven-character record: phase code at +4, which can also be one of the three
        /// line-to-line codes, and a 16-bit little-endian value at +5 to +6 divided by 10. For
        /// example, 2301, from characters 0xFD and 0x08, is shown as 230.1 V.
        /// </summary>
        public string[][] AktuelleSpannungPhase_L1_L2_L3_Other(string sData)
        {
            string[][] ret = new string[1][];

            PHASE_ENUM currentPhase = PHASE_ENUM.INVALID;

            if (sData.Length < iPosition + 7)
                return new string[0][];

            string val;
            string phase = "";
            // The phase code is at +4; +3 is not read.
            switch (sData[iPosition + 4])
            {
                case (char)PHASE.L1:
                    phase = "L1";
                    currentPhase = PHASE_ENUM.L1;
                    break;
                case (char)PHASE.L2:
                    phase = "L2";
                    currentPhase = PHASE_ENUM.L2;
                    break;
                case (char)PHASE.L3:
                    phase = "L3";
                    currentPhase = PHASE_ENUM.L3;
                    break;

                case (char)PHASE.L1_L2:
                    phase = "L1 - L2";
                    currentPhase = PHASE_ENUM.L1_L2;
                    break;
                case (char)PHASE.L2_L3:
                    phase = "L2 - L3";
                    currentPhase = PHASE_ENUM.L2_L3;
                    break;
                case (char)PHASE.L3_L1:
                    phase = "L3 - L1";
                    currentPhase = PHASE_ENUM.L3_L1;
                    break;
            }


            // Only two value characters, so the result is never negative.
            long value = sData[iPosition + 5];
            value += (sData[iPosition + 6] << 8);

            double dValue = value;
            dValue /= 10.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strAktuelleSpannung) + " " + phase;
            ret[0][1] = "" + string.Format("{0:0.0}", Math.Round(dValue, 1)) + " V";
            val = "" + string.Format("{0:0.0}", Math.Round(dValue, 1));
            // Seven characters consumed.
            iPosition += 7;

            switch (currentPhase)
            {
                case PHASE_ENUM.L1:
                    aktuelleSpannung_L1 = val;
                    break;
                case PHASE_ENUM.L2:
                    aktuelleSpannung_L2 = val;
                    break;
                case PHASE_ENUM.L3:
                    aktuelleSpannung_L3 = val;
                    break;

                case PHASE_ENUM.L1_L2:
                    aktuelleSpannung_L1_L2 = val;
                    break;
                case PHASE_ENUM.L2_L3:
                    aktuelleSpannung_L2_L3 = val;
                    break;
                case PHASE_ENUM.L3_L1:
                    aktuelleSpannung_L3_L1 = val;
                    break;
            }

            return ret;
        }
        /// <summary>
        /// Five-character record: key at +0 to +2 and a 16-bit little-endian value at +3 to +4,
        /// divided by 10 and shown in V with one decimal.
        /// </summary>
        public string[][] AktuelleSpannungPhase_Total(string sData)
        {
            string[][] ret = new string[1][];

            if (sData.Length < iPosition + 5)
                return new string[0][];

            long value = sData[iPosition + 3];
            value += (sData[iPosition + 4] << 8);

            double dValue = value;
            dValue /= 10.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strAktuelleSpannung) + " " + Language.getText((int)User.UserLanguage.strTOTAL);
            ret[0][1] = "" + string.Format("{0:0.0}", Math.Round(dValue, 1)) + " V";
            // Five characters consumed.
            iPosition += 5;
            aktuelleSpannung_Total = "" + string.Format("{0:0.0}", Math.Round(dValue, 1));

            return ret;
        }
        /// <summary>
        /// Eight-character record: phase code at +4 and a 24-bit little-endian value at +5 to +7,
        /// divided by 1000. For example, characters 0x10, 0x27, 0x00 give 10000, shown as 10.000 A.
        /// </summary>
        public string[][] AktuellerStromPhase_L1_L2_L3(string sData)
        {
            string[][] ret = new string[1][];

            PHASE_ENUM currentPhase = PHASE_ENUM.INVALID;

            if (sData.Length < iPosition + 8)
                return new string[0][];

            string val;
            string phase = "";
            switch (sData[iPosition + 4])
            {
                case (char)PHASE.L1:
                    phase = "L1";
                    currentPhase = PHASE_ENUM.L1;
                    break;
                case (char)PHASE.L2:
                    phase = "L2";
                    currentPhase = PHASE_ENUM.L2;
                    break;
                case (char)PHASE.L3:
                    phase = "L3";
                    currentPhase = PHASE_ENUM.L3;
                    break;
            }


            // With three characters and the top shift only 16, the value cannot turn negative.
            long value = sData[iPosition + 5];
            value += (sData[iPosition + 6] << 8);
            value += (sData[iPosition + 7] << 16);

            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strAktuellerStrom) +" "+ phase;
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " A";
            val = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));
            // The cursor moves eight, one more than the highest index read.
            iPosition += 8;

            switch (currentPhase)
            {
                case PHASE_ENUM.L1:
                    aktuellerStrom_L1 = val;
                    break;
                case PHASE_ENUM.L2:
                    aktuellerStrom_L2 = val;
                    break;
                case PHASE_ENUM.L3:
                    aktuellerStrom_L3 = val;
                    break;
            }

            return ret;
        }
        /// <summary>
        /// Six-character record: a 24-bit little-endian value at +3 to +5, divided by 1000 and
        /// shown in A.
        /// </summary>
        public string[][] AktuellerStromPhase_Total(string sData)
        {
            string[][] ret = new string[1][];

            if (sData.Length < iPosition + 6)
                return new string[0][];

            long value = sData[iPosition + 3];
            value += (sData[iPosition + 4] << 8);
            value += (sData[iPosition + 5] << 16);

            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strAktuellerStrom) + " " + Language.getText((int)User.UserLanguage.strTOTAL);
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " A";
            // Six characters consumed.
            iPosition += 6;
            aktuellerStrom_Total = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));

            return ret;
        }
        /// <summary>
        /// Six-character record: phase code at +4 and one value character at +5, divided by 100 and
        /// shown with two decimals and no unit.
        /// </summary>
        public string[][] AktuellerFormfaktor_L1_L2_L3(string sData)
        {
            string[][] ret = new string[1][];
            PHASE_ENUM currentPhase = PHASE_ENUM.INVALID;

            if (sData.Length < iPosition + 6)
                return new string[0][];

            string phase = "";
            long value = 0;
            switch (sData[iPosition + 4])
            {
                case (char)PHASE.L1:
                    phase = "L1";
                    currentPhase = PHASE_ENUM.L1;
                    break;
                case (char)PHASE.L2:
                    phase = "L2";
                    currentPhase = PHASE_ENUM.L2;
                    break;
                case (char)PHASE.L3:
                    phase = "L3";
                    currentPhase = PHASE_ENUM.L3;
                    break;
            }

            value = sData[iPosition + 5];
            // The cursor advances before the pair is built; nothing after this reads sData, so the
            // order has no effect.
            iPosition += 6;
            double dValue = value;
            dValue /= 100.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strFormfaktor)+" "+phase;
            ret[0][1] = "" + string.Format("{0:0.00}", Math.Round(dValue, 2));

            switch (currentPhase)
            {
                case PHASE_ENUM.L1:
                    // The field gets the display string itself, since it carries no unit.
                    aktuellerFormfaktor_L1 = ret[0][1];
                    break;
                case PHASE_ENUM.L2:
                    aktuellerFormfaktor_L2 = ret[0][1];
                    break;
                case PHASE_ENUM.L3:
                    aktuellerFormfaktor_L3 = ret[0][1];
                    break;
            }

            return ret;
        }

        /// <summary>
        /// Four-character record: one value character at +3, divided by 100. ParseString already
        /// guarantees that +3 exists.
        /// </summary>
        public string[][] AktuellerFormfaktor_Total(string sData)
        {
            string[][] ret = new string[1][];

            if (sData.Length < iPosition + 3)
                return new string[0][];

            int value = sData[iPosition + 3];
            // Four characters consumed.
            iPosition += 4;
            double dValue = value;
            dValue /= 100.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strFormfaktor) + " " + Language.getText((int)User.UserLanguage.strTOTAL);
            ret[0][1] = "" + string.Format("{0:0.00}", Math.Round(dValue, 2));
            aktuellerFormfaktor_Total = ret[0][1];

            return ret;
        }

        /// <summary>
        /// Five-character record: a 16-bit little-endian value at +3 to +4, divided by 10. For
        /// example, characters 0xF4 and 0x01 give 500, shown as 50.0 Hz.
        /// </summary>
        public string[][] AktuelleNetzfrequenz(string sData)
        {
            string[][] ret = new string[1][];

            if (sData.Length < iPosition + 5)
                return new string[0][];

            string val;
            long value = sData[iPosition + 3];
            value += (sData[iPosition + 4] << 8);
            double dValue = value;
            dValue /= 10.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strAktuelleNetzfrequenz);
            ret[0][1] = "" + string.Format("{0:0.0}", Math.Round(dValue, 1)) + " Hz";
            val = "" + string.Format("{0:0.0}", Math.Round(dValue, 1));
            aktuelleNetzfrequenz = val;
            // Five characters consumed.
            iPosition += 5;

            return ret;
        }

        /// <summary>
        /// Four-character record: the raw character at +3 is reported as a decimal number with no
        /// scaling.
        /// </summary>
        public string[][] StatusByte(string sData)
        {
            string[][] ret = new string[1][];

            if (sData.Length < iPosition + 3)
                return new string[0][];


            long value = sData[iPosition + 3];
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strStatusByte);
            ret[0][1] = "" + value;
            statusByte = ret[0][1];
            // Four characters consumed.
            iPosition += 4;

            return ret;
        }

        /// <summary>
        /// Four-character record: the tariff code at +3 is compared against the TARIF constants.
        /// The display shows the localized off, tariff 1 or tariff 2 text, or stays empty for any
        /// other code.
        /// </summary>
        public string[][] MomentanAktuellerTarif(string sData)
        {
            string[][] ret = new string[1][];
            // This local hides the field of the same name until this.momTarif is assigned below. A
            // code matching no constant leaves it at "0".
            string momTarif = "0";
            if (sData.Length < iPosition + 3)
                return new string[0][];

            string aktuellerTarif = "";
            switch (sData[iPosition + 3])
            {
                case (char)TARIF.T0:
                    aktuellerTarif = Language.getText((int)User.UserLanguage.strOFF);
                    // For T0 the stored value is the localized off text, not a digit.
                    momTarif = aktuellerTarif;
                    break;
                case (char)TARIF.T1:
                    aktuellerTarif = Language.getText((int)User.UserLanguage.strTarif1);
                    momTarif = "1";
                    break;
                case (char)TARIF.T2:
                    aktuellerTarif = Language.getText((int)User.UserLanguage.strTarif2);
                    momTarif = "2";
                    break;
            }

            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strMomentärTarif);
            ret[0][1] = aktuellerTarif;
            // this is needed to reach the field, because the local uses the same name.
            this.momTarif = momTarif;
            iPosition += 4;

            return ret;
        }

        /// <summary>
        /// Six-character record reached through a wildcard entry. The 32-bit little-endian value is
        /// at +2 to +5, so the third key position is read as the low byte. The value is divided by
        /// 1000 and shown in kWh.
        /// </summary>
        public string[][] WirkEnergieImportTotal(string sData)
        {
            string[][] ret = new string[1][];

            if (sData.Length < iPosition + 6)
                return new string[0][];

            long value = sData[iPosition + 2];
            value += (sData[iPosition + 3] << 8);
            value += (sData[iPosition + 4] << 16);
            value += (sData[iPosition + 5] << 24);

            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strWirkEnergieImportTotal);
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kWh";
            // Six characters consumed.
            iPosition += 6;
            wirkEnergieImportTotal = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));

            return ret;
        }

        /// <summary>
        /// Eight-character record with 0x03 at +3 and a 32-bit little-endian value at +4 to +7,
        /// divided by 1000 and shown in kvarh. Within this class it is reached only through the
        /// reactive-power decoder when that decoder finds 0x03 at +3.
        /// </summary>
        public string[][] BlindEnergieImportTotal(string sData)
        {
            string[][] ret = new string[1][];

            if (sData.Length < iPosition + 5)
                return new string[0][];

            // On any other character it returns nothing and leaves the cursor unmoved, so
            // ParseString would stop here.
            if (sData[iPosition + 3] != 0x03)
                return new string[0][];

            long value = sData[iPosition + 4];
            value += (sData[iPosition + 5] << 8);
            value += (sData[iPosition + 6] << 16);
            value += (sData[iPosition + 7] << 24);

            double dValue = value;
            dValue /= 1000.0;
            ret[0] = new string[2];
            ret[0][0] = Language.getText((int)User.UserLanguage.strBlindEnergieImportTotal);
            ret[0][1] = "" + string.Format("{0:0.000}", Math.Round(dValue, 3)) + " kvarh";
            // Eight characters consumed: three key characters, the 0x03 character and four value
            // characters.
            iPosition += 8;
            blindEnergieImportTotal = "" + string.Format("{0:0.000}", Math.Round(dValue, 3));

            return ret;
        }


        /// <summary>
        /// Sets every field listed here to "0" before a new record walk, so a slot whose record is
        /// missing from the telegram reads "0". The header values and Data are not touched.
        /// </summary>
        private void clearMembers()
        {

             wirkEnergie_L1_T1_Import = "0";
             wirkEnergie_L2_T1_Import = "0";
             wirkEnergie_L3_T1_Import = "0";
             wirkEnergie_L1_T1_Export = "0";
             wirkEnergie_L2_T1_Export = "0";
             wirkEnergie_L3_T1_Export = "0";
             wirkEnergie_Total_T1_Import = "0";
             wirkEnergie_Total_T1_Export = "0";
             wirkEnergie_Total_T2_Import = "0";
             wirkEnergie_Total_T2_Export = "0";
             wirkEnergie_L1_T2_Import = "0";
             wirkEnergie_L2_T2_Import = "0";
             wirkEnergie_L3_T2_Import = "0";
             wirkEnergie_L1_T2_Export = "0";
             wirkEnergie_L2_T2_Export = "0";
             wirkEnergie_L3_T2_Export = "0";
             blindEnergie_L1_T1_Import = "0";
             blindEnergie_L2_T1_Import = "0";
             blindEnergie_L3_T1_Import = "0";
             blindEnergie_Total_T1_Import = "0";
             blindEnergie_L1_T1_Export = "0";
             blindEnergie_L2_T1_Export = "0";
             blindEnergie_L3_T1_Export = "0";
             blindEnergie_Total_T1_Export = "0";
             blindEnergie_L1_T2_Import = "0";
             blindEnergie_L2_T2_Import = "0";
             blindEnergie_L3_T2_Import = "0";
             blindEnergie_Total_T2_Import = "0";
             blindEnergie_L1_T2_Export = "0";
             blindEnergie_L2_T2_Export = "0";
             blindEnergie_L3_T2_Export = "0";
             blindEnergie_Total_T2_Export = "0";
             aktuelleWirk_L1 = "0";
             aktuelleWirk_L2 = "0";
             aktuelleWirk_L3 = "0";
             aktuelleWirk_Total = "0";
             aktuelleBlind_L1 = "0";
             aktuelleBlind_L2 = "0";
             aktuelleBlind_L3 = "0";
             aktuelleBlind_Total = "0";
             aktuelleSchein_L1 = "0";
             aktuelleSchein_L2 = "0";
             aktuelleSchein_L3 = "0";
             aktuelleSchein_Total = "0";
             aktuelleSpannung_L1 = "0";
             aktuelleSpannung_L2 = "0";
             aktuelleSpannung_L3 = "0";
             aktuelleSpannung_L1_L2 = "0";
             aktuelleSpannung_L2_L3 = "0";
             aktuelleSpannung_L3_L1 = "0";
             aktuelleSpannung_Total = "0";
             aktuellerStrom_L1 = "0";
             aktuellerStrom_L2 = "0";
             aktuellerStrom_L3 = "0";
             aktuellerStrom_Total = "0";
             aktuellerFormfaktor_L1 = "0";
             aktuellerFormfaktor_L2 = "0";
             aktuellerFormfaktor_L3 = "0";
             aktuellerFormfaktor_Total = "0";
             aktuelleNetzfrequenz = "0";
             statusByte = "0";
             // No local variable named momTarif is in scope here, so this writes the field.
             momTarif = "0";
        }

        /// <summary>
        /// Record cursor, an index into the telegram string. Being static, it is one value shared
        /// by every instance. ParseString sets it to 19 at the start of each walk, and each decoder
        /// reads at offsets from it and then advances it.
        /// </summary>
        private static int iPosition;
    }
}
