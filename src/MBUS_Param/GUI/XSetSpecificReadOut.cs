/*
 * Lets the user choose which meter values a readout should return, using rows of per-phase and
 * total checkboxes, and turns that choice into six characters stored in SData of a
 * SetSpecifcReadOut. Each checkbox change runs checkBox_clicked. It recounts the byte total shown
 * in l_Bytes, reapplies the enable pattern of the selected readout type, then disables groups that
 * no longer fit. action() later reads the same checkboxes through getChecked and getCheckBoxData
 * to build one header character and five data characters. Checkbox states are written to
 * specificReadout.dav when the form closes and read back at the end of the constructor.
 */
using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using MBUS_Param.Logik;


namespace MBUS_Param.GUI
{
	public partial class XSetSpecificReadOut : System.Windows.Forms.Form, IXView
	{
		/// <summary>
		/// Telegram object that action() fills and getImpl() hands out. It is created once per
		/// form, so every action() call overwrites the SData of the same instance.
		/// </summary>
		private SetSpecifcReadOut specificReadout;
		
		/// <summary>
		/// Builds the form, fills the readout-type list and label texts, then restores the saved
		/// checkbox states. The order matters: setting SelectedIndex to 0 fires
		/// cb_AusleseType_SelectedIndexChanged, which clears all checks and applies
		/// mode_3Phasen_Type1. Only after that does loadDataFromFile check the saved boxes, so
		/// every restored check runs through checkBox_clicked with that mode's enable pattern and
		/// the group rules already in force.
		/// </summary>
		public XSetSpecificReadOut()
		{ 
			
			specificReadout=new SetSpecifcReadOut();
			this.InitializeComponent();
			CreateHandle();
			
			// Clears the caption that the designer sets.
			this.Text="";
			 
			// The label and the four list entries come from Language by text number. The order in
			// which entries are added fixes the index, 0 to 3, that
			// cb_AusleseType_SelectedIndexChanged and checkBox_clicked map to a mode method.
			l_AusleseTyp.Text = Language.getText(180);
			cb_AusleseType.Items.Add(Language.getText(181));
			cb_AusleseType.Items.Add(Language.getText(182));
			cb_AusleseType.Items.Add(Language.getText(183));
			cb_AusleseType.Items.Add(Language.getText(184));
			// Moving from no selection to index 0 raises SelectedIndexChanged at once, so the
			// default readout type is applied here, before any saved state is loaded.
			cb_AusleseType.SelectedIndex = 0;
			
			// Both group boxes get their caption from Language, replacing the identical
			// placeholder caption set in the designer.
			gb1.Text = Language.getText(153);
			gb2.Text = Language.getText(154);
			
			l_Parameter_Identification.Text = Language.getText(155);
			l_Wirk_Import_T1.Text = Language.getText(156);
			l_Wirk_Import_T2.Text = Language.getText(157);
			l_Wirk_Export_T1.Text = Language.getText(158);
			l_Wirk_Export_T2.Text = Language.getText(159);
			l_Blind_Import_T1.Text = Language.getText(160);
			l_Blind_Import_T2.Text = Language.getText(161);
			l_Blind_Export_T1.Text = Language.getText(162);
			l_Blind_Export_T2.Text = Language.getText(163);
			l_Aktuelle_Wirk.Text = Language.getText(164);
			l_Aktuelle_Blind.Text = Language.getText(165);
			l_Mom_Aktueller_Tarif.Text = Language.getText(166);
			l_Status_Byte.Text = Language.getText(167);
			lL1.Text = Language.getText(168);
			lL2.Text = Language.getText(169);
			lL3.Text = Language.getText(170);
			// lTotal in the first group box and lTotal2 in the second share text 171, so both
			// column headers read the same.
			lTotal.Text = Language.getText(171);
			lTotal2.Text = Language.getText(171);
			l_Aktuelle_Schein.Text = Language.getText(175);
			l_Aktuelle_Spannung.Text = Language.getText(176);
			l_Aktueller_Strom.Text = Language.getText(177);
			l_Aktueller_Formfaktor.Text = Language.getText(178);
			l_Aktuelle_Netzfrequenz.Text = Language.getText(179);
			
			l_Wirk_Import_Total.Text = Language.getText(172);
			l_Blind_Import_Total.Text = Language.getText(173);
			
			
			// Saved states are applied last. Each Checked assignment that changes a box fires
			// checkBox_clicked, so the byte count and the disabling are rebuilt as the file is
			// read. The readout type itself is not saved, so a restored selection is always
			// checked against index 0.
			loadDataFromFile();
		}
		
		private void updateLabels()
		{
		
		}
		
		#region Interfacemethods
		
		/// <summary>
		/// Returns the telegram whose SData holds what the last successful action() wrote into it.
		/// </summary>
		public MBUS_Param.Logik.ITelegram getImpl()
		{
			return specificReadout;
		}
		
		/// <summary>
		/// Encodes the checkbox selection as six characters: a header, protocolSpec, whose bits
		/// record which group sits in which data block, followed by da1 to da5. Blocks 1 to 3 each
		/// carry the eight-bit mask of one group chosen by the header bits, and blocks 4 and 5
		/// always carry the S4 and S5 masks. Returns true once SData is set, or false after showing
		/// the message of an exception thrown by that assignment.
		/// </summary>
		public bool action()
		{
			// Every value is built by adding distinct bits to zero, so each sum equals a bitwise
			// OR and stays within 0 to 0xFF.
			char protocolSpec=(char)0;
			char da1=(char)0;
			char da2=(char)0;
			char da3=(char)0;
			char da4=(char)0;
			char da5=(char)0;
			
			// Bit 1 of the header requests the parameter set identification.
			if(cb_Param_Identification.Checked) 
			{
				protocolSpec+=(char)1;
			}
			/////////////////////////////////Nur Zählerauslese
			if(cb_Status_Byte.Checked) 
			{
				// Bit 2 requests the status byte; its checkbox is not encoded in any data block.
				protocolSpec+=(char)2;
			}
			/////////////////////////////////
			bool blind_export_selected=false;
			// Bit 4 marks that no Wirk import box is checked. Block 1 then carries the Blind
			// import mask instead of the Wirk import mask.
			if(getChecked(typeEnum.WIRK_IMPORT)) 
			{
				protocolSpec+=(char)0;
			}
			else
			{
				protocolSpec+=(char)4;
			}
			// Second choice, for block 2. Wirk export keeps the block and sets no bit. Otherwise
			// bit 8 moves Blind import here when Wirk import already owns block 1. Otherwise bit
			// 0x10 puts Blind export here and records that, so the third chain does not place it a
			// second time.
			if(getChecked(typeEnum.WIRK_EXPORT)) 
			{
				protocolSpec+=(char)0;
			}
			else if(getChecked(typeEnum.BLIND_IMPORT) && getChecked(typeEnum.WIRK_IMPORT))
			{
				// Bit 8 applies only when Wirk import owns block 1. If bit 4 was set instead,
				// Blind import already sits in block 1.
				protocolSpec+=(char)8;
			}
			else if(getChecked(typeEnum.BLIND_EXPORT))
			{
				// Reached only with no Wirk export and not both imports. blind_export_selected
				// stops the third chain from also setting bit 0x40.
				protocolSpec+=(char)0x10;
				blind_export_selected=true;
			}
			// Third choice, for block 3, and the first match wins. Bit 0x80 is for Schein, which
			// shares the block with current Wirk power. No bit is for current Wirk/Blind power.
			// Bit 0x20 is for Blind import when Wirk import and Wirk export hold blocks 1 and 2.
			// Bit 0x40 is for Blind export not already placed in block 2.
			if(getChecked(typeEnum.AKTUELLE_SCHEIN))
			{
				// Tested first, so Schein claims block 3 even when current Wirk/Blind boxes are
				// checked; the block 3 step below then merges both into da3.
				protocolSpec+=(char)0x80;
			}
			else if(getChecked(typeEnum.AKTUELLE_WIRK_BLIND))
			{
				protocolSpec+=(char)0x00;
			}
			else if(getChecked(typeEnum.BLIND_IMPORT) &&
			        getChecked(typeEnum.WIRK_IMPORT) &&
			        getChecked(typeEnum.WIRK_EXPORT))
			{
				protocolSpec+=(char)0x20;
			}
			else if(getChecked(typeEnum.BLIND_EXPORT) && !blind_export_selected)
			{
				protocolSpec+=(char)0x40;
			}
			//dataBlock1
			if((protocolSpec & 4) == 0x04)
			{
				// Bit 4 set means block 1 falls back to Blind import. Example: with only
				// Blind_Import_T2_L1 checked, protocolSpec is 4 and da1 is 0x10.
				da1=getCheckBoxData(typeEnum.BLIND_IMPORT);
			}
			else
			{
				da1=getCheckBoxData(typeEnum.WIRK_IMPORT);
			}
			
			//dataBlock2
			if((protocolSpec & 8) == 0x0 && (protocolSpec & 0x10) == 0x00)
			{
				// Neither bit 8 nor bit 0x10: block 2 is Wirk export, which is 0 when no export
				// box is checked.
				da2=getCheckBoxData(typeEnum.WIRK_EXPORT);
			}
			else if((protocolSpec & 8) == 8 && (protocolSpec & 0x10) == 0x00)
			{
				// Bit 8 only: Blind import follows Wirk import in block 2.
				da2=getCheckBoxData(typeEnum.BLIND_IMPORT);
			}
			else if(blind_export_selected)
			{
				// Remaining case, bit 0x10: Blind export was moved into block 2. Bits 8 and 0x10
				// never occur together, because the second chain sets at most one of them.
				da2=getCheckBoxData(typeEnum.BLIND_EXPORT);
			}
			
			//dataBlock3
			if((protocolSpec & 0x20) == 0x00 &&
			   (protocolSpec & 0x40) == 0x00 &&
			   (protocolSpec & 0x80) == 0x00)
			{
				// No block 3 bit: block 3 carries current Wirk and Blind power, or 0 when none of
				// those boxes is checked.
				da3=getCheckBoxData(typeEnum.AKTUELLE_WIRK_BLIND);
			} 
			else if((protocolSpec & 0x20) == 0x00 && 
			        (protocolSpec & 0x40) == 0x0 && 
			        (protocolSpec & 0x80) == 0x80)
			{
				//aktuelle Wirkleistung
				da3 = getCheckBoxData(typeEnum.AKTUELLE_WIRK_BLIND);
				//aktuelle Scheinleistung
				da3 &= (char)15;
				// With bit 0x80, the low nibble keeps the current Wirk bits and the high nibble is
				// replaced by the Schein mask, which only uses 0x10 to 0x80. Example:
				// Aktuelle_Wirk_L1 (1) with Aktuelle_Schein_L2 (0x20) gives da3 = 0x21.
				da3 += getCheckBoxData(typeEnum.AKTUELLE_SCHEIN);
			}
			else if((protocolSpec & 0x20) == 0x20 && 
			        (protocolSpec & 0x40) == 0x0 && 
			        (protocolSpec & 0x80) == 0x00)
			{
				// Bit 0x20 only: Blind import takes block 3 behind Wirk import and Wirk export.
				da3=getCheckBoxData(typeEnum.BLIND_IMPORT);
			}
			else
			{
				// Remaining case, bit 0x40: block 3 carries Blind export.
				da3=getCheckBoxData(typeEnum.BLIND_EXPORT);
			}
			
			//dataBlock4
			da4=getCheckBoxData(typeEnum.S4);
			//dataBlock5
			da5=getCheckBoxData(typeEnum.S5);
			// Only the SData assignment is guarded. An exception from it is shown in a message box
			// and reported as false.
			try {
				// Starting from String.Empty makes each + append a character; without it the
				// leading chars would be added as numbers. Worked example: with Wirk_Import_T1_L1
				// and Blind_Import_T1_Total checked alone, protocolSpec is 8 (Blind import moved
				// to block 2), da1 is 1, da2 is 8 and da3 is 0, so SData starts with the
				// characters 8, 1, 8, 0.
				specificReadout.SData=String.Empty + protocolSpec +
					da1 + da2 + da3 + da4 +
					da5;
				return true;
			} catch (Exception ex) {
				System.Windows.Forms.MessageBox.Show(ex.Message);
				return false;
			}
		}
		
