/*
 * Checks a licence file for a component type and turns the result into a ConquestLicence.
 * GetLicense takes the application number and check date from the instance, which must implement
 * RegInfo, and passes them to RegNum.IsValidLicenceFile together with the file name
 * "<TypeName>.lic". At runtime any valid file is accepted. At design time the file must also grant
 * design mode. On failure it throws LicenseException when allowExceptions is set, and otherwise
 * returns null. ConquestLicence keeps the values that passed the check and parses its licence text
 * as XML only when first asked for an item.
 */
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

using AppFrame;


namespace PeldeRex
{
	public class ConquestLicenseProvider : LicenseProvider
	{

		public override License GetLicense(LicenseContext context, System.Type type, object instance, bool allowExceptions)
		{
			// The file name comes only from the type's short name, so a type named Editor looks
			// for "Editor.lic".
			string LicFilename = type.Name + ".lic";
			uint RegAppNumber = 0;
			uint SqncNum = 0;
			string RegNumber = "";
			string LicText = "";
			System.DateTime ExpDate = System.DateTime.Now;

			// The cast throws InvalidCastException if the instance does not implement RegInfo,
			// before any file is read.
			RegInfo MyRegInfo = (RegInfo)instance;
			uint AppNumber = MyRegInfo.ApplicationNumber;
			System.DateTime CheckDate = MyRegInfo.CheckDate;
			bool DesignMode = false;
			// The ref arguments are filled in by the check and are only used when it returns
			// RN_ERR_IsValid.
			RegNum.RN_Errors e_Error = RegNum.IsValidLicenceFile(AppNumber, ref RegAppNumber, 
				CheckDate, ref ExpDate, ref SqncNum, LicFilename, ref RegNumber, ref LicText, ref DesignMode);
			if (e_Error != RegNum.RN_Errors.RN_ERR_IsValid)
			{
				if (allowExceptions)
					throw new System.ComponentModel.LicenseException(type, instance, "Invalid Licence File");
				else
					return null;
			}
			else
			{
				// A runtime use needs only a valid file, while designer use also needs the
				// DesignMode flag read from the file.
				if (context.UsageMode == LicenseUsageMode.Designtime)
				{
					if (!DesignMode)
					{
						if (allowExceptions)
							throw new System.ComponentModel.LicenseException(type, instance, "No Design Time Licence Found");
						else
							return null;
					}
					else
						return new ConquestLicence(RegAppNumber, ExpDate, SqncNum, RegNumber, LicText, DesignMode);
				}
				else
					return new ConquestLicence(RegAppNumber, ExpDate, SqncNum, RegNumber, LicText, DesignMode);
			}
		}

		public class ConquestLicence : License
		{
			/// <summary>
			/// Cached parse of ms_LicenceText, built on the first TextItem call and dropped by
			/// Dispose so a later call parses again.
			/// </summary>
			System.Xml.XmlDocument e_xmlText = null;

			private uint mi_RegAppNum;
			private uint mi_SqncNum;
			private System.DateTime mt_ExpDate;
			private string ms_RegNum;
			private string ms_LicenceText;
			private bool mb_DesignMode;


			public ConquestLicence(uint i_RegAppNum, System.DateTime t_ExpDate, uint i_SqncNum, string s_RegNum, string s_LicenceText, bool b_DesignMode)
			{
				mi_RegAppNum = i_RegAppNum;
				mi_SqncNum = i_SqncNum;
				mt_ExpDate = t_ExpDate;
				ms_RegNum = s_RegNum;
				ms_LicenceText = s_LicenceText;
				mb_DesignMode = b_DesignMode;
			}


			#region Disposing
			public override void Dispose()
			{
				e_xmlText = null;
			}
			#endregion


			/// <summary>
			/// Always empty, since the licence data is exposed through the typed properties
			/// instead.
			/// </summary>
			public override string LicenseKey
			{
				get { return ""; }
			}


			public uint RegisteredApplicationNumber
			{
				get { return mi_RegAppNum; }
			}


			public uint RegisteredSequenceNumber
			{
				get { return mi_SqncNum; }
			}


			public System.DateTime ExpiryDate
			{
				get { return mt_ExpDate; }
			}


			public string RegistrationNumber
			{
				get { return ms_RegNum; }
			}


			public string LicenceText
			{
				get { return ms_LicenceText; }
			}


			public bool DesignMode
			{
				get { return mb_DesignMode; }
			}


			public string TextItem(string ItemName)
			{
				// The licence text is parsed once and reused, and LoadXml throws if the text is
				// not well-formed XML.
				if (e_xmlText == null)
				{
					e_xmlText = new System.Xml.XmlDocument();
					e_xmlText.LoadXml(ms_LicenceText);
				}
				// Reads the named item from the document's first child node.
				return AF_Utils.GetXMLText(e_xmlText.ChildNodes.Item(0), ItemName, true, "","");
			}
		}
	}
}
