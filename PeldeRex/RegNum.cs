/*
 * Builds and checks dash-separated base-36 registration numbers and licence files. GenerateRegNum
 * takes an application number, an expiry date as days from StartDate, and a sequence number, turns
 * each into fixed-width base-36 digits, shifts each digit by a random amount, and closes every
 * group with a check digit. GenerateLicenceFile adds a design flag and marker strings to the
 * licence text, packs every 4 characters into a 6-digit base-36 block, and writes the registration
 * number followed by check-digited lines. IsValidLicenceFile and IsValidRegNum reverse these steps
 * using the same private helpers. VersionIsOK compares a version against the licence XML.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.ComponentModel;
using static PeldeRex.ConquestLicenseProvider;
using System.Xml;
using AppFrame;

namespace PeldeRex
{
	/// <summary>
	/// A user control that holds the two RegInfo values in private fields and does nothing else
	/// with them.
	/// </summary>
	public class VALTETIAControl : UserControl, RegInfo
	{
		uint  RegInfo.ApplicationNumber
		{ 
			get
			{
				return mi_AppNum;
			}
			set
			{
				mi_AppNum = value;
			}
		}
		System.DateTime  RegInfo.CheckDate
		{ 
			get
			{	
				return mt_CheckDate;
			}
			set
			{
				mt_CheckDate = value;
			}
		}
		private uint mi_AppNum;
		private DateTime mt_CheckDate;
	}

	/// <summary>
	///  		Registration Number Class
	/// </summary>
	[LicenseProvider(typeof(ConquestLicenseProvider))]
	public class RegNum  : RegInfo
	{
//		===============================================
		
		#region Class Data Attributes

		private const int mci_Base = 36;
		/// <summary>
		/// Inserted between pieces of the licence text when a file is written, and required at the
		/// same computed offsets when it is read back.
		/// </summary>
		private const string mcs_LTMarker  = "Conquest";

		#endregion

//		===============================================
		
		#region Instance Attributes

		 uint  RegInfo.ApplicationNumber
		{
			get
			{
				return mi_AppNum;
			}
			set
			{
				mi_AppNum = value;
			}
		}

		System.DateTime  RegInfo.CheckDate
		{ 
			get
			{	
				return mt_CheckDate;
			}
		
			set
			{
				mt_CheckDate = value;
			}
		}

		/// <summary>
		/// Returned by LicenseManager.Validate in the constructor; its DesignMode gates both
		/// generator methods. After Dispose it is null, so the generators must not be called then.
		/// </summary>
		private ConquestLicenseProvider.ConquestLicence me_Licence = null;

		/// <summary>
		/// The limits are 36^5 = 60,466,176 sequence numbers, 36^2 = 1296 application numbers and
		/// 36^3 = 46,656 days, matching the 5, 2 and 3 base-36 digits each field gets in a
		/// registration number.
		/// </summary>
		private int mci_MaxSqncNum = (int)Math.Pow(mci_Base,5);
		private int mci_MaxAppNum  = (int)Math.Pow(mci_Base,2);
		private int mci_MaxDays    = (int)Math.Pow(mci_Base,3);
		private uint  mi_AppNum;
		private DateTime mt_CheckDate;
	
		#endregion 

//		===============================================

		[StructLayout(LayoutKind.Explicit)]
		struct IntBytes
		{
			/// <summary>
			/// All five fields share the same four bytes, so writing i_Int and reading
			/// y_Byte0..y_Byte3 (or the reverse) converts between an int and its bytes without
			/// shifting. On little-endian platforms y_Byte0 is the least significant byte.
			/// </summary>
			[FieldOffset(0)]
			public int i_Int;
			[FieldOffset(0)]
			public byte y_Byte0; 
			[FieldOffset(1)]
			public byte y_Byte1; 
			[FieldOffset(2)]
			public byte y_Byte2; 
			[FieldOffset(3)]
			public byte y_Byte3; 
		}

		/// <summary>
		/// RN_ERR_IsValid is the first member and so has value 0; the validators start from it and
		/// replace it when a check fails.
		/// </summary>
		public enum RN_Errors
		{
			RN_ERR_IsValid,
			RN_ERR_AppNum,
			RN_ERR_ExpDate,
			RN_ERR_LicenceText,
			RN_ERR_NoLicence,
			RN_ERR_RegNum,
			RN_ERR_Version
		}

		
		/// <summary>
		/// Used by IsValidLicenceFile to allow for marker characters when locating and removing the
		/// markers.
		/// </summary>
		private static int mi_MarkerLength = mcs_LTMarker.Length;
		private static DateTime mct_StartDate;
		/// <summary>
		/// One shared generator supplies the shift digit, the group layout choice and the filler
		/// digits for every registration number and offer code.
		/// </summary>
		private static Random me_Random = new Random();
		/// <summary>
		/// Result of p_CheckVersions, from the first version's point of view: Lower means the first
		/// version is below the second.
		/// </summary>
		private enum RN_VersionMatch
		{
			RN_VM_Lower,
			RN_VM_Equal,
			RN_NM_Higher
		}
		public enum RN_VersionMatchErrors
		{
			RN_VME_IsValid,
			RN_VME_Release,
			RN_VME_Minor,
			RN_VME_Major,
			RN_VME_NoLicence,
			RN_VME_Version
		}
		
		
//		===============================================
		/// <summary>
		/// Constructor
		/// </summary>
		
		public RegNum()
		{
			// The application number defaults to 1 and the check date to StartDate until set
			// through RegInfo.
			mi_AppNum =  1;
			mt_CheckDate = mct_StartDate;
			
			// LicenseManager.Validate throws a LicenseException if the provider grants no licence,
			// so a RegNum cannot be constructed without one.
			me_Licence = (ConquestLicence)LicenseManager.Validate(typeof(RegNum), this);
		}
		/// <summary>
		/// Clears the field after disposing, so a second call does nothing.
		/// </summary>
		protected void Dispose(bool disposing)
		{
			if (me_Licence != null)
			{
				me_Licence.Dispose();
				me_Licence = null;
			}
		}
//		===============================================
		
		//========================================
		//	The licencing system is mainly driven by this
		//	Regnum system. To setup for a specific application
		//	you should generate a LicenceFile supplying this, using the following
		//  specific function

		/// <summary>
		/// Generates a LicenceFile for the Application
		/// Note: this function is expecting that it is called from a Development environment
		/// </summary>
		/// <param name="i_AppNum">Application Regnum</param>
		/// <param name="t_ExpDate">Date of Expiry</param>
		/// <param name="i_SqncNum">SequenceNumber</param>
		/// <param name="b_DesignMode">Is the Licence for Design Time Usage?</param>
		/// <param name="s_LicenceFile">Filename of the LicenceFile</param>
		/// <param name="s_LicenceText">String representation of LicenceText</param>
		/// <param name="s_RegNum">Output: Registration Number in string format</param>
		/// 
		

		public void GenerateLicenceFile(uint i_AppNum,DateTime t_ExpDate,uint i_SqncNum,
										   bool b_DesignMode,
										   string s_LicenceFile,
										   string s_LicenceText, 
										   ref string s_RegNum)
		{
			// Only a licence in design mode may create licence files; GenerateRegNum repeats this
			// check.
			if ( !me_Licence.DesignMode ) 
			{
				throw new LicenseException( GetType(), this, "No Development Licence Found" );
			}

			//	generate the registration number...
			GenerateRegNum(i_AppNum,t_ExpDate,i_SqncNum,ref s_RegNum);
			//	Markers to watch for bugger-ups or deliberate fiddling
			//	More Markers are inserted if there's a bigger licence to spoof

			int   i_Offset = 0;
			// The flag becomes the first character of the stored text, and IsValidLicenceFile
			// reads it back into b_DesignMode.
			if (b_DesignMode)
			{
				s_LicenceText = "1" + s_LicenceText;
			}
			else
			{
				s_LicenceText = "0" + s_LicenceText;
			}
			// Example: the flagged text "0abcdefgh" has length 9, so i_Offset = 4 and the result
			// is "0abc" + marker + "defgh". Texts of 20 to 39 characters get two markers at
			// thirds, and longer ones get three at quarters, with any remainder in the last piece.
			if (s_LicenceText.Length < 20)
			{	
				i_Offset = s_LicenceText.Length / 2;
				s_LicenceText = s_LicenceText.Substring(0,i_Offset) + 
								mcs_LTMarker + 
								s_LicenceText.Substring(i_Offset,s_LicenceText.Length - i_Offset);
			}
			else if (s_LicenceText.Length < 40 )
			{
				i_Offset = s_LicenceText.Length / 3;
				s_LicenceText = s_LicenceText.Substring(0,i_Offset) + 
								mcs_LTMarker + 
								s_LicenceText.Substring(i_Offset,i_Offset) +
								mcs_LTMarker + 
								s_LicenceText.Substring(i_Offset * 2,s_LicenceText.Length - i_Offset * 2);
			}
			else 
			{
				i_Offset = s_LicenceText.Length / 4;
				s_LicenceText = s_LicenceText.Substring(0,i_Offset) + 
								mcs_LTMarker + 
								s_LicenceText.Substring(i_Offset,i_Offset) +
								mcs_LTMarker + 
								s_LicenceText.Substring(i_Offset * 2,i_Offset) + 
								mcs_LTMarker + 
								s_LicenceText.Substring(i_Offset * 3,s_LicenceText.Length - i_Offset * 3);
			}
			
			//	Pack the Licence Text into 6 Char base-36 blocks,
			//	then split them into 9 Char lines, each followed
			//	by a check digit
			
			char[] y_Chars   = s_LicenceText.ToCharArray();
			// The loop steps 4 characters at a time. Each chunk becomes one int, and that int
			// becomes at most 6 base-36 digits, because 36^6 = 2,176,782,336 is larger than
			// int.MaxValue.
			int  i_Int = 0;
			string s_TenCharLine = "";
			string s_Line = "";
			string s_Char = "";
			for (i_Offset = 0;i_Offset < s_LicenceText.Length; i_Offset +=4)
			{
				// Positions past the end read as 0, so a final chunk shorter than 4 characters is
				// padded with zero bytes. Each char is cast to byte, so only its low 8 bits are
				// kept.
				p_IntegerToBytes(ref i_Int,ref y_Chars,i_Offset,true);
				p_BaseNumber(ref i_Int,36,ref s_Char,true);
				// Left-padding with '0' keeps every block exactly 6 digits wide, which the reader
				// relies on to cut the digit string back into blocks.
				if (s_Char.Length<6)
				{
					s_Char = new string('0',6-s_Char.Length) + s_Char;
				}
				s_TenCharLine = s_TenCharLine + s_Char;
			}
			s_LicenceText = "";
			// Substring throws on the final line when fewer than 9 digits remain; the catch then
			// takes whatever is left. Each stored line is therefore 9 digits plus a check digit,
			// except possibly the last.
			for (i_Offset = 0;i_Offset < s_TenCharLine.Length; i_Offset +=9)
			{
				try
				{
					s_Line = s_TenCharLine.Substring(i_Offset,9);
				} 
				catch (System.Exception)
				{
					s_Line = s_TenCharLine.Substring(i_Offset,s_TenCharLine.Length - i_Offset);
				}
				// Example: a 10-character text gives 3 blocks, which is 18 digits. These form two
				// 9-digit lines, and with their check digits 20 characters are stored.
				s_LicenceText = s_LicenceText +s_Line + p_CheckDigit(s_Line,36);
			}
			//	Finally Write the file
			FileStream e_File = new FileStream(s_LicenceFile,FileMode.Create,FileAccess.Write);
			
			// BinaryWriter stores each string with a length prefix, so the reader can get the
			// registration number back with one ReadString call.
			BinaryWriter e_Writer = new BinaryWriter(e_File);
			e_Writer.Write(s_RegNum);
			e_Writer.Write(s_LicenceText);
			e_Writer.Close();
			e_Writer = null;
			e_File = null;
		}
		public void GenerateRegNum(uint i_AppNum, DateTime t_ExpDate, uint i_SqncNum, ref string s_RegNum)
		{
			int i_Int;
			int i_Num;
			int i_Days;
			string s_Char;
			string s_Char1;
			string s_Char2;
			int i_Offset;
			string s_Dash;
			string s_Check;
			string s_BaseNumber;

			// As in GenerateLicenceFile, a licence in design mode is required.
			if ( !me_Licence.DesignMode ) 
			{
				throw new LicenseException( GetType(), this, "No Development Licence Found" );
			}
			
			// Values above these limits make the method return silently, leaving s_RegNum as the
			// caller passed it.
			if ((long)i_AppNum>mci_MaxAppNum) 
			{
				return;
			}
			if ((long)i_SqncNum>mci_MaxSqncNum) 
			{
				return;
			}
			if (t_ExpDate>mct_StartDate.AddDays(mci_MaxDays))
			{
				return;
			}
			// The shift digit is drawn again until it is non-zero, so the encoded digits always
			// differ from the plain ones. It is stored as the second character of the number.
			i_Int = me_Random.Next(mci_Base);
			s_Char = "";
			while (i_Int==0)
			{
				i_Int = me_Random.Next(mci_Base);
			}
			p_BaseNumber(ref i_Int,mci_Base,ref s_Char,true);
			// This random value (0 to 35) becomes the first character. The readers take it modulo
			// 3 to know where p_BuildDataSet placed the filler digit in each middle group.
			i_Offset = me_Random.Next(mci_Base);
			s_Dash = "";
			p_BaseNumber(ref i_Offset,mci_Base,ref s_Dash,true);
			// The application number is padded to 2 digits and the sequence number to 5. Example:
			// application number 37 becomes "11", and sequence number 5 becomes "00005".
			i_Num = (int)i_AppNum;
			s_Char1 = ""; 
			p_BaseNumber(ref i_Num,mci_Base,ref s_Char1,true);
			if (s_Char1.Length<2)
			{
				s_Char1 = "0"+s_Char1;
			}
			i_Num = (int) i_SqncNum;
			s_Char2 = ""; 
			p_BaseNumber(ref i_Num,mci_Base,ref s_Char2,true);
			if (s_Char2.Length<5)
			{
				s_Char2 = new string('0',5-s_Char2.Length)+s_Char2;
			}
			// TotalDays is truncated to whole days and padded to 3 base-36 digits.
			TimeSpan e_Span  = new TimeSpan(t_ExpDate.Ticks - mct_StartDate.Ticks);
			i_Days = (int) e_Span.TotalDays;
			s_BaseNumber = "";
			p_BaseNumber(ref i_Days,mci_Base,ref s_BaseNumber,true);
			if (s_BaseNumber.Length<3)
			{
				s_BaseNumber = new string('0',3-s_BaseNumber.Length)+s_BaseNumber;
			}

			// Group 0 is layout char, shift char, shifted low application digit, then a check
			// digit, so every group holds 3 data characters plus a check and the result is 24
			// characters long.
			s_RegNum = s_Dash + s_Char + p_OffsetChar(mci_Base,s_Char1.Substring(1,1),i_Int,true);
			s_RegNum = s_RegNum + p_CheckDigit(s_RegNum,mci_Base);
			// Group 1 holds the high application digit and the lowest day digit; group 2 holds the
			// middle and high day digits. p_GetAppNum and p_GetExpDays read them back from these
			// positions.
			s_Check  = p_BuildDataSet(i_Int,i_Offset,s_Char1.Substring(0,1),s_BaseNumber.Substring(2,1));
			s_RegNum = s_RegNum + "-" + s_Check;
			s_Check  = p_BuildDataSet(i_Int,i_Offset,s_BaseNumber.Substring(1,1),s_BaseNumber.Substring(0,1));
			s_RegNum = s_RegNum + "-" + s_Check;
			// Group 3 holds the two lowest sequence digits. The last group holds the top three
			// sequence digits in reverse order, each shifted, with no filler digit.
			s_Check  = p_BuildDataSet(i_Int,i_Offset,s_Char2.Substring(4,1),s_Char2.Substring(3,1));
			s_RegNum = s_RegNum + "-" + s_Check;

			s_Check  = 	p_OffsetChar(mci_Base,s_Char2.Substring(2,1),i_Int,true) +
						p_OffsetChar(mci_Base,s_Char2.Substring(1,1),i_Int,true) +
						p_OffsetChar(mci_Base,s_Char2.Substring(0,1),i_Int,true);

			s_Check = s_Check + p_CheckDigit(s_Check,mci_Base);
			s_RegNum = s_RegNum + "-" + s_Check;
		}

		public static DateTime StartDate
		{
			get
			{
				return mct_StartDate;
			}
		}

		/// <summary>
		/// Returns RN_ERR_NoLicence if the file cannot be opened. Otherwise it returns the first
		/// error from IsValidRegNum or from the line and marker checks. The ref outputs are filled
		/// as far as processing gets.
		/// </summary>
		public static RN_Errors IsValidLicenceFile(uint i_AppNum, ref uint i_RegAppNum, 
												   DateTime t_CheckDate, ref DateTime t_RegExpDate,
												   ref uint i_SqncNum,
												   string s_LicenceFile, 
												   ref string s_RegNum,
												   ref string s_LicenceText, ref bool b_DesignMode)
		{
			//  Read the LicenceFile and store the 
			//  RegNumber and the LicenceText
			//  
			//      The LicenceText can then be read using XmlDocument

			RN_Errors i_Error = RN_Errors.RN_ERR_IsValid;
			int i_Offset = 0;
			string s_TenCharLine = "";

			// A bare file name with no directory part is looked up in the Windows system
			// directory.
			if (Path.GetDirectoryName(s_LicenceFile).Length == 0)
			{
				s_LicenceFile = System.Environment.SystemDirectory + "\\" + s_LicenceFile;
			}

			FileStream e_File;
			try
			{
				e_File = new FileStream(s_LicenceFile,FileMode.Open,FileAccess.Read);
			}
			catch
			{
				// Any failure to open the file is reported as a missing licence instead of being
				// thrown.
				i_Error = RN_Errors.RN_ERR_NoLicence;
				e_File = null;
			}

			if (i_Error == RN_Errors.RN_ERR_IsValid)
			{
				// The first string is the registration number; every following string is appended
				// to one digit string. This way the line splitting used when writing does not
				// matter here.
				BinaryReader e_Reader = new BinaryReader(e_File);
				s_RegNum = ""; 
				s_RegNum = e_Reader.ReadString();
				while (e_Reader.PeekChar()!=-1)
				{
					s_TenCharLine = s_TenCharLine + e_Reader.ReadString();
				}
				e_Reader.Close();
				e_Reader = null;
				e_File = null;

				//	check regnum, note returns is not always an error
				i_Error = IsValidRegNum(s_RegNum,i_AppNum,ref i_RegAppNum,t_CheckDate,ref t_RegExpDate,ref i_SqncNum);
			}
			// The registration number is checked first; the text is only unpacked when it passes.
			if (i_Error == RN_Errors.RN_ERR_IsValid)
			{
				//	Unpack...
				string s_BaseNumber = "";
				string s_Check = "";
				string s_Line = "";
				// Each stored line is 10 characters: 9 digits plus the check digit, with a shorter
				// final line handled by the catch. A single failing check digit stops decoding
				// with RN_ERR_LicenceText.
				for(i_Offset=0;i_Offset<s_TenCharLine.Length;i_Offset+=10)
				{
					try
					{
						s_Line = s_TenCharLine.Substring(i_Offset,10);
					} 
					catch (System.Exception)
					{
						s_Line = s_TenCharLine.Substring(i_Offset,s_TenCharLine.Length-i_Offset);
					}
					s_Check = s_Line.Substring(s_Line.Length-1,1);
					s_Line = s_Line.Substring(0,s_Line.Length-1);
					if (s_Check != p_CheckDigit(s_Line,36))
					{
						i_Error =  RN_Errors.RN_ERR_LicenceText;
						break;
					}
					else
					{
						s_BaseNumber = s_BaseNumber + s_Line;
					}
				}
				if (i_Error == RN_Errors.RN_ERR_IsValid)
				{
					// do a conversion of the base 36 text
					// to a byte stream 
					// then write the result back to a 
					// character stream

					string s_Char  = "000000";
					// Create the array of bytes 
					char[] y_Chars = new char[s_BaseNumber.Length*4/6]; 
					// Every 6 digits give back 4 characters, so y_Chars holds 4/6 of the digit
					// count. Any trailing digits that do not fill a block are ignored.
					int i_Int = 0;

					for(i_Offset=0;i_Offset<(s_BaseNumber.Length/6);i_Offset++)
					{
						s_Char = s_BaseNumber.Substring(i_Offset*6,6);
						p_BaseNumber(ref i_Int,36,ref s_Char,false);
						p_IntegerToBytes(ref i_Int,ref y_Chars,i_Offset*4,false);
					}
					s_LicenceText = "";
					string s_Marker = "";
					string s_Marker2 = "";
					string s_Marker3 = "";
					// Zero characters are dropped, which removes the padding bytes added to the
					// last block when the file was written.
					for(i_Offset=0;i_Offset<y_Chars.Length;i_Offset++)
					{
						if (y_Chars[i_Offset]!=0)
							s_LicenceText = s_LicenceText + y_Chars[i_Offset];
					}
		            //	Check for markers..
					//	and reconstruct if found
					if (s_LicenceText.Length<20+mi_MarkerLength)
					{	 
						// The length thresholds add one marker length per marker to the writer's
						// limits of 20 and 40. Example: 9 text characters plus one marker of
						// length M give 9 + M, so i_Offset = (9 + M - M) / 2 = 4, the same split
						// the writer used.
						i_Offset = (s_LicenceText.Length-mi_MarkerLength)/2;
						s_Marker = s_LicenceText.Substring(i_Offset,mi_MarkerLength);
						if (s_Marker != mcs_LTMarker)
						{
							i_Error =  RN_Errors.RN_ERR_LicenceText;
						}
						else 
						{
							s_LicenceText = s_LicenceText.Substring(0,i_Offset)+s_LicenceText.Substring(i_Offset+mi_MarkerLength,s_LicenceText.Length-(i_Offset+mi_MarkerLength));
						}
					}
					else if (s_LicenceText.Length<40+2*mi_MarkerLength)
					{	 
						// With two markers, the second one starts after two text pieces and one
						// marker, at 2 * i_Offset + M.
						i_Offset = (s_LicenceText.Length-2*mi_MarkerLength)/3;
						s_Marker = s_LicenceText.Substring(i_Offset,mi_MarkerLength);
						s_Marker2 = s_LicenceText.Substring(i_Offset*2+mi_MarkerLength,mi_MarkerLength);
						if ((s_Marker!=mcs_LTMarker) || (s_Marker2!=mcs_LTMarker))
						{
							i_Error =  RN_Errors.RN_ERR_LicenceText;
						}
						else 
						{
							s_LicenceText = s_LicenceText.Substring(0,i_Offset) +
											s_LicenceText.Substring(i_Offset+mi_MarkerLength,i_Offset) +
											s_LicenceText.Substring(2*(i_Offset+mi_MarkerLength),
															  s_LicenceText.Length-2*(i_Offset+mi_MarkerLength));
						}
					}
					else 	 
					{
						// With three markers, the third one starts at 3 * i_Offset + 2 * M. If any
						// marker is missing, the text is reported as damaged.
						i_Offset = (s_LicenceText.Length-3*mi_MarkerLength)/4;
						s_Marker = s_LicenceText.Substring(i_Offset,mi_MarkerLength);
						s_Marker2 = s_LicenceText.Substring(i_Offset*2+mi_MarkerLength,mi_MarkerLength);
						s_Marker3 = s_LicenceText.Substring(i_Offset*3+2*mi_MarkerLength,mi_MarkerLength);
						if ((s_Marker!=mcs_LTMarker) || (s_Marker2!=mcs_LTMarker) || (s_Marker3!=mcs_LTMarker))
						{
							i_Error =  RN_Errors.RN_ERR_LicenceText;
						}
						else 
						{
							s_LicenceText = s_LicenceText.Substring(0,i_Offset) +
											s_LicenceText.Substring(i_Offset+mi_MarkerLength,i_Offset) +
											s_LicenceText.Substring(2*(i_Offset+mi_MarkerLength),i_Offset)+
											s_LicenceText.Substring(3*(i_Offset+mi_MarkerLength),
											                  s_LicenceText.Length-3*(i_Offset+mi_MarkerLength));
						}
					}
					// The first character is the design flag added by GenerateLicenceFile; it is
					// removed from the returned text.
					b_DesignMode = (s_LicenceText.Substring(0,1) == "1");
					s_LicenceText = s_LicenceText.Substring(1,s_LicenceText.Length-1);
				}
			}
			return i_Error;
		}
		/// <summary>
		/// Needs a string of at least 24 characters, or Substring throws. The three fields are
		/// extracted even when a check digit fails. A later application-number or date mismatch
		/// replaces RN_ERR_RegNum with its own error.
		/// </summary>
		public static RN_Errors IsValidRegNum(string s_RegNum, uint i_CheckAppNum, ref uint i_RegAppNum, 
											  DateTime e_CheckDate, ref DateTime e_RegExpDate, 
											  ref uint i_RegSqncNum)
		{
			string s_Number;
			string s_Check;
			RN_Errors		i_Err = RN_Errors.RN_ERR_IsValid;;

			// The five groups start every 5 characters: 3 data characters, a check character, then
			// the dash.
			for (int i_Offset=0; i_Offset<5; i_Offset++)
			{
				s_Number = s_RegNum.Substring(i_Offset*5 ,3);
				s_Check  = s_RegNum.Substring(i_Offset*5 + 3,1);
				if (s_Check!=p_CheckDigit(s_Number,36))
				{
					i_Err =  RN_Errors.RN_ERR_RegNum;
					break;
				}
			}

			// Each helper first reads the shift and layout characters at positions 1 and 0, then
			// undoes the shift on its digits.
			i_RegAppNum = p_GetAppNum(s_RegNum);
			uint  i_RegExpDays = p_GetExpDays(s_RegNum);
			e_RegExpDate = mct_StartDate.AddDays( i_RegExpDays);
			i_RegSqncNum = p_GetSqncNum(s_RegNum);

			// An application number of 0 on either side disables this comparison.
			if ((i_CheckAppNum>0)&& (i_RegAppNum>0) && (i_RegAppNum!=i_CheckAppNum)) 
			{
				i_Err = RN_Errors.RN_ERR_AppNum;
			}

			// The check date must equal the stored expiry date exactly. It is skipped when the
			// check date is StartDate or when the stored expiry is not after StartDate.
			if ((e_CheckDate!=mct_StartDate) && (e_RegExpDate>mct_StartDate) && (e_CheckDate!=e_RegExpDate))
			{
				i_Err = RN_Errors.RN_ERR_ExpDate;
			}

			return i_Err;
		}


		/// <summary>
		/// i_Depth selects how many dotted parts are compared: 1 for major only, 2 to add minor, 3
		/// to add release. The overload without it uses 3.
		/// </summary>
		public static RN_VersionMatchErrors VersionIsOK(string s_VersionToCheck, DateTime t_DateToCheck,
										  ConquestLicence e_Licence,
										  int i_Depth)
		{
			return p_VersionIsOK(s_VersionToCheck,t_DateToCheck,e_Licence,i_Depth);
		}
		public static RN_VersionMatchErrors VersionIsOK(string s_VersionToCheck, DateTime t_DateToCheck,
										  ConquestLicence e_Licence)
		{
			return p_VersionIsOK(s_VersionToCheck,t_DateToCheck,e_Licence,3);
		}

		/// <summary>
		/// The offer code is the shift character, then the base-36 form of Percent followed by the
		/// 5-digit day count, each digit shifted, then a check digit.
		/// </summary>
		public static string DiscountOffer(string Percent,DateTime Expiry)
		{
//			make a number based on the Percent and the Expiry in days
			DateTime e_Start = RegNum.StartDate;
			TimeSpan e_Diff = Expiry.Subtract(e_Start);
			string s_Days = e_Diff.Days.ToString();
			// Example: Percent "10" and 123 days give "10" + "00123" = "1000123", which is then
			// read as the integer 1000123.
			if (s_Days.Length <5)
			{
				s_Days = new string('0',5-s_Days.Length)+s_Days;
			}

			string s_OfferNum = Percent+s_Days;
//			this is the "number to be offered"


			int i_Int = me_Random.Next(mci_Base);
			// A non-zero shift from 1 to 35 is drawn the same way as in GenerateRegNum.
			while (i_Int==0)
			{
				i_Int = me_Random.Next(mci_Base);
			}
			string s_Char = "";
			p_BaseNumber(ref i_Int,mci_Base,ref s_Char,true);
//			i_Int is a value to offset the offer

			//	Offset..
			int i_Num = Convert.ToInt32(s_OfferNum);
			// Convert.ToInt32 throws if Percent is not numeric or the joined digits exceed
			// int.MaxValue. The base-36 string then overwrites s_OfferNum.
			p_BaseNumber(ref i_Num,mci_Base,ref s_OfferNum,true);
			string s_OfferCode = s_Char;
			string s_OffChar = "";
			
			// Every base-36 digit is shifted forward by the same amount; the shift character at
			// the front lets it be undone.
			for (int i_Ch=0;i_Ch<s_OfferNum.Length;i_Ch++)
			{
				s_OffChar = s_OfferNum.Substring(i_Ch,1);
				s_OfferCode = s_OfferCode + p_OffsetChar(mci_Base,s_OffChar,i_Int,true);
			}
			// The check digit covers the shift character and all shifted digits.
			s_OfferCode = s_OfferCode+p_CheckDigit(s_OfferCode,mci_Base);
		
			return s_OfferCode;
		}

//		===============================================
		/// <summary>
		/// Private Functions
		/// </summary>
		/// 

		/// <summary>
		/// Converts an integer to a string in the given base, or back
		/// </summary>
		/// <param name="i_Number">Integer value</param>
		/// <param name="i_Base">Base of the string representation</param>
		/// <param name="s_BaseNumber">String representation</param>
		/// <param name="b_ToBase">True: integer to string, False: string to integer</param>
		private static void p_BaseNumber(ref int i_Number, int i_Base, ref string s_BaseNumber, bool b_ToBase)
		{
			int i_Pos;
			int i_Sum;
			int i_Digit;
			int i_Rest;
			string s_Char = "";

			// Negative input produces an empty string, because the loop condition is false from
			// the start.
			if (b_ToBase)
			{
				s_BaseNumber = "";
				i_Pos = 0;
				i_Sum = 0;
				i_Digit = 0;
				i_Rest = i_Number;
				// Zero is handled separately, since the loop would otherwise never add a digit.
				if (i_Number == 0)
				{
					s_BaseNumber = "0";
					return;
				}
				// Digits are prepended until the digits written so far add up to the input.
				// Example: 37 gives digit 1 (sum 1), then digit 1 (sum 1 + 36 = 37), so the result
				// is "11".
				while (i_Sum < i_Number)
				{
					s_Char = "";
					i_Digit = i_Rest % i_Base;
					i_Sum = i_Sum + i_Digit * (int)Math.Pow(i_Base,i_Pos);
					i_Rest = i_Rest / i_Base;
					p_ConvertBase36(ref s_Char,ref i_Digit);
					s_BaseNumber = s_Char + s_BaseNumber;
					i_Pos++;
				}
			}
			else
			{
				// Reading runs from the rightmost character, weighting each digit by i_Base to its
				// position. Input is upper-cased and trimmed first, so lowercase letters are
				// accepted.
				i_Number = 0;
				string s_Source = s_BaseNumber.ToUpper().Trim();
				bool b_Valid = true;
				i_Digit = 0;
				// A digit not below i_Base ends the loop; the value built from the characters to
				// its right is kept.
				for (i_Pos = 0; i_Pos < s_Source.Length && b_Valid; i_Pos++)
				{
					s_Char = s_Source.Substring(s_Source.Length-(i_Pos+1),1);
					p_ConvertBase36(ref s_Char,ref i_Digit);
					if (i_Digit >= i_Base)
					{
						b_Valid = false;
					}
					else
					{
						i_Number = i_Number + i_Digit * (int)Math.Pow(i_Base,i_Pos);
					}
				}
			}
		}

		/// <summary>
		/// Returns 4 characters: two shifted digits and one random filler digit, arranged by
		/// i_RandomPos % 3 as filler-c1-c2, c1-filler-c2 or c1-c2-filler, followed by a check
		/// digit. The readers use the same modulo to find c1 and c2.
		/// </summary>
		private static string p_BuildDataSet(int i_OffsetChar,int i_RandomPos,string s_Char1, string s_Char2)
		{
//			create a string as combination of base number and characters
			string s_CharSet = "";

			int i_Int = me_Random.Next(mci_Base);
			string s_Base = "";
			p_BaseNumber(ref i_Int,mci_Base,ref s_Base,true);

			i_RandomPos %= 3;

//			off-set the characters
			s_Char1 = p_OffsetChar(mci_Base,s_Char1,i_OffsetChar,true);
			s_Char2 = p_OffsetChar(mci_Base,s_Char2,i_OffsetChar,true);
			
			if (i_RandomPos==0)
			{
				s_CharSet = s_Base+s_Char1+s_Char2;
			}
			else if (i_RandomPos==1)
			{
				s_CharSet = s_Char1+s_Base+s_Char2;
			}
			else
			{
				s_CharSet = s_Char1+s_Char2+s_Base;
			}
			s_CharSet = s_CharSet+p_CheckDigit(s_CharSet,mci_Base);
			return s_CharSet;

		}

		/// <summary>
		/// Int to Byte Utility
		/// </summary>
		/// <param name="y_Chars">char Array</param>

		private static void p_IntegerToBytes(ref int i_Int, ref char[] y_Chars, int i_Offset, bool b_ToInt)
		{
			// Both b_ToInt directions use the IntBytes overlay. In the char-to-int direction,
			// positions past the end read as zero; in the other direction, positions past the end
			// are not written, so the last block can be shorter.
			IntBytes i_IBytes;
			i_IBytes.i_Int   = 0;
			i_IBytes.y_Byte0 = 0; 
			i_IBytes.y_Byte1 = 0; 
			i_IBytes.y_Byte2 = 0; 
			i_IBytes.y_Byte3 = 0; 
			
			if (b_ToInt)
			{
				// Each of the four positions is checked on its own, so the offset may point
				// anywhere near or past the end of the array.
				if (i_Offset>=y_Chars.Length)
				{
					i_IBytes.y_Byte0 = 0;
				}
				else
				{
					i_IBytes.y_Byte0 = (byte)y_Chars[i_Offset]; 
				}

				if (i_Offset+1>=y_Chars.Length)
				{
					i_IBytes.y_Byte1 = 0;
				}
				else
				{
					i_IBytes.y_Byte1 = (byte)y_Chars[i_Offset+1]; 
				}
				if (i_Offset+2>=y_Chars.Length)
				{
					i_IBytes.y_Byte2 = 0;
				}
				else
				{
					i_IBytes.y_Byte2 = (byte)y_Chars[i_Offset+2]; 
				}
				if (i_Offset+3>=y_Chars.Length)
				{
					i_IBytes.y_Byte3 = 0;
				}
				else
				{
					i_IBytes.y_Byte3 = (byte)y_Chars[i_Offset+3]; 
				}
				i_Int = i_IBytes.i_Int;
			}
			else
			{
				// Each byte becomes a char with the same code. Zero bytes become '\0' characters,
				// which IsValidLicenceFile removes afterwards.
				i_IBytes.i_Int   = i_Int;
				if (i_Offset < y_Chars.Length)   
					y_Chars[i_Offset+0] = (char) i_IBytes.y_Byte0;
				if (i_Offset+1 < y_Chars.Length) 
					y_Chars[i_Offset+1] = (char) i_IBytes.y_Byte1;
				if (i_Offset+2 < y_Chars.Length) 
					y_Chars[i_Offset+2] = (char) i_IBytes.y_Byte2;
				if (i_Offset+3 < y_Chars.Length) 
					y_Chars[i_Offset+3] = (char) i_IBytes.y_Byte3;
			}
		}
		/// <summary>
		/// Int to Byte Utility
		/// </summary>
		/// <param name="y_Bytes">byte Array</param>

		private static void p_IntegerToBytes(ref int i_Int, ref byte[] y_Bytes, int i_Offset, bool b_ToInt)
		{
			// This byte-array overload works the same way as the char-array one above, without
			// char casts.
			IntBytes i_IBytes;
			i_IBytes.i_Int   = 0;
			i_IBytes.y_Byte0 = 0; 
			i_IBytes.y_Byte1 = 0; 
			i_IBytes.y_Byte2 = 0; 
			i_IBytes.y_Byte3 = 0; 
			
			if (b_ToInt)
			{
				if (i_Offset>=y_Bytes.Length)
				{
					i_IBytes.y_Byte0 = 0;
				}
				else
				{
					i_IBytes.y_Byte0 = (byte)y_Bytes[i_Offset]; 
				}

				if (i_Offset+1>=y_Bytes.Length)
				{
					i_IBytes.y_Byte1 = 0;
				}
				else
				{
					i_IBytes.y_Byte1 = (byte)y_Bytes[i_Offset+1]; 
				}
				if (i_Offset+2>=y_Bytes.Length)
				{
					i_IBytes.y_Byte2 = 0;
				}
				else
				{
					i_IBytes.y_Byte2 = (byte)y_Bytes[i_Offset+2]; 
				}
				if (i_Offset+3>=y_Bytes.Length)
				{
					i_IBytes.y_Byte3 = 0;
				}
				else
				{
					i_IBytes.y_Byte3 = (byte)y_Bytes[i_Offset+3]; 
				}
				i_Int = i_IBytes.i_Int;
			}
			else
			{
				i_IBytes.i_Int   = i_Int;
				if (i_Offset < y_Bytes.Length)   
					y_Bytes[i_Offset+0] = i_IBytes.y_Byte0;
				if (i_Offset+1 < y_Bytes.Length) 
					y_Bytes[i_Offset+1] = i_IBytes.y_Byte1;
				if (i_Offset+2 < y_Bytes.Length) 
					y_Bytes[i_Offset+2] = i_IBytes.y_Byte2;
				if (i_Offset+3 < y_Bytes.Length) 
					y_Bytes[i_Offset+3] = i_IBytes.y_Byte3;
			}
		}

		/// <summary>
		/// Calculates the check digit (the sum of the character codes modulo the given base)
		/// </summary>
		/// <param name="s_Source">Source string which may constain characters and integers</param>
		private static string p_CheckDigit(string s_Source, int i_Base)
		{
			// The sum uses the upper-cased, trimmed text. Example: "ABC" gives 65 + 66 + 67 = 198,
			// and 198 % 36 = 18, which is returned as "I".
			s_Source = s_Source.ToUpper().Trim();
			int i,i_Cks = 0;
			char[] a_Source = {'0'};
			string s_Char ="";

			for (i=0;i<s_Source.Length;i++)
			{
				a_Source = s_Source.Substring(i,1).ToCharArray();
				i_Cks += (int)a_Source[0];
			}
			i_Cks = i_Cks % i_Base;
			p_ConvertBase36(ref s_Char, ref i_Cks);
			return s_Char;
		}
		/// <summary>
		/// The direction depends on s_Char. If it is empty, i_Number (0 to 35) is turned into one
		/// character from 0-9 or A-Z. Otherwise the first character of s_Char is turned into its
		/// value.
		/// </summary>
		private static void p_ConvertBase36(ref string s_Char, ref int i_Number)
		{
			char a_Chs;
			if (s_Char == "")
			{
				if (i_Number<10)
				{
					a_Chs = (char)('0' + i_Number);
				}
				else
				{
					a_Chs = (char)('A' + i_Number-10);
				}
				s_Char = a_Chs.ToString();
			}
			else
			{
				// A first character outside 0-9 and A-Z leaves i_Number as it was.
				char[] a_Char ={'0'};
				a_Char = s_Char.ToCharArray();
				if ((a_Char[0]>='0')&&(a_Char[0]<='9'))
				{
					i_Number = Convert.ToInt32(a_Char[0].ToString());
				}
				else if ((a_Char[0]>='A')&&(a_Char[0]<='Z'))
				{
					i_Number = Convert.ToInt32(a_Char[0]-'A'+10);
				}
			}
		}

		/// <summary>
		/// Example of the layout rule: if the first character's value % 3 is 0, the filler is at
		/// position 5, so the high application digit is at position 6; otherwise it is at position
		/// 5. The low digit is always at position 2.
		/// </summary>
		private static uint p_GetAppNum(string s_RegNum)
		{
			string s_Char;
			string s_Char2;

			string s_Char1 = s_RegNum.Substring(0,1);
			s_Char2 = s_RegNum.Substring(1,1);
			int i_Int1 = 0;
			int i_Int2 = 0;
			// i_Int1 is the shift taken from the second character; i_Int2 is the layout value
			// taken from the first.
			p_ConvertBase36(ref s_Char2,ref i_Int1);
			p_ConvertBase36(ref s_Char1,ref i_Int2);
			i_Int2 %= 3;
			if (i_Int2==0)
			{
				s_Char = s_RegNum.Substring(6,1) + s_RegNum.Substring(2,1);
			}
			else
			{
				s_Char = s_RegNum.Substring(5,1) + s_RegNum.Substring(2,1);
			}
			//		0 Off set the number by the Random int
			//			0 1	Base is dictated by Random Marker
			//		1+2	This is the AppNumber...

			s_Char1 = "";
			// Both digits are shifted backwards by i_Int1 before being read as a base-36 number.
			for (int i=0;i<2;i++)
			{
				s_Char1 = s_Char1 +p_OffsetChar(mci_Base,s_Char.Substring(i,1),i_Int1,false);
			}
			int i_Int = 0;
			p_BaseNumber(ref i_Int,mci_Base,ref s_Char1,false);
			return (uint) i_Int;
		}
		/// <summary>
		/// Works from the end of a 24-character number. Positions Length-12 to Length-14 are group
		/// 2 (positions 10 to 12), and Length-17 or Length-18 are in group 1. The picks skip the
		/// filler digit, giving the high, middle and low day digits in that order.
		/// </summary>
		private static uint p_GetExpDays(string s_RegNum)
		{
			string s_Char;
			string s_Char2;
			string s_Char1 = s_RegNum.Substring(0,1);
			s_Char2 = s_RegNum.Substring(1,1);
			int i_Int1 = 0;
			int i_Int2 = 0;
			p_ConvertBase36(ref s_Char2,ref i_Int1);
			p_ConvertBase36(ref s_Char1,ref i_Int2);
			i_Int2 %= 3;
			// Example for layout 0: the filler is first in each group, so the two day digits in
			// group 2 are at positions 11 and 12, and the low digit in group 1 is at position 7.
			if (i_Int2==0)
			{
				s_Char = s_RegNum.Substring(s_RegNum.Length-12,1) + 
					s_RegNum.Substring(s_RegNum.Length-13,1) +
					s_RegNum.Substring(s_RegNum.Length-17,1);
			}
			else if (i_Int2==1)
			{

				s_Char = s_RegNum.Substring(s_RegNum.Length-12,1) + 
					s_RegNum.Substring(s_RegNum.Length-14,1) +
					s_RegNum.Substring(s_RegNum.Length-17,1);
			}
			else 
			{
				s_Char = s_RegNum.Substring(s_RegNum.Length-13,1) + 
					s_RegNum.Substring(s_RegNum.Length-14,1) +
					s_RegNum.Substring(s_RegNum.Length-18,1);
			}
			//		15      Off set the number by the Random int
			//			0 1	Base is dictated by Random Marker
			//		2 3 4	Date of Expiry in Days form Base Date..
			s_Char1 = "";
			for (int i=0;i<3;i++)
			{
				s_Char1 = s_Char1 +p_OffsetChar(mci_Base,s_Char.Substring(i,1),i_Int1,false);
			}
			int i_Int = 0;
			p_BaseNumber(ref i_Int,mci_Base,ref s_Char1,false);
			return (uint) i_Int;
		}
		/// <summary>
		/// Positions Length-2 to Length-4 are the last group read backwards, giving the top three
		/// sequence digits. Positions Length-7 to Length-9 are group 3, from which the two lowest
		/// digits are taken around the filler.
		/// </summary>
		private static uint p_GetSqncNum(string s_RegNum)
		{
			string s_Char;
			string s_Char2;

			string s_Char1 = s_RegNum.Substring(0,1);
			s_Char2 = s_RegNum.Substring(1,1);
			int i_Int1 = 0;
			int i_Int2 = 0;
			p_ConvertBase36(ref s_Char2,ref i_Int1);
			p_ConvertBase36(ref s_Char1,ref i_Int2);
			s_Char = s_RegNum.Substring(s_RegNum.Length-2,1) + 
				s_RegNum.Substring(s_RegNum.Length-3,1) + 
				s_RegNum.Substring(s_RegNum.Length-4,1);
			i_Int2 %= 3;
			// Example for layout 1: group 3 is c1, filler, c2 at positions 15, 16 and 17. The
			// fourth digit is at position 17 and the fifth at position 15.
			if (i_Int2==0)
			{
				s_Char = s_Char + 
					s_RegNum.Substring(s_RegNum.Length-7,1) + 
					s_RegNum.Substring(s_RegNum.Length-8,1);
			}
			else if (i_Int2==1)
			{

				s_Char = s_Char + 
					s_RegNum.Substring(s_RegNum.Length-7,1) + 
					s_RegNum.Substring(s_RegNum.Length-9,1);

			}
			else 
			{
				s_Char = s_Char + 
					s_RegNum.Substring(s_RegNum.Length-8,1) + 
					s_RegNum.Substring(s_RegNum.Length-9,1);

			}
			//		2 3 4	Sqnc Number	this is the actual number
			// 		6 7		Sqnc Number	the rest
			// 		Unpack string
			s_Char1 = "";
			for (int i=0;i<5;i++)
			{
				s_Char1 = s_Char1 +p_OffsetChar(mci_Base,s_Char.Substring(i,1),i_Int1,false);
			}
			int i_Int = 0;
			p_BaseNumber(ref i_Int,mci_Base,ref s_Char1,false);
			return (uint) i_Int;
		}

		/// <summary>
		/// Moves a base-36 digit forward or backward by i_Offset modulo i_Base, wrapping around.
		/// Examples: '9' forward 3 gives 'C'; '1' backward 5 gives -4 + 36 = 32, which is 'W'.
		/// </summary>
		private static string p_OffsetChar(int i_Base, string s_Char, int i_Offset,bool b_Forwards)
		{			
//			Offset Char.. 
//			Will calculate a new character according to its base-36 position 
//			and a given integral offset forwards or backwards
			char[] a_Char = {'0'};
			int i_Num;
			
			string s_NewChar ="";
			// Only the first character is decoded as a letter. For a digit, the whole string goes
			// through Convert.ToInt32, and every caller passes a single character.
			a_Char = s_Char.ToCharArray(0,1);
			//	convert denary to base - if necessary
			if ((a_Char[0]>='0')&&(a_Char[0]<='9'))
			{
				i_Num = Convert.ToInt32(s_Char);
			}
			else
			{
				i_Num = Convert.ToInt32(a_Char[0]-'A'+10);
			}
			// After the offset is reduced modulo the base, one addition of i_Base is enough to
			// make any negative backward result non-negative.
			i_Offset %= i_Base;
			if (b_Forwards)
			{
				i_Num = i_Num + i_Offset;
			}
			else 
			{
				i_Num = i_Num - i_Offset;
			}
			// The modulo below then brings forward results of i_Base or more back into range.
			if (i_Num<0)
			{
				i_Num = i_Num + i_Base;
			}

			i_Num %= i_Base;
			if (i_Num <= 9)
			{ 
				s_NewChar = i_Num.ToString();
			}
			else
			{
				char ch_Digit = (char) ( 'A' + i_Num - 10);
				s_NewChar = ch_Digit.ToString();
			}
			return s_NewChar;
		}
		/// <summary>
		/// Compares dotted versions part by part. A later part is examined only while the earlier
		/// parts are equal and i_Depth allows it. A missing part or non-numeric text throws;
		/// p_VersionIsOK catches that.
		/// </summary>
		private static RN_VersionMatch p_CheckVersions(string s_Version1, string s_Version2, int i_Depth)
		{
			RN_VersionMatch i_Match = RN_VersionMatch.RN_VM_Equal;

			string [] a_ver1 = s_Version1.Split('.');
			string [] a_ver2 = s_Version2.Split('.');

			// The major parts are compared as integers, so "10" ranks above "9".
			if (Convert.ToInt32(a_ver1[0])<Convert.ToInt32(a_ver2[0]))
			{ 
				i_Match =  RN_VersionMatch.RN_VM_Lower;
			}
			else if (Convert.ToInt32(a_ver1[0])>Convert.ToInt32(a_ver2[0]))
			{ 
				i_Match = RN_VersionMatch.RN_NM_Higher ;
			}
			// With depth 2 the release parts are never read, so a version string with only two
			// parts is enough.
			if (i_Depth>1 && i_Match==RN_VersionMatch.RN_VM_Equal)
			{
				if (Convert.ToInt32(a_ver1[1])<Convert.ToInt32(a_ver2[1]))
				{ 
					i_Match = RN_VersionMatch.RN_VM_Lower;
				}
				else if (Convert.ToInt32(a_ver1[1])>Convert.ToInt32(a_ver2[1]))
				{ 
					i_Match = RN_VersionMatch.RN_NM_Higher ;
				}
				if (i_Depth>2 && i_Match==RN_VersionMatch.RN_VM_Equal)
				{
					if (Convert.ToInt32(a_ver1[2])<Convert.ToInt32(a_ver2[2]))
					{ 
						i_Match = RN_VersionMatch.RN_VM_Lower;
					}
					else if (Convert.ToInt32(a_ver1[2])>Convert.ToInt32(a_ver2[2]))
					{ 
						i_Match = RN_VersionMatch.RN_NM_Higher ;
					}
				}
			}
			return i_Match;
		}
		/// <summary>
		/// Returns RN_VME_Version only when the licence version is below the checked version and
		/// the check date falls after RegDate plus UMonths. Any exception, such as bad XML or an
		/// unparseable date or number, also gives RN_VME_Version.
		/// </summary>
		private static RN_VersionMatchErrors	p_VersionIsOK(string s_VersionToCheck, DateTime t_DateToCheck,
													ConquestLicence e_Licence,
													int i_Depth)
		{
			RN_VersionMatchErrors i_Match = RN_VersionMatchErrors.RN_VME_IsValid;
			try
			{
				if (e_Licence==null)
				{
					i_Match = RN_VersionMatchErrors.RN_VME_NoLicence;
				}
				else
				{
					XmlDocument	e_LicDoc = new XmlDocument();
					e_LicDoc.LoadXml(e_Licence.LicenceText);
	
					// All three values are read from the first child node of the licence XML
					// document.
					string	s_Maj	= AF_Utils.GetXMLText(e_LicDoc.ChildNodes.Item(0), "Version",true,"0.0.0","");
					string s_UM		= AF_Utils.GetXMLText(e_LicDoc.ChildNodes.Item(0), "UMonths",true,"1","");
				    string s_RegDate = AF_Utils.GetXMLText(e_LicDoc.ChildNodes.Item(0), "RegDate",true,"","");
					
					// A licence version at or above the checked version is accepted without
					// looking at any dates.
					if (p_CheckVersions(s_Maj,s_VersionToCheck,i_Depth)==RN_VersionMatch.RN_VM_Lower)
					{
						// has used selected the Update Option
						// if so does the licence date cover required update date
						if (s_UM != "-1")
						{
							// A UMonths value of "-1" skips this date check entirely; otherwise
							// the covered period ends UMonths months after RegDate.
							DateTime t_LicDate = Convert.ToDateTime(s_RegDate);
							t_LicDate = t_LicDate.AddMonths(Convert.ToInt32(s_UM));
							
							if (t_DateToCheck>t_LicDate)
							{
								i_Match=RN_VersionMatchErrors.RN_VME_Version;
							}
						}
					}
				}
			}
			catch
			{
				// Any parse or lookup failure counts as a version mismatch instead of propagating.
				i_Match = RN_VersionMatchErrors.RN_VME_Version;
			}
			return i_Match;
		}

//		===============================================

	} // end RegNum Class
}