		#endregion
		
		/*****************   private enum typeEnum   *******************/
		private enum typeEnum
		{
			/// <summary>
			/// Selectors for getChecked, getCheckBoxData and disableCheckboxType.
			/// AKTUELLE_WIRK_BLIND spans both the current Wirk and current Blind rows, while
			/// AKTULLE_BLIND covers only the Blind row. S4 and S5 name the masks for data blocks 4
			/// and 5 in action() and have a case only in getCheckBoxData.
			/// </summary>
			WIRK_IMPORT=0,WIRK_EXPORT,BLIND_IMPORT,BLIND_EXPORT,AKTUELLE_WIRK_BLIND,AKTULLE_BLIND,AKTUELLE_SCHEIN,S4,S5
		}
		/************************** private functions **********************/
		private bool getChecked(typeEnum type)
		{
			// Returns true when at least one box of the group is checked; Enabled is not
			// consulted, so a checked but disabled box still marks its group as in use. S4 and S5
			// have no case and fall through to false.
			switch(type)
			{
				case typeEnum.WIRK_IMPORT:
					return cb_Wirk_Import_T1_L1.Checked || 
						cb_Wirk_Import_T1_L2.Checked ||	cb_Wirk_Import_T1_L3.Checked || 
						cb_Wirk_Import_T1_Total.Checked || cb_Wirk_Import_T2_L1.Checked ||
						cb_Wirk_Import_T2_L2.Checked || cb_Wirk_Import_T2_L3.Checked ||
						cb_Wirk_Import_T2_Total.Checked;
				case typeEnum.WIRK_EXPORT:
					return cb_Wirk_Export_T1_L1.Checked || cb_Wirk_Export_T1_L2.Checked ||
						cb_Wirk_Export_T1_L3.Checked || cb_Wirk_Export_T1_Total.Checked ||
						cb_Wirk_Export_T2_L1.Checked || cb_Wirk_Export_T2_L2.Checked ||
						cb_Wirk_Export_T2_L3.Checked || cb_Wirk_Export_T2_Total.Checked;
				case typeEnum.BLIND_IMPORT:
					return cb_Blind_Import_T1_L1.Checked ||	cb_Blind_Import_T1_L2.Checked ||
						cb_Blind_Import_T1_L3.Checked || cb_Blind_Import_T1_Total.Checked ||
						cb_Blind_Import_T2_L1.Checked ||
						cb_Blind_Import_T2_L2.Checked || cb_Blind_Import_T2_L3.Checked ||
						cb_Blind_Import_T2_Total.Checked;
				case typeEnum.BLIND_EXPORT:
					return cb_Blind_Export_T1_L1.Checked ||	cb_Blind_Export_T1_L2.Checked ||
						cb_Blind_Export_T1_L3.Checked || cb_Blind_Export_T1_Total.Checked ||
						cb_Blind_Export_T2_L1.Checked || cb_Blind_Export_T2_L2.Checked ||
						cb_Blind_Export_T2_L3.Checked || cb_Blind_Export_T2_Total.Checked;
				// The current Wirk and current Blind rows count as one group because action()
				// places both in data block 3.
				case typeEnum.AKTUELLE_WIRK_BLIND:
					return cb_Aktuelle_Wirk_L1.Checked ||	cb_Aktuelle_Wirk_L2.Checked ||
						cb_Aktuelle_Wirk_L3.Checked ||	cb_Aktuelle_Wirk_Total.Checked ||
						cb_Aktuelle_Blind_L1.Checked ||	cb_Aktuelle_Blind_L2.Checked ||
						cb_Aktuelle_Blind_L3.Checked ||	cb_Aktuelle_Blind_Total.Checked;
				
				case typeEnum.AKTULLE_BLIND:
					return cb_Aktuelle_Blind_L1.Checked ||
						cb_Aktuelle_Blind_L2.Checked ||
						cb_Aktuelle_Blind_L3.Checked ||
						cb_Aktuelle_Blind_Total.Checked;
					
				case typeEnum.AKTUELLE_SCHEIN:
					return cb_Aktuelle_Schein_L1.Checked ||
						cb_Aktuelle_Schein_L2.Checked ||
						cb_Aktuelle_Schein_L3.Checked ||
						cb_Aktuelle_Schein_Total.Checked;
			}
			return false;
		}
		
		/// <summary>
		/// Disables every box of one group. For the energy groups and AKTUELLE_WIRK_BLIND it leaves
		/// Checked unchanged. For AKTULLE_BLIND and AKTUELLE_SCHEIN it also unchecks, and each
		/// uncheck that changes a box fires checkBox_clicked again, nested inside the running call.
		/// The boxes become enabled again only when a mode method next runs.
		/// </summary>
		private bool disableCheckboxType(typeEnum type)
		{
			switch(type)
			{
				case typeEnum.WIRK_IMPORT:
					cb_Wirk_Import_T1_L1.Enabled=false;
					cb_Wirk_Import_T1_L2.Enabled=false;
					cb_Wirk_Import_T1_L3.Enabled=false;
					cb_Wirk_Import_T1_Total.Enabled=false;
					cb_Wirk_Import_T2_L1.Enabled=false;
					cb_Wirk_Import_T2_L2.Enabled=false;
					cb_Wirk_Import_T2_L3.Enabled=false;
					cb_Wirk_Import_T2_Total.Enabled=false;
					break;
				
				case typeEnum.WIRK_EXPORT:
					cb_Wirk_Export_T1_L1.Enabled=false;
					cb_Wirk_Export_T1_L2.Enabled=false;
					cb_Wirk_Export_T1_L3.Enabled=false;
					cb_Wirk_Export_T1_Total.Enabled=false;
					cb_Wirk_Export_T2_L1.Enabled=false;
					cb_Wirk_Export_T2_L2.Enabled=false;
					cb_Wirk_Export_T2_L3.Enabled=false;
					cb_Wirk_Export_T2_Total.Enabled=false;
					break;
				
				case typeEnum.BLIND_IMPORT:
					cb_Blind_Import_T1_L1.Enabled=false;
					cb_Blind_Import_T1_L2.Enabled=false;
					cb_Blind_Import_T1_L3.Enabled=false;
					cb_Blind_Import_T1_Total.Enabled=false;
					cb_Blind_Import_T2_L1.Enabled=false;
					cb_Blind_Import_T2_L2.Enabled=false;
					cb_Blind_Import_T2_L3.Enabled=false;
					cb_Blind_Import_T2_Total.Enabled=false;
					break;
				
				case typeEnum.BLIND_EXPORT:
					cb_Blind_Export_T1_L1.Enabled=false;
					cb_Blind_Export_T1_L2.Enabled=false;
					cb_Blind_Export_T1_L3.Enabled=false;
					cb_Blind_Export_T1_Total.Enabled=false;
					cb_Blind_Export_T2_L1.Enabled=false;
					cb_Blind_Export_T2_L2.Enabled=false;
					cb_Blind_Export_T2_L3.Enabled=false;
					cb_Blind_Export_T2_Total.Enabled=false;
					break;
				
				case typeEnum.AKTUELLE_WIRK_BLIND:
					cb_Aktuelle_Wirk_L1.Enabled=false;
					cb_Aktuelle_Wirk_L2.Enabled=false;
					cb_Aktuelle_Wirk_L3.Enabled=false;
					cb_Aktuelle_Wirk_Total.Enabled=false;
					cb_Aktuelle_Blind_L1.Enabled=false;
					cb_Aktuelle_Blind_L2.Enabled=false;
					cb_Aktuelle_Blind_L3.Enabled=false;
					cb_Aktuelle_Blind_Total.Enabled=false;
					break;
				
				case typeEnum.AKTULLE_BLIND:
					cb_Aktuelle_Blind_L1.Enabled=false;
					// Unchecking, not just disabling, removes these boxes from the byte count in
					// checkBox_clicked and from the masks read by action().
					cb_Aktuelle_Blind_L1.Checked=false;
					cb_Aktuelle_Blind_L2.Enabled=false;
					cb_Aktuelle_Blind_L2.Checked=false;
					cb_Aktuelle_Blind_L3.Enabled=false;
					cb_Aktuelle_Blind_L3.Checked=false;
					cb_Aktuelle_Blind_Total.Enabled=false;
					cb_Aktuelle_Blind_Total.Checked=false;
					break;
				
				case typeEnum.AKTUELLE_SCHEIN:
					cb_Aktuelle_Schein_L1.Enabled=false;
					cb_Aktuelle_Schein_L1.Checked=false;
					cb_Aktuelle_Schein_L2.Enabled=false;
					cb_Aktuelle_Schein_L2.Checked=false;
					cb_Aktuelle_Schein_L3.Enabled=false;
					cb_Aktuelle_Schein_L3.Checked=false;
					cb_Aktuelle_Schein_Total.Enabled=false;
					cb_Aktuelle_Schein_Total.Checked=false;
					break;
					
			}
			
			return false;
		}
		
