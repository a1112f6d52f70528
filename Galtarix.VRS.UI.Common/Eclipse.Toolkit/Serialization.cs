// Eclipse toolkit (missing from the repo): the settings serializers and message box its callers use,
// written from its callers. It lives in this assembly because it reads and writes BaseApplicationSettings.
using System;
using System.ComponentModel;
using System.IO;
using System.Xml.Linq;
using Galtarix.VRS.UI.Common.Utilities;

namespace Galtarix.Eclipse.Toolkit
{
	/// <summary>
	/// Writes named values as child elements of one XML element, in their invariant text form.
	/// </summary>
	public class Serializer
	{
		private readonly XElement m_oElement;

		internal Serializer(XElement oElement)
		{
			m_oElement = oElement;
		}

		public void Write<T>(string strKey, T value)
		{
			m_oElement.Add(new XElement(strKey, value == null ? null : TypeDescriptor.GetConverter(typeof(T)).ConvertToInvariantString(value)));
		}
	}

	/// <summary>
	/// Reads the values a Serializer wrote; a key that is not there gives the type's default.
	/// </summary>
	public class Deserializer
	{
		private readonly XElement m_oElement;

		internal Deserializer(XElement oElement)
		{
			m_oElement = oElement;
		}

		public T Read<T>(string strKey)
		{
			XElement oValue = m_oElement.Element(strKey);
			if (oValue == null || (oValue.IsEmpty && typeof(T) != typeof(string)))
			{
				return default(T);
			}

			return (T)TypeDescriptor.GetConverter(typeof(T)).ConvertFromInvariantString(oValue.Value);
		}
	}

	/// <summary>
	/// Saves settings to a file: a root element carrying the class version, one child a value.
	/// </summary>
	public static class TextSerializer
	{
		internal const string cm_strClassVersion = "ClassVersion";

		public static void WriteFile(string strPath, string strRootName, BaseApplicationSettings oSettings)
		{
			XElement oRoot = new XElement(strRootName, new XAttribute(cm_strClassVersion, oSettings.ClassVersion));
			oSettings.Serialize(new Serializer(oRoot));
			oRoot.Save(strPath);
		}
	}

	/// <summary>
	/// Reads settings that TextSerializer saved into a new instance.
	/// </summary>
	public static class TextDeserializer
	{
		public static T ReadFile<T>(string strPath, string strRootName) where T : BaseApplicationSettings, new()
		{
			XElement oRoot = XElement.Load(strPath);
			if (oRoot.Name.LocalName != strRootName)
			{
				throw new InvalidDataException(string.Format("{0} holds {1}, not {2}.", strPath, oRoot.Name.LocalName, strRootName));
			}

			T oSettings = new T();
			oSettings.Deserialize(new Deserializer(oRoot), (int)oRoot.Attribute(TextSerializer.cm_strClassVersion));
			return oSettings;
		}
	}
}
