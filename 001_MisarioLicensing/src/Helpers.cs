using System;
using System.Globalization;
using System.Xml;
using Misario.Utility.Crypto;
using Buffer = Misario.Utility.IO.Buffer;

namespace Misario.Licensing
{
	/// <summary>
	/// Matching and the text form of licence values in the licence XML.
	/// </summary>
	public static class Helpers
	{
		/// <summary>
		/// True when one of the machine's available values equals the licensed value, ignoring case
		/// and surrounding blanks.
		/// </summary>
		public static bool IsMatch(string[] available, string value)
		{
			foreach (string item in available)
			{
				if (item != null && string.Equals(item.Trim(), value.Trim(), StringComparison.OrdinalIgnoreCase))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Culture-independent text of a value; dates in the sortable form.
		/// </summary>
		public static string ToText(object value)
		{
			if (value is DateTime)
			{
				return ((DateTime)value).ToString("s", CultureInfo.InvariantCulture);
			}
			return Convert.ToString(value, CultureInfo.InvariantCulture);
		}

		public static object FromText(string text, Type type)
		{
			if (type == typeof(DateTime))
			{
				return DateTime.ParseExact(text, "s", CultureInfo.InvariantCulture);
			}
			return Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// The text as stored: plain, or encrypted with the iv and key and written in Base64.
		/// </summary>
		public static string Encode(string text, bool encrypted, Buffer iv, Buffer key)
		{
			if (!encrypted)
			{
				return text;
			}
			return CreateCrypto(iv, key).Encrypt(Buffer.FromString(text)).ToBase64();
		}

		public static string Decode(string text, bool encrypted, Buffer iv, Buffer key)
		{
			if (!encrypted)
			{
				return text;
			}
			return CreateCrypto(iv, key).Decrypt(Buffer.FromBase64(text)).ToString();
		}

		public static bool ReadIsEncrypted(XmlNode xml)
		{
			XmlAttribute attribute = xml.Attributes["IsEncrypted"];
			return attribute != null && XmlConvert.ToBoolean(attribute.Value);
		}

		private static Symmetric CreateCrypto(Buffer iv, Buffer key)
		{
			if (iv == null || key == null)
			{
				throw new InvalidOperationException("The licence holds encrypted data and no licence key was given.");
			}
			Symmetric crypto = new Symmetric(enumSymmetricProvider.Rijndael, false);
			crypto.IntializationVector = iv;
			crypto.Key = key;
			return crypto;
		}
	}
}