		/// <summary>
		/// Builds the eight-bit mask of one group. For the energy groups, tariff 1 fills the low
		/// nibble (L1 1, L2 2, L3 4, Total 8) and tariff 2 fills the high nibble (0x10 to 0x80).
		/// Example: Wirk_Import_T1_L2 with Wirk_Import_T2_Total gives 0x82. Returns 0 when nothing
		/// in the group is checked.
		/// </summary>
		private char getCheckBoxData(typeEnum type)
		{
			// Each bit is added at most once, so += gives the same result as |= here.
			char value=(char)0;
			
			switch(type)
			{
				case typeEnum.WIRK_IMPORT:
					if(cb_Wirk_Import_T1_L1.Checked)
					{
						value+=(char)1;
					}
					if(cb_Wirk_Import_T1_L2.Checked)
					{
						value+=(char)2;
					}
					if(cb_Wirk_Import_T1_L3.Checked)
					{
						value+=(char)4;
					}
					if(cb_Wirk_Import_T1_Total.Checked)
					{
						value+=(char)8;
					}
					if(cb_Wirk_Import_T2_L1.Checked)
					{
						value+=(char)0x10;
					}
					if(cb_Wirk_Import_T2_L2.Checked)
					{
						value+=(char)0x20;
					}
					if(cb_Wirk_Import_T2_L3.Checked)
					{
						value+=(char)0x40;
					}
					if(cb_Wirk_Import_T2_Total.Checked)
					{
						value+=(char)0x80;
					}
					break;
					
				case typeEnum.WIRK_EXPORT:
					if(cb_Wirk_Export_T1_L1.Checked)
					{
						value+=(char)1;
					}
					if(cb_Wirk_Export_T1_L2.Checked)
					{
						value+=(char)2;
					}
					if(cb_Wirk_Export_T1_L3.Checked)
					{
						value+=(char)4;
					}
					if(cb_Wirk_Export_T1_Total.Checked)
					{
						value+=(char)8;
					}
					if(cb_Wirk_Export_T2_L1.Checked)
					{
						value+=(char)0x10;
					}
					if(cb_Wirk_Export_T2_L2.Checked)
					{
						value+=(char)0x20;
					}
					if(cb_Wirk_Export_T2_L3.Checked)
					{
						value+=(char)0x40;
					}
					if(cb_Wirk_Export_T2_Total.Checked)
					{
						value+=(char)0x80;
					}
					break;
					
				case typeEnum.BLIND_IMPORT:
					if(cb_Blind_Import_T1_L1.Checked)
					{
						value+=(char)1;
					}
					if(cb_Blind_Import_T1_L2.Checked)
					{
						value+=(char)2;
					}
					if(cb_Blind_Import_T1_L3.Checked)
					{
						value+=(char)4;
					}
					if(cb_Blind_Import_T1_Total.Checked)
					{
						value+=(char)8;
					}
					if(cb_Blind_Import_T2_L1.Checked)
					{
						value+=(char)0x10;
					}
					if(cb_Blind_Import_T2_L2.Checked)
					{
						value+=(char)0x20;
					}
					if(cb_Blind_Import_T2_L3.Checked)
					{
						value+=(char)0x40;
					}
					if(cb_Blind_Import_T2_Total.Checked)
					{
						value+=(char)0x80;
					}
					break;
					
				case typeEnum.BLIND_EXPORT:
					if(cb_Blind_Export_T1_L1.Checked)
					{
						value+=(char)1;
					}
					if(cb_Blind_Export_T1_L2.Checked)
					{
						value+=(char)2;
					}
					if(cb_Blind_Export_T1_L3.Checked)
					{
						value+=(char)4;
					}
					if(cb_Blind_Export_T1_Total.Checked)
					{
						value+=(char)8;
					}
					if(cb_Blind_Export_T2_L1.Checked)
					{
						value+=(char)0x10;
					}
					if(cb_Blind_Export_T2_L2.Checked)
					{
						value+=(char)0x20;
					}
					if(cb_Blind_Export_T2_L3.Checked)
					{
						value+=(char)0x40;
					}
					if(cb_Blind_Export_T2_Total.Checked)
					{
						value+=(char)0x80;
					}
					break;
					
				// The Wirk row fills the low nibble and the Blind row the high nibble, which is
				// the split action() relies on when it masks da3 with 15.
				case typeEnum.AKTUELLE_WIRK_BLIND:
					if(cb_Aktuelle_Wirk_L1.Checked)
					{
						value+=(char)1;
					}
					if(cb_Aktuelle_Wirk_L2.Checked)
					{
						value+=(char)2;
					}
					if(cb_Aktuelle_Wirk_L3.Checked)
					{
						value+=(char)4;
					}
					if(cb_Aktuelle_Wirk_Total.Checked)
					{
						value+=(char)8;
					}
					if(cb_Aktuelle_Blind_L1.Checked)
					{
						value+=(char)0x10;
					}
					if(cb_Aktuelle_Blind_L2.Checked)
					{
						value+=(char)0x20;
					}
					if(cb_Aktuelle_Blind_L3.Checked)
					{
						value+=(char)0x40;
					}
					if(cb_Aktuelle_Blind_Total.Checked)
					{
						value+=(char)0x80;
					}
					break;
					
				case typeEnum.AKTULLE_BLIND:
					if(cb_Aktuelle_Blind_L1.Checked)
					{
						value+=(char)0x10;
					}
					if(cb_Aktuelle_Blind_L2.Checked)
					{
						value+=(char)0x20;
					}
					if(cb_Aktuelle_Blind_L3.Checked)
					{
						value+=(char)0x30;
					}
					if(cb_Aktuelle_Blind_Total.Checked)
					{
						value+=(char)0x40;
					}
					break;
					
				// The Schein mask uses only the high nibble, so action() can add it to the low
				// nibble of the current Wirk mask without touching those bits.
				case typeEnum.AKTUELLE_SCHEIN:
					if(cb_Aktuelle_Schein_L1.Checked)
					{
						value+=(char)0x10;
					}
					if(cb_Aktuelle_Schein_L2.Checked)
					{
						value+=(char)0x20;
					}
					if(cb_Aktuelle_Schein_L3.Checked)
					{
						value+=(char)0x40;
					}
					if(cb_Aktuelle_Schein_Total.Checked)
					{
						value+=(char)0x80;
					}
					break;
					
				// S4 collects single boxes from both group boxes. Aktuelle_Spannung_L1 and
				// Aktuelle_Spannung_Total both set bit 1, so either one alone gives the same mask.
				case typeEnum.S4:
					if(cb_Aktuelle_Spannung_L1.Checked || cb_Aktuelle_Spannung_Total.Checked)
					{
						value+=(char)1;
					}
					if(cb_Aktuelle_Spannung_L2.Checked)
					{
						value+=(char)2;
					}
					if(cb_Aktuelle_Spannung_L3.Checked)
					{
						value+=(char)4;
					}
					// Wirk_Import_Total and Blind_Import_Total sit in the first group box but are
					// encoded here, in block 4. getChecked ignores them, so they never count
					// toward selectedGroups.
					if(cb_Wirk_Import_Total.Checked)
					{
						value+=(char)0x08;
					}
					if(cb_Blind_Import_Total.Checked)
					{
						value+=(char)0x10;
					}
					if(cb_Aktuelle_Netzfrequenz.Checked)
					{
						value+=(char)0x40;
					}
					if(cb_Mom_Aktueller_Tarif.Checked)
					{
						// Mom_Aktueller_Tarif is encoded in this block, while Status_Byte is
						// requested through bit 2 of the header instead.
						value+=(char)0x80;
					}
					break;
					
				// S5 packs current Strom into the low nibble and Formfaktor into the high nibble,
				// each in the order L1, L2, L3, Total from the lowest bit up.
				case typeEnum.S5:
					if(cb_Aktueller_Strom_L1.Checked)
					{
						value+=(char)1;
					}
					if(cb_Aktueller_Strom_L2.Checked)
					{
						value+=(char)2;
					}
					if(cb_Aktueller_Strom_L3.Checked)
					{
						value+=(char)4;
					}
					if(cb_Aktueller_Strom_Total.Checked)
					{
						value+=(char)8;
					}
					if(cb_Aktueller_Formfaktor_L1.Checked)
					{
						value+=(char)0x10;
					}
					if(cb_Aktueller_Formfaktor_L2.Checked)
					{
						value+=(char)0x20;
					}
					if(cb_Aktueller_Formfaktor_L3.Checked)
					{
						value+=(char)0x40;
					}
					if(cb_Aktueller_Formfaktor_Total.Checked)
					{
						value+=(char)0x80;
					}
					break;
			}
			return value;
		}
		private void IndexChanged(object sender, System.EventArgs e)
		{
			updateLabels();
		}
		/// <summary>
		/// Handler for every checkbox's CheckedChanged. It rebuilds the whole state on each change:
		/// first the byte total over all 62 boxes, then the enable pattern of the readout type,
		/// then the group rules that disable boxes on top of that pattern. Because the mode method
		/// re-enables boxes first, a group disabled by an earlier click becomes available again as
		/// soon as its rule no longer holds.
		/// </summary>
		private void checkBox_clicked(object sender, EventArgs e) {
			// Each checked box adds a fixed byte cost, written as three summands, and the sum is
			// shown in l_Bytes. Example: Param_Identification (2+3+4 = 9), Wirk_Import_T1_L1 (9)
			// and Wirk_Import_T1_Total (2+3+2 = 7) together give 25.
			int byteLength=0;
			// parameter
			if(cb_Param_Identification.Checked) { byteLength += 2+3+4; }
			// Buttons
			if(cb_Wirk_Import_T1_L1.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Import_T1_L2.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Import_T1_L3.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Import_T1_Total.Checked) { byteLength += 2+3+2; }
			if(cb_Wirk_Import_T2_L1.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Import_T2_L2.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Import_T2_L3.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Import_T2_Total.Checked) { byteLength += 2+3+2; }
			if(cb_Wirk_Export_T1_L1.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Export_T1_L2.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Export_T1_L3.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Export_T1_Total.Checked) { byteLength += 2+3+2; }
			if(cb_Wirk_Export_T2_L1.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Export_T2_L2.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Export_T2_L3.Checked) { byteLength += 2+3+4; }
			if(cb_Wirk_Export_T2_Total.Checked) { byteLength += 2+3+2; }
			if(cb_Blind_Import_T1_L1.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Import_T1_L2.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Import_T1_L3.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Import_T1_Total.Checked) { byteLength += 2+3+3; }
			if(cb_Blind_Import_T2_L1.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Import_T2_L2.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Import_T2_L3.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Import_T2_Total.Checked) { byteLength += 2+3+3; }
			if(cb_Blind_Export_T1_L1.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Export_T1_L2.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Export_T1_L3.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Export_T1_Total.Checked) { byteLength += 2+3+3; }
			if(cb_Blind_Export_T2_L1.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Export_T2_L2.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Export_T2_L3.Checked) { byteLength += 2+3+5; }
			if(cb_Blind_Export_T2_Total.Checked) { byteLength += 2+3+3; }
			if(cb_Aktuelle_Wirk_L1.Checked) { byteLength += 2+3+3; }
			if(cb_Aktuelle_Wirk_L2.Checked) { byteLength += 2+3+3; }
			if(cb_Aktuelle_Wirk_L3.Checked) { byteLength += 2+3+3; }
			if(cb_Aktuelle_Wirk_Total.Checked) { byteLength += 2+3+1; }
			if(cb_Aktuelle_Blind_L1.Checked) { byteLength += 2+3+5; }
			if(cb_Aktuelle_Blind_L2.Checked) { byteLength += 2+3+5; }
			if(cb_Aktuelle_Blind_L3.Checked) { byteLength += 2+3+5; }
			if(cb_Aktuelle_Blind_Total.Checked) { byteLength += 2+3+3; }
			if(cb_Mom_Aktueller_Tarif.Checked) { byteLength += 1+3+0; }
			if(cb_Status_Byte.Checked) { byteLength += 1+3+0; }
			if(cb_Aktuelle_Schein_L1.Checked) { byteLength += 2+3+5; }
			if(cb_Aktuelle_Schein_L2.Checked) { byteLength += 2+3+5; }
			if(cb_Aktuelle_Schein_L3.Checked) { byteLength += 2+3+5; }
			if(cb_Aktuelle_Schein_Total.Checked) { byteLength += 2+3+3; }
			if(cb_Aktuelle_Spannung_L1.Checked) { byteLength += 2+3+2; }
			if(cb_Aktuelle_Spannung_L2.Checked) { byteLength += 2+3+2; }
			if(cb_Aktuelle_Spannung_L3.Checked) { byteLength += 2+3+2; }
			if(cb_Aktuelle_Spannung_Total.Checked) { byteLength += 2+3+0; }
			if(cb_Aktueller_Strom_L1.Checked) { byteLength += 2+3+3; }
			if(cb_Aktueller_Strom_L2.Checked) { byteLength += 2+3+3; }
			if(cb_Aktueller_Strom_L3.Checked) { byteLength += 2+3+3; }
			if(cb_Aktueller_Strom_Total.Checked) { byteLength += 2+3+1; }
			if(cb_Aktueller_Formfaktor_L1.Checked) { byteLength += 2+3+1; }
			if(cb_Aktueller_Formfaktor_L2.Checked) { byteLength += 2+3+1; }
			if(cb_Aktueller_Formfaktor_L3.Checked) { byteLength += 2+3+1; }
			if(cb_Aktueller_Formfaktor_Total.Checked) { byteLength += 1+3+0; }
			if(cb_Wirk_Import_Total.Checked) { byteLength += 2+3+1; }
			if(cb_Blind_Import_Total.Checked) { byteLength += 2+3+3; }
			if(cb_Aktuelle_Netzfrequenz.Checked) { byteLength += 1+3+1; }
			l_Bytes.Text=String.Empty + byteLength;
			//maximal 240 Bytes
			if(byteLength > 240)
			{
				// Above the limit, the message is shown and the box that raised the event is
				// unchecked. That uncheck fires this handler again, nested; it recounts without
				// the box and rewrites l_Bytes, and then this call goes on with the remaining
				// steps. The cast holds because only checkboxes are wired to this handler.
				System.Windows.Forms.MessageBox.Show(Language.getText(34));
				CheckBox cb=(CheckBox)sender;
				cb.Checked=false;
			}
			// Counts how many of the five groups that compete for data blocks 1 to 3 have any box
			// checked.
			int selectedGroups=0;
			
			if(getChecked(typeEnum.WIRK_IMPORT)) {selectedGroups++;}
			if(getChecked(typeEnum.WIRK_EXPORT)) {selectedGroups++;}
			if(getChecked(typeEnum.BLIND_IMPORT)) {selectedGroups++;}
			if(getChecked(typeEnum.BLIND_EXPORT)) {selectedGroups++;}
			if(getChecked(typeEnum.AKTUELLE_WIRK_BLIND)) {selectedGroups++;}
			
			// Index 0 to 3 in the order the entries were added. Index -1 matches no case and
			// leaves the enable states as they are.
			int auslesetyp=cb_AusleseType.SelectedIndex;
			
			switch(auslesetyp)
			{
			// Reapplying the mode resets Enabled on all boxes the mode covers, clearing the
			// previous call's disables before the rules below run again.
			case 0: this.mode_3Phasen_Type1();break;
			case 1: this.mode_3Phasen_Type2();break;
			case 2: this.mode_1Phasen_Type1();break;
			case 3: this.mode_1Phasen_Type2();break;
			}
			// action() has three blocks for these five groups, so once three are in use, every
			// unused group is disabled.
			if(selectedGroups>=3)
			{
				if(!getChecked(typeEnum.WIRK_IMPORT))
				{
					disableCheckboxType(typeEnum.WIRK_IMPORT);
				}
				if(!getChecked(typeEnum.WIRK_EXPORT))
				{
					disableCheckboxType(typeEnum.WIRK_EXPORT);
				}
				if(!getChecked(typeEnum.BLIND_IMPORT))
				{
					disableCheckboxType(typeEnum.BLIND_IMPORT);
				}
				if(!getChecked(typeEnum.BLIND_EXPORT))
				{
					disableCheckboxType(typeEnum.BLIND_EXPORT);
				}
				if(!getChecked(typeEnum.AKTUELLE_WIRK_BLIND))
				{
					// Schein is disabled together with an unused current Wirk/Blind group, because
					// action() places Schein only in block 3 alongside that group. Disabling
					// Schein also unchecks its boxes.
					disableCheckboxType(typeEnum.AKTUELLE_WIRK_BLIND);
					disableCheckboxType(typeEnum.AKTUELLE_SCHEIN);
				}
			}
			if(getChecked(typeEnum.AKTULLE_BLIND))
			{
				// Current Blind and Schein both occupy the high nibble of block 3, so checking
				// either one disables and clears the other. Example: with Aktuelle_Blind_L1
				// checked, every Schein box is unchecked and greyed out.
				disableCheckboxType(typeEnum.AKTUELLE_SCHEIN);
			}
			if(getChecked(typeEnum.AKTUELLE_SCHEIN))
			{
				// Checking a Schein box clears the current Blind boxes in the same way.
				disableCheckboxType(typeEnum.AKTULLE_BLIND);
			}

			// With both export groups, block 2 is wirk export and block 3 is blind export, so
			// current power and apparent power have no block left.
			if(getChecked(typeEnum.BLIND_EXPORT) && getChecked(typeEnum.WIRK_EXPORT))
			{
				disableCheckboxType(typeEnum.AKTULLE_BLIND);
				disableCheckboxType(typeEnum.AKTUELLE_WIRK_BLIND);
				disableCheckboxType(typeEnum.AKTUELLE_SCHEIN);
			}
			if(getChecked(typeEnum.BLIND_EXPORT))
			{
				// Without Wirk export, the second chain in action() puts Blind export in block 2
				// (bit 0x10) and current power takes block 3, which leaves Wirk export no block.
				if(getChecked(typeEnum.AKTULLE_BLIND) || getChecked(typeEnum.AKTUELLE_WIRK_BLIND))
				{
					disableCheckboxType(typeEnum.WIRK_EXPORT);
				}
			}
			if(getChecked(typeEnum.WIRK_EXPORT))
			{	
				// Here Wirk export holds block 2 and current power holds block 3, which leaves
				// Blind export no block.
				if(getChecked(typeEnum.AKTULLE_BLIND) || getChecked(typeEnum.AKTUELLE_WIRK_BLIND))
				{
					disableCheckboxType(typeEnum.BLIND_EXPORT);
				}
			}
		}
		/// <summary>
		/// Unchecks all 62 boxes without touching Enabled. Each box that was checked fires
		/// checkBox_clicked, so the byte label and the group rules are recomputed after every
		/// single step.
		/// </summary>
		private void diselectAllCheckboxes()
		{
			/************* Parameterset Identification ****************/
			cb_Param_Identification.Checked=false;
			/************* Wirkenergie Import **************/
			cb_Wirk_Import_T1_L1.Checked=false;
			cb_Wirk_Import_T1_L2.Checked=false;
			cb_Wirk_Import_T1_L3.Checked=false;
			cb_Wirk_Import_T1_Total.Checked=false;
			
			cb_Wirk_Import_T2_L1.Checked=false;
			cb_Wirk_Import_T2_L2.Checked=false;
			cb_Wirk_Import_T2_L3.Checked=false;
			cb_Wirk_Import_T2_Total.Checked=false;
			
			/************** Wirkenergie Export *************/
			cb_Wirk_Export_T1_L1.Checked=false;
			cb_Wirk_Export_T1_L2.Checked=false;
			cb_Wirk_Export_T1_L3.Checked=false;
			cb_Wirk_Export_T1_Total.Checked=false;
			
			cb_Wirk_Export_T2_L1.Checked=false;
			cb_Wirk_Export_T2_L2.Checked=false;
			cb_Wirk_Export_T2_L3.Checked=false;
			cb_Wirk_Export_T2_Total.Checked=false;
			
			/************** Blindenergie Inmport ***********/
			cb_Blind_Import_T1_L1.Checked=false;
			cb_Blind_Import_T1_L2.Checked=false;
			cb_Blind_Import_T1_L3.Checked=false;
			cb_Blind_Import_T1_Total.Checked=false;
			
			cb_Blind_Import_T2_L1.Checked=false;
			cb_Blind_Import_T2_L2.Checked=false;
			cb_Blind_Import_T2_L3.Checked=false;
			cb_Blind_Import_T2_Total.Checked=false;
			
			/*************** Blindenergie Export ************/
			cb_Blind_Export_T1_L1.Checked=false;
			cb_Blind_Export_T1_L2.Checked=false;
			cb_Blind_Export_T1_L3.Checked=false;
			cb_Blind_Export_T1_Total.Checked=false;
			
			cb_Blind_Export_T2_L1.Checked=false;
			cb_Blind_Export_T2_L2.Checked=false;
			cb_Blind_Export_T2_L3.Checked=false;
			cb_Blind_Export_T2_Total.Checked=false;
			
			/*************** Aktuelle Werte 1 *************/
			cb_Aktuelle_Wirk_L1.Checked=false;
			cb_Aktuelle_Wirk_L2.Checked=false;
			cb_Aktuelle_Wirk_L3.Checked=false;
			cb_Aktuelle_Wirk_Total.Checked=false;
			
			cb_Aktuelle_Blind_L1.Checked=false;
			cb_Aktuelle_Blind_L2.Checked=false;
			cb_Aktuelle_Blind_L3.Checked=false;
			cb_Aktuelle_Blind_Total.Checked=false;
			
			cb_Mom_Aktueller_Tarif.Checked=false;
			cb_Status_Byte.Checked=false;
			
			/*************** Aktuelle Werte 2 *************/
			cb_Aktuelle_Schein_L1.Checked=false;
			cb_Aktuelle_Schein_L2.Checked=false;
			cb_Aktuelle_Schein_L3.Checked=false;
			cb_Aktuelle_Schein_Total.Checked=false;
			
			cb_Aktuelle_Spannung_L1.Checked=false;
			cb_Aktuelle_Spannung_L2.Checked=false;
			cb_Aktuelle_Spannung_L3.Checked=false;
			cb_Aktuelle_Spannung_Total.Checked=false;
			
			cb_Aktueller_Strom_L1.Checked=false;
			cb_Aktueller_Strom_L2.Checked=false;
			cb_Aktueller_Strom_L3.Checked=false;
			cb_Aktueller_Strom_Total.Checked=false;
			
			cb_Aktueller_Formfaktor_L1.Checked=false;
			cb_Aktueller_Formfaktor_L2.Checked=false;
			cb_Aktueller_Formfaktor_L3.Checked=false;
			cb_Aktueller_Formfaktor_Total.Checked=false;
			
			cb_Wirk_Import_Total.Checked=false;
			cb_Blind_Import_Total.Checked=false;
			cb_Aktuelle_Netzfrequenz.Checked=false;
		}
		/// <summary>
		/// Enables all 62 boxes: the same set mode_3Phasen_Type1 enables, plus
		/// Aktuelle_Spannung_Total.
		/// </summary>
		private void EnableAllCheckboxes()
		{
			/************* Parameterset Identification ****************/
			cb_Param_Identification.Enabled=true;
			/************* Wirkenergie Import **************/
			cb_Wirk_Import_T1_L1.Enabled=true;
			cb_Wirk_Import_T1_L2.Enabled=true;
			cb_Wirk_Import_T1_L3.Enabled=true;
			cb_Wirk_Import_T1_Total.Enabled=true;
			
			cb_Wirk_Import_T2_L1.Enabled=true;
			cb_Wirk_Import_T2_L2.Enabled=true;
			cb_Wirk_Import_T2_L3.Enabled=true;
			cb_Wirk_Import_T2_Total.Enabled=true;
			
			/************** Wirkenergie Export *************/
			cb_Wirk_Export_T1_L1.Enabled=true;
			cb_Wirk_Export_T1_L2.Enabled=true;
			cb_Wirk_Export_T1_L3.Enabled=true;
			cb_Wirk_Export_T1_Total.Enabled=true;
			
			cb_Wirk_Export_T2_L1.Enabled=true;
			cb_Wirk_Export_T2_L2.Enabled=true;
			cb_Wirk_Export_T2_L3.Enabled=true;
			cb_Wirk_Export_T2_Total.Enabled=true;
			
			/************** Blindenergie Inmport ***********/
			cb_Blind_Import_T1_L1.Enabled=true;
			cb_Blind_Import_T1_L2.Enabled=true;
			cb_Blind_Import_T1_L3.Enabled=true;
			cb_Blind_Import_T1_Total.Enabled=true;
			
			cb_Blind_Import_T2_L1.Enabled=true;
			cb_Blind_Import_T2_L2.Enabled=true;
			cb_Blind_Import_T2_L3.Enabled=true;
			cb_Blind_Import_T2_Total.Enabled=true;
			
			/*************** Blindenergie Export ************/
			cb_Blind_Export_T1_L1.Enabled=true;
			cb_Blind_Export_T1_L2.Enabled=true;
			cb_Blind_Export_T1_L3.Enabled=true;
			cb_Blind_Export_T1_Total.Enabled=true;
			
			cb_Blind_Export_T2_L1.Enabled=true;
			cb_Blind_Export_T2_L2.Enabled=true;
			cb_Blind_Export_T2_L3.Enabled=true;
			cb_Blind_Export_T2_Total.Enabled=true;
			
			/*************** Aktuelle Werte 1 *************/
			cb_Aktuelle_Wirk_L1.Enabled=true;
			cb_Aktuelle_Wirk_L2.Enabled=true;
			cb_Aktuelle_Wirk_L3.Enabled=true;
			cb_Aktuelle_Wirk_Total.Enabled=true;
			
			cb_Aktuelle_Blind_L1.Enabled=true;
			cb_Aktuelle_Blind_L2.Enabled=true;
			cb_Aktuelle_Blind_L3.Enabled=true;
			cb_Aktuelle_Blind_Total.Enabled=true;
			
			cb_Mom_Aktueller_Tarif.Enabled=true;
			cb_Status_Byte.Enabled=true;
			
			/*************** Aktuelle Werte 2 *************/
			cb_Aktuelle_Schein_L1.Enabled=true;
			cb_Aktuelle_Schein_L2.Enabled=true;
			cb_Aktuelle_Schein_L3.Enabled=true;
			cb_Aktuelle_Schein_Total.Enabled=true;
			
			cb_Aktuelle_Spannung_L1.Enabled=true;
			cb_Aktuelle_Spannung_L2.Enabled=true;
			cb_Aktuelle_Spannung_L3.Enabled=true;
			cb_Aktuelle_Spannung_Total.Enabled=true;
			
			cb_Aktueller_Strom_L1.Enabled=true;
			cb_Aktueller_Strom_L2.Enabled=true;
			cb_Aktueller_Strom_L3.Enabled=true;
			cb_Aktueller_Strom_Total.Enabled=true;
			
			cb_Aktueller_Formfaktor_L1.Enabled=true;
			cb_Aktueller_Formfaktor_L2.Enabled=true;
			cb_Aktueller_Formfaktor_L3.Enabled=true;
			cb_Aktueller_Formfaktor_Total.Enabled=true;
			
			cb_Wirk_Import_Total.Enabled=true;
			cb_Blind_Import_Total.Enabled=true;
			cb_Aktuelle_Netzfrequenz.Enabled=true;
		}
		
