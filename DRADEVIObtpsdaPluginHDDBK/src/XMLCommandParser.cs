/*
 * Holds one command as a name plus typed arguments and turns it into XML and back. WriteToXML tags
 * each argument with its type. ReadFromXML uses that tag to rebuild an int, bool or DateTime, and
 * reads anything else as a string. The same instance is reused for a request and its answer:
 * ReadFromXML replaces the name and arguments it held before.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Xml;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    /// <summary>
    /// One command between the plug-in and the viewer: its name and its arguments, written as
    /// &lt;command name=".."&gt;&lt;argument name=".." type="int|bool|datetime|string"&gt;value&lt;/argument&gt;&lt;/command&gt;
    /// so that each argument reads back with its type.
    /// </summary>
    public class XMLCommandParser
    {
        private string m_CommandName = "";
        /// <summary>
        /// Argument names are keys. Add with a name already present throws, while the indexer
        /// replaces the value.
        /// </summary>
        private HybridDictionary m_Arguments = new HybridDictionary();

        public string CommandName
        {
            get { return m_CommandName; }
            set { m_CommandName = value; }
        }

        public HybridDictionary Arguments
        {
            get { return m_Arguments; }
        }

        public void WriteToXML(Stream stream)
        {
            // CloseOutput false leaves the caller's stream open, so a MemoryStream can still be
            // read with ToArray afterwards.
            using (XmlWriter writer = XmlWriter.Create(stream, new XmlWriterSettings { CloseOutput = false }))
            {
                writer.WriteStartElement("command");
                writer.WriteAttributeString("name", m_CommandName);
                foreach (DictionaryEntry argument in m_Arguments)
                {
                    writer.WriteStartElement("argument");
                    // Keys are cast to string, so an argument with a key of another type throws
                    // InvalidCastException.
                    writer.WriteAttributeString("name", (string)argument.Key);
                    if (argument.Value is int)
                    {
                        writer.WriteAttributeString("type", "int");
                        writer.WriteString(XmlConvert.ToString((int)argument.Value));
                    }
                    else if (argument.Value is bool)
                    {
                        writer.WriteAttributeString("type", "bool");
                        writer.WriteString(XmlConvert.ToString((bool)argument.Value));
                    }
                    else if (argument.Value is DateTime)
                    {
                        writer.WriteAttributeString("type", "datetime");
                        // RoundtripKind keeps the Kind, so a Local value reads back as Local and
                        // equal to the original.
                        writer.WriteString(XmlConvert.ToString((DateTime)argument.Value, XmlDateTimeSerializationMode.RoundtripKind));
                    }
                    else
                    {
                        writer.WriteAttributeString("type", "string");
                        // Any other type goes out as text and reads back as a string. For example,
                        // a long 5 returns as "5".
                        writer.WriteString(Convert.ToString(argument.Value));
                    }
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Replaces the name and arguments with those of the XML; false when it is not a command.
        /// </summary>
        public bool ReadFromXML(Stream stream)
        {
            XmlDocument xmlDoc = new XmlDocument();
            // With no resolver, a DTD or entity in the document loads nothing from outside.
            xmlDoc.XmlResolver = null;
            try
            {
                xmlDoc.Load(stream);
            }
            catch (XmlException)
            {
                return false;
            }
            // Well-formed XML with another root element is refused, and the previous contents are
            // kept.
            if (xmlDoc.DocumentElement.Name != "command")
            {
                return false;
            }
            m_CommandName = xmlDoc.DocumentElement.GetAttribute("name");
            // The arguments are cleared only after the root is accepted.
            m_Arguments.Clear();
            foreach (XmlElement argument in xmlDoc.DocumentElement.SelectNodes("argument"))
            {
                string text = argument.InnerText;
                object value;
                // A missing or unknown type attribute yields the raw text. A bad int, bool or
                // datetime text throws FormatException here, after the old arguments are already
                // gone.
                switch (argument.GetAttribute("type"))
                {
                    case "int":
                        value = XmlConvert.ToInt32(text);
                        break;
                    case "bool":
                        value = XmlConvert.ToBoolean(text);
                        break;
                    case "datetime":
                        value = XmlConvert.ToDateTime(text, XmlDateTimeSerializationMode.RoundtripKind);
                        break;
                    default:
                        value = text;
                        break;
                }
                // The indexer lets a repeated argument name keep its last value.
                m_Arguments[argument.GetAttribute("name")] = value;
            }
            return true;
        }
    }
}