		/// <summary>
		/// Changing the readout type discards the whole selection before applying the new enable
		/// pattern. The unchecks run checkBox_clicked, which already reads the new index, so the
		/// mode method runs once per unchecked box and once more here.
		/// </summary>
		void cb_AusleseType_SelectedIndexChanged(object sender, EventArgs e)
		{	
			diselectAllCheckboxes();
			int auslesetyp=cb_AusleseType.SelectedIndex;
			
			switch(auslesetyp)
			{
			case 0: this.mode_3Phasen_Type1();break;
			case 1: this.mode_3Phasen_Type2();break;
			case 2: this.mode_1Phasen_Type1();break;
			case 3: this.mode_1Phasen_Type2();break;
			}
		}
		
		/// <summary>
		/// Enable pattern for index 0. Like the other mode methods it only sets Enabled and leaves
		/// Checked alone, so a box that was checked before being disabled still counts in l_Bytes
		/// and is still encoded by action().
		/// </summary>
		private void mode_3Phasen_Type1()
		{
			/************* Parameterset Identification ****************/
			cb_Param_Identification.Enabled=true;
			/************* Wirkenergie Import **************/
			cb_Wirk_Import_T1_L1.Enabled=true;
			cb_Wirk_Import_T1_L2.Enabled=true;
			cb_Wirk_Import_T1_L3.Enabled=true;
			cb_Wirk_Import_T1_Total.Enabled=true;
			
			cb_Wirk_Import_T2_L1.Enabled=true;
			cb_Wirk_Import_T2_L2.Enabled=true;
			cb_Wirk_Import_T2_L3.Enabled=true;
			cb_Wirk_Import_T2_Total.Enabled=true;
			
			/************** Wirkenergie Export *************/
			cb_Wirk_Export_T1_L1.Enabled=true;
			cb_Wirk_Export_T1_L2.Enabled=true;
			cb_Wirk_Export_T1_L3.Enabled=true;
			cb_Wirk_Export_T1_Total.Enabled=true;
			
			cb_Wirk_Export_T2_L1.Enabled=true;
			cb_Wirk_Export_T2_L2.Enabled=true;
			cb_Wirk_Export_T2_L3.Enabled=true;
			cb_Wirk_Export_T2_Total.Enabled=true;
			
			/************** Blindenergie Inmport ***********/
			cb_Blind_Import_T1_L1.Enabled=true;
			cb_Blind_Import_T1_L2.Enabled=true;
			cb_Blind_Import_T1_L3.Enabled=true;
			cb_Blind_Import_T1_Total.Enabled=true;
			
			cb_Blind_Import_T2_L1.Enabled=true;
			cb_Blind_Import_T2_L2.Enabled=true;
			cb_Blind_Import_T2_L3.Enabled=true;
			cb_Blind_Import_T2_Total.Enabled=true;
			
			/*************** Blindenergie Export ************/
			cb_Blind_Export_T1_L1.Enabled=true;
			cb_Blind_Export_T1_L2.Enabled=true;
			cb_Blind_Export_T1_L3.Enabled=true;
			cb_Blind_Export_T1_Total.Enabled=true;
			
			cb_Blind_Export_T2_L1.Enabled=true;
			cb_Blind_Export_T2_L2.Enabled=true;
			cb_Blind_Export_T2_L3.Enabled=true;
			cb_Blind_Export_T2_Total.Enabled=true;
			
			/*************** Aktuelle Werte 1 *************/
			cb_Aktuelle_Wirk_L1.Enabled=true;
			cb_Aktuelle_Wirk_L2.Enabled=true;
			cb_Aktuelle_Wirk_L3.Enabled=true;
			cb_Aktuelle_Wirk_Total.Enabled=true;
			
			cb_Aktuelle_Blind_L1.Enabled=true;
			cb_Aktuelle_Blind_L2.Enabled=true;
			cb_Aktuelle_Blind_L3.Enabled=true;
			cb_Aktuelle_Blind_Total.Enabled=true;
			
			cb_Mom_Aktueller_Tarif.Enabled=true;
			cb_Status_Byte.Enabled=true;
			
			/*************** Aktuelle Werte 2 *************/
			cb_Aktuelle_Schein_L1.Enabled=true;
			cb_Aktuelle_Schein_L2.Enabled=true;
			cb_Aktuelle_Schein_L3.Enabled=true;
			cb_Aktuelle_Schein_Total.Enabled=true;
			
			cb_Aktuelle_Spannung_L1.Enabled=true;
			cb_Aktuelle_Spannung_L2.Enabled=true;
			cb_Aktuelle_Spannung_L3.Enabled=true;
			
			// The only box this mode disables. In S4 it sets the same bit as Aktuelle_Spannung_L1.
			cb_Aktuelle_Spannung_Total.Enabled=false;
			
			cb_Aktueller_Strom_L1.Enabled=true;
			cb_Aktueller_Strom_L2.Enabled=true;
			cb_Aktueller_Strom_L3.Enabled=true;
			cb_Aktueller_Strom_Total.Enabled=true;
			
			cb_Aktueller_Formfaktor_L1.Enabled=true;
			cb_Aktueller_Formfaktor_L2.Enabled=true;
			cb_Aktueller_Formfaktor_L3.Enabled=true;
			cb_Aktueller_Formfaktor_Total.Enabled=true;
			
			cb_Wirk_Import_Total.Enabled=true;
			cb_Blind_Import_Total.Enabled=true;
			cb_Aktuelle_Netzfrequenz.Enabled=true;
		}
		
		/// <summary>
		/// Index 1 matches index 0 for the energy, current Wirk/Blind, tariff and status boxes. It
		/// disables the Schein, Spannung, Strom, Formfaktor and Netzfrequenz boxes, while
		/// Wirk_Import_Total and Blind_Import_Total stay enabled.
		/// </summary>
		private void mode_3Phasen_Type2()
		{
			/************* Parameterset Identification ****************/
			cb_Param_Identification.Enabled=true;
			/************* Wirkenergie Import **************/
			cb_Wirk_Import_T1_L1.Enabled=true;
			cb_Wirk_Import_T1_L2.Enabled=true;
			cb_Wirk_Import_T1_L3.Enabled=true;
			cb_Wirk_Import_T1_Total.Enabled=true;
			
			cb_Wirk_Import_T2_L1.Enabled=true;
			cb_Wirk_Import_T2_L2.Enabled=true;
			cb_Wirk_Import_T2_L3.Enabled=true;
			cb_Wirk_Import_T2_Total.Enabled=true;
			
			/************** Wirkenergie Export *************/
			cb_Wirk_Export_T1_L1.Enabled=true;
			cb_Wirk_Export_T1_L2.Enabled=true;
			cb_Wirk_Export_T1_L3.Enabled=true;
			cb_Wirk_Export_T1_Total.Enabled=true;
			
			cb_Wirk_Export_T2_L1.Enabled=true;
			cb_Wirk_Export_T2_L2.Enabled=true;
			cb_Wirk_Export_T2_L3.Enabled=true;
			cb_Wirk_Export_T2_Total.Enabled=true;
			
			/************** Blindenergie Inmport ***********/
			cb_Blind_Import_T1_L1.Enabled=true;
			cb_Blind_Import_T1_L2.Enabled=true;
			cb_Blind_Import_T1_L3.Enabled=true;
			cb_Blind_Import_T1_Total.Enabled=true;
			
			cb_Blind_Import_T2_L1.Enabled=true;
			cb_Blind_Import_T2_L2.Enabled=true;
			cb_Blind_Import_T2_L3.Enabled=true;
			cb_Blind_Import_T2_Total.Enabled=true;
			
			/*************** Blindenergie Export ************/
			cb_Blind_Export_T1_L1.Enabled=true;
			cb_Blind_Export_T1_L2.Enabled=true;
			cb_Blind_Export_T1_L3.Enabled=true;
			cb_Blind_Export_T1_Total.Enabled=true;
			
			cb_Blind_Export_T2_L1.Enabled=true;
			cb_Blind_Export_T2_L2.Enabled=true;
			cb_Blind_Export_T2_L3.Enabled=true;
			cb_Blind_Export_T2_Total.Enabled=true;
			
			/*************** Aktuelle Werte 1 *************/
			cb_Aktuelle_Wirk_L1.Enabled=true;
			cb_Aktuelle_Wirk_L2.Enabled=true;
			cb_Aktuelle_Wirk_L3.Enabled=true;
			cb_Aktuelle_Wirk_Total.Enabled=true;
			
			cb_Aktuelle_Blind_L1.Enabled=true;
			cb_Aktuelle_Blind_L2.Enabled=true;
			cb_Aktuelle_Blind_L3.Enabled=true;
			cb_Aktuelle_Blind_Total.Enabled=true;
			
			cb_Mom_Aktueller_Tarif.Enabled=true;
			cb_Status_Byte.Enabled=true;
			
			/*************** Aktuelle Werte 2 *************/
			cb_Aktuelle_Schein_L1.Enabled=false;
			cb_Aktuelle_Schein_L2.Enabled=false;
			cb_Aktuelle_Schein_L3.Enabled=false;
			cb_Aktuelle_Schein_Total.Enabled=false;
			
			cb_Aktuelle_Spannung_L1.Enabled=false;
			cb_Aktuelle_Spannung_L2.Enabled=false;
			cb_Aktuelle_Spannung_L3.Enabled=false;
			cb_Aktuelle_Spannung_Total.Enabled=false;
			
			cb_Aktueller_Strom_L1.Enabled=false;
			cb_Aktueller_Strom_L2.Enabled=false;
			cb_Aktueller_Strom_L3.Enabled=false;
			cb_Aktueller_Strom_Total.Enabled=false;
			
			cb_Aktueller_Formfaktor_L1.Enabled=false;
			cb_Aktueller_Formfaktor_L2.Enabled=false;
			cb_Aktueller_Formfaktor_L3.Enabled=false;
			cb_Aktueller_Formfaktor_Total.Enabled=false;
			
			cb_Wirk_Import_Total.Enabled=true;
			cb_Blind_Import_Total.Enabled=true;
			cb_Aktuelle_Netzfrequenz.Enabled=false;
		}
		/// <summary>
		/// Index 2 enables only the Total box of every L1/L2/L3/Total row, so the energy and
		/// current power masks can hold only bits 8 and 0x80. Param_Identification, tariff, status,
		/// the two import totals and Netzfrequenz stay enabled.
		/// </summary>
		private void mode_1Phasen_Type1()
		{
			/************* Parameterset Identification ****************/
			cb_Param_Identification.Enabled=true;
			/************* Wirkenergie Import **************/
			cb_Wirk_Import_T1_L1.Enabled=false;
			cb_Wirk_Import_T1_L2.Enabled=false;
			cb_Wirk_Import_T1_L3.Enabled=false;
			cb_Wirk_Import_T1_Total.Enabled=true;
			
			cb_Wirk_Import_T2_L1.Enabled=false;
			cb_Wirk_Import_T2_L2.Enabled=false;
			cb_Wirk_Import_T2_L3.Enabled=false;
			cb_Wirk_Import_T2_Total.Enabled=true;
			
			/************** Wirkenergie Export *************/
			cb_Wirk_Export_T1_L1.Enabled=false;
			cb_Wirk_Export_T1_L2.Enabled=false;
			cb_Wirk_Export_T1_L3.Enabled=false;
			cb_Wirk_Export_T1_Total.Enabled=true;
			
			cb_Wirk_Export_T2_L1.Enabled=false;
			cb_Wirk_Export_T2_L2.Enabled=false;
			cb_Wirk_Export_T2_L3.Enabled=false;
			cb_Wirk_Export_T2_Total.Enabled=true;
			
			/************** Blindenergie Inmport ***********/
			cb_Blind_Import_T1_L1.Enabled=false;
			cb_Blind_Import_T1_L2.Enabled=false;
			cb_Blind_Import_T1_L3.Enabled=false;
			cb_Blind_Import_T1_Total.Enabled=true;
			
			cb_Blind_Import_T2_L1.Enabled=false;
			cb_Blind_Import_T2_L2.Enabled=false;
			cb_Blind_Import_T2_L3.Enabled=false;
			cb_Blind_Import_T2_Total.Enabled=true;
			
			/*************** Blindenergie Export ************/
			cb_Blind_Export_T1_L1.Enabled=false;
			cb_Blind_Export_T1_L2.Enabled=false;
			cb_Blind_Export_T1_L3.Enabled=false;
			cb_Blind_Export_T1_Total.Enabled=true;
			
			cb_Blind_Export_T2_L1.Enabled=false;
			cb_Blind_Export_T2_L2.Enabled=false;
			cb_Blind_Export_T2_L3.Enabled=false;
			cb_Blind_Export_T2_Total.Enabled=true;
			
			/*************** Aktuelle Werte 1 *************/
			cb_Aktuelle_Wirk_L1.Enabled=false;
			cb_Aktuelle_Wirk_L2.Enabled=false;
			cb_Aktuelle_Wirk_L3.Enabled=false;
			cb_Aktuelle_Wirk_Total.Enabled=true;
			
			cb_Aktuelle_Blind_L1.Enabled=false;
			cb_Aktuelle_Blind_L2.Enabled=false;
			cb_Aktuelle_Blind_L3.Enabled=false;
			cb_Aktuelle_Blind_Total.Enabled=true;
			
			cb_Mom_Aktueller_Tarif.Enabled=true;
			cb_Status_Byte.Enabled=true;
			
			/*************** Aktuelle Werte 2 *************/
			cb_Aktuelle_Schein_L1.Enabled=false;
			cb_Aktuelle_Schein_L2.Enabled=false;
			cb_Aktuelle_Schein_L3.Enabled=false;
			cb_Aktuelle_Schein_Total.Enabled=true;
			
			cb_Aktuelle_Spannung_L1.Enabled=false;
			cb_Aktuelle_Spannung_L2.Enabled=false;
			cb_Aktuelle_Spannung_L3.Enabled=false;
			cb_Aktuelle_Spannung_Total.Enabled=true;
			
			cb_Aktueller_Strom_L1.Enabled=false;
			cb_Aktueller_Strom_L2.Enabled=false;
			cb_Aktueller_Strom_L3.Enabled=false;
			cb_Aktueller_Strom_Total.Enabled=true;
			
			cb_Aktueller_Formfaktor_L1.Enabled=false;
			cb_Aktueller_Formfaktor_L2.Enabled=false;
			cb_Aktueller_Formfaktor_L3.Enabled=false;
			cb_Aktueller_Formfaktor_Total.Enabled=true;
			
			cb_Wirk_Import_Total.Enabled=true;
			cb_Blind_Import_Total.Enabled=true;
			cb_Aktuelle_Netzfrequenz.Enabled=true;
		}
		/// <summary>
		/// Index 3 matches index 2 for the energy and current Wirk/Blind rows. As in index 1, it
		/// disables every box in the Schein, Spannung, Strom and Formfaktor rows and Netzfrequenz.
		/// </summary>
		private void mode_1Phasen_Type2()
		{
			/************* Parameterset Identification ****************/
			cb_Param_Identification.Enabled=true;
			/************* Wirkenergie Import **************/
			cb_Wirk_Import_T1_L1.Enabled=false;
			cb_Wirk_Import_T1_L2.Enabled=false;
			cb_Wirk_Import_T1_L3.Enabled=false;
			cb_Wirk_Import_T1_Total.Enabled=true;
			
			cb_Wirk_Import_T2_L1.Enabled=false;
			cb_Wirk_Import_T2_L2.Enabled=false;
			cb_Wirk_Import_T2_L3.Enabled=false;
			cb_Wirk_Import_T2_Total.Enabled=true;
			
			/************** Wirkenergie Export *************/
			cb_Wirk_Export_T1_L1.Enabled=false;
			cb_Wirk_Export_T1_L2.Enabled=false;
			cb_Wirk_Export_T1_L3.Enabled=false;
			cb_Wirk_Export_T1_Total.Enabled=true;
			
			cb_Wirk_Export_T2_L1.Enabled=false;
			cb_Wirk_Export_T2_L2.Enabled=false;
			cb_Wirk_Export_T2_L3.Enabled=false;
			cb_Wirk_Export_T2_Total.Enabled=true;
			
			/************** Blindenergie Inmport ***********/
			cb_Blind_Import_T1_L1.Enabled=false;
			cb_Blind_Import_T1_L2.Enabled=false;
			cb_Blind_Import_T1_L3.Enabled=false;
			cb_Blind_Import_T1_Total.Enabled=true;
			
			cb_Blind_Import_T2_L1.Enabled=false;
			cb_Blind_Import_T2_L2.Enabled=false;
			cb_Blind_Import_T2_L3.Enabled=false;
			cb_Blind_Import_T2_Total.Enabled=true;
			
			/*************** Blindenergie Export ************/
			cb_Blind_Export_T1_L1.Enabled=false;
			cb_Blind_Export_T1_L2.Enabled=false;
			cb_Blind_Export_T1_L3.Enabled=false;
			cb_Blind_Export_T1_Total.Enabled=true;
			
			cb_Blind_Export_T2_L1.Enabled=false;
			cb_Blind_Export_T2_L2.Enabled=false;
			cb_Blind_Export_T2_L3.Enabled=false;
			cb_Blind_Export_T2_Total.Enabled=true;
			
			/*************** Aktuelle Werte 1 *************/
			cb_Aktuelle_Wirk_L1.Enabled=false;
			cb_Aktuelle_Wirk_L2.Enabled=false;
			cb_Aktuelle_Wirk_L3.Enabled=false;
			cb_Aktuelle_Wirk_Total.Enabled=true;
			
			cb_Aktuelle_Blind_L1.Enabled=false;
			cb_Aktuelle_Blind_L2.Enabled=false;
			cb_Aktuelle_Blind_L3.Enabled=false;
			cb_Aktuelle_Blind_Total.Enabled=true;
			
			cb_Mom_Aktueller_Tarif.Enabled=true;
			cb_Status_Byte.Enabled=true;
			
			/*************** Aktuelle Werte 2 *************/
			cb_Aktuelle_Schein_L1.Enabled=false;
			cb_Aktuelle_Schein_L2.Enabled=false;
			cb_Aktuelle_Schein_L3.Enabled=false;
			cb_Aktuelle_Schein_Total.Enabled=false;
			
			cb_Aktuelle_Spannung_L1.Enabled=false;
			cb_Aktuelle_Spannung_L2.Enabled=false;
			cb_Aktuelle_Spannung_L3.Enabled=false;
			cb_Aktuelle_Spannung_Total.Enabled=false;
			
			cb_Aktueller_Strom_L1.Enabled=false;
			cb_Aktueller_Strom_L2.Enabled=false;
			cb_Aktueller_Strom_L3.Enabled=false;
			cb_Aktueller_Strom_Total.Enabled=false;
			
			cb_Aktueller_Formfaktor_L1.Enabled=false;
			cb_Aktueller_Formfaktor_L2.Enabled=false;
			cb_Aktueller_Formfaktor_L3.Enabled=false;
			cb_Aktueller_Formfaktor_Total.Enabled=false;
			
			cb_Wirk_Import_Total.Enabled=true;
			cb_Blind_Import_Total.Enabled=true;
			cb_Aktuelle_Netzfrequenz.Enabled=false;
		}
		/// <summary>
		/// Writes one True/False line per checkbox, in a fixed order that loadDataFromFile reads
		/// back in exactly the same order. Adding a box means adding it at the same position in
		/// both methods. The close reason is not checked, so the file is rewritten on every close.
		/// </summary>
		void XSetSpecificReadOut_FormClosing(object sender, FormClosingEventArgs e)
		{
			// The relative name resolves against the current working directory, and
			// FileMode.Create truncates an existing file before writing.
			FileStream file = new FileStream("specificReadout.dav", FileMode.Create);   
			StreamWriter dr = new StreamWriter(file);
			dr.WriteLine(cb_Param_Identification.Checked);
			dr.WriteLine(cb_Wirk_Import_T1_L1.Checked);
			dr.WriteLine(cb_Wirk_Import_T1_L2.Checked);
			dr.WriteLine(cb_Wirk_Import_T1_L3.Checked);
			dr.WriteLine(cb_Wirk_Import_T1_Total.Checked);
			dr.WriteLine(cb_Wirk_Import_T2_L1.Checked);
			dr.WriteLine(cb_Wirk_Import_T2_L2.Checked);
			dr.WriteLine(cb_Wirk_Import_T2_L3.Checked);
			dr.WriteLine(cb_Wirk_Import_T2_Total.Checked);
			dr.WriteLine(cb_Wirk_Export_T1_L1.Checked);
			dr.WriteLine(cb_Wirk_Export_T1_L2.Checked);
			dr.WriteLine(cb_Wirk_Export_T1_L3.Checked);
			dr.WriteLine(cb_Wirk_Export_T1_Total.Checked);
			dr.WriteLine(cb_Wirk_Export_T2_L1.Checked);
			dr.WriteLine(cb_Wirk_Export_T2_L2.Checked);
			dr.WriteLine(cb_Wirk_Export_T2_L3.Checked);
			dr.WriteLine(cb_Wirk_Export_T2_Total.Checked);
			dr.WriteLine(cb_Blind_Import_T1_L1.Checked);
			dr.WriteLine(cb_Blind_Import_T1_L2.Checked);
			dr.WriteLine(cb_Blind_Import_T1_L3.Checked);
			dr.WriteLine(cb_Blind_Import_T1_Total.Checked);
			dr.WriteLine(cb_Blind_Import_T2_L1.Checked);
			dr.WriteLine(cb_Blind_Import_T2_L2.Checked);
			dr.WriteLine(cb_Blind_Import_T2_L3.Checked);
			dr.WriteLine(cb_Blind_Import_T2_Total.Checked);
			dr.WriteLine(cb_Blind_Export_T1_L1.Checked);
			dr.WriteLine(cb_Blind_Export_T1_L2.Checked);
			dr.WriteLine(cb_Blind_Export_T1_L3.Checked);
			dr.WriteLine(cb_Blind_Export_T1_Total.Checked);
			dr.WriteLine(cb_Blind_Export_T2_L1.Checked);
			dr.WriteLine(cb_Blind_Export_T2_L2.Checked);
			dr.WriteLine(cb_Blind_Export_T2_L3.Checked);
			dr.WriteLine(cb_Blind_Export_T2_Total.Checked);
			dr.WriteLine(cb_Aktuelle_Wirk_L1.Checked);
			dr.WriteLine(cb_Aktuelle_Wirk_L2.Checked);
			dr.WriteLine(cb_Aktuelle_Wirk_L3.Checked);
			dr.WriteLine(cb_Aktuelle_Wirk_Total.Checked);
			dr.WriteLine(cb_Aktuelle_Blind_L1.Checked);
			dr.WriteLine(cb_Aktuelle_Blind_L2.Checked);
			dr.WriteLine(cb_Aktuelle_Blind_L3.Checked);
			dr.WriteLine(cb_Aktuelle_Blind_Total.Checked);
			dr.WriteLine(cb_Mom_Aktueller_Tarif.Checked);
			dr.WriteLine(cb_Status_Byte.Checked);
			dr.WriteLine(cb_Aktuelle_Schein_L1.Checked);
			dr.WriteLine(cb_Aktuelle_Schein_L2.Checked);
			dr.WriteLine(cb_Aktuelle_Schein_L3.Checked);
			dr.WriteLine(cb_Aktuelle_Schein_Total.Checked);
			dr.WriteLine(cb_Aktuelle_Spannung_L1.Checked);
			dr.WriteLine(cb_Aktuelle_Spannung_L2.Checked);
			dr.WriteLine(cb_Aktuelle_Spannung_L3.Checked);
			dr.WriteLine(cb_Aktuelle_Spannung_Total.Checked);
			dr.WriteLine(cb_Aktueller_Strom_L1.Checked);
			dr.WriteLine(cb_Aktueller_Strom_L2.Checked);
			dr.WriteLine(cb_Aktueller_Strom_L3.Checked);
			dr.WriteLine(cb_Aktueller_Strom_Total.Checked);
			dr.WriteLine(cb_Aktueller_Formfaktor_L1.Checked);
			dr.WriteLine(cb_Aktueller_Formfaktor_L2.Checked);
			dr.WriteLine(cb_Aktueller_Formfaktor_L3.Checked);
			dr.WriteLine(cb_Aktueller_Formfaktor_Total.Checked);
			dr.WriteLine(cb_Wirk_Import_Total.Checked);
			dr.WriteLine(cb_Blind_Import_Total.Checked);
			dr.WriteLine(cb_Aktuelle_Netzfrequenz.Checked);
			
			// Closing the StreamWriter also closes the FileStream beneath it.
			dr.Flush();
			dr.Close();
		}
		/// <summary>
		/// Restores the 62 states in the order the closing handler writes them. bool values are
		/// written as True or False, which Boolean.Parse reads back. If the file has fewer lines,
		/// ReadLine returns null and Boolean.Parse throws, and the exception propagates out of the
		/// constructor.
		/// </summary>
		private void loadDataFromFile()
		{
			if (File.Exists("specificReadout.dav"))
			{
				FileStream file = new FileStream("specificReadout.dav", FileMode.Open);  
				if (file!=null)
				{
					StreamReader dr = new StreamReader(file);
					// Each assignment that changes a box fires checkBox_clicked, so restored boxes
					// can be unchecked again by the byte limit or the group rules while later
					// lines are still being read. Setting Checked does not depend on Enabled, so a
					// later line can still check a box disabled by an earlier line.
					cb_Param_Identification.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Import_T1_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Import_T1_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Import_T1_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Import_T1_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Import_T2_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Import_T2_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Import_T2_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Import_T2_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Export_T1_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Export_T1_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Export_T1_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Export_T1_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Export_T2_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Export_T2_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Export_T2_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Export_T2_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Import_T1_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Import_T1_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Import_T1_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Import_T1_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Import_T2_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Import_T2_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Import_T2_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Import_T2_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Export_T1_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Export_T1_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Export_T1_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Export_T1_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Export_T2_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Export_T2_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Export_T2_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Export_T2_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Wirk_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Wirk_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Wirk_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Wirk_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Blind_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Blind_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Blind_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Blind_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Mom_Aktueller_Tarif.Checked=Boolean.Parse(dr.ReadLine());
					cb_Status_Byte.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Schein_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Schein_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Schein_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Schein_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Spannung_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Spannung_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Spannung_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Spannung_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktueller_Strom_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktueller_Strom_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktueller_Strom_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktueller_Strom_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktueller_Formfaktor_L1.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktueller_Formfaktor_L2.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktueller_Formfaktor_L3.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktueller_Formfaktor_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Wirk_Import_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Blind_Import_Total.Checked=Boolean.Parse(dr.ReadLine());
					cb_Aktuelle_Netzfrequenz.Checked=Boolean.Parse(dr.ReadLine());
					
					dr.Close();
				}
			}
		}
		#region interfacemethods
		/// <summary>
		/// Forwards to Form.Close, which raises FormClosing and so writes the checkbox file.
		/// </summary>
		void IXView.Close()
		{
			Close();
		}

		/// <summary>
		/// Explicit interface members that forward to the Form's own Visible and Location
		/// properties.
		/// </summary>
		bool IXView.Visible
		{
			get
			{
				return Visible;
			}
			set
			{
				Visible=value;
			}
		}
		
		Point IXView.Location
		{
			get
			{
				return Location;
			}
			set
			{
				Location=value;
			}
		}
		
		#endregion
	}
}
